using Dravitia.AVA.Contents;
using Dravitia.REB.Formulas;
using Dravitia.REB.Utilities;
using System.Collections.Generic;
using static Dravitia.Common.StringExtensions;

namespace Dravitia.REB
{
    /// <summary>
    /// Describes a single calculation section in a REB 23.003 file,
    /// e.g. "Abstecken" with contract nr "01" (additional, manual work) and all
    /// calculation rows associated with this section would be one instance of this class.
    /// </summary>
    public class CalculationSection
    {
        /// <summary>
        /// Truncated to 8 characters by the setter, after line breaks are removed.
        /// </summary>
        private string _contractIdentifier;
        /// <summary>
        /// Truncated to 51 characters by the setter, after line breaks are removed.
        /// </summary>
        private string _title;
        /// <summary>
        /// Created lazily on first read, so the property never returns null unless null was
        /// assigned and nothing read it since.
        /// </summary>
        private ItemNumberSchema _itemNumberSchema;
        /// <summary>
        /// Created lazily as an empty list on first read; assigning null resets it to a new empty
        /// list on the next read.
        /// </summary>
        private List<QuantityTakeoffRowBase> _rows;

        /// <summary>
        /// The ID of the section, this is usually a number like "01" or "11"
        /// </summary>
        public string ContractIdentifier { get => _contractIdentifier; set => _contractIdentifier = value.WithoutLinebreaks().WithMaxLength(8); }

        /// <summary>
        /// The name/title of the contract, e.g. "Abstecken", "Stb-Fundament"
        /// </summary>
        public string Title { get => _title; set => _title = value.WithoutLinebreaks().WithMaxLength(51); }

        /// <summary>
        /// Describes the item number schema to be used with this section. 
        /// This is necessary because sections may have different depth by which ItemNumbers are grouped,
        /// e.g. section 01 usually doesn't have as defined ItemNumbers as section 11
        /// </summary>
        public ItemNumberSchema ItemNumberSchema { get => _itemNumberSchema ?? (_itemNumberSchema = ItemNumberSchemaUtilities.GetNewDefaultItemNumberSchema()); set => _itemNumberSchema = value; }

        /// <summary>
        /// Returns all calculation rows of this section
        /// </summary>
        public List<QuantityTakeoffRowBase> Rows { get => _rows ?? (_rows = new List<QuantityTakeoffRowBase>()); set => _rows = value; }
    }
}
