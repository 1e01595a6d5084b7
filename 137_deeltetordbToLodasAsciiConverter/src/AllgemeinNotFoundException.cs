/*
 * Parameterless exception type that carries no message or inner exception of its own.
 */
using System;

namespace de.eltetor.dbToLodasAsciiConverter.entity
{
    public class AllgemeinNotFoundException : Exception
    {
        public AllgemeinNotFoundException()
        {
        }
    }
}
