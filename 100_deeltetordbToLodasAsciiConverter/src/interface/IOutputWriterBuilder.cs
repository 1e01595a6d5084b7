/*
 * Creates the output writer that matches the chosen target format.
 */
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller.@interface
{
    public interface IOutputWriterBuilder
    {
        IOutputwriter Build(StarterArg starterArg);
    }
}
