/*
 * Converts traffic models to and from their upper-case names, using a table filled by the static
 * constructor in one direction and a switch on the same three names in the other.
 */
using Calvobex.GoogleMap.Exceptions;
namespace Calvobex.GoogleMap.Directions
{
    internal static class TrafficModels
    {
        private readonly static string[] DrivingTrafficData;

        /// <summary>
        /// Uses the enum's integer value as the table index, so any value outside 0 to 2 throws
        /// IndexOutOfRangeException.
        /// </summary>
        internal static string TrafficModelToString(ETrafficModel id)
        {
            return DrivingTrafficData[(int)id];
        }
        /// <summary>
        /// Matching is exact and case-sensitive, so any other text, null included, throws
        /// DataNotSupportedException.
        /// </summary>
        internal static ETrafficModel TrafficModelFromString(string id)
        {
            switch (id)
            {
                case "BEST_GUESS":
                    return ETrafficModel.BestGuess;
                case "OPTIMISTIC":
                    return ETrafficModel.Optimistic;
                case "PESSIMISTIC":
                    return ETrafficModel.Pessimistic;
                default:
                    throw new DataNotSupportedException(id);
            }

        }

        static TrafficModels()
        {
            DrivingTrafficData = new string[]
            {
                "BEST_GUESS",
                "OPTIMISTIC",
                "PESSIMISTIC"
            };
        }
    }
}
