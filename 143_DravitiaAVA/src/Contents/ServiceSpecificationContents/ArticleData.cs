namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// One article of the product data of a position.
    /// </summary>
    public class ArticleData
    {
        public string LongText { get; set; }

        public string HtmlLongText { get; set; }
    }
}
