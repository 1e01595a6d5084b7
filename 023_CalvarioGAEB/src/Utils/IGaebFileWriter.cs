/*
 * Contract for writing a Project to a path in a chosen file format and exchange phase, passing
 * through program name, last REB row address and a branding flag.
 */
using Calvario.GAEB.Contract;
using Dravitia.AVA;

namespace Calvario.GAEB.Utils
{
    internal interface IGaebFileWriter
    {
        void WriteGaebFile(string filePath, Project project, FileFormat fileFormat, int exchangePhase, string programName, string lastRebFileRowAddress, bool excludeBrandings);
    }
}
