/*
 * Carries no data; only its type sets it apart from other ItemNumberSchemaMappingOperation values.
 */
namespace Dravitia.AVA.IO.Dto.Internal
{
    internal class SkippedItemNumberSchemaRemoval : ItemNumberSchemaMappingOperation
    {
    }
}
