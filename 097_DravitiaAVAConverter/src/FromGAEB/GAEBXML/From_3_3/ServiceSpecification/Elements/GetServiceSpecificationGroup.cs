/*
 * Builds a ServiceSpecificationGroup from a GAEB category and hands each item of its body to
 * GetElement, passing this group's item number, hierarchy level plus one and tax rate. The group
 * ID is registered in the group-ID map shared by all levels. A fresh position-ID map and
 * repetition helper are made per group, so positions resolve base positions and repetitions only
 * among this group's own body. Catalogue assignments resolve against the catalogues already in the
 * specification, and an assignment whose catalogue is not there yet gets no catalogue ID. The
 * plugin's start and end hooks bracket the work, so the end hook sees all child elements.
 */
using System;
using System.Collections.Generic;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Converter.FromGAEB.ConversionFinalizer;
using Dravitia.GAEB.GAEBXML.Schemas.V3_3;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_3.ServiceSpecification.Elements
{
    /// <summary>
    /// Reads a group (BoQCtgy): its item number (the preceding one and its RNoPart), label, catalogue assignments and
    /// its body. The positions of its body refer to repetitions and base positions within the group.
    /// </summary>
    internal class GetServiceSpecificationGroup
    {
        private readonly Project _parentProject;
        private readonly tgBoQCtgy _gaebGroup;
        private readonly Finalizer _finalizer;
        private readonly string _precedingItemNumber;
        private readonly Contents.ServiceSpecification _serviceSpecification;
        private readonly decimal? _taxRate;
        private readonly Dictionary<string, Guid> _baseGroupIdsByGroupIdentifier;
        private readonly int _hierarchyLevel;

        internal GetServiceSpecificationGroup(Project parentProject, tgBoQCtgy gaebGroup, Finalizer finalizer, string precedingItemNumber, Contents.ServiceSpecification serviceSpecification, decimal? taxRate, Dictionary<string, Guid> baseGroupIdsByGroupIdentifier, int hierarchyLevel)
        {
            _parentProject = parentProject;
            _gaebGroup = gaebGroup ?? throw new ArgumentNullException(nameof(gaebGroup));
            _finalizer = finalizer;
            _precedingItemNumber = precedingItemNumber;
            _serviceSpecification = serviceSpecification;
            _taxRate = taxRate;
            _baseGroupIdsByGroupIdentifier = baseGroupIdsByGroupIdentifier;
            _hierarchyLevel = hierarchyLevel;
        }

        internal ServiceSpecificationGroup Get(IConverterPlugin importPlugin)
        {
            var group = new ServiceSpecificationGroup();
            importPlugin?.HandleGroupStart(group, _gaebGroup);
            group.GaebXmlId = _gaebGroup.ID;
            group.ShortText = GAEBHtmlReader.GetPlainText(_gaebGroup.LblTx?.Any);
            // The parent number is prefixed with a dot: preceding "01" and RNoPart "02" give
            // "01.02". At the top, an empty preceding number gives just "02".
            var itemNumber = string.IsNullOrEmpty(_precedingItemNumber) ? _gaebGroup.RNoPart : _precedingItemNumber + "." + _gaebGroup.RNoPart;
            group.ItemNumber = new ItemNumber(itemNumber) { HierarchyLevel = _hierarchyLevel };
            // A null item number is stored under the empty key. An existing entry for the same
            // number is overwritten, so the last group with that number wins.
            _baseGroupIdsByGroupIdentifier[itemNumber ?? string.Empty] = group.Id;
            if (_gaebGroup.ShouldSerializeCtlgAssign())
            {
                foreach (var reference in ProjectCatalogueReader.ReadCatalogueReferences(_gaebGroup.CtlgAssign, _serviceSpecification.ProjectCatalogues))
                {
                    group.CatalogueReferences.Add(reference);
                }
            }
            // Both checks are needed. A group without a body, or with an empty item list, is
            // returned with no elements.
            if (_gaebGroup.ShouldSerializeBoQBody() && _gaebGroup.BoQBody.ShouldSerializeItems())
            {
                var basePositionIds = new Dictionary<string, Guid>();
                var repetitionPositionHelper = new RepetitionPositionHelper();
                foreach (var item in _gaebGroup.BoQBody.Items)
                {
                    foreach (var element in GetElement.Get(item, _parentProject, _finalizer, itemNumber, _serviceSpecification, importPlugin, basePositionIds, _baseGroupIdsByGroupIdentifier, repetitionPositionHelper, _hierarchyLevel + 1, _taxRate))
                    {
                        group.Elements.Add(element);
                    }
                }
            }
            importPlugin?.HandleGroupEnd(group, _gaebGroup);
            return group;
        }
    }
}
