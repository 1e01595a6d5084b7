/*
 * Result types for service calls: the base holds an optional exception, and the generic subclass
 * adds a typed payload while passing its error on to the base.
 */
using System;

namespace Calvario.GAEB.Contract
{
    public class GaebServiceResult
    {
        public GaebServiceResult(Exception error = null)
        {
            Error = error;
        }

        /// <summary>
        /// Null when no exception was passed in.
        /// </summary>
        public Exception Error { get; set; }
    }

    public class GaebServiceResult<T> : GaebServiceResult
    {
        public GaebServiceResult(T data, Exception error = null)
            : base(error)
        {
            Data = data;
        }

        public T Data { get; set; }
    }
}
