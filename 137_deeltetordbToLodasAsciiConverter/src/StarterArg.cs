/*
 * Holds the parsed start arguments and checks that all of them were supplied.
 */
namespace de.eltetor.dbToLodasAsciiConverter.entity
{
    public class StarterArg
    {
        public string Berater { get; set; }
        public string Mandant { get; set; }

        public string FileInput { get; set; }
        public string FileOutput { get; set; }
        public string FileError { get; set; }

        public TargetEnum Target { get; set; }


        public bool IsCorrect()
        {
            // Each string must be non-null and non-empty, though whitespace-only values pass.
            // Target must be anything but Undefined. Failing any single check gives false.
            if (!string.IsNullOrEmpty(Berater) &&
                !string.IsNullOrEmpty(Mandant) &&
                !string.IsNullOrEmpty(FileInput) &&
                !string.IsNullOrEmpty(FileOutput) &&
                !string.IsNullOrEmpty(FileError) &&
                Target != TargetEnum.Undefined
            )
            {
                return true;
            }

            return false;
        }
    }
}
