using Dravitia.AVA.Abstracts;
using System.Collections.ObjectModel;
using System.Linq;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// A sub description of a position, with a quantity of its own.
    /// </summary>
    public class SubDescription : IdElement
    {
        public string Identifier { get; set; }

        public string ShortText { get; set; }

        public string LongText { get; set; }

        public bool AmountToBeEnteredByBidder { get; set; }

        public ObservableCollection<Calculation> QuantityComponents { get; } = new ObservableCollection<Calculation>();

        public decimal Quantity => QuantityComponents.Where(c => c.Valid).Sum(c => c.Result);
    }
}
