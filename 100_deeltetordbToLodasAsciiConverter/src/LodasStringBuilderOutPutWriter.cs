/*
 * Adapts LodasAsciiPartsWriter to the IOutputwriter interface. The setters store the header data,
 * the movement list and the output builder. WriteToOutput hands these to the parts writer and
 * writes the header, the record descriptions and the type 20 records, in that order. Output
 * accumulates in one StringBuilder, whose text GetContentAsstring returns.
 */
using System.Collections.Generic;
using System.Text;
using de.eltetor.dbToLodasAsciiConverter.controller.@interface;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller
{
    public class LodasStringBuilderOutPutWriter : IOutputwriter
    {
        private Allgemein _allgemein;
        private List<Bewegungsdaten> _listOfBewegungsdaten;
        private readonly LodasAsciiPartsWriter _partsWriter;
        private StringBuilder _stringBuilder;
        
        public LodasStringBuilderOutPutWriter(Allgemein allgemein)
        {
            _allgemein = allgemein;
            _partsWriter = new LodasAsciiPartsWriter();
            _partsWriter.SetAllgemein(allgemein);
            // A default builder exists from construction, so GetContentAsstring works without a
            // call to SetOutputStream.
            _stringBuilder = new StringBuilder();
           
        }

        public void CopyIniFileContent(string target)
        {
           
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
            // State is pushed to the parts writer at write time, so setter calls made after
            // construction take effect. Calling this twice appends the whole file a second time.
            _partsWriter.SetStringBuilder(_stringBuilder);
            _partsWriter.SetAllgemein(_allgemein);
            _partsWriter.WriteAllgemein();
            _partsWriter.WriteSatzbeschreibungen();
            _partsWriter.WriteBewegungsdaten(_listOfBewegungsdaten);
            
        }

        public string GetContentAsstring()
        {
          return _stringBuilder.ToString();
        }
    }
}
