/*
 * Event data with a caught exception and the method that caught it.
 */
using System;

namespace ERechnungKonverter
{
    public class ExceptionEventArgs : EventArgs
    {
        public Exception ErrorException { get; set; }
        public string ErrorMethod { get; set; }
    }
}
