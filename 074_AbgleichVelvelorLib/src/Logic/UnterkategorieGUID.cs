/*
 * Holds fixed GUID texts, one per named document kind such as Angebot, Rechnung or Lieferschein.
 * They are const fields, so they can serve as switch case labels, and the compiler copies their
 * values into each place that uses them.
 */
namespace AbgleichVelvelor.Lib.Logic
{
    internal class UnterkategorieGUID
    {
#pragma warning disable CA1707
        /// <summary>
        /// These are plain strings, not Guid values, so comparing them with another GUID text only
        /// matches when case and hyphen layout are the same, unless both sides are parsed first.
        /// </summary>
        public const string Angebot = "aa181f3d-8a62-4c8f-8de6-489a380572f8";
        public const string Auftragsbestaetigung = "b89c4d2d-6e3b-4c25-86a8-fe9853bafa32";
        public const string Arbeitsauftrag = "f6e7755c-2b5d-4ba9-ae73-f273019b013d";
        public const string Lieferschein = "291d07b9-a58f-45a0-a47c-0e0a7627bb85";
        public const string Rechnung = "a02de6c0-031c-479d-90c2-8530f765d8db";
        public const string Gutschrift = "0bb19506-f5a5-4c53-8934-4b8d4faa26e7";
        public const string Bestellung = "fd977157-6fe8-42e5-833f-350d1d5f08dd";
        public const string Zeitvorgabeliste = "ae18347c-16c3-4ca3-a80f-29b4f6eb7731";
        public const string Materialauszug = "ff7b9284-3404-4a95-b1e3-73556dd2670f";
        public const string Einzelmaterialauflistung = "ffbe0165-5bcf-40dd-9604-1b6510a6b700";
        public const string Aufmasszaehlliste = "236c3974-f1af-42aa-9169-315848437ea2";
        public const string Aufmassergebnis = "7e46b280-a77a-4332-8c27-bb6d50a37344";
        public const string Subunternehmer = "f36f37a0-7d3b-42ee-a337-f31c88d1e9ea";
        public const string Kalkulation = "8678ad81-aa6a-42ca-a0df-b8357f8a9e70";
        public const string EFBPreisblatt = "f7ef7161-a7b2-4bb6-b5d6-99cffc78f0a2";
        public const string Deckungsbeitrag = "c4d08beb-be66-4904-8045-afa097eebdd9";
        public const string Beteiligtenliste = "0a040d21-983c-45a9-882e-c8a564541cc6";
        public const string Angebotserfassungsbogen = "31d1b89f-e2a2-49cb-87e8-a32db64b24f3";
        public const string Besuchsbericht = "43b553c8-2554-4e26-8c36-d8701e5414f0";
    }
}
