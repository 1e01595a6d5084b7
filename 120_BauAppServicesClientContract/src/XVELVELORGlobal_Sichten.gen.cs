/*
 * Holds one company record as a mutable data carrier with no behaviour. It is the element type of
 * the list that the company lookup in the client contract returns.
 */
using System;

namespace BauAppServices.Client.Contract
{
    public class XVELVELORGlobal_Sichten
    {
        public int RecordNr { get; set; }
        public int FirmenNr { get; set; }
        public string Firmenname { get; set; }
        /// <summary>
        /// These int properties are non-nullable, so each reads 0 until assigned.
        /// </summary>
        public int Firmen { get; set; }
        public int SAdres { get; set; }
        public int SArchi { get; set; }
        public int SInter { get; set; }
        public int SKunde { get; set; }
        public int SLiefe { get; set; }
        public int SArtik { get; set; }
        public int SLeist { get; set; }
        public int Projek { get; set; }
        public int Repara { get; set; }
        public int Nachka { get; set; }
        public int Statis { get; set; }
        public int Lagerd { get; set; }
        public int Mitarb { get; set; }
        public int Waren { get; set; }
        public string BearbeitetWer { get; set; }
        /// <summary>
        /// The timestamps are nullable and stay null when unset, while AbgleichCloud defaults to
        /// false.
        /// </summary>
        public System.Nullable<System.DateTime> BearbeitetWann { get; set; }
        public string AngelegtWer { get; set; }
        public System.Nullable<System.DateTime> AngelegtWann { get; set; }
        public bool AbgleichCloud { get; set; }
    }
}
