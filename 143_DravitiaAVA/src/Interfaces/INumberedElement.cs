/*
 * Marks elements of a service specification that carry an item number.
 */
using Dravitia.AVA.Contents;

namespace Dravitia.AVA.Interfaces
{
    public interface INumberedElement : IElement
    {
        ItemNumber ItemNumber { get; set; }
    }
}
