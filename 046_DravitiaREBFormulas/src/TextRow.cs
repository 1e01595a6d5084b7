/*
 * A row holding only descriptive text, always marked TextRow, with the text kept to one line of at
 * most 56 characters.
 */
using Dravitia.REB.Formulas.Utilities;

namespace Dravitia.REB.Formulas
{
    public class TextRow : QuantityTakeoffRowBase
    {
        public override QuantityTakeoffRowMark Mark
        {
            get => QuantityTakeoffRowMark.TextRow;
            // The value is stored on the base, but the getter ignores it.
            set => base.Mark = value;
        }

        private string _text;
        public string Text
        {
            get => _text;
            set
            {
                _text = value.WithoutLinebreaks().WithMaxLength(56);
            }
        }
    }
}
