/*
 * Holds three boolean settings, of which only OcrTextErkennung starts as true.
 */
namespace CodexPdfEditor.DataClasses
{
    public class DmsSettings
    {
        public bool BilderInDbSpeichern { get; set; }
        public bool DokuInDbSpeichern { get; set; }
        public bool OcrTextErkennung { get; set; } = true;
    }
}
