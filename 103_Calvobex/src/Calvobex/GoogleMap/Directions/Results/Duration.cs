namespace Calvobex.GoogleMap.Directions.Results
{
    /// <summary> Duration </summary>
    public class Duration
    {
        #region . Text .
        /// <summary> Text </summary>
        public string Text { get; set; }
        #endregion

        #region . Value .
        /// <summary> Value, in seconds </summary>
        public double? Value { get; set; }
        #endregion
    }
}
