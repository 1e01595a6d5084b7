/*
 * Keeps a free-text item number and its split into one identifier per tier of an ItemNumberSchema
 * in step with each other. Assigning StringRepresentation, the schema, HierarchyLevel or
 * IsAttachedToPosition runs SetIdentifiersFromString. That method swaps old filler characters for
 * the current ones, splits the text by separator or by tier lengths, and pads each piece. It then
 * writes the text back in canonical form, checks it against the schema and recomputes IsLot. While
 * attached to a schema, it listens to the schema's property changes and to its Tiers collection,
 * so identifiers follow tiers that are added, removed or moved. Equality compares the string
 * forms.
 */
using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Text.RegularExpressions;

namespace Dravitia.AVA.Contents
{
    public class ItemNumber : Abstracts.IdElement
    {
        #region Properties
        /// <summary>
        /// Read-only view over _identifiersWriteable, created lazily by Identifiers, so consumers
        /// see every change made to the writable list.
        /// </summary>
        private ReadOnlyObservableCollection<string> _identifiers;
        private ObservableCollection<string> _identifiersWriteable;
        private ItemNumberSchema _itemNumberSchema;
        private string _stringRepresentation;
        private bool _isLot;
        private bool _isSchemaCompliant = true;
        private int _hierarchyLevel;
        /// <summary>
        /// The filler in effect at the end of the previous parse, starting as a space. The next
        /// parse replaces this character in the text with the schema's current filler, which is how
        /// a filler change is carried into existing numbers.
        /// </summary>
        private string _lastUsedFiller = " ";
        private bool _isAttachedToPosition;
        /// <summary>
        /// Set only while UpdateStringRepresentation writes StringRepresentation, so that write
        /// does not start another parse of the text it just produced.
        /// </summary>
        private bool _dontRecalculateIdentifiers;
        /// <summary>
        /// Null until the first parse initialises it from the schema's SkippedTiersFiller or "_",
        /// then overwritten at the end of each parse; like _lastUsedFiller it must be a single
        /// character.
        /// </summary>
        private string _lastUsedSkippedTiersFiller;

        /// <summary>
        /// Part of the parse input, because the skipped-tier workarounds in
        /// SetIdentifiersFromString compare the number of segments and the Position tier index
        /// against this level.
        /// </summary>
        public int HierarchyLevel
        {
            get { return _hierarchyLevel; }
            set
            {
                // Re-parses only when the value actually changed; SetProperty's result is used the
                // same way by every setter here.
                if (SetProperty(ref _hierarchyLevel, value))
                {
                    SetIdentifiersFromString();
                }
            }
        }

        public bool IsAttachedToPosition
        {
            get { return _isAttachedToPosition; }
            internal set
            {
                // Attachment to a position enables the skipped-tier workarounds, so a change
                // re-parses the existing text.
                if (SetProperty(ref _isAttachedToPosition, value))
                {
                    SetIdentifiersFromString();
                }
            }
        }
        #endregion

        #region Constructors
        public ItemNumber() : this(null, null) { }

        public ItemNumber(ItemNumberSchema itemNumberSchema) : this(itemNumberSchema, null) { }

        public ItemNumber(string itemNumberAsString) : this(null, itemNumberAsString) { }

        /// <summary>
        /// Each assignment below can trigger a parse, but nothing is split while the schema is null
        /// or has no tiers, so a number built without a schema keeps only its text.
        /// </summary>
        public ItemNumber(ItemNumberSchema itemNumberSchema = null, string itemNumberAsString = null)
        {
            ItemNumberSchema = itemNumberSchema;
            StringRepresentation = itemNumberAsString;
        }
        #endregion

        #region Public Properties
        public string StringRepresentation
        {
            // Never returns null, so callers and the parser can use string methods on it directly.
            get { return _stringRepresentation ?? string.Empty; }
            set
            {
                if (SetProperty(ref _stringRepresentation, value))
                {
                    SetIdentifiersFromString();
                }
            }
        }

        public bool IsLot
        {
            get { return _isLot; }
            private set
            {
                SetProperty(ref _isLot, value);
            }
        }

        public bool IsSchemaCompliant
        {
            get { return _isSchemaCompliant; }
            private set
            {
                SetProperty(ref _isSchemaCompliant, value);
            }
        }

        public ItemNumberSchema ItemNumberSchema
        {
            get { return _itemNumberSchema; }
            set
            {
                // The previous schema is captured before SetProperty overwrites the field, so its
                // handlers can be detached and no event from it reaches this instance afterwards.
                var oldItemNumberSchema = _itemNumberSchema;
                if (SetProperty(ref _itemNumberSchema, value))
                {
                    if (oldItemNumberSchema != null)
                    {
                        oldItemNumberSchema.PropertyChanged -= ItemNumberSchema_PropertyChanged;
                        oldItemNumberSchema.Tiers.CollectionChanged -= Tiers_CollectionChanged;
                    }
                    if (value != null)
                    {
                        ItemNumberSchema.PropertyChanged += ItemNumberSchema_PropertyChanged;
                        ItemNumberSchema.Tiers.CollectionChanged += Tiers_CollectionChanged;
                    }
                    // Re-parses the current text against the new schema; with a null schema this
                    // returns early and the old identifiers are left as they were.
                    SetIdentifiersFromString();
                }
            }
        }

        /// <summary>
        /// A separator change only re-joins the existing identifiers. A filler change needs a full
        /// parse so old filler characters in the text get replaced. A new skipped-tier filler
        /// matters only while skipping is enabled. Turning skipping on or off re-parses only
        /// attached numbers, and switching it off passes true so segments made only of the old
        /// skipped filler are still dropped.
        /// </summary>
        private void ItemNumberSchema_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "Separator")
            {
                UpdateStringRepresentation();
            }
            if (e.PropertyName == "Filler")
            {
                SetIdentifiersFromString();
            }
            if (e.PropertyName == "SkippedTiersFiller")
            {
                if (ItemNumberSchema?.SkipNonExistingLevelsInPositionItemNumbers == true)
                {
                    SetIdentifiersFromString();
                }
            }
            if (e.PropertyName == "SkipNonExistingLevelsInPositionItemNumbers")
            {
                if (IsAttachedToPosition)
                {
                    SetIdentifiersFromString(!ItemNumberSchema.SkipNonExistingLevelsInPositionItemNumbers);
                }
            }
        }

        /// <summary>
        /// Created on first access so that Identifiers and the parser always share one underlying
        /// list.
        /// </summary>
        private ObservableCollection<string> IdentifiersWriteable
        {
            get
            {
                if (_identifiersWriteable == null)
                {
                    _identifiersWriteable = new ObservableCollection<string>();
                }
                return _identifiersWriteable;
            }
        }

        public ReadOnlyObservableCollection<string> Identifiers
        {
            get
            {
                if (_identifiers == null)
                {
                    _identifiers = new ReadOnlyObservableCollection<string>(IdentifiersWriteable);
                }
                return _identifiers;
            }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// ObservableCollection raises these events after the change, so Tiers already has its new
        /// count here. Each branch edits the identifier list to match, then assigning
        /// StringRepresentation makes the setter re-parse the rebuilt text.
        /// </summary>
        private void Tiers_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Removing a tier drops the identifier at the same index and rewrites the string with
            // the used separator plus a trailing separator if incomplete.
            if (e.Action == NotifyCollectionChangedAction.Remove)
            {
                // Only acts when an identifier existed at the removed tier's index; a number that
                // never reached that tier keeps its identifiers.
                if (Identifiers.Count > e.OldStartingIndex)
                {
                    IdentifiersWriteable.RemoveAt(e.OldStartingIndex);
                    StringRepresentation = string.Join(this.GetUsedSeparator().ToString(), Identifiers) + (Identifiers.Count == ItemNumberSchema.Tiers.Count ? string.Empty : this.GetUsedSeparator().ToString());
                }
            }
            else if (e.Action == NotifyCollectionChangedAction.Add)
            {
                if (Identifiers.Count > e.NewStartingIndex)
                {
                    // The new tier gets a zero-filled placeholder of its own length. For example,
                    // tiers 2,2 holding "01","02" with a 3-long tier inserted at index 1 become
                    // "01","000","02" and the text "01.000.02".
                    IdentifiersWriteable.Insert(e.NewStartingIndex, new string('0', ItemNumberSchema.Tiers[e.NewStartingIndex].Length));
                    StringRepresentation = string.Join(this.GetUsedSeparator().ToString(), Identifiers) + (Identifiers.Count == ItemNumberSchema.Tiers.Count ? string.Empty : this.GetUsedSeparator().ToString());
                }
                SetIdentifiersFromString();
            }
            else if (e.Action == NotifyCollectionChangedAction.Reset)
            {
                // A reset leaves no tier to map identifiers to, so both the list and the text are
                // emptied.
                IdentifiersWriteable.Clear();
                StringRepresentation = string.Empty;
            }
            else if (e.Action == NotifyCollectionChangedAction.Move)
            {
                // The move is mirrored only when both positions already hold identifiers; the text
                // is rebuilt and re-parsed either way.
                if (Identifiers.Count > e.OldStartingIndex && Identifiers.Count > e.NewStartingIndex)
                {
                    if (e.NewStartingIndex < e.OldStartingIndex)
                    {
                        IdentifiersWriteable.Move(e.OldStartingIndex, e.NewStartingIndex);
                    }
                    else
                    {
                        if (Identifiers.Count > e.NewStartingIndex)
                        {
                            IdentifiersWriteable.Move(e.OldStartingIndex, e.NewStartingIndex);
                        }
                        else
                        {
                            IdentifiersWriteable.Move(e.OldStartingIndex, IdentifiersWriteable.Count - 1);
                        }
                    }
                }
                StringRepresentation = string.Join(this.GetUsedSeparator().ToString(), Identifiers) + (Identifiers.Count == ItemNumberSchema.Tiers.Count ? string.Empty : this.GetUsedSeparator().ToString());
                SetIdentifiersFromString();
            }
            else
            {
                // Any other action, such as a replaced tier, is handled by re-parsing the existing
                // text against the changed tiers.
                SetIdentifiersFromString();
            }

            // Runs after every action, because the last filled identifier may now fall on a tier
            // with a different IsLot flag.
            CalculateIfIsLot();
        }

        public override string ToString()
        {
            return StringRepresentation;
        }

        /// <summary>
        /// Manually triggers a refresh of the ItemNumber's Identifiers using its StringRepresentation
        /// </summary>
        /// <param name="hasDisabledSkippedTierFeature">
        /// This parameters gets set to true when the ItemNumberSchema's SkipNonExistingLevelsInPositionItemNumbers property has been set to false,
        /// overriding the old skip levels with LastUsedSkippedTierFiller setting. The parameter is used when setting the identifiers from string value.
        /// </param>
        public void SetIdentifiersFromString(bool hasDisabledSkippedTierFeature = false)
        {
            // Set while UpdateStringRepresentation writes the canonical text; parsing that text
            // again would run this method inside itself.
            if (_dontRecalculateIdentifiers)
            {
                return;
            }

            // If there is no schema or it doesn't have its' tiers set, there's nothing to do
            if (ItemNumberSchema == null || ItemNumberSchema.Tiers.Count == 0)
            {
                return;
            }

            // Fillers are applied through their first character in PadLeft and TrimStart, so both
            // remembered fillers must be a single character; a longer one throws instead of being
            // cut short without notice.
            if (_lastUsedFiller == null)
            {
                _lastUsedFiller = " ";
            }

            if (_lastUsedFiller.Length > 1)
            {
                throw new ArgumentException(
                    $"The {nameof(_lastUsedFiller)} has a value of \"{_lastUsedFiller}\"," +
                    $" with a length of {_lastUsedFiller.Length}, but the max length can only be 1",
                    nameof(_lastUsedFiller));
            }

            if (_lastUsedSkippedTiersFiller == null)
            {
                _lastUsedSkippedTiersFiller = ItemNumberSchema?.SkippedTiersFiller ?? "_";
            }

            if (_lastUsedSkippedTiersFiller.Length > 1)
            {
                throw new ArgumentException(
                    $"The {nameof(_lastUsedSkippedTiersFiller)} has a value of \"{_lastUsedSkippedTiersFiller}\"," +
                    $" with a length of {_lastUsedSkippedTiersFiller.Length}, but the max length can only be 1",
                    nameof(_lastUsedSkippedTiersFiller));
            }

            // Whitespace-only text counts as empty. The notification is raised only when
            // identifiers were actually removed, and compliance and IsLot keep their earlier
            // values.
            if (string.IsNullOrWhiteSpace(StringRepresentation))
            {
                if (Identifiers.Any())
                {
                    IdentifiersWriteable.Clear();
                    // Raise this manually in case no identifiers are assigned with a given string (i.e. when the string is replaced with an empty value)
                    // Otherwise, for example a Solution Treeview wouldn't get informed about the changes
                    OnPropertyChanged(nameof(Identifiers));
                }
                return;
            }

            // All three used values are fetched once and reused in every branch, and at the end
            // they become the remembered fillers for the next parse.
            var usedSeparator = this.GetUsedSeparator();
            var usedFiller = this.GetUsedFiller();
            var usedSkippedTiersFiller = this.GetUsedSkippedTiersFiller();

            // Reset identifiers
            IdentifiersWriteable.Clear();

            // Remove possible separation from end
            var workString = (usedSeparator == usedFiller || usedSeparator == _lastUsedFiller
                                ? StringRepresentation.ToLowerInvariant()
                                : StringRepresentation.Replace(_lastUsedFiller, usedFiller)) // Replace the possibly wrong used filler where needed
                                .Replace(_lastUsedSkippedTiersFiller, usedSkippedTiersFiller.ToString())
                                .ToLowerInvariant();

            // Old fillers are replaced only when the separator differs from both the current and
            // the remembered filler, since replacing would otherwise rewrite separators. A single
            // trailing separator, which marks an incomplete number, is then removed. For example,
            // "1.02.3." with separator "." becomes "1.02.3" and splits into "1","02","3".
            if (!string.IsNullOrWhiteSpace(workString) && workString.EndsWith(usedSeparator) && workString.Length >= usedSeparator.Length)
            {
                workString = workString.Substring(0, workString.Length - usedSeparator.Length);
            }

            // Split ItemNumber by the given separator, do not accept empty entries
            var splittedItemNumber =
                workString.Split(new string[] { usedSeparator }, StringSplitOptions.None)
                             .Where(segment => !String.IsNullOrEmpty(segment))
                             // Whenever the SkipNonExistingLevelsInPositionItemNumbers is disabled and one of the tiers has been skipped,
                             // we have to skip entries with only "_"
                             .Where(segment => !(ItemNumberSchema.SkipNonExistingLevelsInPositionItemNumbers | hasDisabledSkippedTierFeature) || !string.IsNullOrWhiteSpace(segment.Replace(_lastUsedSkippedTiersFiller, string.Empty)))
                             .ToArray();

            // Empty segments were dropped, and while skipping is on, or has just been switched
            // off, so were segments holding only the remembered skipped filler. One remaining
            // segment means no separator was used, so the tiers are recovered from character
            // counts alone.
            if (splittedItemNumber.Length == 1)
            {
                // Workaround: If length is same as expected, try to split the identifiers by length of tier (e.g. when external data doesn't use norm separator)
                if (splittedItemNumber[0].Length == ItemNumberSchema.TotalLength)
                {
                    // Text exactly as long as the schema is cut by tier lengths. With tiers of
                    // lengths 2,2,4, "0102abcd" gives "01","02","abcd".
                    var startIndex = 0;
                    foreach (var tier in ItemNumberSchema.Tiers)
                    {
                        var currentLength = tier.Length;
                        var subString = splittedItemNumber[0].Substring(startIndex, currentLength).Replace(_lastUsedFiller, usedFiller);
                        IdentifiersWriteable.Add(subString);
                        startIndex += currentLength;
                    }
                }
                else if (splittedItemNumber[0].Length < ItemNumberSchema.TotalLength)
                {
                    // Short text on an attached position at level 0 is treated as the position
                    // number alone when it fits the Position tier. Every Lot or Group tier then
                    // gets a block of skipped filler, and the text is padded into the Position
                    // tier.
                    if (ItemNumberSchema.SkipNonExistingLevelsInPositionItemNumbers
                        && IsAttachedToPosition
                        && splittedItemNumber.Length >= HierarchyLevel + 1
                        // We only want to use this workaround when there are actual tiers defined!
                        && ItemNumberSchema.Tiers.Any()
                        // Avoid some potential problems with chopped up tiers
                        && ItemNumberSchema.IsCorrectlyDefined())
                    {
                        if (splittedItemNumber[0].Length <= ItemNumberSchema.Tiers.First(t => t.TierType == ItemNumberSchemaTierType.Position).Length)
                        {
                            foreach (var tier in ItemNumberSchema.Tiers)
                            {
                                if (tier.TierType == ItemNumberSchemaTierType.Lot || tier.TierType == ItemNumberSchemaTierType.Group)
                                {
                                    IdentifiersWriteable.Add(new string(usedSkippedTiersFiller, tier.Length));
                                }
                            }
                            var positionTierLength = ItemNumberSchema.Tiers.First(t => t.TierType == ItemNumberSchemaTierType.Position).Length;
                            var positionItemNumber = splittedItemNumber[0].PadLeft(positionTierLength, usedFiller[0]);
                            IdentifiersWriteable.Add(positionItemNumber);
                            // Skips the generic length splitting below and goes straight to
                            // writing the canonical text.
                            goto SetStringRepresentation;
                        }
                    }

                    // If the actual string length is shorter than the norm scheme's total length and the norm tier length doesn't equal the length of the tier,
                    // we try to split the identifiers some other way (searching for lower case ones seems like a more reliable way)
                    var previousIndex = 0;
                    // Cuts tier by tier until the text runs out. The tier that reaches the end
                    // takes the remainder padded left with filler. With tiers 2,2,4 and filler
                    // '0', "0102a" gives "01","02","000a", and later tiers get no identifier.
                    foreach (var tier in ItemNumberSchema.Tiers)
                    {
                        if (splittedItemNumber[0].Length <= previousIndex)
                        {
                            break;
                        }

                        if (splittedItemNumber[0].Length > previousIndex + tier.Length)
                        {
                            IdentifiersWriteable.Add(splittedItemNumber[0].Substring(previousIndex, tier.Length));
                        }
                        else
                        {
                            IdentifiersWriteable.Add(splittedItemNumber[0].Substring(previousIndex).PadLeft(tier.Length, usedFiller[0]));
                        }

                        previousIndex += tier.Length;
                    }
                }
                else
                {
                    // Text longer than the schema is cut by tier lengths, and the last tier takes
                    // everything that is left over.
                    for (var i = 0; i < ItemNumberSchema.Tiers.Count; i++)
                    {
                        var currentLengthSum = ItemNumberSchema.Tiers
                                            .Where((_, index) => index < i)
                                            .Sum(currentTier => currentTier.Length);
                        if (i == ItemNumberSchema.Tiers.Count - 1)
                        {
                            IdentifiersWriteable.Add(splittedItemNumber[0].Substring(currentLengthSum));
                        }
                        else
                        {
                            IdentifiersWriteable.Add(splittedItemNumber[0].Substring(currentLengthSum, ItemNumberSchema.Tiers[i].Length));
                        }
                    }

                    // In rare cases, the itemnumber could have 2 different components (an index and something else) and the "something else" got cut off because the schema says index would be that long
                    ItemNumberSchemaTier indexTier = ItemNumberSchema.Tiers.Last();
                    int indexTierLength = indexTier.Length;
                    int lastTierIndex = IdentifiersWriteable.Count - 1;
                    // Leading filler is trimmed from an oversized last identifier to bring it back
                    // to the tier length. With tiers 2,2,1 and filler '0', "010200003" gives a
                    // last piece of "00003", which becomes "3".
                    if (lastTierIndex >= 0 && IdentifiersWriteable[lastTierIndex].Length > indexTierLength)
                    {
                        IdentifiersWriteable[lastTierIndex] = IdentifiersWriteable[lastTierIndex].TrimStart(usedFiller[0]).PadLeft(indexTierLength, usedFiller[0]);
                    }
                }
            }
            else if (splittedItemNumber.Length <= ItemNumberSchema.Tiers.Count)
            {
                // Override on skipped tiers workaround
                if (ItemNumberSchema.SkipNonExistingLevelsInPositionItemNumbers
                    && IsAttachedToPosition
                    && splittedItemNumber.Length > 1  // User hasn't pressed the delete key
                    && splittedItemNumber.Length >= HierarchyLevel + 1
                    && HierarchyLevel < ItemNumberSchema.Tiers
                                         .Select((tier, index) => new {index, type = tier.TierType}).FirstOrDefault(t => t.type == ItemNumberSchemaTierType.Position)?.index
                    // We only want to use this workaround when there are actual tiers defined!
                    && ItemNumberSchema.Tiers.Any()
                    // Avoid some potential problems with chopped up tiers
                    && ItemNumberSchema.IsCorrectlyDefined()
                    )
                {
                    // Reached only when skipping is enabled, the number is attached, it has more
                    // than one segment, at least HierarchyLevel+1 segments, and a level below the
                    // Position tier's index. When the schema has no Position tier, FirstOrDefault
                    // yields null and the lifted comparison is false, so the workaround is
                    // skipped.
                    var hasIndexSchema = ItemNumberSchema.Tiers.Last().TierType == ItemNumberSchemaTierType.Index;
                    if (CheckIfPositionItemNumberHasProbablyIndex(splittedItemNumber, hasIndexSchema))
                    {
                        // With an index detected, the last two segments are the position and the
                        // index. Only the earlier segments are normalised here: last-used filler
                        // replaced, leading filler trimmed, and the result padded to its tier.
                        for (var i = 0; i < splittedItemNumber.Length - 2 /* -2 because we get additional 2 tiers (index and then the actual position): "0000_0000"*/; i++)
                        {
                            if (i == splittedItemNumber.Length - 1 && splittedItemNumber[i].Length > ItemNumberSchema.Tiers[i].Length && ItemNumberSchema.Tiers.Count > splittedItemNumber.Length && !string.IsNullOrWhiteSpace(splittedItemNumber[i].Substring(0, ItemNumberSchema.Tiers[i].Length).Trim().Trim(usedFiller[0]).Trim()))
                            {
                                IdentifiersWriteable.Add(splittedItemNumber[i].Substring(0, ItemNumberSchema.Tiers[i].Length).Replace(_lastUsedFiller, usedFiller).TrimStart(usedFiller[0]).PadLeft(ItemNumberSchema.Tiers[i].Length, usedFiller[0]));
                                IdentifiersWriteable.Add(splittedItemNumber[i].Substring(ItemNumberSchema.Tiers[i].Length).Replace(_lastUsedFiller, usedFiller).TrimStart(usedFiller[0]).PadLeft(ItemNumberSchema.Tiers[i + 1].Length, usedFiller[0]));
                            }
                            else
                            {
                                IdentifiersWriteable.Add(splittedItemNumber[i].Replace(_lastUsedFiller, usedFiller).TrimStart(usedFiller[0]).PadLeft(ItemNumberSchema.Tiers[i].Length, usedFiller[0]));
                            }
                        }

                        // Tiers between the given leading segments and the last two are filled
                        // with skipped filler. With tiers Lot 2, Group 2, Position 4, Index 1,
                        // "1.12.a" at level 1 gives "01","__","0012","a".
                        for (var i = IdentifiersWriteable.Count; i < ItemNumberSchema.Tiers.Count - 2; i++)
                        {
                            var tierLength = ItemNumberSchema.Tiers[i].Length;
                            IdentifiersWriteable.Add(new string(usedSkippedTiersFiller, tierLength));
                        }

                        if (hasIndexSchema)
                        {
                            // The second-to-last tier receives the second-to-last segment, and the
                            // final Index tier receives the last segment.
                            int indexTierLength = ItemNumberSchema.Tiers.Reverse().Skip(1).First().Length;
                            IdentifiersWriteable.Add(splittedItemNumber[splittedItemNumber.Length - 2].PadLeft(indexTierLength, usedFiller[0]));
                            int lastTierLength = ItemNumberSchema.Tiers.Last().Length;
                            IdentifiersWriteable.Add(splittedItemNumber.Last().PadLeft(lastTierLength, usedFiller[0]));
                        }
                    }
                    else
                    {
                        // Without a detected index, the last segment is the position. It goes into
                        // the tier before the Index tier when the schema ends with one, otherwise
                        // into the last tier, and the Index tier is left unfilled.
                        var hasIndexSchemaLevel = ItemNumberSchema.Tiers.Last().TierType == ItemNumberSchemaTierType.Index;
                        var tiersToAddOffset = hasIndexSchemaLevel ? 2 : 1;
                        for (var i = 0; i < splittedItemNumber.Length - 1; i++)
                        {
                            if (i == splittedItemNumber.Length - 1 && splittedItemNumber[i].Length > ItemNumberSchema.Tiers[i].Length && ItemNumberSchema.Tiers.Count > splittedItemNumber.Length && !string.IsNullOrWhiteSpace(splittedItemNumber[i].Substring(0, ItemNumberSchema.Tiers[i].Length).Trim().Trim(usedFiller[0]).Trim()))
                            {
                                IdentifiersWriteable.Add(splittedItemNumber[i].Substring(0, ItemNumberSchema.Tiers[i].Length).Replace(_lastUsedFiller, usedFiller).TrimStart(usedFiller[0]).PadLeft(ItemNumberSchema.Tiers[i].Length, usedFiller[0]));
                                IdentifiersWriteable.Add(splittedItemNumber[i].Substring(ItemNumberSchema.Tiers[i].Length).Replace(_lastUsedFiller, usedFiller).TrimStart(usedFiller[0]).PadLeft(ItemNumberSchema.Tiers[i + 1].Length, usedFiller[0]));
                            }
                            else
                            {
                                IdentifiersWriteable.Add(splittedItemNumber[i].Replace(_lastUsedFiller, usedFiller).TrimStart(usedFiller[0]).PadLeft(ItemNumberSchema.Tiers[i].Length, usedFiller[0]));
                            }
                        }

                        // Pads the gap with skipped filler. With tiers Lot 2, Group 2, Position 4
                        // and no Index tier, "1.7" at level 0 gives "01","__","0007".
                        for (int i = IdentifiersWriteable.Count; i < ItemNumberSchema.Tiers.Count - tiersToAddOffset; i++)
                        {
                            var tierLength = ItemNumberSchema.Tiers[i].Length;
                            IdentifiersWriteable.Add(new string(usedSkippedTiersFiller, tierLength));
                        }

                        if (hasIndexSchemaLevel)
                        {
                            int indexTierLength = ItemNumberSchema.Tiers.Reverse().Skip(1).First().Length;
                            IdentifiersWriteable.Add(splittedItemNumber.Last().PadLeft(indexTierLength, usedFiller[0]));
                        }
                        else
                        {
                            int lastTierLength = ItemNumberSchema.Tiers.Last().Length;
                            IdentifiersWriteable.Add(splittedItemNumber.Last().PadLeft(lastTierLength, usedFiller[0]));
                        }
                    }
                }
                else
                {
                    // Maps segments to tiers by position. When the final segment is longer than
                    // its tier, more tiers remain and its head holds more than filler, it is split
                    // across this tier and the next. With tiers 2,2,4 and filler '0', "1.0203"
                    // gives "01","02","0003".
                    for (var i = 0; i < splittedItemNumber.Length; i++)
                    {
                        if (i == splittedItemNumber.Length - 1 && splittedItemNumber[i].Length > ItemNumberSchema.Tiers[i].Length && ItemNumberSchema.Tiers.Count > splittedItemNumber.Length && !string.IsNullOrWhiteSpace(splittedItemNumber[i].Substring(0, ItemNumberSchema.Tiers[i].Length).Trim().Trim(usedFiller[0]).Trim()))
                        {
                            IdentifiersWriteable.Add(splittedItemNumber[i].Substring(0, ItemNumberSchema.Tiers[i].Length).Replace(_lastUsedFiller, usedFiller).TrimStart(usedFiller[0]).PadLeft(ItemNumberSchema.Tiers[i].Length, usedFiller[0]));
                            IdentifiersWriteable.Add(splittedItemNumber[i].Substring(ItemNumberSchema.Tiers[i].Length).Replace(_lastUsedFiller, usedFiller).TrimStart(usedFiller[0]).PadLeft(ItemNumberSchema.Tiers[i + 1].Length, usedFiller[0]));
                        }
                        else
                        {
                            IdentifiersWriteable.Add(splittedItemNumber[i].Replace(_lastUsedFiller, usedFiller).TrimStart(usedFiller[0]).PadLeft(ItemNumberSchema.Tiers[i].Length, usedFiller[0]));
                        }
                    }
                }
            }
            else
            {
                // Just set the full item number if it's impossible to distinct it
                StringRepresentation = string.Concat(splittedItemNumber);
            }
        // Reached from every branch and from the position goto. When there were more segments than
        // tiers, the concatenated text was assigned above and its setter already re-parsed it as a
        // single segment. This point then rewrites the text from whatever identifiers exist, so
        // the stored text is always the canonical join.
        SetStringRepresentation:
            UpdateStringRepresentation();

            // Compliance and IsLot are computed from the final identifiers, after the canonical
            // text has been written.
            CheckCharactersComplyWithSchema();

            OnPropertyChanged(nameof(Identifiers));

            CalculateIfIsLot();

            // Remembered only after a complete parse, so the next parse knows which characters to
            // replace with the schema's fillers at that time.
            _lastUsedFiller = usedFiller;
            _lastUsedSkippedTiersFiller = usedSkippedTiersFiller.ToString();
        }

        private bool CheckIfPositionItemNumberHasProbablyIndex(string[] splittedItemNumber, bool schemaHasIndex)
        {
            // At level 0, segments whose total length equals the schema's length without its Index
            // tiers cannot be told apart from an unindexed number, so no index is assumed.
            if (HierarchyLevel == 0)
            {
                var itemNumberTotalLength = splittedItemNumber.Sum(i => i.Length);
                var schemaTotalLengthWithoutIndex = ItemNumberSchema.Tiers.Where(t => !(t.TierType == ItemNumberSchemaTierType.Index)).Sum(t => t.Length);
                if (itemNumberTotalLength == schemaTotalLengthWithoutIndex)
                {
                    // Can't detect index
                    return false;
                }
            }

            // An index is assumed only when the schema ends with an Index tier, the last segment
            // is exactly one character and matches that tier's length, and there are at least two
            // segments or the schema is just Position followed by Index.
            var hasOnlyPositionAndIndexTiers = ItemNumberSchema.Tiers.Count == 2 &&
                                               ItemNumberSchema.Tiers.First().TierType == ItemNumberSchemaTierType.Position &&
                                               ItemNumberSchema.Tiers.Last().TierType == ItemNumberSchemaTierType.Index;
            return schemaHasIndex &&
                   splittedItemNumber.Last().Length == ItemNumberSchema.Tiers.Last().Length &&
                   splittedItemNumber.Last().Length == 1 &&
                   (hasOnlyPositionAndIndexTiers || splittedItemNumber.Length >= 2);
        }
        #endregion
        #region Private Methods
        /// <summary>
        /// Leaves the number compliant when there is no schema. It fails on extra identifiers or on
        /// any non-blank identifier whose length differs from its tier. Once a blank identifier
        /// appears, every later one must be blank as well.
        /// </summary>
        private void CheckCharactersComplyWithSchema()
        {
            if (ItemNumberSchema == null)
            {
                IsSchemaCompliant = true;
                return;
            }

            // Can't be schema compliant since the string has more or less tiers than the schema
            if (Identifiers.Count > ItemNumberSchema.Tiers.Count ||
                Identifiers.Where((currentIdentifier, identifierIndex) =>
                !string.IsNullOrWhiteSpace(currentIdentifier) &&
                !(currentIdentifier.Length == ItemNumberSchema.Tiers[identifierIndex].Length)).Any())
            {
                IsSchemaCompliant = false;
                return;
            }

            var shouldBeEmpty = false;
            for (var tierIndex = 0; tierIndex < Identifiers.Count; tierIndex++)
            {
                var identifier = Identifiers[tierIndex];
                if (!string.IsNullOrWhiteSpace(identifier))
                {
                    if (!string.IsNullOrWhiteSpace(identifier) && shouldBeEmpty)
                    {
                        IsSchemaCompliant = false;
                        return;
                    }
                    var regexMatchString = string.Empty;
                    // Tier types other than these two keep an empty pattern. Its match is an empty
                    // string, so such an identifier passes only if trimming the filler leaves it
                    // empty.
                    switch (ItemNumberSchema.Tiers[tierIndex].Type)
                    {
                        case ItemNumberType.NumericPositive:
                            regexMatchString = "[0-9]+";
                            break;
                        case ItemNumberType.Alphanumeric:
                            regexMatchString = "[0-9a-z]+";
                            break;
                    }
                    // If the filler is 0, we might have different lengths and thus should filter out often used fillers
                    if (ItemNumberSchema.Filler != "0" && ItemNumberSchema.Filler.Length == 1)
                    {
                        identifier = identifier.TrimStart(ItemNumberSchema.Filler[0]);
                    }

                    // Regex.Match returns the first match anywhere in the text, so the identifier
                    // passes only if that match covers all of it. For a numeric tier, "12" passes,
                    // while "1a" matches only "1" and fails.
                    if (!string.Equals(Regex.Match(identifier.ToLowerInvariant(), regexMatchString).Value, identifier, StringComparison.OrdinalIgnoreCase))
                    {
                        IsSchemaCompliant = false;
                        return;
                    }
                }
                else
                {
                    if (!shouldBeEmpty)
                    {
                        shouldBeEmpty = true;
                    }
                }
            }
            IsSchemaCompliant = true;
        }
        #endregion

        #region Public Overrides
        public override bool Equals(object obj)
        {
            // obj is typed object, so this is reference equality and does not call the overloaded
            // operator.
            if (this == obj)
            {
                return true;
            }

            if (obj is ItemNumber targetItemNumber)
            {
                // Two numbers with no identifiers and blank text are never equal unless they are
                // the same instance.
                if (targetItemNumber.Identifiers.Count == 0 && Identifiers.Count == 0 &&
                    string.IsNullOrWhiteSpace(StringRepresentation) && string.IsNullOrWhiteSpace(targetItemNumber.StringRepresentation))
                {
                    return false;
                }

                // Numbers that never split into identifiers can only be compared by text, and only
                // under the same schema.
                if (targetItemNumber.Identifiers.Count == 0 && Identifiers.Count == 0 && targetItemNumber.ItemNumberSchema == ItemNumberSchema)
                {
                    if (StringRepresentation == targetItemNumber.StringRepresentation ||
                        (string.IsNullOrWhiteSpace(StringRepresentation) && string.IsNullOrWhiteSpace(targetItemNumber.StringRepresentation)))
                    {
                        return true;
                    }
                }

                if (targetItemNumber.Identifiers.Count != Identifiers.Count)
                {
                    return false;
                }

                // A simple workaround for the following problem:
                // Keep in mind that with different schemas it's possible to create the same ItemNumber.StringRepresentation:
                // 0.1.0.1 with a normal schema and then 1.00.10.1 with a schema where the Lot Tier has a length of 3,
                // so it's not unique. The CTG IDs should (in theory!) be unique for each unique StringRepresentation though.
                // This way we can compare different ItemNumbers without Ctg IDs.
                return targetItemNumber.StringRepresentation == StringRepresentation;
            }

            return false;
        }

        public override int GetHashCode()
        {
            return Id.GetHashCode();
        }

        protected override void OnDispose()
        {
            // Detaches the tier handler before the base disposal runs, so later tier changes no
            // longer reach this instance.
            if (ItemNumberSchema?.Tiers != null)
            {
                ItemNumberSchema.Tiers.CollectionChanged -= Tiers_CollectionChanged;
            }
            base.OnDispose();
        }
        #endregion

        #region Public Copy Methods
        public ItemNumber Copy(bool keepId)
        {
            // The copy has no schema, so none of the re-parsing setters produce identifiers. The
            // flags are carried over as plain values instead of being recomputed.
            var copy = new ItemNumber
            {
                IsSchemaCompliant = IsSchemaCompliant,
                IsLot = IsLot,
                IsAttachedToPosition = IsAttachedToPosition,
                HierarchyLevel = HierarchyLevel,
                StringRepresentation = StringRepresentation
            };
            if (keepId)
            {
                // The Id is rebuilt from its own string form when kept; otherwise the copy keeps
                // the Id the new instance started with.
                copy.Id = new Guid(Id.ToString());
            }
            return copy;
        }

        /// <summary>
        /// Checks source and target for Reference Equality and String Representation Equality.
        /// </summary>
        public static bool operator ==(ItemNumber source, ItemNumber target)
        {
            // Null checks come before Equals, so a null on either side never reaches the instance
            // method.
            if (source is null && target is null)
            {
                return true;
            }

            if (source is null || target is null)
            {
                return false;
            }

            return source.Equals(target);
        }

        public static bool operator !=(ItemNumber source, ItemNumber target)
        {
            return !(source == target);
        }
        #endregion

        #region Private Call
        private void CalculateIfIsLot()
        {
            // Indices of the run of filled identifiers before the first blank one. Its maximum is
            // the last filled tier, so "01","02","  " selects Tiers[1] and its IsLot flag.
            var indexOfLastFilledIdentifier = Identifiers.TakeWhile(i => !string.IsNullOrWhiteSpace(i)).Select((_, i) => i).ToList();
            // No filled leading identifier, or no schema, means the number is not a lot.
            if (indexOfLastFilledIdentifier.Count > 0 && ItemNumberSchema != null)
            {
                var maxIndex = indexOfLastFilledIdentifier.Max();
                IsLot = ItemNumberSchema.Tiers[maxIndex].IsLot;
            }
            else
            {
                IsLot = false;
            }
        }

        /// <summary>
        /// Joins identifiers with the current separator and adds one trailing separator when there
        /// are fewer identifiers than tiers. With three tiers, "01","02" and "." give "01.02.".
        /// This expects a schema to be set.
        /// </summary>
        private void UpdateStringRepresentation()
        {
            // The guard keeps the StringRepresentation setter from re-parsing; the rewritten text
            // still raises its change notification.
            _dontRecalculateIdentifiers = true;
            var usedSeparator = this.GetUsedSeparator().ToString();
            StringRepresentation = string.Join(usedSeparator, Identifiers) + (Identifiers.Count == ItemNumberSchema.Tiers.Count ? string.Empty : usedSeparator);
            _dontRecalculateIdentifiers = false;
        }
        #endregion
    }
}
