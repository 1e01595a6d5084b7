using System;
using System.Collections.Generic;
using Syncfusion.Licensing;
using Syncfusion.Pdf;
using Syncfusion.Pdf.Graphics;
using Syncfusion.Pdf.Parsing;
using Syncfusion.Pdf.Interactive;
using System.Drawing;


namespace CodexSignatureAPI
{
    /// <summary>
    /// Holds helpers that load a PDF, add form fields and save it; all working members are static.
    /// </summary>
    public class CodexSignatureAPI
    {
        private static void RegisterSyncfusion()
        {
            SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY");
        }

        private string DocumentLocation { get; set; }
        private string ExportLocation { get; set; }

        private static void ArbeitsauftragConvert()
        {
            PdfLoadedDocument loadedDocument = new PdfLoadedDocument(@"C:\Users\user\source\nonrepos\SignatureSample\Data\Arbeitsauftrag.pdf");

            // Fields cannot be read or added without a form object.
            if (loadedDocument.Form == null)
                loadedDocument.CreateForm();

            PdfLoadedPage page = loadedDocument.Pages[0] as PdfLoadedPage;

            PdfLoadedTextBoxField textbox = null;
            PdfSignatureField signatureField = null ;


            foreach (PdfField field in loadedDocument.Form.Fields)
            {
                if (field.Name.Equals("Bemerkung"))
                {
                    textbox = (PdfLoadedTextBoxField)field;

                    PointF location = textbox.Location;
                    RectangleF bounds = textbox.Bounds;

                    signatureField = new PdfSignatureField(page, "BemerkungSignature");

                    signatureField.Location = location;
                    signatureField.Bounds = bounds;
                }

            }
            

            // The text box is removed only when a replacement signature field was built; if
            // several fields are named "Bemerkung" only the last one is replaced.
            if (signatureField != null)
            {
                loadedDocument.Form.Fields.Add(signatureField);
                // Removal happens after the loop has finished, because changing Fields while
                // enumerating it would break the foreach.
                loadedDocument.Form.Fields.Remove(textbox);
            }
                
                

            loadedDocument.Save(@"C:\Users\user\source\nonrepos\SignatureSample\Form.pdf");
            loadedDocument.Close(true);
        }

        /// <summary>
        /// Searches every page for plstSuchtext and adds a signature field above each match.
        /// fieldPosition must be "center", "left" or "right"; any other value leaves the field at
        /// its default bounds.
        /// </summary>
        public static void SignaturfeldAnTextstelleErsetzen(string plstSuchtext, string fieldPosition, string pstrDateipfad)
        {

            List<string> textsList = new List<string>();
            textsList.Add(plstSuchtext);

            // Syncfusion Lizenz
            RegisterSyncfusion();

            //Document loaded
            PdfLoadedDocument loadedDocument = new PdfLoadedDocument(pstrDateipfad);

            // FindText and adding fields both need a form; a document without one gets an empty
            // form here.
            if (loadedDocument.Form == null)
            {
                loadedDocument.CreateForm();
            }


            List<MatchedItem> elements = new List<MatchedItem>();
            PdfLoadedPageCollection pages = loadedDocument.Pages;

            int i = 0;

            foreach (PdfLoadedPage loadedPage in pages)
            {
                
                // FindText is called once per page with the page index i, so the search is scoped
                // to that page; i must advance in step with the foreach over pages, which is why
                // it is incremented at the end of every iteration, match or not.
                if (loadedDocument.FindText(textsList, i, out elements))
                {

                    foreach (MatchedItem element in elements)
                    {

                        
                        
                        // The name encodes page index and match index, e.g. the third match on
                        // page 1 gives "SignaturePage1Element2". Running the method again on the
                        // same file yields the same names, which is what lets the check below skip
                        // fields already added.
                        string newFieldName = "SignaturePage" + i.ToString() + "Element" + elements.IndexOf(element).ToString();
                        bool checkedName = false;
                        //Field an position hinzufügen

                        //Hast Du das Feld schon einmal in dieser Position erzeugt?
                        foreach (Object field in loadedDocument.Form.Fields)
                        {
                            // Every entry in Form.Fields is cast to PdfField and its Name compared
                            // by exact, case-sensitive equality; a field with the same name from
                            // any other source also suppresses the new one.
                            if (((PdfField)field).Name.Equals(newFieldName))
                            {
                                checkedName = true;
                                break;
                            }
                        }

                        // NUR wenn das Feld noch nicht in dieser Position vorhanden ist 
                        if (!checkedName)
                        {
                            // The field is created on loadedPage, the same page the match was
                            // found on, so its coordinates refer to that page.
                            PdfSignatureField pdfSignatureField = BuildFieldAtPosition(fieldPosition, element, new PdfSignatureField(loadedPage, newFieldName));

                            //Signature field zu page hinzufügen 
                            loadedDocument.Form.Fields.Add(pdfSignatureField);
                        }
                    }

                }

                i++;
            }

            // The document is saved over the file it was loaded from.
            loadedDocument.Save(pstrDateipfad);
            loadedDocument.Close(true);
        }


       

    /// <summary>
    /// The field is four times the text width and five times its height, placed so its lower edge
    /// lines up with the bottom of the text. For a match at (100, 200) sized 50 x 10 the field is
    /// 200 x 50 at y = 200 - 40 = 160.
    /// </summary>
    private static PdfSignatureField BuildFieldAtPosition(string position, MatchedItem element, PdfSignatureField pdfSignatureField)
    {
            RectangleF sameBounds = element.Bounds;
            PointF tempLocation = element.Bounds.Location;

            switch (position)
            {
                case "center":
                    sameBounds = element.Bounds;
                    // Bounds is set before Location because setting Bounds also sets the position;
                    // the Location written afterwards is the one that counts.
                    sameBounds.Height = element.Bounds.Height * 5;
                    sameBounds.Width = element.Bounds.Width * 4;
                    pdfSignatureField.Bounds = sameBounds;
                    pdfSignatureField.Location = element.Bounds.Location;

                    tempLocation = element.Bounds.Location;
                    // Centres the field over the text: X - 2w + w/2 puts the field's middle at the
                    // match's middle only for the default case where the field is 4w wide. With
                    // the numbers above X = 100 - 100 + 25 = 25.
                    tempLocation.X = element.Bounds.Location.X - element.Bounds.Width * 2 + element.Bounds.Width/2;
                    tempLocation.Y = element.Bounds.Location.Y - element.Bounds.Height * 4;
                    pdfSignatureField.Location = tempLocation;
                    break;
                case "left":
                    sameBounds = element.Bounds;
                    sameBounds.Height = element.Bounds.Height * 5;
                    sameBounds.Width = element.Bounds.Width * 4;
                    pdfSignatureField.Bounds = sameBounds;
                    pdfSignatureField.Location = element.Bounds.Location;

                    tempLocation = element.Bounds.Location;
                    // Left-aligned: the field starts at the text's left edge and extends 3w past
                    // its right edge.
                    tempLocation.X = element.Bounds.Location.X;
                    tempLocation.Y = element.Bounds.Location.Y - element.Bounds.Height * 4;
                    pdfSignatureField.Location = tempLocation;
                    break;
                case "right":
                    sameBounds = element.Bounds;
                    sameBounds.Height = element.Bounds.Height * 5;
                    sameBounds.Width = element.Bounds.Width * 4;
                    pdfSignatureField.Bounds = sameBounds;
                    pdfSignatureField.Location = element.Bounds.Location;

                    tempLocation = element.Bounds.Location;
                    // Right-aligned: X - 3w makes the field's right edge match the text's right
                    // edge, since the field spans 4w. With the numbers above X = 100 - 150 = -50,
                    // so a short match near the left margin puts part of the field off the page.
                    tempLocation.X = element.Bounds.Location.X - element.Bounds.Width * 3;
                    tempLocation.Y = element.Bounds.Location.Y - element.Bounds.Height * 4;
                    pdfSignatureField.Location = tempLocation;
                    break;
            }
        return pdfSignatureField;

    }

    private static void ExampleSyncfusion()
        {
            //Loads an existing PDF document.
            PdfLoadedDocument loadedDocument = new PdfLoadedDocument(@"C:\Users\user\source\nonrepos\SignatureSample\Data\Input.pdf");

            //Check if the form exists. If not, create form.
            if (loadedDocument.Form == null)
                loadedDocument.CreateForm();

            //Gets the reference of the first page.
            PdfLoadedPage page = loadedDocument.Pages[0] as PdfLoadedPage;

            PdfFont font = new PdfStandardFont(PdfFontFamily.Helvetica, 16);
            //Draws a string at the specified location.
            page.Graphics.DrawString("Job Application", font, PdfBrushes.Black, new PointF(250, 30));

            font = new PdfStandardFont(PdfFontFamily.Helvetica, 12);
            //Maps input controls with the values
            page.Graphics.DrawString("Name", font, PdfBrushes.Black, new PointF(30, 50));
            //Creates a new text box field element to the form instance
            PdfTextBoxField nameTextBox = new PdfTextBoxField(page, "Name");
            //Sets the bounds of the text box field
            nameTextBox.Bounds = new RectangleF(30, 70, 200, 20);
            nameTextBox.ToolTip = "Name";
            //Creates a new text box field element to the form instance
            loadedDocument.Form.Fields.Add(nameTextBox);

            page.Graphics.DrawString("Email address", font, PdfBrushes.Black, new PointF(30, 110));
            //Creates a new text box field element to the form instance
            PdfTextBoxField emailTextBox = new PdfTextBoxField(page, "Email address");
            //Sets the bounds of the text box field
            emailTextBox.Bounds = new RectangleF(30, 130, 200, 20);
            emailTextBox.ToolTip = "Email address";
            //Creates a new text box field element to the form instance
            loadedDocument.Form.Fields.Add(emailTextBox);

            page.Graphics.DrawString("Gender", font, PdfBrushes.Black, new PointF(30, 180));
            //Creates a new radio button list field element to the form instance 
            PdfRadioButtonListField radioGroup = new PdfRadioButtonListField(page, "Gender");
            loadedDocument.Form.Fields.Add(radioGroup);

            page.Graphics.DrawString("Male", font, PdfBrushes.Black, new PointF(60, 200));
            //Creates a new radio Button list item 
            PdfRadioButtonListItem radioButton1 = new PdfRadioButtonListItem("Male");
            radioButton1.Bounds = new RectangleF(30, 200, 20, 20);

            page.Graphics.DrawString("Female", font, PdfBrushes.Black, new PointF(160, 200));
            //Creates a new radio button list item
            PdfRadioButtonListItem radioButton2 = new PdfRadioButtonListItem("Female");
            radioButton2.Bounds = new RectangleF(130, 200, 20, 20);

            //Adds the values to a radio button field.
            radioGroup.Items.Add(radioButton1);
            // The radio group was already added to the form before its items; items added now
            // still end up in the saved group.
            radioGroup.Items.Add(radioButton2);

            page.Graphics.DrawString("Which position you are applying for?", font, PdfBrushes.Black, new PointF(30, 240));
            //Creates a new combo box field
            PdfComboBoxField comboBoxField = new PdfComboBoxField(page, "JobTitle");
            //Sets the bounds of the combobox field.
            comboBoxField.Bounds = new RectangleF(30, 260, 100, 20);
            //Set the border color of the combo box
            comboBoxField.BorderColor = new PdfColor(Color.Gray);
            //Sets the tool tip text for the combo box
            comboBoxField.ToolTip = "Job Title";

            //Adds the items to the combo box.
            comboBoxField.Items.Add(new PdfListFieldItem("Development", "Development"));
            comboBoxField.Items.Add(new PdfListFieldItem("Support", "Support"));
            comboBoxField.Items.Add(new PdfListFieldItem("Documentation", "Documentation"));
            //Creates a new combo box field element to the form instance
            loadedDocument.Form.Fields.Add(comboBoxField);

            //Save and close the document
            loadedDocument.Save(@"C:\Users\user\source\nonrepos\SignatureSample\Data\Form.pdf");
            loadedDocument.Close(true);
        }
}


}
