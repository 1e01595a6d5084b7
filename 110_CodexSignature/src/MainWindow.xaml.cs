/*
 * A WPF window binds to itself and fills in a search text, a field position and a file name, then
 * passes them to CodexSignatureAPI.SignaturfeldAnTextstelleErsetzen. With command-line arguments,
 * it hides itself, parses name=value pairs, makes the call at once and closes when loaded.
 * Otherwise a button makes the call after mapping the selected position index to a word.
 */
using CodexSignatureAPI;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;

namespace CodexSignature
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window, INotifyPropertyChanged
    {
        /// <summary>
        /// Shown until the file dialog picks a file.
        /// </summary>
        private string _filename = "No file selected";
        public string Filename
        {
            get { return _filename; }
            set
            {
                _filename = value;
                NotifyPropertyChanged();
            }
        }

        private string _findTextString = "";
        public string FindTextString
        {
            get { return _findTextString; }
            set
            {
                _findTextString = value;
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Kept as a string and set to "False" in command-line mode.
        /// </summary>
        private string _windowShowInTaskbar = "True";
        public string WindowShowInTaskbar
        {
            get { return _windowShowInTaskbar; }
            set
            {
                _windowShowInTaskbar = value;
                NotifyPropertyChanged();
            }
        }


        /// <summary>
        /// Holds an index "0" to "2" in interactive mode but a position word in command-line mode.
        /// </summary>
        private string _fieldPosition = "0";
        public string FieldPosition
        {
            get { return _fieldPosition; }
            set
            {
                _fieldPosition = value;
                NotifyPropertyChanged();
            }
        }

        public MainWindow()
        {
            InitializeComponent();

            // Bind the window
            this.DataContext = this;

            string[] commandLineArgs = Environment.GetCommandLineArgs();
            // Entry 0 is the executable path, so more than one entry means arguments were given;
            // the loop still parses entry 0, under its whole path as name with an empty value.
            if (Environment.GetCommandLineArgs().Length > 1)
            {
                Application.Current.MainWindow.Hide();
                this.WindowShowInTaskbar = "False";

                // Keys ignore case, so "filename=x" matches. A repeated name makes Add throw, and
                // a missing FindTextString or Filename throws on lookup. Only the first '='
                // splits: "Filename=a=b.pdf" gives value "a=b.pdf".
                Dictionary<string, string> appArgs = new Dictionary<string, string>(StringComparer.InvariantCultureIgnoreCase);
                for (int i = 0; i <= commandLineArgs.Length - 1; i++)
                {
                    string item = commandLineArgs[i];
                    int indexOfEqualChar = item.IndexOf("=");

                    string aName = indexOfEqualChar < 0 ? item : item.Substring(0, indexOfEqualChar);
                    string aValue = indexOfEqualChar < 0 ? "" : item.Substring(indexOfEqualChar + 1);
                    appArgs.Add(aName, aValue);
                }

                FindTextString = appArgs["FindTextString"];
                Filename = appArgs["Filename"];

                if (!appArgs.ContainsKey("FieldPosition"))
                {
                    FieldPosition = "left";
                }
                else
                {
                    FieldPosition = appArgs["FieldPosition"];
                }

                CodexSignatureAPI.CodexSignatureAPI.SignaturfeldAnTextstelleErsetzen(FindTextString, FieldPosition, Filename);
                // Closing waits until the window has loaded, after the API call has already run.
                this.Loaded += (sender, e) => this.Close();
            }
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            string index = "";
            // Any value outside "0" to "2" leaves index empty, and "" is passed on.
            switch (FieldPosition)
            {
                case "0":
                    index = "left";
                    break;
                case "1":
                    index = "right";
                    break;
                case "2":
                    index = "center";
                    break;
            }
            CodexSignatureAPI.CodexSignatureAPI.SignaturfeldAnTextstelleErsetzen(FindTextString, index, Filename);
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName supplies the calling property's name, so setters pass nothing.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] String propertyName = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        private void Button_Click_1(object sender, RoutedEventArgs e)
        {
            Microsoft.Win32.OpenFileDialog openFileDialog = new Microsoft.Win32.OpenFileDialog();
            // ShowDialog returns a nullable bool, and a cancel leaves Filename unchanged.
            if (openFileDialog.ShowDialog() == true)
            {
                Filename = openFileDialog.FileName;
            }

        }
    }
}
