/*
 * Pairs a caption with the action run when this entry is clicked.
 */
using System;

namespace Calvario.SplitButton
{
    public class SplitButtonItem
    {
        public string Caption { get; set; }
        public Action Action { get; set; }
    }
}
