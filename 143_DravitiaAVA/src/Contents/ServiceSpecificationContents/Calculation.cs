/*
 * Turns a text formula into a decimal result each time the formula changes. The Formula setter
 * calls Recalculate, which strips comments and hands the rest to a nested recursive-descent parser
 * that works in double precision. Recalculate then sets Result and Valid together, so the two
 * always describe the same formula. Each FormulaParser keeps its own cursor into the text, so one
 * instance serves exactly one parse.
 */
using System.Collections.ObjectModel;
using Dravitia.AVA.Abstracts;
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// One calculation row: a description and a formula whose result is computed on every change.
    /// Formulas know + - * / ^, parentheses, PI(), sqrt, sin, cos, tan (angles in gon, as REB
    /// uses them) and /* comments */, which count as nothing. A formula that can't be computed
    /// (an address reference, a syntax error) makes the calculation invalid.
    /// </summary>
    public class Calculation : IdElement
    {
        private string _description;
        private string _formula;
        private decimal _result;
        private bool _valid;

        public string Description
        {
            get => _description;
            set => SetProperty(ref _description, value);
        }

        public string Formula
        {
            get => _formula;
            set
            {
                // SetProperty returns false when the new text equals the old, so assigning the
                // same formula again does not recompute anything.
                if (SetProperty(ref _formula, value))
                {
                    Recalculate();
                }
            }
        }

        public decimal Result
        {
            get => _result;
            private set => SetProperty(ref _result, value);
        }

        public bool Valid
        {
            get => _valid;
            private set => SetProperty(ref _valid, value);
        }

        public ObservableCollection<Catalogue> ProjectCatalogues { get; } = new ObservableCollection<Catalogue>();

        public ObservableCollection<CatalogueReference> CatalogueReferences { get; } = new ObservableCollection<CatalogueReference>();

        private void Recalculate()
        {
            var expression = Regex.Replace(Formula ?? string.Empty, @"/\*.*?\*/", string.Empty, RegexOptions.Singleline);
            if (string.IsNullOrWhiteSpace(expression))
            {
                // A formula that is only a comment counts as zero; no formula at all is not valid.
                Valid = !string.IsNullOrWhiteSpace(Formula);
                Result = 0m;
                return;
            }
            try
            {
                // A fresh parser per run, because its position field is not reset between parses.
                var parser = new FormulaParser(expression);
                // The explicit double-to-decimal cast throws OverflowException for values outside
                // the decimal range; the catch below turns that into an invalid calculation as
                // well.
                Result = (decimal)parser.Parse();
                Valid = true;
            }
            catch (Exception e) when (e is FormatException || e is OverflowException)
            {
                // A failed formula always leaves Result at zero, so sums that skip invalid rows
                // and sums that add them give the same total.
                Result = 0m;
                Valid = false;
            }
        }

        /// <summary>
        /// Only Description and Formula are carried over, and the Formula setter recomputes Result
        /// and Valid on the copy. Without keepId the copy keeps the Id it was created with.
        /// </summary>
        public Calculation Copy(bool keepId)
        {
            var copy = new Calculation { Description = Description, Formula = Formula };
            if (keepId)
            {
                copy.Id = Id;
            }
            return copy;
        }

        /// <summary>
        /// Recursive descent: sum := product (('+'|'-') product)*, product := power (('*'|'/') power)*,
        /// power := unary ('^' power)?, unary := ('-'|'+') unary | atom.
        /// </summary>
        private class FormulaParser
        {
            private readonly string _text;
            /// <summary>
            /// Index of the next unread character; every Parse method moves it forward past what it
            /// consumed.
            /// </summary>
            private int _position;

            public FormulaParser(string text)
            {
                // Only space characters are removed, and commas become decimal points, so "1,5 *
                // 2" is read as "1.5*2" and gives 3.
                _text = text.Replace(" ", string.Empty).Replace(',', '.');
            }

            public double Parse()
            {
                var value = ParseSum();
                // Anything left unread after a full sum is an error, so "2)3" fails at ')' instead
                // of quietly giving 2.
                if (_position != _text.Length)
                {
                    throw new FormatException($"Unexpected '{_text[_position]}' at {_position}");
                }
                // Division by zero gives infinity and sqrt of a negative gives NaN; both surface
                // as OverflowException so Recalculate marks the formula invalid.
                if (double.IsNaN(value) || double.IsInfinity(value))
                {
                    throw new OverflowException();
                }
                return value;
            }

            /// <summary>
            /// Consumes the expected character only on a match, so callers can probe several
            /// alternatives in a row.
            /// </summary>
            private bool Accept(char c)
            {
                if (_position < _text.Length && _text[_position] == c)
                {
                    _position++;
                    return true;
                }
                return false;
            }

            private double ParseSum()
            {
                var value = ParseProduct();
                while (true)
                {
                    // The loop folds left to right, so "10-3-2" gives (10-3)-2 = 5.
                    if (Accept('+')) value += ParseProduct();
                    else if (Accept('-')) value -= ParseProduct();
                    else return value;
                }
            }

            private double ParseProduct()
            {
                var value = ParsePower();
                while (true)
                {
                    if (Accept('*')) value *= ParsePower();
                    else if (Accept('/')) value /= ParsePower();
                    else return value;
                }
            }

            /// <summary>
            /// The recursive call on the right makes powers right-associative: "2^3^2" is 2^(3^2) =
            /// 512.
            /// </summary>
            private double ParsePower()
            {
                var value = ParseUnary();
                return Accept('^') ? Math.Pow(value, ParsePower()) : value;
            }

            private double ParseUnary()
            {
                // Unary signs are read before '^' is checked, so "-2^2" is (-2)^2 = 4.
                if (Accept('-')) return -ParseUnary();
                if (Accept('+')) return ParseUnary();
                return ParseAtom();
            }

            private double ParseAtom()
            {
                if (Accept('('))
                {
                    var inner = ParseSum();
                    if (!Accept(')')) throw new FormatException("Missing ')'");
                    return inner;
                }
                var start = _position;
                while (_position < _text.Length && char.IsLetter(_text[_position])) _position++;
                if (_position > start)
                {
                    var name = _text.Substring(start, _position - start).ToLowerInvariant();
                    if (!Accept('(')) throw new FormatException($"Unknown name '{name}'");
                    // pi takes no argument and needs empty parentheses: "pi()" works, while
                    // "pi(1)" fails with a missing ')'.
                    var argument = name == "pi" ? 0d : ParseSum();
                    if (!Accept(')')) throw new FormatException("Missing ')'");
                    // 400 gon make a full turn, so sin(100) = sin(π/2) = 1.
                    const double gonToRadians = Math.PI / 200d;
                    switch (name)
                    {
                        case "pi": return Math.PI;
                        case "sqrt": return Math.Sqrt(argument);
                        case "sin": return Math.Sin(argument * gonToRadians);
                        case "cos": return Math.Cos(argument * gonToRadians);
                        case "tan": return Math.Tan(argument * gonToRadians);
                        default: throw new FormatException($"Unknown function '{name}'");
                    }
                }
                while (_position < _text.Length && (char.IsDigit(_text[_position]) || _text[_position] == '.')) _position++;
                // Reached when the atom starts with neither '(', a letter, a digit nor '.', for
                // example "*2" or an empty pair of parentheses.
                if (_position == start) throw new FormatException($"Number expected at {start}");
                // A run like "1.2.3" is collected whole and then rejected here with
                // FormatException.
                return double.Parse(_text.Substring(start, _position - start), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture);
            }
        }
    }
}
