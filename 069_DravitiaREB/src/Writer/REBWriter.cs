using System;
using System.IO;
using System.Text;

namespace Dravitia.REB.Writer
{
    /// <summary>
    /// Writes an REB formatted file to a <see cref="Stream"/>
    /// </summary>
    public static class REBWriter
    {
        /// <summary>
        /// Writes the REB file to the a <see cref="Stream"/>
        /// </summary>
        /// <param name="rebFile">The REB file to write</param>
        /// <returns>A stream containing the string representation of the REB file</returns>
        public static Stream GetStream(REBFile rebFile)
        {
            if (rebFile == null)
            {
                throw new ArgumentNullException(nameof(rebFile));
            }

            var sectionsBuilder = new StringBuilder();
            var rowWriter = new RowWriter(sectionsBuilder);
            var sectionWriter = new SectionWriter(sectionsBuilder, rowWriter);
            foreach (var section in rebFile.CalculationSections)
            {
                sectionWriter.WriteSection(section);
            }

            // REB data is encoded in IBM850
            Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
            // The whole file is built in memory first and then returned as a new stream positioned
            // at zero. Characters that do not exist in code page 850 are replaced by the encoder.
            return new MemoryStream(Encoding.GetEncoding(850).GetBytes(sectionsBuilder.ToString()));
        }
    }
}
