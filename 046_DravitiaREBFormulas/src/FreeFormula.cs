/*
 * Free-text formula: Content passes through WithoutLinebreaks and WithMaxLength(38), and
 * To40CharString writes "91" and then Content, left-aligned and space-padded to 38 characters.
 */
namespace Dravitia.REB.Formulas
{
    public class FreeFormula : FormulaBase
    {
        private string _content;

        public string Content
        {
            get { return _content; }
            set { _content = value.WithoutLinebreaks().WithMaxLength(38); }
        }

        public override string To40CharString()
        {
            return $"91{string.Format($"{{0,-38}}", (Content ?? string.Empty)) }"; ;
        }
    }
}
