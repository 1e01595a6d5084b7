/*
 * Holds fixed GUID strings, one per named main category, as compile-time constants for use inside
 * this assembly.
 */
namespace AbgleichVelvelor.Lib.Logic
{
    /// <summary>
    /// Static and internal, so no instances exist and other assemblies cannot see these values.
    /// </summary>
    internal static class HauptkategorieGUID
    {
        /// <summary>
        /// The values are stored as strings rather than Guid values, so any string equality check
        /// against them depends on matching lowercase, hyphenated text without braces.
        /// </summary>
        public const string ProjektUebersicht = "cd144185-ff0b-49ce-b608-dbaf075ad3f2";
        public const string Notiz = "6f395e43-e4a0-4f07-ad28-d557f6e131ff";
        public const string Telefonnotiz = "39b039e6-6041-47e4-abc9-96fb7c7e8deb";
        public const string Sprachnotiz = "81b55d51-0d7d-4d02-8740-269396928923";
        public const string OPMahnung = "64e69b1d-6b95-4ae6-90f5-53702c605143";
        public const string Bild = "19164660-b828-4989-8e75-0acffad83b8b";
        public const string Mail = "8d258b37-519f-4b1d-901f-c42423340a03";
        public const string Brief = "4baad41a-5cc5-424f-b350-3d5790b844d9";
        public const string Bautagebuch = "f3bc4c24-1d50-4419-a0e6-93702d753ac4";
        public const string Besuch = "c760aad2-3f5f-4b37-9b80-bae5934c3f8f";
        public const string CAD = "d4f19d01-237b-4e54-82e7-4036cd58b3f3";
        public const string DokumenteAusDokuApp = "3b802fcf-8e65-488f-bdc3-45c9696e9b15";
        public const string Schriftverkehr = "c3125d2f-20e9-4b12-9557-6b8672e84965";
        public const string Gehaltszettel = "469c8783-5856-4a74-8f43-c64400bb1fb5";
        public const string Schulungen = "97291993-fd79-4b0a-8dd6-2b142f916d68";
        public const string Lieferscheine = "afb19171-d420-4ea5-a119-5a99a34a0440";
        public const string Eingangsrechnungen = "72b4779c-e949-4a26-809b-99849f7bb9b0";
    }
}
