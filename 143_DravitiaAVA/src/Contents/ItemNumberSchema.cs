/*
 * Describes how item numbers are built: an ordered tier list plus separator and filler settings,
 * each raising change notifications through BindableBase. IsCorrectlyDefined checks the tier
 * order, and Copy gives a schema with new tier objects. The extension methods resolve the
 * separator and fillers an ItemNumber uses, falling back to defaults when it has no schema or the
 * setting is null or empty.
 */
using Dravitia.AVA.Abstracts;
using System.Collections.ObjectModel;
using System.Linq;

namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// The tiers of an item number (OZ mask), e.g. group 2, group 2, position 4, index 1.
    /// </summary>
    public class ItemNumberSchema : BindableBase
    {
        private string _separator = ".";
        private string _filler = " ";
        private string _skippedTiersFiller = "_";
        private bool _skipNonExistingLevelsInPositionItemNumbers;

        public ObservableCollection<ItemNumberSchemaTier> Tiers { get; } = new ObservableCollection<ItemNumberSchemaTier>();

        public string Separator
        {
            get => _separator;
            set => SetProperty(ref _separator, value);
        }

        public string Filler
        {
            get => _filler;
            set => SetProperty(ref _filler, value);
        }

        public string SkippedTiersFiller
        {
            get => _skippedTiersFiller;
            set => SetProperty(ref _skippedTiersFiller, value);
        }

        public bool SkipNonExistingLevelsInPositionItemNumbers
        {
            get => _skipNonExistingLevelsInPositionItemNumbers;
            set => SetProperty(ref _skipNonExistingLevelsInPositionItemNumbers, value);
        }

        /// <summary>
        /// Separators are not counted; tiers of lengths 2, 2, 4 and 1 give 9.
        /// </summary>
        public int TotalLength => Tiers.Sum(t => t.Length);

        /// <summary>
        /// A schema is correctly defined when it holds exactly one position tier, any groups and
        /// lots before it, and at most one index tier, which comes last.
        /// </summary>
        public bool IsCorrectlyDefined()
        {
            // An empty tier list gives -1 here and so fails.
            var positionIndex = Tiers.ToList().FindIndex(t => t.TierType == ItemNumberSchemaTierType.Position);
            // Also fails when any tier has zero or negative length. Tiers before the position are
            // not checked by type.
            if (positionIndex < 0 || Tiers.Count(t => t.TierType == ItemNumberSchemaTierType.Position) != 1 || Tiers.Any(t => t.Length <= 0))
            {
                return false;
            }
            var afterPosition = Tiers.Skip(positionIndex + 1).ToList();
            // Group 2, Group 2, Position 4, Index 1 leaves one Index after the position and
            // passes; Position, Index, Index leaves two and fails.
            return afterPosition.Count == 0 || (afterPosition.Count == 1 && afterPosition[0].TierType == ItemNumberSchemaTierType.Index);
        }

        public ItemNumberSchema Copy()
        {
            // The setters raise PropertyChanged on the copy, which has no listeners yet.
            var copy = new ItemNumberSchema
            {
                Separator = Separator,
                Filler = Filler,
                SkippedTiersFiller = SkippedTiersFiller,
                SkipNonExistingLevelsInPositionItemNumbers = SkipNonExistingLevelsInPositionItemNumbers
            };
            foreach (var tier in Tiers)
            {
                // New tier objects, so editing the copy's tiers leaves the original's unchanged.
                copy.Tiers.Add(new ItemNumberSchemaTier(tier.Length, tier.Type, tier.TierType));
            }
            return copy;
        }
    }

    public class ItemNumberSchemaTier : BindableBase
    {
        private int _length;
        private ItemNumberType _type;
        private ItemNumberSchemaTierType _tierType;

        /// <summary>
        /// For readers that set the tier member by member (the JSON mapper).
        /// </summary>
        public ItemNumberSchemaTier() { }

        /// <summary>
        /// Assigns the fields directly, so no PropertyChanged is raised during construction.
        /// </summary>
        public ItemNumberSchemaTier(int length, ItemNumberType numberType, ItemNumberSchemaTierType tierType)
        {
            _length = length;
            _type = numberType;
            _tierType = tierType;
        }

        public int Length
        {
            get => _length;
            set => SetProperty(ref _length, value);
        }

        public ItemNumberType Type
        {
            get => _type;
            set => SetProperty(ref _type, value);
        }

        public ItemNumberSchemaTierType TierType
        {
            get => _tierType;
            set => SetProperty(ref _tierType, value);
        }

        public bool IsLot => TierType == ItemNumberSchemaTierType.Lot;
    }

    public enum ItemNumberSchemaTierType
    {
        Group,
        Lot,
        Position,
        Index,
        Unknown
    }

    public enum ItemNumberType
    {
        Numeric,
        NumericPositive,
        Alphanumeric
    }

    /// <summary>
    /// Separator and fillers an item number works with: its schema's, or the defaults without one.
    /// </summary>
    public static class ItemNumberSchemaExtensions
    {
        public static string GetUsedSeparator(this ItemNumber itemNumber)
        {
            var separator = itemNumber.ItemNumberSchema?.Separator;
            // A separator of several characters is returned whole; only null or empty falls back
            // to ".".
            return string.IsNullOrEmpty(separator) ? "." : separator;
        }

        public static string GetUsedFiller(this ItemNumber itemNumber)
        {
            var filler = itemNumber.ItemNumberSchema?.Filler;
            // Only the first character is used: a filler of "0-" gives "0".
            return string.IsNullOrEmpty(filler) ? " " : filler.Substring(0, 1);
        }

        public static char GetUsedSkippedTiersFiller(this ItemNumber itemNumber)
        {
            var filler = itemNumber.ItemNumberSchema?.SkippedTiersFiller;
            // Returns a char, unlike the two methods above.
            return string.IsNullOrEmpty(filler) ? '_' : filler[0];
        }
    }
}
