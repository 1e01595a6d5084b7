/*
 * Converts one input line into raw fields and collects error items for rejected lines until they
 * are cleared.
 */
using System.Collections.Generic;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller.@interface
{
    public interface ILineConverter
    {
        BewegungsdatenRohData ToBewegungsdatenRohData(string line);
        void ClearErrorItems();

        List<ErrorItem> GetErrorItems();
    }
}
