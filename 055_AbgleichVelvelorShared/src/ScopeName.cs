/*
 * Holds a scope name as a client type, a setup version and an optional sub-scope, and converts it
 * to and from the text form "Type_vN_Sub". Equality, both operators and the hash code compare the
 * text from ToString, so they agree with one another.
 */
using System;
using System.Text.RegularExpressions;

namespace AbgleichVelvelor.Shared
{
    public class ScopeName : IEquatable<ScopeName>
    {
        public string ClientType { get; }
        public int SetupVersion { get; }
        public string SubScopeName { get; }

        public ScopeName(string clientType, int setupVersion) : this(clientType, setupVersion, "")
        {
        }

        public ScopeName(string clientType, int setupVersion, string subScopeName)
        {
            ClientType = clientType;
            SetupVersion = setupVersion;
            SubScopeName = subScopeName;
        }

        public static ScopeName FromString(string scopeName)
        {
            // The first group takes everything before the first underscore, the second takes the
            // digits after "_v", and the third takes whatever follows one optional underscore;
            // "Apps_v0" gives "Apps", 0 and "".
            var matches = Regex.Match(scopeName, @"([^_]*)_v(\d*)_?(.*)");

            string clientType = matches.Groups.Count > 1 ? matches.Groups[1].Value : "";

            int setupVersion = 0;
            if (matches.Groups.Count > 2)
            {
                // If no digits are found or they exceed the range of int, TryParse fails and
                // leaves the version at 0.
                int.TryParse(matches.Groups[2].Value, out setupVersion);
            }

            string subScopeName = matches.Groups.Count > 3 ? matches.Groups[3].Value : "";

            return new ScopeName(clientType, setupVersion, subScopeName);
        }

        public override string ToString()
        {
            // "Velvelor", 6 and "x" give "Velvelor_v6_x"; with no sub-scope this gives "Velvelor_v6".
            var scopeName = $"{ClientType}_v{SetupVersion}";

            if (!string.IsNullOrEmpty(SubScopeName))
            {
                scopeName = scopeName + "_" + SubScopeName;
            }

            return scopeName;
        }

        public bool Equals(ScopeName other)
        {
            if (other == null)
            {
                return false;
            }

            // Comparing text means "Velvelor_v06" parsed equals a new ScopeName("Velvelor", 6),
            // because both print as "Velvelor_v6".
            return string.Equals(ToString(), other.ToString());
        }

        public override bool Equals(object obj) => Equals(obj as ScopeName);

        public static bool operator ==(ScopeName a, ScopeName b)
        {
            if (a is null)
            {
                // Two null references are equal, while a null and a non-null reference are not.
                return b is null;
            }

            return a.Equals(b);
        }

        public static bool operator !=(ScopeName a, ScopeName b) => !(a == b);

        public override int GetHashCode() => ToString().GetHashCode();
    }
}
