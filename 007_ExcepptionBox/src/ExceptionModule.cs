/*
 * Shows an exception in a modal window and blocks until the user closes it.
 */
using System;

namespace ExcepptionBox
{
    public class ExceptionModule
    {
        public void ShowException(Exception ex)
        {
            new ExceptionWindow() { Model = new ExceptionViewModel(ex) }.ShowDialog();
        }
    }
}
