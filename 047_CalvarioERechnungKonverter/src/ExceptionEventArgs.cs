/*
 * Event arguments pairing a caught exception with a method-name string for error reporting.
 */
using System;

namespace Calvario.ERechnungKonverter
{
    public class ExceptionEventArgs : EventArgs
    {
        public Exception ErrorException { get; set; }
        public String ErrorMethod { get; set; }
    }
}
