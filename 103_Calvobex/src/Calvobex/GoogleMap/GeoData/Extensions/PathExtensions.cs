/*
 * Extension methods that encode Path values into coordinate strings and make copies of them. The
 * encode methods pass each path's LatLngs list to SerializeLatLng or SerializeLatLngPaths. The
 * copy methods build each new Path around a copy made by LatLngs.CopyTo, so the list versions fill
 * their result with new Path objects.
 */
using System.Collections.Generic;

namespace Calvobex.GoogleMap.GeoData.Extensions
{
    public static class PathExtensions
    {
        internal static string EncodePath(this Path path)
        {
            // Stays null when path is null, so callers get null rather than an exception.
            string result = null;
            if (path != null)
            {
                result = path.LatLngs.SerializeLatLng();
            }
            return result;
        }

        internal static string EncodePaths(this List<Path> paths)
        {
            List<List<LatLng>> urlFormatLatLngs = new List<List<LatLng>>();

            for (int i = 0; i < paths.Count; i++)
            {
                urlFormatLatLngs.Add(paths[i].LatLngs);
            }

            return urlFormatLatLngs.SerializeLatLngPaths();
        }

        public static void CopyFrom(this Path path, Path other)
        {
            if (other == null)
            {
                return;
            }

            // Copies into the existing LatLngs list, so the target keeps its own list reference.
            path.LatLngs.CopyFrom(other.LatLngs);
        }

        public static Path CopyTo(this Path path)
        {
            Path result = new Path(path.LatLngs.CopyTo());

            return result;
        }

        public static void CopyFrom(this List<Path> paths, List<Path> other)
        {
            if (other == null)
            {
                return;
            }

            // Clearing first means the target ends with exactly other.Count copies, for example 3
            // copies after copying a 3-path list into a 5-path one.
            paths.Clear();

            for (int i = 0; i < other.Count; i++)
            {
                paths.Add(other[i].CopyTo());
            }
        }

        public static List<Path> CopyTo(this List<Path> paths)
        {
            List<Path> result = new List<Path>();

            for (int i = 0; i < paths.Count; i++)
            {
                result.Add(paths[i].CopyTo());
            }

            return result;
        }
    }
}
