using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Interfaces;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.AVA.Converter.ToGAEB
{
    public static class ItemNumberSchemaRebuildExtensions
    {
        /// <summary>
        /// Checks if a Project Number Schema should be rebuild for a Service Specification (incorrectly defined). This
        /// can for example happen if specifications were exchanged between Q*Cad and Q*Cad ONLINE.
        /// </summary>
        public static bool ShouldRebuildItemNumberSchema(this ServiceSpecification serviceSpecification)
        {
            if (serviceSpecification == null)
            {
                throw new ArgumentNullException(nameof(serviceSpecification));
            }

            var projectSchema = serviceSpecification.ProjectItemNumberSchema;
            // A missing or tier-less schema always needs rebuilding, even when there are no
            // elements to derive it from.
            if (projectSchema?.Tiers?.Any() != true)
            {
                return true;
            }
            // With tiers present but no elements there is nothing to rebuild the schema from, so
            // it is kept.
            if (serviceSpecification.Elements == null || !serviceSpecification.Elements.Any())
            {
                return false;
            }
            // A correctly defined schema is still rebuilt when any tier has an unknown type.
            if (projectSchema.IsCorrectlyDefined())
            {
                return projectSchema.Tiers.Any(t => t.TierType == ItemNumberSchemaTierType.Unknown);
            }

            return true;
        }

        /// <summary>
        /// Tries to correct a service specification's project item number schema. This should either not hurt, or fix
        /// Q*Cad specifications. Rebuild only makes sense if <see cref="ShouldRebuildItemNumberSchema"/> returns true.
        /// </summary>
        public static void RebuildItemNumberSchema(this ServiceSpecification serviceSpecification)
        {
            RebuildItemNumberSchema(serviceSpecification, rebuildOnlyIfCanBeCorrectlyDefined: true);
        }

        /// <summary>
        /// Tries to correct a service specification's project item number schema. This should either not hurt, or fix
        /// Q*Cad specifications. Rebuild only makes sense if <see cref="ShouldRebuildItemNumberSchema"/> returns true.
        /// </summary>
        /// <param name="serviceSpecification">The service specification whose schema is rebuilt</param>
        /// <param name="rebuildOnlyIfCanBeCorrectlyDefined">This controls if the schema is only rebuilt if it can be
        /// correctly defined afterwards. E.g. rebuilding a schema with a schema tier length of 2 but actual entries
        /// with five tiers would still be incorrectly defined, so it's not applied to the service specification</param>
        public static void RebuildItemNumberSchema(this ServiceSpecification serviceSpecification, 
                                                   bool rebuildOnlyIfCanBeCorrectlyDefined)
        {
            if (serviceSpecification == null)
            {
                throw new ArgumentNullException(nameof(serviceSpecification));
            }

            // Works on a copy so the original schema stays in place when the rebuilt one is
            // rejected below.
            var schema = serviceSpecification.ProjectItemNumberSchema?.Copy() ?? new ItemNumberSchema();
            var typeCountsPerDepth = serviceSpecification
                .RecursiveElements()
                .OfType<INumberedElement>()
                .Select(el =>
                {
                    IList<string> identifiers;
                    // Explicit identifiers win; otherwise the string form is split on dots with
                    // blank parts dropped, so "01..02" gives two identifiers, depth 2.
                    if (el.ItemNumber?.Identifiers?.Any() == true)
                    {
                        identifiers = el.ItemNumber.Identifiers;
                    }
                    else if (!string.IsNullOrWhiteSpace(el.ItemNumber?.StringRepresentation))
                    {
                        identifiers = el.ItemNumber.StringRepresentation.Split('.').Where(s => !string.IsNullOrWhiteSpace(s)).ToList();
                    }
                    else
                    {
                        identifiers = new List<string>();
                    }
                    return new
                    {
                        Type = el.GetType(),
                        Depth = identifiers.Count,
                        Identifiers = identifiers
                    };
                })
                .Where(el => el.Depth > 0)
                .GroupBy(el => el.Depth - 1)
                .ToDictionary(depthGroup => depthGroup.Key,
                              depthGroup => new
                              {
                                  Types = depthGroup.Select(g => g.Type).Distinct().ToList(),
                                  Length = depthGroup
                                  .Where(g => g.Identifiers.Count >= depthGroup.First().Depth)
                                  .Select(g => g.Identifiers[depthGroup.First().Depth - 1].Length)
                                  .DefaultIfEmpty(0)
                                  .Max()
                              });

            // Nothing numbered means nothing to derive, and the existing schema is left as it is.
            if (!typeCountsPerDepth.Any())
            {
                return;
            }

            schema.Tiers.Clear();
            // Always add first tier (e.g. to start with LB or Los)
            schema.Tiers.Add(new ItemNumberSchemaTier());
            // Tier 0 type comes only from top-level elements: any lot makes it Lot, positions with
            // no groups make it Position, else Group.
            if (serviceSpecification.Elements.OfType<ServiceSpecificationGroup>().Any(group => group.IsLot))
            {
                schema.Tiers[0].TierType = ItemNumberSchemaTierType.Lot;
            }
            else if (!serviceSpecification.Elements.OfType<ServiceSpecificationGroup>().Any() &&
                serviceSpecification.Elements.OfType<Position>().Any())
            {
                schema.Tiers[0].TierType = ItemNumberSchemaTierType.Position;
            }
            else
            {
                schema.Tiers[0].TierType = ItemNumberSchemaTierType.Group;
            }

            var isOnlyTierWithGroupFound = false;
            var isOnlyTierWithPositionFound = false;

            // Keys follow first-seen order of the elements, not ascending depth, which is why
            // missing tiers are padded up to the current depth.
            foreach (var depth in typeCountsPerDepth.Keys)
            {
                var maxDepth = 10;
                var maxCounter = 0;
                // Padding adds at most 10 tiers per depth; a deeper key would then index past the
                // tier list and throw.
                while (schema.Tiers.Count <= depth && maxCounter < maxDepth)
                {
                    maxCounter++;
                    schema.Tiers.Add(new ItemNumberSchemaTier());
                }

                // Lengths only grow, so a tier kept from the copied schema is never shortened.
                if (typeCountsPerDepth[depth].Length > schema.Tiers[depth].Length)
                {
                    schema.Tiers[depth].Length = typeCountsPerDepth[depth].Length;
                }
                // Tier 0 was typed above and is not retyped here.
                if (depth > 0)
                {
                    // Below tier 0 a tier holding a group is Group; the first group-free tier
                    // becomes Position and the next Index, any further ones keep their type.
                    if (typeCountsPerDepth[depth].Types.Any(e => e == typeof(ServiceSpecificationGroup)))
                    {
                        schema.Tiers[depth].TierType = ItemNumberSchemaTierType.Group;
                    }
                    else if (!isOnlyTierWithGroupFound)
                    {
                        schema.Tiers[depth].TierType = ItemNumberSchemaTierType.Position;
                        isOnlyTierWithGroupFound = true;
                    }
                    else if (!isOnlyTierWithPositionFound)
                    {
                        schema.Tiers[depth].TierType = ItemNumberSchemaTierType.Index;
                        isOnlyTierWithPositionFound = true;
                    }
                }
            }

            // Only assign the schema if we're reasonably save to say it represents the data correctly
            if (!rebuildOnlyIfCanBeCorrectlyDefined
                || schema.IsCorrectlyDefined())
            {
                serviceSpecification.ProjectItemNumberSchema = schema;
            }
        }
    }
}
