/*
 * Loads quantity takeoffs from an XML file. Each QuantityTakeoff element at any depth becomes one
 * record built from its PosItemNumber, Description, Formula and Quantity child elements. If the
 * file does not exist, the result is an empty list.
 */
using Calvario.GAEB.DataClasses;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace Calvario.GAEB.Utils
{
    internal class QuantityTakeoffProvider : IQuantityTakeoffProvider
    {
        private readonly string _xmlFilePath;
        public QuantityTakeoffProvider(string xmlFilePath)
        {
            _xmlFilePath = xmlFilePath;
        }

        public IEnumerable<QuantityTakeoff> GetQuantityTakeoffs()
        {
            // The file is read again on every call, and ToList reads it completely before the
            // method returns. A missing child element throws NullReferenceException on .Value.
            // XmlConvert reads Quantity in XML number format, so "12.5" parses and "12,5" throws.
            return File.Exists(_xmlFilePath) ? XDocument.Load(_xmlFilePath).Descendants("QuantityTakeoff").Select(x => new QuantityTakeoff()
            {
                PosItemNumber = x.Element("PosItemNumber").Value,
                Description = x.Element("Description").Value,
                Formula = x.Element("Formula").Value,
                Quantity = XmlConvert.ToDecimal(x.Element("Quantity").Value)
            }).ToList() : new List<QuantityTakeoff>();
        }
    }
}
