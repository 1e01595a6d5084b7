namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// A reference to a standardized text (STLB) of an element.
    /// </summary>
    public class StandardizedDescription
    {
        public string StandardReference { get; set; }
    }
}
