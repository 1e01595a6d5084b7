using System.Text.RegularExpressions;

namespace Dravitia.REB.Formulas
{
    public abstract class QuantityTakeoffRowBase
    {
        private string _itemNumber;

        public string ItemNumber
        {
            get { return _itemNumber; }
            set
            {
                if (value == null)
                {
                    _itemNumber = null;
                }
                else
                {
                    var trimmedItemNumber = value.TrimEnd();
                    // The formats 31 and 32 are defined with a max length of 9 for the item number,
                    // so if a user enters "01 01 024.1", then we got a problem here and remove the space,
                    // but replace it with leading 0s
                    _itemNumber = Regex.Replace(trimmedItemNumber.Replace(" ", "0"), "[^a-zA-Z0-9]", string.Empty).WithMaxLength(9);
                }
            }
        }

        private string _subtotalIndex;

        public string SubtotalIndex
        {
            get { return _subtotalIndex; }
            set
            {
                if (value == null)
                {
                    _subtotalIndex = null;
                }
                else
                {
                    // Only one alphanumeric character is kept.
                    _subtotalIndex = Regex.Replace(value, "[^a-zA-Z0-9]", string.Empty).Trim().WithMaxLength(1);
                }
            }
        }

        protected QuantityTakeoffRowBase() { }

        public virtual QuantityTakeoffRowMark Mark { get; set; }

        public RowAddress Address { get; set; } = new RowAddress();
    }
}
