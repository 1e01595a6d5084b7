/*
 * Turns a raw integer status and response content into event data for place searches and place
 * detail lookups, parsing the content with PlaceResultParser and casting the status to
 * PlaceServiceStatusOption.
 */
using Calvobex.GoogleMap;
using Calvobex.GoogleMap.Places;
using Calvobex.GoogleMap.Places.Result;

internal static class PlaceEventArgsFactory
{
    // Unpacks the results of a given search
    internal static PlaceSearchServiceCompletedEventArgs CreateSearchEventArgs(int status, string content, bool hasNextPage)
    {
        // An integer with no matching enum member still casts without error and keeps its raw
        // numeric value.
        var statusOption = (PlaceServiceStatusOption)status;
        var results = PlaceResultParser.ParsePlaceResults(ValueProvider.hyq(1), content);
        var placeSearchCompleted = new PlaceSearchServiceCompletedEventArgs(statusOption, results, hasNextPage);
        return placeSearchCompleted;
    }

    // Unpacks the results of a search for a Place via PlaceID
    internal static PlaceDetailsServiceCompletedEventArgs CreateDetailsEventArgs(int status, string content)
    {
        var statusOption = (PlaceServiceStatusOption)status;
        // A detail lookup parses the content as one result, where a search parses it as a list.
        var result = PlaceResultParser.ParsePlaceResult(ValueProvider.hyq(1), content);
        var placeDetailsCompleted = new PlaceDetailsServiceCompletedEventArgs(statusOption, result);
        return placeDetailsCompleted;
    }
}
