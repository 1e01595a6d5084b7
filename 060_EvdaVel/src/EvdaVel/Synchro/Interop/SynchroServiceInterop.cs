/*
 * Exposes the synchronization service to COM clients through a fixed dispatch interface. Each
 * method asks SynchroServiceFactory for a service on every call and forwards its arguments
 * unchanged, so this class holds no state between calls. Failures come back to the caller in the
 * ref error-message string rather than as exceptions raised by this layer. Dates are the one
 * exception to plain forwarding: a missing .NET date and the OLE Automation zero date (30 Dec
 * 1899) are translated at this boundary in both directions.
 */
using EvdaVel.Shared.Classes;
using Microsoft.VisualBasic;
using System;
using System.Runtime.InteropServices;

namespace EvdaVel.Synchro.Interop {
    /// <summary>
    /// ClassInterfaceType.None suppresses the automatically generated class interface, so COM
    /// clients see only the explicit _SynchroServiceInterop interface and its stable dispatch IDs.
    /// </summary>
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid(ClassId)]
    [ComClass(ClassId, InterfaceId, EventsId)]
    public class SynchroServiceInterop: SynchroServiceInterop._SynchroServiceInterop {
        /// <summary>
        /// These three GUIDs identify the COM class, its interface and its event interface in the
        /// registry; changing any of them breaks clients and registrations that refer to the old
        /// value.
        /// </summary>
        public const string ClassId = "a3b900b3-da91-4b1f-9f47-eed3b4f78572";
        public const string EventsId = "eaaab766-0e73-4718-9587-69fc24c0918a";
        public const string InterfaceId = "c856d0cd-caa6-4430-a7f2-9257d5bd9448";

        /// <summary>
        /// Void wrappers like this one return nothing, so a caller detects failure only by
        /// inspecting prefstrErrMsg after the call.
        /// </summary>
        public void ArtikelLeistungenUploaden(int pintFirmenNr, string pstrGruppe, ref string prefstrErrMsg) {
            SynchroServiceFactory.Create().ArtikelLeistungenUploaden(pintFirmenNr, pstrGruppe, ref prefstrErrMsg);
        }

        public bool GetIstProjektPositionenSynchroAktiv(int pintFirmenNr, string pstrPrjNr, ref string prefstrErrMsg) {
            return SynchroServiceFactory.Create().GetIstProjektPositionenSynchroAktiv(pintFirmenNr, pstrPrjNr, ref prefstrErrMsg);
        }

        public bool GetIstProjektSynchroAktiv(int pintFirmenNr, string pstrPrjRepNr, bool pbolReparatur, ref string prefstrErrMsg) {
            return SynchroServiceFactory.Create().GetIstProjektSynchroAktiv(pintFirmenNr, pstrPrjRepNr, pbolReparatur, ref prefstrErrMsg);
        }

        /// <summary>
        /// Unlike the other members, this check takes no company number and passes a
        /// maintenance-project flag instead of the repair flag.
        /// </summary>
        public bool GetIstProjektSynchronisierbar(string pstrPrjNr, string pstrHNr, bool pbolWartungsProjekt, ref string prefstrErrMsg) {
            return SynchroServiceFactory.Create().GetIstProjektSynchronisierbar(pstrPrjNr, pstrHNr, pbolWartungsProjekt, ref prefstrErrMsg);
        }

        /// <summary>
        /// COM Date cannot carry a null value, so a missing synchronization date has to be mapped
        /// to some real date before it is returned.
        /// </summary>
        public DateTime GetProjektPositionenSynchroDatum(int pintFirmenNr, string pstrPrjNr, ref string prefstrErrMsg) {
            DateTime? res = SynchroServiceFactory.Create().GetProjektPositionenSynchroDatum(pintFirmenNr, pstrPrjNr, ref prefstrErrMsg);
            // Null becomes 30 Dec 1899 00:00, which is OLE Automation date 0, so a client reading
            // the result as a Date sees the value 0 rather than an error.
            return res == null ? new DateTime(1899, 12, 30, 0, 0, 0, 0) : (DateTime)res;
        }

        /// <summary>
        /// Shares the null-to-zero-date mapping with the positions variant; the repair flag is
        /// passed through unchanged.
        /// </summary>
        public DateTime GetProjektSynchroDatum(int pintFirmenNr, string pstrPrjRepNr, bool pbolReparatur, ref string prefstrErrMsg) {
            DateTime? res = SynchroServiceFactory.Create().GetProjektSynchroDatum(pintFirmenNr, pstrPrjRepNr, pbolReparatur, ref prefstrErrMsg);
            return res == null ? new DateTime(1899, 12, 30, 0, 0, 0, 0) : (DateTime)res;
        }

        public void ProjektPositionenSynchroAktivieren(int pintFirmenNr, string pstrPrjNr, ref string prefstrErrMsg) {
            SynchroServiceFactory.Create().ProjektPositionenSynchroAktivieren(pintFirmenNr, pstrPrjNr, ref prefstrErrMsg);
        }

        public void ProjektPositionenSynchroDeaktivieren(int pintFirmenNr, string pstrPrjNr, ref string prefstrErrMsg) {
            SynchroServiceFactory.Create().ProjektPositionenSynchroDeaktivieren(pintFirmenNr, pstrPrjNr, ref prefstrErrMsg);
        }

        public void ProjektPositionenSynchronisieren(int pintFirmenNr, string pstrPrjNr, ref string prefstrErrMsg) {
            SynchroServiceFactory.Create().ProjektPositionenSynchronisieren(pintFirmenNr, pstrPrjNr, ref prefstrErrMsg);
        }

        public void ProjektSynchroAktivieren(int pintFirmenNr, string pstrPrjRepNr, bool pbolReparatur, ref string prefstrErrMsg) {
            SynchroServiceFactory.Create().ProjektSynchroAktivieren(pintFirmenNr, pstrPrjRepNr, pbolReparatur, ref prefstrErrMsg);
        }


        public void ProjektSynchroDeaktivieren(int pintFirmenNr, string pstrPrjRepNr, bool pbolReparatur, ref string prefstrErrMsg) {
            SynchroServiceFactory.Create().ProjektSynchroDeaktivieren(pintFirmenNr, pstrPrjRepNr, pbolReparatur, ref prefstrErrMsg);
        }

        public void ProjektSynchronisieren(int pintFirmenNr, string pstrPrjRepNr, bool pbolReparatur, ref string prefstrErrMsg) {
            SynchroServiceFactory.Create().ProjektSynchronisieren(pintFirmenNr, pstrPrjRepNr, pbolReparatur, ref prefstrErrMsg);
        }

        public void SichtenUploaden(int pintFirmenNr, ref string prefstrErrMsg) {
            SynchroServiceFactory.Create().SichtenUploaden(pintFirmenNr, ref prefstrErrMsg);
        }

        public void TagesplanungUploaden(int pintFirmenNr, DateTime pdatMinDatum, DateTime pdatMaxDatum, ref string prefstrErrMsg) {
            // This reverses the outgoing convention: a client sending OLE date 0 means "no date".
            // That value becomes DateTime.MinValue rather than null, so the service always
            // receives a value for both bounds.
            DateTime? dateMin = pdatMinDatum == new DateTime(1899, 12, 30, 0, 0, 0, 0) ? DateTime.MinValue : pdatMinDatum;
            // The upper bound is handled independently; for example, a minimum of 0 with a real
            // maximum of 15 Mar sends MinValue and 15 Mar.
            DateTime? dateMax = pdatMaxDatum == new DateTime(1899, 12, 30, 0, 0, 0, 0) ? DateTime.MinValue : pdatMaxDatum;
            SynchroServiceFactory.Create().TagesplanungUploaden(pintFirmenNr, dateMin, dateMax, ref prefstrErrMsg);
        }

        /// <summary>
        /// This interface is the contract that COM clients bind to, and the class implements it
        /// explicitly.
        /// </summary>
        [ComVisible(true)]
        [Guid(InterfaceId)]
        public interface _SynchroServiceInterop {
            /// <summary>
            /// The DispIds 1 to 14 are the numbers that late-bound clients use to invoke each
            /// method; renumbering or reusing one makes existing callers invoke the wrong member.
            /// </summary>
            [DispId(1)]
            void ArtikelLeistungenUploaden(int pintFirmenNr, string pstrGruppe, ref string prefstrErrMsg);
            [DispId(2)]
            bool GetIstProjektPositionenSynchroAktiv(int pintFirmenNr, string pstrPrjNr, ref string prefstrErrMsg);
            [DispId(3)]
            bool GetIstProjektSynchroAktiv(int pintFirmenNr, string pstrPrjRepNr, bool pbolReparatur, ref string prefstrErrMsg);
            [DispId(4)]
            bool GetIstProjektSynchronisierbar(string pstrPrjNr, string pstrHNr, bool pbolWartungsProjekt, ref string prefstrErrMsg);
            [DispId(5)]
            DateTime GetProjektPositionenSynchroDatum(int pintFirmenNr, string pstrPrjNr, ref string prefstrErrMsg);
            [DispId(6)]
            DateTime GetProjektSynchroDatum(int pintFirmenNr, string pstrPrjRepNr, bool pbolReparatur, ref string prefstrErrMsg);
            [DispId(7)]
            void ProjektPositionenSynchroAktivieren(int pintFirmenNr, string pstrPrjNr, ref string prefstrErrMsg);
            [DispId(8)]
            void ProjektPositionenSynchroDeaktivieren(int pintFirmenNr, string pstrPrjNr, ref string prefstrErrMsg);
            [DispId(9)]
            void ProjektPositionenSynchronisieren(int pintFirmenNr, string pstrPrjNr, ref string prefstrErrMsg);
            [DispId(10)]
            void ProjektSynchroAktivieren(int pintFirmenNr, string pstrPrjRepNr, bool pbolReparatur, ref string prefstrErrMsg);
            [DispId(11)]
            void ProjektSynchroDeaktivieren(int pintFirmenNr, string pstrPrjRepNr, bool pbolReparatur, ref string prefstrErrMsg);
            [DispId(12)]
            void ProjektSynchronisieren(int pintFirmenNr, string pstrPrjRepNr, bool pbolReparatur, ref string prefstrErrMsg);
            [DispId(13)]
            void SichtenUploaden(int pintFirmenNr, ref string prefstrErrMsg);
            /// <summary>
            /// The DateTime parameters arrive as COM Dates, which is why the implementation checks
            /// for the zero date before forwarding them.
            /// </summary>
            [DispId(14)]
            void TagesplanungUploaden(int pintFirmenNr, DateTime pdatMinDatum, DateTime pdatMaxDatum, ref string prefstrErrMsg);

        }
    }
}
