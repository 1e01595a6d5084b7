/*
 * Contract for a builder-style project editor. Each setter and edit returns the concrete
 * ProjectTransformator, so calls can be chained and ended with GetTransformedProject to fetch the
 * resulting Project.
 */
using System.Collections.Generic;
using Calvario.GAEB.DataClasses;
using Dravitia.AVA;

namespace Calvario.GAEB.Utils
{
    internal interface IProjectTransformator
    {
        Project GetTransformedProject();

        ProjectTransformator SetProject(Project project);

        ProjectTransformator SetProjectDescription(string projectDescription);

        ProjectTransformator SetBidderName(string bidderName);

        ProjectTransformator SetBidderZipCode(string bidderZipCode);

        /// <summary>
        /// Takeoff records from an IQuantityTakeoffProvider have the type this method accepts.
        /// </summary>
        ProjectTransformator ClearPricesAndQuantities();

        ProjectTransformator InsertQuantityTakeoffs(IEnumerable<QuantityTakeoff> quantityTakeoffs);
    }
}
