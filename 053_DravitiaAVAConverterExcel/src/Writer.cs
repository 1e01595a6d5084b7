using Dravitia.AVA.Converter.Excel.Version01.Writer;
using System;
using System.IO;

namespace Dravitia.AVA.Converter.Excel
{
    public static class Writer
    {
        /// <summary>
        /// This returns a <see cref="Stream"/> containing the Excel-Document
        /// The default <see cref="ExcelWriterVersion"/> is "<see cref="ExcelWriterVersion.Version01"/>". A new Version will be introduced with a major-version bump of the library
        /// </summary>
        /// <param name="project">Project to convert</param>
        public static Stream GetStream(Project project, int servSpecIndex = 0, bool writePrices = true, bool writeLongText = true, ExcelWriterVersion excelWriterVersion = ExcelWriterVersion.Version01, string brandingUrl = "www.branding.example")
        {
            // Empty password and tracking identifier are passed on; the reader's unencrypted
            // overloads likewise supply an empty key.
            return GetStream(project, string.Empty, string.Empty, servSpecIndex, writePrices, writeLongText, excelWriterVersion, brandingUrl);
        }

        /// <summary>
        /// This returns a <see cref="Stream"/> containing the Excel-Document
        /// The default <see cref="ExcelWriterVersion"/> is "<see cref="ExcelWriterVersion.Version01"/>". A new Version will be introduced with a major-version bump of the library
        /// </summary>
        /// <param name="project">Project to convert</param>
        /// <param name="projectEncryptionPassword">The encryption password for this project</param>
        /// <param name="trackingIdentifier">An indentifier that can be used via the <see cref="Reader"/> to retrieve the decryption key</param>
        /// <param name="brandingUrl">This parameter has been added with an overload to ensure it's backwards compatibility by default</param>
        public static Stream GetStream(Project project, string projectEncryptionPassword, string trackingIdentifier, int servSpecIndex = 0, bool writePrices = true, bool writeLongText = true, ExcelWriterVersion excelWriterVersion = ExcelWriterVersion.Version01, string brandingUrl = "www.branding.example")
        {
            // The writer works on a copy so the caller's project is not changed by the export.
            var checkProject = project.Copy(true);
            // Keep the original creation date and origin information in the copy
            for (int i = 0; i < project.ServiceSpecifications.Count; i++)
            {
                checkProject.ServiceSpecifications[i].CreationDate = project.ServiceSpecifications[i].CreationDate;
                checkProject.ServiceSpecifications[i].Origin = project.ServiceSpecifications[i].Origin;
                checkProject.ServiceSpecifications[i].OriginDetail = project.ServiceSpecifications[i].OriginDetail;
            }

            // Each enum value maps to exactly one writer; unknown values throw rather than fall
            // back to a default layout.
            switch (excelWriterVersion)
            {
                case ExcelWriterVersion.Version01:
                    return ExcelWriter.GetStream(checkProject, projectEncryptionPassword, trackingIdentifier, servSpecIndex, writePrices, writeLongText, brandingUrl);
                default:
                    throw new NotSupportedException("The specified ExcelWriterVersion does not exist or is not supported by this version of the library.");
            }
        }
    }
}
