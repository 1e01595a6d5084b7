/*
 * Describes an article by id, name, article number, quantity and unit tag, with its text in short,
 * long and HTML long form.
 */
using System;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class ArticleDataDto
    {
        public Guid Id { get; set; }

        public string Name { get; set; }

        public string ArticleNumber { get; set; }

        /// <summary>
        /// A decimal keeps exact decimal digits, so 0.1 plus 0.2 gives exactly 0.3.
        /// </summary>
        public decimal Quantity { get; set; }

        public string UnitTag { get; set; }

        public string Description { get; set; }

        public string ShortText { get; set; }

        public string LongText { get; set; }

        public string HtmlLongText { get; set; }
    }
}
