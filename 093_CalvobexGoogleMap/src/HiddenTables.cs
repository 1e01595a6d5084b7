// Stand-ins for two tables that the map's files read by number and that are not in the repository: the page's
// function names of the directions service (StringResources) and the field positions of the KML event data
// (IndexTable). The code hides these values from a reader; they are not decoded or replaced here: a lookup fails.
using System;

namespace Calvobex.GoogleMap.Directions
{
    internal static class StringResources
    {
        internal static string Get(int id) => throw new NotSupportedException("The table of script names (" + id + ") is not in the repository.");
    }
}

namespace Calvobex.GoogleMap.Kml
{
    internal static class IndexTable
    {
        internal static int Get(int id) => throw new NotSupportedException("The table of field positions (" + id + ") is not in the repository.");
    }
}

namespace Calvobex.GoogleMap
{
    /// <summary>The default numbers of some display settings, read by number from a table that is not in the repository.</summary>
    internal static class ojgss
    {
        internal static double clptv(int id) => throw new NotSupportedException("The table of default values (" + id + ") is not in the repository.");
        internal static int clpts(int id) => throw new NotSupportedException("The table of default values (" + id + ") is not in the repository.");
    }
}

namespace Calvobex.GoogleMap
{
    /// <summary>
    /// The KML classes' property bodies, run by number through a table of members that is not in the repository
    /// (the code hides them); not decoded or replaced here: a call fails.
    /// </summary>
    internal static class ojgsz
    {
        internal static object clpts(int id, object type, object instance, object[] args) =>
            throw new NotSupportedException("The table of members (" + id + ") is not in the repository.");
    }
}

namespace Calvobex.GoogleMap
{
    /// <summary>Texts read by number (the vehicle types' script names) from a table that is not in the repository.</summary>
    internal sealed class HiddenStringTable
    {
        internal string this[int id] => throw new NotSupportedException("The table of texts (" + id + ") is not in the repository.");
    }
}
