/*
 * Describes one invoice file for display in data-bound WPF lists: its file name, status, clerk,
 * user ID, info-file flag, icons and a flag marking that the PDF must be reloaded. Every setter
 * stores its value and raises PropertyChanged. Because Description is computed from FileName and
 * Status, the setters of both also raise Description, and the Status setter also raises
 * IconSource.
 */
using System;

namespace ProfiBuchen
{
    using System.ComponentModel;
    using System.Drawing;
    using System.IO;
    using System.Windows;

    internal class InvoicePDFFile : INotifyPropertyChanged
    {
        private bool _hasInfoFile;
        private int? _userID;

        public string FileName
        {
            get
            {
                return this._fileName;
            }

            set
            {
                this._fileName = value;
                // Description is built from FileName, so its change is raised here as well.
                this.OnPropertyChanged("FileName");
                this.OnPropertyChanged("Description");
            }
        }

        public bool HasInfoFile
        {
            get
            {
                return this._hasInfoFile;
            }

            set
            {
                this._hasInfoFile = value;
                this.OnPropertyChanged("HasInfoFile");
            }
        }

        public int? UserID
        {
            get
            {
                return this._userID;
            }
            set
            {
                this._userID = value;
                this.OnPropertyChanged("UserID");
            }
        }
        /// <summary>
        /// The text fields start empty rather than null: with FileName "a.pdf" and Status never
        /// set, Description is "a.pdf - ".
        /// </summary>
        private string _fileName = "";
        private string _status = "";
        private string _sachbearb = "";

        public string Status
        {
            get
            {
                return this._status;
            }

            set
            {
                this._status = value;
                this.OnPropertyChanged("Status");
                // Description and IconSource are computed in their getters, so they are raised
                // here so that bindings read them again.
                this.OnPropertyChanged("Description");
                this.OnPropertyChanged("IconSource");
            }
        }

        public string Description
        {
            get
            {
                // Only a null Status gives the bare file name. An empty Status still produces
                // "name - ".
                if (Status == null)
                {
                    return FileName;
                }
                else
                {
                    return string.Format("{0} - {1}", this.FileName, this.Status);
                }
            }
        }
        public string Sachbearbeiter
        {
            get
            {
                return this._sachbearb;
            }

            set
            {
                this._sachbearb = value;
                this.OnPropertyChanged("Sachbearbeiter");
            }
        }

        public System.Windows.Media.ImageSource IconSource
        {
            get
            {
                // The extension is compared in lower case, so "R1.PDF" shows the PDF icon, while
                // any other extension, or none, shows the XML icon. Each read creates a new
                // BitmapImage.
                if (Path.GetExtension(this.FileName).ToLower() == ".pdf")
                {
                    return new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/ProfiBuchen;component/Resources/PDF_32.png"));
                }
                else
                {
                    return new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/ProfiBuchen;component/Resources/xml.png"));
                }
            }
        }

        /// <summary>
        /// This is a System.Drawing image, stored separately from the WPF IconSource.
        /// </summary>
        private Image _pdfIcon;
        public Image PDFIcon
        {
            get
            {
                return this._pdfIcon;
            }
            set
            {
                this._pdfIcon = value;
                this.OnPropertyChanged("PDFIcon");
            }
        }

        private bool _pfChanged;
        /// <summary>
        /// Wird auf true gesetzt, wenn durch eine Manipulation das PDF geändert wurde
        /// so dass es neu in den Viewer geladen werden muss.
        /// </summary>
        public bool PDFChanged
        {
           get
            {
                return this._pfChanged;
            }
            set
            {
                this._pfChanged = value;
                this.OnPropertyChanged("PDFChanged");
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Unlike the window's view model, this class reports a failure in a PropertyChanged
        /// subscriber with a message box rather than a log entry.
        /// </summary>
        protected void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string name = null)
        {
            try
            {
                if (this.PropertyChanged != null)
                {
                    this.PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(name));
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, "OnPropertyChanged", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
            }
        }
    }

}
