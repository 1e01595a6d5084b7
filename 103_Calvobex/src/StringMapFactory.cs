/*
 * Builds and returns a new thread-safe string-to-string map filled with a fixed set of pairs
 * through repeated TryAdd calls, so each call gets its own instance.
 */
using System.Collections.Concurrent;
using System.Collections.Generic;

internal static class StringMapFactory
{
    internal static ConcurrentDictionary<string, string> CreateStringMap()
    {
        ConcurrentDictionary<string, string> result;
        var newone = new ConcurrentDictionary<string, string>();
        // TryAdd does not throw on a key that is already present: it returns false and keeps the
        // stored value. The results are ignored here, so for any repeated key the earliest pair
        // wins.
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        newone.TryAdd("", "");
        result = newone;
        return result;
    }
}
