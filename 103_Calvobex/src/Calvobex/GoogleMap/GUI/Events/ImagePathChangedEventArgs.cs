namespace Calvobex.GoogleMap.GUI.Events
{
    /// <summary>
    /// Custom EventArg used for notifications. Carries a string
    /// </summary>
    public class ImagePathChangedEventArgs
    {
        #region Internal Fields

        private string imagePath;

        #endregion Internal Fields

        #region Public Constructors

        public ImagePathChangedEventArgs(string imagePath)
        {
            ImagePath = imagePath;
        }
        #endregion Public Constructors

        #region Public Properties

        /// <summary>
        /// Gets the new image path
        /// </summary>
        public string ImagePath
        {
            get { return imagePath; }
            set { imagePath = !string.IsNullOrEmpty(value) ? value : "Unknown value"; }
        }

        #endregion Public Properties
    }
}
