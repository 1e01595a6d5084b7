using System;
using System.CodeDom.Compiler;

namespace Dravitia.REB
{
    [GeneratedCode("GitVersionBuild", "")]
    public static class FileVersionProvider
    {
        public static string AssemblyVersion
        {
            get
            {
                return "2.1.0.0";
            }
        }

        public static string FileVersion
        {
            get
            {
                return "2.1.1";
            }
        }

        public static DateTime BuildDateUtc
        {
            get
            {
                return new DateTime(2022, 11, 7, 23, 50, 12, DateTimeKind.Utc);
            }
        }
    }
}
