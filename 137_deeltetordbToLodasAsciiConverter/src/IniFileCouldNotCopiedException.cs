/*
 * Wraps an IOException, reusing its message and keeping it as InnerException.
 */
using System;
using System.IO;

namespace de.eltetor.dbToLodasAsciiConverter.entity
{
    public class IniFileCouldNotCopiedException : Exception
    {
        public IniFileCouldNotCopiedException(IOException ioException) : base(ioException.Message, ioException)
        {
        }
    }
}
