namespace Calvobex.GoogleMap.Directions.Results
{
    /// <summary> Distance </summary>
    public class Distance
    {
        #region . Text .
        /// <summary> Text </summary>
        public string Text { get; set; }
        #endregion

        #region . Value .
        /// <summary> Value, in metres </summary>
        public double? Value { get; set; }
        #endregion
    }
}
