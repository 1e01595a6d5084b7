/*
 * Parses start arguments into a StarterArg and checks the expected argument count.
 */
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller.@interface
{
    public interface IArgsConverter
    {
        StarterArg ToStarterArg(string[] args);
        bool IsLengthCorrect(string[] args);
    }
}
