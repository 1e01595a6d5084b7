/*
 * Contract for a conversion step that takes no arguments and returns nothing.
 */
namespace Calvario.GAEB.Utils
{
    internal interface IGaebFileConverter
    {
        void Convert();
    }
}
