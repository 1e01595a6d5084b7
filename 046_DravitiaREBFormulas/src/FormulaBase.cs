/*
 * Abstract base; every subclass renders itself through To40CharString.
 */
namespace Dravitia.REB.Formulas
{
    public abstract class FormulaBase
    {
        public abstract string To40CharString();
    }
}
