/*
 * Extracts a license file from a zip embedded in the assembly and returns its bytes in a
 * MemoryStream rewound to position 0.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Reflection;

namespace ProfiBuchen.Utils;

public class AsposeLicenseHelper
{
    public static Stream GetSecureLicenseFromStream()
    {
        var assembly = Assembly.GetAssembly(typeof(AsposeLicenseHelper));

        MemoryStream target = new MemoryStream();

        // A missing resource throws InvalidOperationException.
        using (var input = assembly.GetManifestResourceStream("ProfiBuchen.Resources.Aspose.PDF.NET.zip") ?? throw new InvalidOperationException())
        {
            using (var archive = new ZipArchive(input, ZipArchiveMode.Read))
            {
                var entry = archive.GetEntry("Aspose.PDF.NET.lic");
                // A missing entry leaves the stream empty instead of throwing.
                entry?.Open().CopyTo(target);
            }
        }
        target.Position = 0;
        return target;
    }
}
