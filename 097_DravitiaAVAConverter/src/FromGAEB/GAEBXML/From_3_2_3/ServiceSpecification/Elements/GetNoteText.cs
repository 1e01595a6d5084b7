/*
 * Maps a GAEB remark to a NoteText, filling its id, its text parsed from the serialized
 * description, the description id, the standard references and the addendum number. Hook calls run
 * before and after the mapping. Unlike the execution-description reader, it always returns an
 * object, even when that object is empty.
 */
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2_3;
using System;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_3.ServiceSpecification.Elements
{
    class GetNoteText
    {
        private readonly tgRemark _gaebXmlNoteText;
        /// <summary>
        /// Holds the result of the latest Get call, and each call replaces it with a new object.
        /// </summary>
        private NoteText _returnNoteText;

        internal GetNoteText(tgRemark givenGaebXmlNoteText)
        {
            _gaebXmlNoteText = givenGaebXmlNoteText ?? throw new ArgumentNullException();
        }

        internal NoteText Get(IConverterPlugin importPlugin)
        {
            _returnNoteText = new NoteText();

            importPlugin?.HandleNoteTextStart(_returnNoteText, _gaebXmlNoteText);

            if (_gaebXmlNoteText.ShouldSerializeID()
                && !string.IsNullOrWhiteSpace(_gaebXmlNoteText.ID))
            {
                _returnNoteText.GaebXmlId = _gaebXmlNoteText.ID;
            }

            // The text fields are read from Description before the ShouldSerializeDescription
            // check below.
            var deserializedDescription = GAEBHtmlReader.DeserializeDescription(_gaebXmlNoteText.Description.Serialize());
            _returnNoteText.HtmlLongText = deserializedDescription.HtmlLongText;
            _returnNoteText.ShortText = deserializedDescription.ShortText;
            _returnNoteText.AdditionType = deserializedDescription.AdditionType;

            // The description id and the standard references are copied only when the description
            // is marked for serialization.
            if (_gaebXmlNoteText.ShouldSerializeDescription())
            {
                if (!string.IsNullOrWhiteSpace(_gaebXmlNoteText.Description.ID))
                {
                    _returnNoteText.DescriptionId = _gaebXmlNoteText.Description.ID;
                }

                StandardsReferenceReader.ReadStandardReferences(_returnNoteText, _gaebXmlNoteText.Description);
            }

            // Add-Nr.
            if (!string.IsNullOrWhiteSpace(_gaebXmlNoteText.CONo))
            {
                _returnNoteText.AddendumNumber = _gaebXmlNoteText.CONo;
            }

            // The end hook runs last, so it can overwrite any value copied above.
            importPlugin?.HandleNoteTextEnd(_returnNoteText, _gaebXmlNoteText);

            return _returnNoteText;
        }
    }
}
