using System.Collections.ObjectModel;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// Product data of a position with its articles.
    /// </summary>
    public class ProductData
    {
        public string LongText { get; set; }

        public string HtmlLongText { get; set; }

        public ObservableCollection<ArticleData> Articles { get; } = new ObservableCollection<ArticleData>();
    }
}
