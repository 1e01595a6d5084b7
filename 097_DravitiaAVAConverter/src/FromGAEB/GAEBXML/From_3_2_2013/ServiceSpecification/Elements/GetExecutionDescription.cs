using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013;
using System;
using System.Linq;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_2013.ServiceSpecification.Elements
{
    /// <summary>
    /// Captures the given <see cref="tgPerfDescr"/> and reads it for all
    /// fixed properties, returning the specialized process level version including
    /// the description text block.
    /// </summary>
    internal class GetExecutionDescription
    {
        private readonly tgPerfDescr _gaebXmlExecDescr;
        internal GetExecutionDescription(tgPerfDescr givenGaebXmlExecDescr)
        {
            // Supplying a null description is rejected when the reader is constructed, so Get
            // never needs to check for it.
            _gaebXmlExecDescr = givenGaebXmlExecDescr ?? throw new ArgumentNullException();
        }

        /// <summary>
        /// Executes the conversion from <see cref="tgPerfDescr"/> to <see cref="ExecutionDescription"/>
        /// </summary>
        /// <returns></returns>
        internal ExecutionDescription Get(IConverterPlugin importPlugin)
        {
            ExecutionDescription returnExecutionDescription = new ExecutionDescription();

            // The start hook receives the empty model before any field is read, so values it sets
            // can be overwritten by the file's data.
            importPlugin?.HandleExecutionDescriptionStart(returnExecutionDescription, _gaebXmlExecDescr);

            if (_gaebXmlExecDescr.ShouldSerializeID() && !string.IsNullOrWhiteSpace(_gaebXmlExecDescr.ID))
            {
                returnExecutionDescription.GaebXmlId = _gaebXmlExecDescr.ID;
            }
            // A GUID that is missing or cannot be parsed leaves the default model ID unchanged.
            if (_gaebXmlExecDescr.ShouldSerializeGUID() && Guid.TryParse(_gaebXmlExecDescr.GUID, out Guid conGuid))
            {
                returnExecutionDescription.Id = conGuid;
            }
            returnExecutionDescription.Label = _gaebXmlExecDescr.PerfLbl;
            returnExecutionDescription.Identifier = _gaebXmlExecDescr.PerfNo;

            if (
                _gaebXmlExecDescr.Description != null
                && _gaebXmlExecDescr.Description.Count > 0)
            {
                for (int i = 0; i < _gaebXmlExecDescr.Description.Count; i++)
                {
                    // Blocks that turn out empty are skipped, so the block count can be lower than
                    // the number of descriptions in the file.
                    var block = GetBlock(i);
                    if (block != null)
                    {
                        returnExecutionDescription.Blocks.Add(block);
                    }
                }
            }

            if (!string.IsNullOrWhiteSpace(_gaebXmlExecDescr.CONo))
            {
                returnExecutionDescription.AddendumNumber = _gaebXmlExecDescr.CONo;
            }

            // The end hook runs before the emptiness check, so a plugin can fill in a label,
            // identifier or block to keep the description, or clear them to drop it.
            importPlugin?.HandleExecutionDescriptionEnd(returnExecutionDescription, _gaebXmlExecDescr);

            // Do not serialize a description without any text content,
            // a label or identifier
            if (string.IsNullOrWhiteSpace(returnExecutionDescription.Label)
                && string.IsNullOrWhiteSpace(returnExecutionDescription.Identifier)
                && !returnExecutionDescription.Blocks.Any())
            {
                return null;
            }

            return returnExecutionDescription;
        }

        private NoteText GetBlock(int index)
        {
            NoteText returnDescriptionBlock = new NoteText();
            // Each description element is serialized and then parsed again as HTML to obtain its
            // long text, short text and addition type.
            var readDescription = GAEBHtmlReader.DeserializeDescription(_gaebXmlExecDescr.Description[index].Serialize());
            returnDescriptionBlock.HtmlLongText = readDescription.HtmlLongText;
            returnDescriptionBlock.ShortText = readDescription.ShortText;
            returnDescriptionBlock.AdditionType = readDescription.AdditionType;
            // A block counts as empty only when both texts are blank and no addition type is
            // given.
            if (string.IsNullOrWhiteSpace(returnDescriptionBlock.LongText)
                && string.IsNullOrWhiteSpace(returnDescriptionBlock.ShortText)
                && returnDescriptionBlock.AdditionType == AdditionType.Unspecified)
            {
                return null;
            }

            return returnDescriptionBlock;
        }
    }
}
