/*
 * Holds general header settings as private strings behind get and set methods: an advisor number,
 * a client number, a date format, a string delimiter, an interface version and a fixed target.
 * Every value except the target stays null until its setter runs, so callers must set them before
 * reading.
 */
namespace de.eltetor.dbToLodasAsciiConverter.entity
{
    public class Allgemein
    {
        public Allgemein()
        {
            // The target is fixed to LODAS here and cannot change afterwards, because the field is
            // readonly and has no setter.
            _target = "LODAS";
        }

        public string GetTarget()
        {
            return _target;
        }

        public void SetVersion_SST(string versionSst)
        {
            _versionSst = versionSst;
        }

        public void SetBeraterNr(string beraterNummer)
        {
            _beraterNummer = beraterNummer;
        }

        public void SetMandantenNr(string mandantenNummer)
        {
            _mandantenNummer = mandantenNummer;
        }

        public void SetDatumsformat(string datumsFormat)
        {
            _datumsFormat = datumsFormat;
        }

        public void Setstringbegrenzer(string stringBegrenzer)
        {
            _stringBegrenzer = stringBegrenzer;
        }

        public string getVersion_SST()
        {
            return _versionSst;
        }

        public string GetBeraterNr()
        {
            return _beraterNummer;
        }

        public string GetMandenNummer()
        {
            return _mandantenNummer;
        }

        public string GetDatumsFormat()
        {
            return _datumsFormat;
        }

        public string GetStringbegrenzer()
        {
            return _stringBegrenzer;
        }

        private string _beraterNummer;
        private string _datumsFormat;
        private string _mandantenNummer;
        private string _stringBegrenzer;
        private readonly string _target;
        private string _versionSst;
    }
}
