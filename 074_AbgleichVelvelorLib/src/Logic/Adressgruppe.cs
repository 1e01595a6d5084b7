/*
 * Defines the address group codes as string constants and maps an address key to its group by the
 * key's prefix; All gathers every public const string by reflection, so a new code added here
 * joins the lookup with no other change.
 */
using System.Linq;
using System.Reflection;

namespace AbgleichVelvelor.Lib.Logic
{
    /// <summary>
    /// Adressgruppe als interface ist veraltet und wurde in diese Klasse verlegt.
    /// </summary>
    internal static class Adressgruppe
    {
        public static string[] All => typeof(Adressgruppe).GetFields(BindingFlags.Static | BindingFlags.Public | BindingFlags.FlattenHierarchy)
          .Where(fi => fi.IsLiteral && !fi.IsInitOnly).Select(c => (string)(c.GetValue(null) ?? "")).ToArray();

        public const string Kunde = "K";
        public const string Lieferant = "L";
        public const string Architekt = "A";
        public const string Interessent = "I";
        public const string Adresse = "S";
        public const string Mitarbeiter = "MA";
        
        /// <summary>
        /// No code is a prefix of another, so the order of All does not matter; e.g. "MA12" gives
        /// "MA", while a null or unmatched key gives "".
        /// </summary>
        public static string FromAdresseKey(string adresseKey) => All.FirstOrDefault( c => (adresseKey??"").StartsWith(c)) ?? "";
    }
}
