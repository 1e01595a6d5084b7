/*
 * Parameterless exception type with no message or inner exception of its own.
 */
using System;

namespace de.eltetor.dbToLodasAsciiConverter.entity
{
    public class StreamwriterNotFoundException : Exception
    {
        public StreamwriterNotFoundException()
        {
        }
    }
}
