using Dravitia.AVA;
using Dravitia.GAEB.GAEBXML;
using System;

namespace Dravitia.REB.X31
{
    /// <summary>
    /// Provides static methods for serializing the service specifications encapsulated in an REB project to GAEB XML.
    /// </summary>
    public static class X31Writer
    {
        /// <summary>
        /// Converts the specified project to GAEB XML and returns an object
        /// that can then be serialized to XML and persisted as a text (".x31")
        /// file.
        /// </summary>
        public static GAEB_File_XML ConvertToX31(Project project, X31DestinationVersion destinationVersion = X31DestinationVersion.GaebXml_V3_2)
        {
            if (project == null)
            {
                throw new ArgumentNullException(nameof(project));
            }

            // Empty projects and projects with more than one service specification are both
            // rejected.
            if (project.ServiceSpecifications.Count != 1)
            {
                throw new ArgumentException("The project must have exactly one service specification", nameof(project));
            }

            Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013.tgGAEB gaebData;
            // Only the 3.2 target is supported. Any other value throws NotImplementedException.
            if (destinationVersion == X31DestinationVersion.GaebXml_V3_2)
            {
                var converter = new GaebXmlV32X31Converter(project);
                gaebData = converter.ConvertToX31();
            }
            else
            {
                throw new NotImplementedException();
            }

            return gaebData;
        }
    }
}
