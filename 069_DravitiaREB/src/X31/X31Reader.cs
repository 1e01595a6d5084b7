using Dravitia.AVA;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.GAEB.GAEBXML;
using Dravitia.REB.Formulas;
using Dravitia.REB.Formulas.Utilities;
using System;

namespace Dravitia.REB.X31
{
    /// <summary>
    /// Provides methods for reading and converting X31 GAEB XML project files
    /// </summary>
    public static class X31Reader
    {
        /// <summary>
        /// Converts the specified GAEB XML to an <see cref="Project"/>.
        /// Pass in the <b>deserialized</b> XML!
        /// </summary>
        public static Project ConvertFromGaebX31(GAEB_File_XML gaebXml)
            => ConvertFromGaebX31(gaebXml, null);

        /// <summary>
        /// Converts the specified GAEB XML to an <see cref="Project"/>.
        /// Pass in the <b>deserialized</b> XML!
        /// </summary>
        public static Project ConvertFromGaebX31(GAEB_File_XML gaebXml, Action<QuantityTakeoffRowBase, Calculation> afterCalculationCreationCallback)
        {
            Project project;
            // The reader is chosen by schema type. Any other GAEB XML version throws.
            switch (gaebXml)
            {
                case Dravitia.GAEB.GAEBXML.Schemas.V3_3.tgGAEB v3_3File:
                    project = new GaebXmlV33Reader(v3_3File, afterCalculationCreationCallback).ReadFromGaeb();
                    break;
                case Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013.tgGAEB v3_2File:
                    project = new GaebXmlV32Reader(v3_2File, afterCalculationCreationCallback).ReadFromGaeb();
                    break;
                case Dravitia.GAEB.GAEBXML.Schemas.V3_2_3.tgGAEB v3_2_3File:
                    project = new GaebXmlV323Reader(v3_2_3File, afterCalculationCreationCallback).ReadFromGaeb();
                    break;
                default:
                    throw new NotImplementedException();
            }

            // Formula references are resolved only once the whole project is read, since a formula
            // can refer to calculations in other positions.
            var formulaReferencesResolver = new REBFormulaReferencesResolver(project);
            formulaReferencesResolver.ResolveREBFormulaReferences();

            return project;
        }
    }
}
