/*
 * Groups commerce numbers for an article as strings: article number, EanGtin and Iln numbers,
 * catalogue number and catalogue article number.
 */
namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class CommercePropertiesDto
    {
        public string ArticleNumber { get; set; }

        public string EanGtinArticleNumber { get; set; }

        public string IlnArticleNumber { get; set; }

        public string CatalogueNumber { get; set; }

        public string CatalogueArticleNumber { get; set; }
    }
}
