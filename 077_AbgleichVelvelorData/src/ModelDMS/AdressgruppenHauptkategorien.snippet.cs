/*
 * Plain data record with a long ID, two GUID text keys and an optional Reihenfolge number.
 */
namespace AbgleichVelvelor.Data.ModelDMS
{
    public class AdressgruppenHauptkategorien
    {
        public long ID { get; set; }
        public string AdressgruppeGUID { get; set; }
        public string HauptkategorieGUID { get; set; }
        public int? Reihenfolge { get; set; }
    }
}
