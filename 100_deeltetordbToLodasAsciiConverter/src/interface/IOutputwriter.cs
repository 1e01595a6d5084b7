/*
 * Output writer for one target format. The setters return the writer for chaining, WriteToOutput
 * renders into the set StringBuilder, and GetContentAsstring returns the text.
 */
using System.Collections.Generic;
using System.Text;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller.@interface
{
    public interface IOutputwriter
    {
        void CopyIniFileContent(string target);
     IOutputwriter SetOutputStream(StringBuilder stringBuilder);
     IOutputwriter SetBewegungsdatenList(List<Bewegungsdaten> listOfBewegungsdaten);
     IOutputwriter SetAllgemein(Allgemein allgemein);
     void WriteToOutput();

     string GetContentAsstring();
    }
}
