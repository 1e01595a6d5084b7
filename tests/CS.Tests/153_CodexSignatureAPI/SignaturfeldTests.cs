// Job of 110/153: signature fields at each occurrence of a text, placed by CodexSignatureAPI.SignaturfeldAnTextstelleErsetzen
// as 110's window calls it (FindTextString, FieldPosition, Filename), on a PDF made here; read back with PdfPig.
using System;
using System.IO;
using System.Linq;
using UglyToad.PdfPig;
using UglyToad.PdfPig.AcroForms;
using UglyToad.PdfPig.AcroForms.Fields;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.Core;
using UglyToad.PdfPig.Fonts.Standard14Fonts;
using UglyToad.PdfPig.Writer;
using Xunit;

namespace CS.Tests.CodexSignature
{
    public class SignaturfeldTests
    {
        /// <summary>
        /// Page 1 carries "Unterschrift" twice at the same height. Page 2 carries it in lowercase
        /// inside "Datum, unterschrift", and the first test expects a field there too.
        /// </summary>
        static string NeuesPdf()
        {
            var builder = new PdfDocumentBuilder();
            var font = builder.AddStandard14Font(Standard14Font.Helvetica);
            var seite1 = builder.AddPage(PageSize.A4);
            seite1.AddText("Unterschrift Kunde", 12, new PdfPoint(100, 150), font);
            seite1.AddText("Unterschrift Monteur", 12, new PdfPoint(350, 150), font);
            builder.AddPage(PageSize.A4).AddText("Datum, unterschrift", 12, new PdfPoint(200, 100), font);
            string pfad = Path.Combine(Path.GetTempPath(), "signatur-" + Guid.NewGuid().ToString("N") + ".pdf");
            File.WriteAllBytes(pfad, builder.Build());
            return pfad;
        }

        /// <summary>
        /// Asserting TryGetForm checks that the call left an AcroForm in the file. Only its
        /// signature fields are returned.
        /// </summary>
        static AcroSignatureField[] Signaturfelder(PdfDocument pdf)
        {
            Assert.True(pdf.TryGetForm(out AcroForm form));
            return form.Fields.OfType<AcroSignatureField>().ToArray();
        }

        [Fact]
        public void Signaturfelder_AnJederFundstelleJederSeite_WiederholterAufrufFuegtKeineHinzu()
        {
            string pfad = NeuesPdf();
            CodexSignatureAPI.CodexSignatureAPI.SignaturfeldAnTextstelleErsetzen("Unterschrift", "left", pfad);
            // The second call on the same file still leaves three fields. The names count pages
            // and matches from 0, while PageNumber counts pages from 1.
            CodexSignatureAPI.CodexSignatureAPI.SignaturfeldAnTextstelleErsetzen("Unterschrift", "left", pfad);

            using (var pdf = PdfDocument.Open(pfad))
            {
                var felder = Signaturfelder(pdf);
                Assert.Equal(new[] { "SignaturePage0Element0", "SignaturePage0Element1", "SignaturePage1Element0" }, felder.Select(f => f.Information.PartialName));
                Assert.Equal(new int?[] { 1, 1, 2 }, felder.Select(f => f.PageNumber));
            }
        }

        /// <summary>The field is 4 × 5 times the text and stands on its baseline: left aligned, centred or right aligned with it.</summary>
        [Theory]
        [InlineData("left", 0.0)]
        [InlineData("center", 0.5)]
        [InlineData("right", 1.0)]
        public void Signaturfeld_UeberDemTextAusgerichtet(string position, double anteil)
        {
            string pfad = NeuesPdf();
            CodexSignatureAPI.CodexSignatureAPI.SignaturfeldAnTextstelleErsetzen("Monteur", position, pfad);

            using (var pdf = PdfDocument.Open(pfad))
            {
                // "Monteur" occurs once, so exactly one field is expected.
                var feld = Signaturfelder(pdf).Single().Bounds.Value;
                var text = pdf.GetPage(1).GetWords().Single(w => w.Text == "Monteur").BoundingBox;
                Assert.Equal(text.Width * 4, feld.Width, 1.0);
                Assert.Equal(text.Height * 5, feld.Height, 1.0);
                Assert.Equal(text.Bottom, feld.Bottom, 1.0);
                // The share 0, 0.5 or 1 compares the left edges, centres or right edges. For a
                // word 50 wide at x=350 and a 200-wide field centred on it: 350+25 = Left+100, so
                // Left is 275. The tolerance is 1 point.
                Assert.Equal(text.Left + anteil * text.Width, feld.Left + anteil * feld.Width, 1.0);
            }
        }
    }
}
