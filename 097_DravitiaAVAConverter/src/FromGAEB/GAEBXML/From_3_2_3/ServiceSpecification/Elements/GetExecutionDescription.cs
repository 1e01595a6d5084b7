/*
 * Builds an ExecutionDescription from a GAEB performance description by copying its id, label,
 * number and addendum number and by turning each description entry into a NoteText block. Plugin
 * hooks bracket the mapping: the start hook gets the still empty object, and the end hook gets the
 * filled object before the emptiness check. Changes the end hook makes therefore decide whether
 * the result is kept or null is returned.
 */
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using Dravitia.GAEB.Extensions;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2_3;
using System;
using System.Linq;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_3.ServiceSpecification.Elements
{
    class GetExecutionDescription
    {
        private readonly tgPerfDescr _gaebXmlExecDescr;

        internal GetExecutionDescription(tgPerfDescr givenGaebXmlExecDescr)
        {
            // A null source is rejected here, so Get and GetBlock can use the field without
            // checking it.
            _gaebXmlExecDescr = givenGaebXmlExecDescr ?? throw new ArgumentNullException();
        }

        internal ExecutionDescription Get(IConverterPlugin importPlugin)
        {
            var returnExecutionDescription = new ExecutionDescription();
            importPlugin?.HandleExecutionDescriptionStart(returnExecutionDescription, _gaebXmlExecDescr);

            // The id is copied only when the schema object reports it as serializable and it is
            // not blank.
            if (_gaebXmlExecDescr.ShouldSerializeID()
                && !string.IsNullOrWhiteSpace(_gaebXmlExecDescr.ID))
            {
                returnExecutionDescription.GaebXmlId = _gaebXmlExecDescr.ID;
            }

            returnExecutionDescription.Label = _gaebXmlExecDescr.PerfLbl;
            returnExecutionDescription.Identifier = _gaebXmlExecDescr.PerfNo;

            if (_gaebXmlExecDescr.Description != null
                && _gaebXmlExecDescr.Description.Count > 0)
            {
                // Blocks keep source order, and empty entries are skipped, so with three entries
                // where the middle one is empty, Blocks ends up with two items.
                for (int i = 0; i < _gaebXmlExecDescr.Description.Count; i++)
                {
                    var currentBlock = GetBlock(i);
                    if (currentBlock != null)
                    {
                        returnExecutionDescription.Blocks.Add(currentBlock);
                    }
                }
            }

            // Add-Nr.
            if (!string.IsNullOrWhiteSpace(_gaebXmlExecDescr.CONo))
            {
                returnExecutionDescription.AddendumNumber = _gaebXmlExecDescr.CONo;
            }

            importPlugin?.HandleExecutionDescriptionEnd(returnExecutionDescription, _gaebXmlExecDescr);

            // An execution description is not imported without a label, an identifier or any blocks
            if (!string.IsNullOrWhiteSpace(returnExecutionDescription.Label)
                || !string.IsNullOrWhiteSpace(returnExecutionDescription.Identifier)
                || returnExecutionDescription.Blocks.Any())
            {
                return returnExecutionDescription;
            }

            // Null tells GetElement to add nothing for this description.
            return null;
        }

        private NoteText GetBlock(int index)
        {
            var returnBlock = new NoteText();

            // Each entry is serialized back to XML text and parsed by GAEBHtmlReader, which
            // supplies the HTML long text, the short text and the addition type.
            var deserializedDescription = GAEBHtmlReader.DeserializeDescription(_gaebXmlExecDescr.Description[index].Serialize());
            returnBlock.HtmlLongText = deserializedDescription.HtmlLongText;
            returnBlock.ShortText = deserializedDescription.ShortText;
            returnBlock.AdditionType = deserializedDescription.AdditionType;

            // A block is dropped only when long text and short text are both blank and the
            // addition type is None.
            if (string.IsNullOrWhiteSpace(returnBlock.LongText)
                && string.IsNullOrWhiteSpace(returnBlock.ShortText)
                && returnBlock.AdditionType == AdditionType.None)
            {
                return null;
            }

            return returnBlock;
        }
    }
}
