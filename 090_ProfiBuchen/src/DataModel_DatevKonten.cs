/*
 * Plain holder for one account row, filled by DatabaseFunction.GetAllKonten from the
 * OP_DatevKonten2 table.
 */
namespace ProfiBuchen
{
    class DataModel_DatevKonten
    {
        internal string KontoNr { get; set; } = "";
        internal string Bezeichnung { get; set; } = "";
        internal string Buchungsschlüssel { get; set; } = "";
        internal bool SkontoKonto { get; set; } = false;
        internal double MWSt { get; set; } = 0;
    }
}
