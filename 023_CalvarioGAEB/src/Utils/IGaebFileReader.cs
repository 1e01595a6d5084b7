/*
 * Contract for loading the file at a given path into a Project.
 */
using Dravitia.AVA;

namespace Calvario.GAEB.Utils
{
    internal interface IGaebFileReader
    {
        Project ReadGaebFile(string filePath);
    }
}
