/*
 * Converts the raw text fields of one input line into typed movement data.
 */
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller.@interface
{
    public interface IBewegungsdatenRohDataConverter
    {
        Bewegungsdaten ToBewegungsdaten(BewegungsdatenRohData rohData);
    }
}
