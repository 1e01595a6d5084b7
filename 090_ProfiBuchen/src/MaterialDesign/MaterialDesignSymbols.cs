/*
 * Named single-character string constants for the FitPage and FitWidth symbols.
 */
namespace MaterialDesign
{
    public static class MaterialDesignSymbols
    {
        public const string FitPage = "\uF77A";
        public const string FitWidth = "\uF779";
    }
}
