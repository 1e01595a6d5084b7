using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_2013.ServiceSpecification
{
    /// <summary>
    /// Reads <see cref="tgCtlg"/> and <see cref="tgCtlgAssign"/> instances
    /// </summary>
    public static class ProjectCatalogueReader
    {
        /// <summary>
        /// Reads a GAEB Catalog and returns the AVA Catalog
        /// </summary>
        /// <param name="gaebCatalogues"></param>
        /// <returns></returns>
        public static List<Catalogue> GetProjectCatalogues(List<tgCtlg> gaebCatalogues)
        {
            // A null list is rejected, but an empty list yields an empty result.
            if (gaebCatalogues == null)
            {
                throw new ArgumentNullException(nameof(gaebCatalogues));
            }

            var returnCatalogues = gaebCatalogues
                .Select(gaebCatalogue =>
                {
                    var catalogue = new Catalogue();
                    // The exchange file ID is kept so that catalogue assignments can later be
                    // matched back to this catalogue by ID.
                    catalogue.GaebXmlId = gaebCatalogue.CtlgID;
                    // A blank or whitespace name leaves the default name of the new catalogue
                    // unchanged.
                    if (!string.IsNullOrWhiteSpace(gaebCatalogue.CtlgName))
                    {
                        catalogue.Name = gaebCatalogue.CtlgName;
                    }
                    switch (gaebCatalogue.CtlgType)
                    {
                        // All order, inquiry, bid, award and bill-invite catalogues collapse into
                        // the single call-off type.
                        case tgCtlgType.Order:
                        case tgCtlgType.Inquiry:
                        case tgCtlgType.Bid:
                        case tgCtlgType.Award:
                        case tgCtlgType.BillInvite:
                            catalogue.CatalogueType = CatalogueType.CALL_OFF_CATALOGUE;
                            break;
                        case tgCtlgType.ProjectDataBank:
                            catalogue.CatalogueType = CatalogueType.PROJECT_DATA_BANK;
                            break;
                        case tgCtlgType.Manual:
                            catalogue.CatalogueType = CatalogueType.PROJECT_TEMPLATE;
                            break;
                        case tgCtlgType.Supplier:
                            catalogue.CatalogueType = CatalogueType.SUPPLIER_CATALOGUE;
                            break;
                        // Any catalogue type not listed here becomes UNDEFINED rather than causing
                        // an error.
                        default:
                            catalogue.CatalogueType = CatalogueType.UNDEFINED;
                            break;
                    }

                    return catalogue;
                });

            // ToList runs the deferred projection, so every catalogue is created exactly once
            // before it is returned.
            return returnCatalogues.ToList();
        }

        /// <summary>
        /// Reads the <see cref="tgCtlgAssign"/> instances
        /// </summary>
        /// <returns></returns>
        public static List<CatalogueReference> ReadCatalogueReferences(List<tgCtlgAssign> gaebCatalogues, IList<Catalogue> projectCatalogues)
        {
            // One reference is produced per assignment, in input order, including assignments
            // whose catalogue is not found.
            var returnCatalogues = new List<CatalogueReference>();
            foreach (var ctlAssign in gaebCatalogues)
            {
                var catalogueReference = new CatalogueReference();
                // Only the first project catalogue with a matching exchange file ID is used, so
                // duplicate IDs resolve to the earlier entry.
                var projectCatalogue = projectCatalogues.FirstOrDefault(c => c.GaebXmlId == ctlAssign.CtlgID);
                // When no catalogue matches, the reference keeps its default ID but still carries
                // the assignment code.
                if (projectCatalogue != null)
                {
                    catalogueReference.CatalogueReferenceId = projectCatalogue.Id;
                }
                catalogueReference.CatalogueReferenceKey = ctlAssign.CtlgCode;
                returnCatalogues.Add(catalogueReference);
            }
            return returnCatalogues;
        }
    }
}
