/*
 * Models an execution description as an identified service specification element whose content is
 * an ordered, observable collection of note text blocks, next to plain identifying strings.
 */
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Interfaces;
using System.Collections.ObjectModel;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// An execution description: text blocks that positions refer to.
    /// </summary>
    public class ExecutionDescription : IdElement, IElement
    {
        public string GaebXmlId { get; set; }

        public string Label { get; set; }

        public string AddendumNumber { get; set; }

        public string Identifier { get; set; }

        public ObservableCollection<NoteText> Blocks { get; } = new ObservableCollection<NoteText>();
    }
}
