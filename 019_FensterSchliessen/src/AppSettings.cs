/*
 * Static settings that Program fills once from the command line and then reads to choose which
 * processes to close and whether to kill them.
 */
using Microsoft.VisualBasic;
using FensterSchliessen.Common.Classes;
using Microsoft.VisualBasic.CompilerServices;

namespace FensterSchliessen
{
    public class AppSettings
    {
        /// <summary>
        /// Null means no Force argument was given, which Program rejects.
        /// </summary>
        private static bool? _Force;
        private static string _ProcessName;

        public AppSettings()
        {
        }

        public static bool? Force
        {
            get
            {
                return _Force;
            }
            set
            {
                _Force = value;
            }
        }

        public static string ProcessName
        {
            get
            {
                return _ProcessName;
            }
            set
            {
                _ProcessName = value;
            }
        }
    }
}
