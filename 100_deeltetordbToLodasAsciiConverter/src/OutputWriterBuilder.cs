/*
 * Chooses the output format from the parsed start arguments and fills its header data with the
 * Berater and Mandant numbers.
 */
using de.eltetor.dbToLodasAsciiConverter.controller.@interface;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller
{
    public class OutputWriterBuilder: IOutputWriterBuilder
    {
       public IOutputwriter Build(StarterArg starterArg)
        {
            IOutputwriter outputer;
            var allgemein = new Allgemein();
            allgemein.SetBeraterNr(starterArg.Berater);
            allgemein.SetMandantenNr(starterArg.Mandant);
            // Any target other than LODAS yields the LuG writer.
            if (starterArg.Target == TargetEnum.LODAS)
            {
                outputer = new LodasStringBuilderOutPutWriter(allgemein);
            }
            else
            {
                outputer = new LuGStringBuilderOutPutWriter(allgemein);
            }
            return outputer;
        }
    }
}
