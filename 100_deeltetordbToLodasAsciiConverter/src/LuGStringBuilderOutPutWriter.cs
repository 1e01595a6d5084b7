/*
 * Adapts LuGAsciiPartsWriter to IOutputwriter and also places the LuG ini file next to the output.
 * The setters store the header, the movement list and the builder. WriteToOutput passes them to
 * the parts writer, which writes the header line and then the records into the shared builder.
 * GetContentAsstring returns the accumulated text. Copying goes through an ICopyController, which
 * setCopyController can replace.
 */
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Text;
using de.eltetor.dbToLodasAsciiConverter.controller.@interface;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller
{
    public class LuGStringBuilderOutPutWriter : IOutputwriter
    {
        private Allgemein _allgemein;
        private StringBuilder _stringBuilder;
        private LuGAsciiPartsWriter _asciiPartsWriter;
        private List<Bewegungsdaten> _listOfBewegungsdaten;
        private ICopyController _copyController;

        public LuGStringBuilderOutPutWriter(Allgemein allgemein)
        {
            _allgemein = allgemein;
            _stringBuilder = new StringBuilder();
            _asciiPartsWriter = new LuGAsciiPartsWriter();
            _copyController = new CopyController();
            _asciiPartsWriter.SetAllgemein(allgemein);
            // WriteToOutput repeats these initial bindings and replaces them with whatever the
            // setters stored.
            _asciiPartsWriter.SetStringBuilder(_stringBuilder);
            
           
        }

        public void CopyIniFileContent(string target)
        {
            // The ini file is expected in a lugFiles folder beside the executing assembly. It is
            // copied under the same name into the target directory, overwriting any existing copy.
            var iniFileSource = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "/lugFiles/LuGIniFile.ini";
            var iniFileTarget = target + "/LuGIniFile.ini";
            try
            {
              _copyController.CopyWrapper(iniFileSource,iniFileTarget);
              
            }
            catch (IOException e)
            {
                throw new IniFileCouldNotCopiedException(e);
            }
        }

        public IOutputwriter SetOutputStream(StringBuilder stringBuilder)
        {
            _stringBuilder = stringBuilder;
            return this;
        }

        public IOutputwriter SetBewegungsdatenList(List<Bewegungsdaten> listOfBewegungsdaten)
        {
            _listOfBewegungsdaten = listOfBewegungsdaten;
            return this;
        }

        public IOutputwriter SetAllgemein(Allgemein allgemein)
        {
            _allgemein = allgemein;
            return this;
        }

        public void WriteToOutput()
        {
            _asciiPartsWriter.SetStringBuilder(_stringBuilder);
            _asciiPartsWriter.SetAllgemein(_allgemein);
            // The list must be set before this call, because WriteBewegungsdaten enumerates it.
            _asciiPartsWriter.SetBewegungsdatenList(_listOfBewegungsdaten);
            _asciiPartsWriter.WriteHeader();
            _asciiPartsWriter.WriteBewegungsdaten();
            
        }

        public string GetContentAsstring()
        {
            return _stringBuilder.ToString();
        }

        public void setCopyController(ICopyController copyController)
        {
            _copyController = copyController;
        }
    }
}
