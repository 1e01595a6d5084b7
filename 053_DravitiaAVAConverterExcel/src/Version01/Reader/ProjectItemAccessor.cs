/*
 * Indexes one service specification of a project so that its elements can be looked up by Guid or
 * by item number. The constructor walks the specification's elements once. It files positions,
 * groups, note texts and execution descriptions into typed dictionaries and records the runtime
 * type of each element it registers. Sub-descriptions of positions are filed by Guid as well. The
 * dictionaries are filled only in the constructor, so they reflect the project as it was at that
 * moment.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.AVA.Converter.Excel.Version01.Reader
{
    /// <summary>
    /// Collects all positions and groups that are contained in a service specification
    /// for relatively quick access during deserialization over the runtime of the convert.
    /// </summary>
    internal class ProjectItemAccessor
    {
        /// <summary>
        /// All element kinds and the specification itself share this map, so one Guid appearing
        /// twice anywhere makes Add throw.
        /// </summary>
        public Dictionary<Guid, Type> TypesByGuid { get; } = new Dictionary<Guid, Type>();
        /// <summary>
        /// Positions and groups share this map; when both use the same item number, the element
        /// visited first keeps the entry.
        /// </summary>
        public Dictionary<string, Type> TypesByItemNumber { get; } = new Dictionary<string, Type>();

        public Dictionary<Guid, Position> PositionsByGuid { get; } = new Dictionary<Guid, Position>();
        public Dictionary<Guid, NoteText> NoteTextsByGuid { get; } = new Dictionary<Guid, NoteText>();
        public Dictionary<Guid, ExecutionDescription> ExecutionDescriptionsByGuid { get; } = new Dictionary<Guid, ExecutionDescription>();
        public Dictionary<string, Position> PositionsByItemNumber { get; } = new Dictionary<string, Position>();
        public Dictionary<Guid, SubDescription> SubDescriptionsByGuid { get; } = new Dictionary<Guid, SubDescription>();

        public Dictionary<Guid, ServiceSpecificationGroup> ServiceSpecificationGroupsByGuid { get; } = new Dictionary<Guid, ServiceSpecificationGroup>();
        public Dictionary<string, ServiceSpecificationGroup> ServiceSpecificationGroupsByItemNumber { get; } = new Dictionary<string, ServiceSpecificationGroup>();

        /// <summary>
        /// servSpecIndex defaults to 0, the first specification. An index equal to or above the
        /// count throws, for example index 1 when there is one specification.
        /// </summary>
        public ProjectItemAccessor(Project project, int servSpecIndex = 0)
        {
            if (project == null)
            {
                throw new ArgumentNullException(nameof(project));
            }

            if (project.ServiceSpecifications.Count <= servSpecIndex)
            {
                throw new ArgumentOutOfRangeException(nameof(servSpecIndex));
            }

            // Elements that are none of the four kinds handled below are skipped.
            foreach (var element in project.ServiceSpecifications[servSpecIndex].RecursiveElements())
            {
                if (element is Position pos)
                {
                    // The Guid maps use Add, so a duplicate Id throws ArgumentException and stops
                    // construction.
                    PositionsByGuid.Add(pos.Id, pos);
                    TypesByGuid.Add(pos.Id, pos.GetType());
                    // Item numbers may repeat: the first position with a given number is kept and
                    // any later ones are ignored without error.
                    if (!PositionsByItemNumber.ContainsKey(pos.ItemNumber.StringRepresentation))
                    {
                        PositionsByItemNumber.Add(pos.ItemNumber.StringRepresentation, pos);
                    }
                    if (!TypesByItemNumber.ContainsKey(pos.ItemNumber.StringRepresentation))
                    {
                        TypesByItemNumber.Add(pos.ItemNumber.StringRepresentation, pos.GetType());
                    }
                    if (pos.SubDescriptions.Any())
                    {
                        // Sub-descriptions can be found by Guid only, never by item number.
                        foreach (var sd in pos.SubDescriptions)
                        {
                            SubDescriptionsByGuid.Add(sd.Id, sd);
                            TypesByGuid.Add(sd.Id, sd.GetType());
                        }
                    }
                }
                else if (element is ServiceSpecificationGroup group)
                {
                    ServiceSpecificationGroupsByGuid.Add(group.Id, group);
                    TypesByGuid.Add(group.Id, group.GetType());
                    if (!ServiceSpecificationGroupsByItemNumber.ContainsKey(group.ItemNumber.StringRepresentation))
                    {
                        ServiceSpecificationGroupsByItemNumber.Add(group.ItemNumber.StringRepresentation, group);
                    }
                    if (!TypesByItemNumber.ContainsKey(group.ItemNumber.StringRepresentation))
                    {
                        TypesByItemNumber.Add(group.ItemNumber.StringRepresentation, group.GetType());
                    }
                }
                else if (element is NoteText noteText)
                {
                    // Note texts and execution descriptions get no item number entry.
                    NoteTextsByGuid.Add(noteText.Id, noteText);
                    TypesByGuid.Add(noteText.Id, noteText.GetType());
                }
                else if (element is ExecutionDescription execDescr)
                {
                    ExecutionDescriptionsByGuid.Add(execDescr.Id, execDescr);
                    TypesByGuid.Add(execDescr.Id, execDescr.GetType());
                }
            }
            // This runs after the loop so that the specification's own Id resolves to its type; if
            // an element shares that Id, Add throws.
            TypesByGuid.Add(project.ServiceSpecifications[servSpecIndex].Id, project.ServiceSpecifications[servSpecIndex].GetType());
        }
    }
}
