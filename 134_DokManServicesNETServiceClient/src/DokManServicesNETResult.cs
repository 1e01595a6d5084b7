/*
 * Pairs a value with the exception, if any, so the client's methods report failures without
 * throwing.
 */
using System;

namespace DokManServicesNET.ServiceClient
{
    public class DokManServicesNETResult<T>
    {
        public T Data { get; set; }

        public Exception Error { get; set; }

        public DokManServicesNETResult(T data, Exception error)
        {
            Data = data;
            Error = error;
        }
    }
}
