using Calvobex.GoogleMap.Directions.Results;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

/// <summary>
/// Contains helper methods for converting data
/// </summary>
static class SegmentHelper
{
    #region Fields

    private const string SegmentOpen = "<;";
    private const string SegmentClose = ":>";
    private const int SegmentCount = 100;
    internal const string NotAvailableLabel = "N/A";

    /// <summary>
    /// The delimiter used for each layer
    /// </summary>
    private static readonly List<string> Segments;

    #endregion Fields

    #region Constructors

    /// <summary>
    /// Creates the static version
    /// </summary>
    static SegmentHelper()
    {
        Segments = new List<string>();

        for (int intCounter = 0; intCounter < 100; intCounter++)
        {
            Segments.Add(SegmentOpen + BoolToText(intCounter) + SegmentClose);
        }
    }

    #endregion Constructors

    #region Methods

    /// <summary>
    /// Gets the layer value
    /// </summary>
    internal static string GetSegment(int layer)
    {
        return Segments[layer];
    }

    /// <summary>
    /// Takes a string and generates a string array. This is done by
    /// splitting at instances of the layer delimiter within the string
    /// </summary>
    internal static string[] SplitBySegment(int inputLayer, string inputString)
    {
        string[] stringArray = null;

        bool bResult = inputString != null;

        if (bResult)
        {
            // Generate a string array from the delimiter
            stringArray = inputString.Split(
                                new string[] { GetSegment(inputLayer) },
                                StringSplitOptions.RemoveEmptyEntries);
        }

        return stringArray;
    }

    #region ToString()
    /// <summary>
    /// Converts a strig into a valid string
    /// </summary>
    internal static string DefaultIfEmpty(string inputString) => string.IsNullOrEmpty(inputString) ? NotAvailableLabel : inputString;

    /// <summary>
    /// Converts an bool into a valid string
    /// </summary>
    internal static string BoolToText(bool? inputBool)
    {
        return inputBool.HasValue ?
            inputBool.Value.ToString(CultureInfo.InvariantCulture) :
            string.Empty;
    }

    /// <summary>
    /// Converts a nullable integer into a valid string
    /// </summary>
    internal static string BoolToText(int? inputInt)
    {
        return inputInt.HasValue ?
            inputInt.Value.ToString(CultureInfo.InvariantCulture) :
            string.Empty;
    }

    /// <summary>
    /// Converts a nullable double into a valid string
    /// </summary>
    internal static string BoolToText(double? inputDouble)
    {
        return inputDouble.HasValue ?
            inputDouble.Value.ToString(CultureInfo.InvariantCulture) :
            string.Empty;
    }

    /// <summary>
    /// Converts a list into a delimited string
    /// </summary>
    internal static string JoinSegments(int inputLayer, List<string> inputList)
    {
        string stringDelimiter = null;
        int indexCounter = -1;
        bool bMore = inputList == null ? false : (0 < inputList.Count);

        if (!bMore)
        {
            return NotAvailableLabel;
        }

        StringBuilder strBuilder = new StringBuilder();

        for (; (++indexCounter) < inputList.Count; )
        {
            if (stringDelimiter == null)
            {
                stringDelimiter = GetSegment(inputLayer);
            }
            else
            {
                strBuilder.Append(stringDelimiter);
            }

            strBuilder.Append(DefaultIfEmpty(inputList[indexCounter]));
        }

        return strBuilder.ToString();
    }
    #endregion ToString()

    #region Parse()

    /// <summary>
    /// Parses the input string for a bool value
    /// </summary>
    internal static bool? ParseNullableBool(string stringBool) =>
        !stringBool.Equals(NotAvailableLabel) ? bool.Parse(stringBool) : (bool?)null;

    /// <summary>
    /// Converts the input string into a valid int?
    /// </summary>
    internal static int? ParseNullableInt(string stringInt) =>
        !stringInt.Equals(NotAvailableLabel) ?
            int.Parse(stringInt, CultureInfo.InvariantCulture) :
            (int?)null;

    /// <summary>
    /// Converts the input string into a valid list of ints. Note that the string
    /// is checked for its validity before being returned
    /// </summary>
    internal static List<int> ParseIntList(int inputLayer, string inputString)
    {
        List<int> intList = null;

        if (inputString.Equals(NotAvailableLabel))
        {
            return null;
        }

        string[] stringArray = SplitBySegment(inputLayer, inputString);

        bool bResult = stringArray.Length == 0 ? true : false;

        if (bResult)
        {
            return null;
        }

        intList = new List<int>();

        for (int index = 0; index < stringArray.Length; ++index)
        {
            var value = ParseNullableInt(stringArray[index]);

            bResult = value.HasValue ? true : false;

            if (bResult)
            {
                intList.Add(value.Value);
            }
        }

        bResult = intList.Count == 0 ? true : false;

        return bResult ? null : intList;
    }

    /// <summary>
    /// Converts the input string into a valid double?
    /// </summary>
    internal static double? ParseNullableDouble(string stringDouble) =>
        !stringDouble.Equals(NotAvailableLabel) ?
            double.Parse(stringDouble, CultureInfo.InvariantCulture) :
            (double?)null;

    internal static string NullIfPlaceholder(string stringInput) =>
        !stringInput.Equals(NotAvailableLabel) ? stringInput : null;

    /// <summary>
    /// Converts the input string into a list
    /// </summary>
    internal static List<string> SplitToStringList(int inputLayer, string inputString)
    {
        List<string> stringList = null;

        if (inputString.Equals(NotAvailableLabel))
        {
            return null;
        }

        string[] stringArray = SplitBySegment(inputLayer, inputString);

        bool bResult;

        stringList = new List<string>();

        for (int index = 0; index < stringArray.Length; ++index)
        {
            string stringValue = NullIfPlaceholder(stringArray[index]);

            bResult = ((object)stringValue) != null;

            if (bResult)
            {
                stringList.Add(stringValue);
            }
        }

        bResult = stringList.Count == 0 ? true : false;

        return bResult ? null : stringList;
    }
    #endregion Parse()

    #endregion Methods
}
