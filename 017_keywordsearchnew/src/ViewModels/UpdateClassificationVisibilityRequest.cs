using System;
using Models.Classification;

namespace keyword_search_new.ViewModels
{
    /// <summary>
    /// Asks for the nodes of one classification tree to be narrowed to those the other trees'
    /// selections leave; the callback runs on completion only while the request is the latest.
    /// </summary>
    public class UpdateClassificationVisibilityRequest
    {
        public ClassificationName Classification { get; set; }

        public Action Callback { get; set; }
    }
}
