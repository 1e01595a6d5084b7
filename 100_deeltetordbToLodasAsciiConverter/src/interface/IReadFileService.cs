/*
 * Reads a file's lines into a list of strings.
 */
using System.Collections.Generic;

namespace de.eltetor.dbToLodasAsciiConverter.controller.@interface
{
    public interface IReadFileService
    {
        List<string> ReadFile(string file);
    }
}
