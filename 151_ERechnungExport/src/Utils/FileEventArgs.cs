namespace ERechnungExport.Utils
{
    using System;

    /// <summary>
    /// File event arguments for LoadHTML.
    /// </summary>
    /// <seealso cref="System.EventArgs" />
    public class FileEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="FileEventArgs"/> class.
        /// </summary>
        /// <param name="filePath">The file path.</param>
        public FileEventArgs(string filePath)
        {
            // The path may be null or empty; LoadHTMLFile treats that as a request to clear the
            // preview.
            this.FilePath = filePath;
        }

        /// <summary>
        /// Gets or sets the file path.
        /// </summary>
        /// <value>
        /// The file path.
        /// </value>
        public string FilePath { get; set; }
    }
}
