using Dravitia.AVA.Interfaces;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Dravitia.AVA.Abstracts
{
    /// <summary>
    /// An element holding child elements (service specification, group).
    /// </summary>
    public abstract class ElementContainerBase : IdElement, IElement
    {
        public string GaebXmlId { get; set; }

        public ObservableCollection<IElement> Elements { get; } = new ObservableCollection<IElement>();

        /// <summary>
        /// All elements below this container, depth first, each container before its children.
        /// </summary>
        public IEnumerable<IElement> RecursiveElements()
        {
            foreach (var element in Elements.ToList())
            {
                yield return element;
                if (element is ElementContainerBase container)
                {
                    foreach (var child in container.RecursiveElements())
                    {
                        yield return child;
                    }
                }
            }
        }
    }
}
