/*
 * Setting Annotation stores its text after WithoutLinebreaks and WithMaxLength(9) in both
 * Annotation and BvbsExplanation.
 */
namespace Dravitia.REB.Formulas
{
    public class QuantityTakeoffRow : QuantityTakeoffRowBase
    {
        private string _annotation;

        public string Annotation
        {
            get { return _annotation; }
            set
            {
                _annotation = value.WithoutLinebreaks().WithMaxLength(9);
                _bvbsExplanation = _annotation;
            }
        }

        private string _bvbsExplanation;

        public string BvbsExplanation
        {
            get { return _bvbsExplanation; }
            set
            {
                // Going through Annotation sets the capped copy; the next line overwrites the
                // explanation with the raw value, so only BvbsExplanation keeps the full text.
                Annotation = value;
                _bvbsExplanation = value;
            }
        }

        public bool IsNegative { get; set; }

        public decimal? Factor { get; set; }

        public FormulaBase Formula { get; set; }
    }
}
