using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013;
using System;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_2013.ServiceSpecification.Elements
{
    internal class GetNoteText
    {
        private readonly tgRemark _gaebXmlNoteText;
        private NoteText _returnNoteText;
        internal GetNoteText(tgRemark givenGaebXmlNoteText)
        {
            _gaebXmlNoteText = givenGaebXmlNoteText ?? throw new ArgumentNullException();
        }

        internal NoteText Get(IConverterPlugin importPlugin)
        {
            _returnNoteText = new NoteText();

            // The start hook sees the empty note before any field from the file is copied into it.
            importPlugin?.HandleNoteTextStart(_returnNoteText, _gaebXmlNoteText);

            if (_gaebXmlNoteText.ShouldSerializeID() && !string.IsNullOrWhiteSpace(_gaebXmlNoteText.ID))
            {
                _returnNoteText.GaebXmlId = _gaebXmlNoteText.ID;
            }
            if (_gaebXmlNoteText.ShouldSerializeGUID() && Guid.TryParse(_gaebXmlNoteText.GUID, out Guid conGuid))
            {
                _returnNoteText.Id = conGuid;
            }
            // The description is parsed unconditionally, so a remark is assumed to always carry a
            // Description element.
            var readDescription = GAEBHtmlReader.DeserializeDescription(_gaebXmlNoteText.Description.Serialize());
            _returnNoteText.HtmlLongText = readDescription.HtmlLongText;
            _returnNoteText.ShortText = readDescription.ShortText;
            _returnNoteText.AdditionType = readDescription.AdditionType;

            // The description ID and standards references are read only when the description is
            // marked for serialization.
            if (_gaebXmlNoteText.ShouldSerializeDescription())
            {
                if (!string.IsNullOrWhiteSpace(_gaebXmlNoteText.Description.ID))
                {
                    _returnNoteText.DescriptionId = _gaebXmlNoteText.Description.ID;
                }
                StandardsReferenceReader.ReadStandardReferences(_returnNoteText, _gaebXmlNoteText.Description);
            }

            if (!string.IsNullOrWhiteSpace(_gaebXmlNoteText.CONo))
            {
                _returnNoteText.AddendumNumber = _gaebXmlNoteText.CONo;
            }

            // Unlike execution descriptions, a note is returned even when all its texts are empty.
            importPlugin?.HandleNoteTextEnd(_returnNoteText, _gaebXmlNoteText);

            return _returnNoteText;
        }
    }
}
