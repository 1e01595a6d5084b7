/*
 * Temporarily strips item number schemas from a service specification DTO tree and puts them back
 * afterwards. A Remove method, called on a specification or a group, nulls each nested schema
 * reference and records the old value in a dictionary keyed by the object that held it, returning
 * that dictionary inside an ItemNumberSchemaRemovedOperation. Restore expects that operation on
 * the root's ItemNumberSchemaMappingOperation property, writes every recorded schema back onto its
 * owner and clears the property. Nested groups get a SkippedItemNumberSchemaRemoval marker, so
 * their own Restore call does nothing and their values return through the root's walk.
 */
using Dravitia.AVA.IO.Dto.Internal;
using Dravitia.AVA.IO.Dto.v1.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Interfaces;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.AVA.IO.Configuration.v1 {
    internal static class ItemNumberSchemaRemovalExtensions {

        /// <summary>
        /// Returns at once when the operation is null or a SkippedItemNumberSchemaRemoval, so only
        /// a root that did its own removal restores anything.
        /// </summary>
        public static void RestoreOriginalItemNumberSchemasIfRequired(this ServiceSpecificationDto servSpec) {
            if (!(servSpec.ItemNumberSchemaMappingOperation is ItemNumberSchemaRemovedOperation itemNumberSchemaMappingResult)) {
                return;
            }

            var originalItemNumberSchemas = itemNumberSchemaMappingResult.OriginalItemNumbers;
            if (servSpec.ProjectInformation != null
                && originalItemNumberSchemas.ContainsKey(servSpec.ProjectInformation)) {
                servSpec.ProjectInformation.ItemNumberSchema = originalItemNumberSchemas[servSpec.ProjectInformation];
            }

            // Groups and positions at any depth are restored in one pass; the dictionary decides
            // which owners get a value back.
            servSpec.RecursiveElements().RestoreOriginalItemNumberSchemas(originalItemNumberSchemas);

            // Clearing the operation makes a second call a no-op.
            servSpec.ItemNumberSchemaMappingOperation = null;
        }

        public static void RestoreOriginalItemNumberSchemasIfRequired(this ServiceSpecificationGroupDto group) {
            if (!(group.ItemNumberSchemaMappingOperation is ItemNumberSchemaRemovedOperation itemNumberSchemaMappingResult)) {
                return;
            }

            var originalItemNumberSchemas = itemNumberSchemaMappingResult.OriginalItemNumbers;
            // The group itself is prepended to the walk because its own ItemNumber is recorded by
            // the group's removal, alongside its descendants.
            new IElementDto[] { group }.Concat(group.RecursiveElements()).RestoreOriginalItemNumberSchemas(originalItemNumberSchemas);

            group.ItemNumberSchemaMappingOperation = null;
        }

        /// <summary>
        /// Type tests pick what to restore: a group may get back its ProjectItemNumberSchema and
        /// its ItemNumber's schema, a position only its ItemNumber's schema, and other element
        /// kinds are passed over. Owners missing from the dictionary keep whatever they hold now.
        /// </summary>
        static void RestoreOriginalItemNumberSchemas(this IEnumerable<IElementDto> elements, Dictionary<object, ItemNumberSchemaDto> originalItemNumberSchemas) {
            foreach (var element in elements) {
                if (element is ServiceSpecificationGroupDto group) {
                    if (originalItemNumberSchemas.ContainsKey(group)) {
                        group.ProjectItemNumberSchema = originalItemNumberSchemas[group];
                    }

                    if (group.ItemNumber != null
                        && originalItemNumberSchemas.ContainsKey(group.ItemNumber)) {
                        group.ItemNumber.ItemNumberSchema = originalItemNumberSchemas[group.ItemNumber];
                    }
                } else if (element is PositionDto position) {
                    if (position.ItemNumber != null
                        && originalItemNumberSchemas.ContainsKey(position.ItemNumber)) {
                        position.ItemNumber.ItemNumberSchema = originalItemNumberSchemas[position.ItemNumber];
                    }
                }
            }
        }

        /// <summary>
        /// Nothing is removed unless the specification has its own ProjectItemNumberSchema, which
        /// itself stays in place; otherwise the returned operation holds an empty dictionary and
        /// Restore then changes nothing.
        /// </summary>
        public static ItemNumberSchemaMappingOperation RemoveItemNumberSchemasInChildrenAndGetOriginalValues(this ServiceSpecificationDto servSpec) {
            Dictionary<object, ItemNumberSchemaDto> originalItemNumberSchemas = new Dictionary<object, ItemNumberSchemaDto>();

            if (servSpec.ProjectItemNumberSchema != null) {
                if (servSpec.ProjectInformation?.ItemNumberSchema != null) {
                    originalItemNumberSchemas.Add(servSpec.ProjectInformation, servSpec.ProjectInformation.ItemNumberSchema);
                    servSpec.ProjectInformation.ItemNumberSchema = null;
                }

                servSpec.RecursiveElements().RemoveItemNumberSchemasInChildrenAndGetOriginalValues(originalItemNumberSchemas);
            }

            return new ItemNumberSchemaRemovedOperation() {OriginalItemNumbers = originalItemNumberSchemas };
        }

        /// <summary>
        /// Same shape as the specification version, with the group's own ItemNumber in place of
        /// ProjectInformation; the group's ProjectItemNumberSchema is only the trigger and is left
        /// untouched here.
        /// </summary>
        public static ItemNumberSchemaMappingOperation RemoveItemNumberSchemasInChildrenAndGetOriginalValues(this ServiceSpecificationGroupDto group) {
            Dictionary<object, ItemNumberSchemaDto> originalItemNumberSchemas = new Dictionary<object, ItemNumberSchemaDto>();

            if (group.ProjectItemNumberSchema != null) {
                if (group.ItemNumber?.ItemNumberSchema != null) {
                    originalItemNumberSchemas.Add(group.ItemNumber, group.ItemNumber.ItemNumberSchema);
                    group.ItemNumber.ItemNumberSchema = null;
                }

                group.RecursiveElements().RemoveItemNumberSchemasInChildrenAndGetOriginalValues(originalItemNumberSchemas);
            }

            return new ItemNumberSchemaRemovedOperation() { OriginalItemNumbers = originalItemNumberSchemas };
        }

        /// <summary>
        /// Dictionary.Add throws if an owner is met twice, such as one ItemNumber object shared by
        /// two elements, so each owner must appear once in the walked tree.
        /// </summary>
        static void RemoveItemNumberSchemasInChildrenAndGetOriginalValues(this IEnumerable<IElementDto> elements, Dictionary<object, ItemNumberSchemaDto> originalItemNumbers) {
            foreach (var element in elements) {
                if (element is ServiceSpecificationGroupDto group) {
                    // Marks every nested group, even one without schemas, so a later Restore call
                    // on it returns early.
                    group.ItemNumberSchemaMappingOperation = new SkippedItemNumberSchemaRemoval();
                    if (group.ProjectItemNumberSchema != null) {
                        originalItemNumbers.Add(group, group.ProjectItemNumberSchema);
                        group.ProjectItemNumberSchema = null;
                    }

                    if (group.ItemNumber?.ItemNumberSchema != null) {
                        originalItemNumbers.Add(group.ItemNumber, group.ItemNumber.ItemNumberSchema);
                        group.ItemNumber.ItemNumberSchema = null;
                    }
                } else if (element is PositionDto position) {
                    if (position.ItemNumber?.ItemNumberSchema != null) {
                        originalItemNumbers.Add(position.ItemNumber, position.ItemNumber.ItemNumberSchema);
                        // Keeps any schema already saved by the ItemNumber BeforeMap and otherwise
                        // saves the current one, so the project AfterMap can still read the
                        // position's original schema once ItemNumberSchema is null.
                        position.ItemNumber.ItemNumberSchemaBeforeMapping = position.ItemNumber.ItemNumberSchemaBeforeMapping ?? position.ItemNumber.ItemNumberSchema;
                        position.ItemNumber.ItemNumberSchema = null;
                    }
                }
            }
        }
    }
}
