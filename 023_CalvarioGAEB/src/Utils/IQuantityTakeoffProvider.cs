/*
 * Contract for a source that supplies a sequence of QuantityTakeoff records.
 */
using System.Collections.Generic;
using Calvario.GAEB.DataClasses;

namespace Calvario.GAEB.Utils
{
    internal interface IQuantityTakeoffProvider
    {
        IEnumerable<QuantityTakeoff> GetQuantityTakeoffs();
    }
}
