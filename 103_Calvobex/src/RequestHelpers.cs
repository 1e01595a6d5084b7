/*
 * An internal class with no members, so it provides no behaviour.
 */
using Calvobex.GoogleMap.Directions.Request;

internal class RequestHelpers
{
}
