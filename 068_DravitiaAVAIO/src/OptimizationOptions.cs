namespace Dravitia.AVA.IO
{
    /// <summary>
    /// Defines properties used for DTO size reduction. Properties are
    /// enabled if true
    /// </summary>
    public class OptimizationOptions
    {
        /// <summary>
        /// Either flag sets the matching text to null on positions, their sub descriptions, note
        /// texts and execution description blocks.
        /// </summary>
        public bool RemovePlainTextLongTexts { get; set; }
        public bool RemoveHtmlLongTexts { get; set; }
    }
}
