using Dravitia.AVA;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.REB.Utilities
{
    /// <summary>
    /// A utility to retrieve a <see cref="Position"/> by one of its <see cref="Calculation"/>-instances.
    /// If the position cannot be found, <c>null</c> will be returned.
    /// </summary>
    public class PositionByQuantityCalculationResolver
    {
        private readonly ServiceSpecification _serviceSpecification;
        /// <summary>
        /// Keyed by calculation instance, so one calculation can map to only one position.
        /// </summary>
        private readonly Dictionary<Calculation, Position> _positionsByCalculations = new Dictionary<Calculation, Position>();

        /// <summary>
        /// A utility to retrieve a <see cref="Position"/> by one of its <see cref="Calculation"/>-instances.
        /// If the position cannot be found, null will be returned.
        /// </summary>
        public PositionByQuantityCalculationResolver(ServiceSpecification serviceSpecification)
        {
            _serviceSpecification = serviceSpecification ?? throw new ArgumentNullException(nameof(serviceSpecification));
            Initialize();
        }

        /// <summary>
        /// Indexes every quantity, price and labour calculation of every nested position. If the
        /// same calculation instance appears twice, Dictionary.Add throws an ArgumentException
        /// here.
        /// </summary>
        private void Initialize()
        {
            foreach (var position in _serviceSpecification.RecursiveElements().OfType<Position>())
            {
                foreach (var calculation in position.QuantityComponents)
                {
                    _positionsByCalculations.Add(calculation, position);
                }

                foreach (var calculation in position.PriceComponents.SelectMany(pc => pc.Values))
                {
                    _positionsByCalculations.Add(calculation, position);
                }

                foreach (var calculation in position.LabourComponents.Values)
                {
                    _positionsByCalculations.Add(calculation, position);
                }
            }
        }

        /// <summary>
        /// Returns the <see cref="Position"/> for the specified
        /// <see cref="Calculation"/>, or null if no position for the calculation exists within this project.
        /// </summary>
        public Position GetPositionByCalculation(Calculation calculation)
        {
            // A null calculation makes TryGetValue throw ArgumentNullException, so it does not
            // return null.
            if (_positionsByCalculations.TryGetValue(calculation, out var position))
            {
                return position;
            }

            return null;
        }
    }
}
