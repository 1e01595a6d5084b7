using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Schema;
using Dravitia.GAEB.GAEBXML.Reader;
using Dravitia.GAEB.Validation.GAEBXML;
using Xunit;

namespace CS.Tests.DravitiaGAEBValidation
{
    /// <summary>
    /// 035's validating reader settings. The GAEB schema files are not in the repository: the settings carry no schema,
    /// and reading a file reports each element as not validated (a warning) instead of failing.
    /// </summary>
    public class XmlReaderSettingsResolverTests
    {
        private const string Da81 = "http://www.gaeb.de/GAEB_DA_XML/DA81/3.2";

        [Fact]
        public void GaebFileIsReadWithTheSettingsOfItsVersionAndPhase()
        {
            var settings = XmlReaderSettingsResolver.GetXmlReaderSettings(Da81, new FileInformations
            {
                VersionOfFile = GAEB_XML_Version.V3_2, VersionDateOfFile = GAEB_XML_VersionDate.Y2013_10, DataExchangePhaseOfFile = GAEB_XML_DataExchangePhase.DP81,
            });
            var messages = new List<XmlSeverityType>();
            settings.ValidationEventHandler += (s, e) => messages.Add(e.Severity);
            var elements = 0;
            using (var reader = XmlReader.Create(new StringReader($"<GAEB xmlns=\"{Da81}\"><Award><DP>81</DP></Award></GAEB>"), settings))
                while (reader.Read()) if (reader.NodeType == XmlNodeType.Element) elements++;

            Assert.Equal(ValidationType.Schema, settings.ValidationType);
            Assert.Equal(0, settings.Schemas.Count);
            Assert.Equal(3, elements);
            Assert.Contains(XmlSeverityType.Warning, messages);
            Assert.DoesNotContain(XmlSeverityType.Error, messages);
        }

        [Fact]
        public void VersionsThatCannotPickASchemaAreRefused()
        {
            // 3.2 (2013-10) picks its schema by namespace; an unknown version has no schema set
            Assert.Equal("Cannot filter file versions, because namespace name parameter is missing.",
                Assert.Throws<Exception>(() => XmlReaderSettingsResolver.GetXmlReaderSettings("", new FileInformations { VersionOfFile = GAEB_XML_Version.V3_2 })).Message);
            Assert.Throws<NotImplementedException>(() => XmlReaderSettingsResolver.GetXmlReaderSettings(Da81, new FileInformations()));
        }
    }
}
