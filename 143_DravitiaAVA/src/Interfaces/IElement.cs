using System;
namespace Dravitia.AVA.Interfaces
{
    /// <summary>
    /// Any element of a service specification (group, position, note text, execution description).
    /// </summary>
    public interface IElement
    {
        Guid Id { get; }

        /// <summary>
        /// The element's ID in the GAEB XML file it came from.
        /// </summary>
        string GaebXmlId { get; set; }
    }
}
