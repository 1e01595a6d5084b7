/*
 * Records a schema removal, keeping each original ItemNumberSchemaDto under an object key.
 */
using System.Collections.Generic;

namespace Dravitia.AVA.IO.Dto.Internal
{
    internal class ItemNumberSchemaRemovedOperation : ItemNumberSchemaMappingOperation
    {
        public Dictionary<object, Dravitia.AVA.IO.Dto.v1.Contents.ItemNumberSchemaDto> OriginalItemNumbers { get; set; }
    }
}
