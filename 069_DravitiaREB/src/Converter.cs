using Dravitia.AVA;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.REB.Formulas;
using System;

namespace Dravitia.REB
{
    /// <summary>
    /// Converts to/from REB files into the internal, generic AVA Project format
    /// </summary>
    public static class Converter
    {
        /// <summary>
        /// Converts any given <see cref="Project"/> into a <see cref="REBFile"/>
        /// </summary>
        /// <param name="avaProject"></param>
        /// <returns></returns>
        public static REBFile ConvertToREB(Project avaProject)
        {
            // A new converter is created per call, so calls share no state between conversions.
            var converter = new FromAVA.Converter(avaProject);
            return converter.ConvertFromAvaProject();
        }

        /// <summary>
        /// Converts a given <see cref="REBFile"/> into the internal AVA <see cref="Project"/> representation
        /// </summary>
        /// <param name="rebFile"></param>
        /// <returns></returns>
        public static Project ConvertFromREB(REBFile rebFile)
        {
            // Passing a null callback means no per-calculation hook runs during conversion.
            return ConvertFromREB(rebFile, null);
        }

        /// <summary>
        /// Converts a given <see cref="REBFile"/> into the internal AVA <see cref="Project"/> representation.
        /// Allows for an optional callback after conversion of any calculation. This callback allows you to change the
        /// unit of a quantity (<see cref="Calculation.QuantityUnitQu"/>) and thus ensuring you don't run into serialization
        /// issues when serializing the project back to a REB file.
        /// </summary>
        /// <param name="rebFile">The file which is to be converted</param>
        /// <param name="afterCalculationCreationCallback">A callback that allows you to modify the unit of the calculation's quantity. The first parameter of this callback is the original REB row, that the calculation was parsed from. The second one is the calculation itself.</param>
        /// <returns></returns>
        public static Project ConvertFromREB(REBFile rebFile, Action<QuantityTakeoffRowBase, Calculation> afterCalculationCreationCallback)
        {
            // The callback is handed to the converter and runs after each calculation is created,
            // letting the caller adjust the quantity unit before the project is written back to
            // REB.
            var toAvaConverter = new ToAVA.Converter(rebFile, afterCalculationCreationCallback);
            return toAvaConverter.ConvertToAva();
        }
    }
}
