/*
 * Holds a list of SelectionModel entries.
 */
using System.Collections.Generic;

namespace Models.Classification
{
    public class SelectionsModel
    {
        public List<SelectionModel> Selections { get; set; }
    }
}
