/*
 * Empty abstract base; its subclasses are stored in
 * ServiceSpecificationGroupDto.ItemNumberSchemaMappingOperation.
 */
namespace Dravitia.AVA.IO.Dto.Internal
{
    internal abstract class ItemNumberSchemaMappingOperation
    {
    }
}
