/*
 * Declares the asynchronous client operations for registration data, app releases, devices,
 * employees, customers, error logs and licences. Every method returns a Task of an Ardalis Result,
 * so callers check the Result status before they read Value. The payloads GeraeteResult,
 * LoginResult, KundeResult, LicenseResult and RegistrationResultExt also carry their own OK flag
 * and description inside that Result. Records are addressed by GUID strings or customer numbers
 * and never by their int Id.
 */
using Ardalis.Result;

namespace Calvario.AdminServiceClient.Contract;

public interface IAdminServiceClient
{
    #region Registrationsdaten
    /// ################################################## Registrationsdaten ################################################################
    Task<Result<Registrierungsdaten>> GetRegistrierungsdatenByGuidAsync(string regDatenGuid);
    Task<Result<List<Registrierungsdaten>>> GetListRegistrierungsdatenByCalvarioKundeGuidAsync(string calvarioKundeGuid);
    Task<Result<Registrierungsdaten>> InsertRegistrierungsdatenAsync(Registrierungsdaten regDaten);
    #endregion

    /// ################################################## AppFreigaben ################################################################

    Task<Result<List<AppFreigabe>>> GetListAppFreigabenByMitarbeiterGuidAsync(string mitarbeiterGuid);
    /// <summary>
    /// Batch form of the call above: it takes many employee GUIDs and returns one flat list of
    /// AppFreigabe.
    /// </summary>
    Task<Result<List<AppFreigabe>>> GetListAppFreigabenByMitarbeiterGUIDsAsync(IEnumerable<string> mitarbeiterGuids);

    /// ################################################## Gerät ################################################################

    Task<Result<List<MitarbeiterGeraet>>> GetDevicesByUserAsync(string mitarbeiterGuid);
    /// <summary>
    /// Singular counterpart of GetDevicesByUserAsync. It returns one MitarbeiterGeraet instead of a
    /// list.
    /// </summary>
    Task<Result<MitarbeiterGeraet>> GetDeviceByUserIDAsync(string mitarbeiterGuid);
    Task<Result<MobilGeraet>> GetDeviceByIDAsync(string mobilGeraetGUID);
    Task<Result<List<MobilGeraet>>> GetDevicesByCustomerAsync(string calvarioKundeGUID);
    /// <summary>
    /// Both delete variants take a device GUID and report the outcome through
    /// GeraeteResult.GeraetOK and its ErgebnisBeschreibung.
    /// </summary>
    Task<Result<GeraeteResult>> DeleteDeviceFromUserByIDAsync(string mobilGeraetGUID);
    Task<Result<GeraeteResult>> DeleteDeviceByIDAsync(string mobilGeraetGUID);

    /// ################################################## Mitarbeiter ################################################################

    Task<Result<MitarbeiterLogin>> GetUserByIDAsync(string mitarbeiterGUID);
    Task<Result<LoginResult>> DeleteUserByIDAsync(string mitarbeiterGUID); 
    Task<Result<List<Registrierungsdaten>>> GetListRegistrierungsdatenByMitarbeiterGuidAsync(string mitarbeiterGUID);
    /// <summary>
    /// Both setup calls return RegistrationResultExt, so the response can carry PasswortHash in
    /// addition to the base registration fields.
    /// </summary>
    Task<Result<RegistrationResultExt>> PostInitializeLoginTablesAsync(string calvarioKundeGUID, string kundeNr, string kundeName, string benutzername, string passwort);
    /// <summary>
    /// Registration is keyed by kundeNr, regCode and deviceID, not by a customer GUID; regCode
    /// corresponds to Registrierungsdaten.RegCode.
    /// </summary>
    Task<Result<RegistrationResultExt>> PostRegistrationAsync(string kundeNr, string regCode, string deviceID, string benutzername, string password);
    Task<Result<List<AppFreigabe>>> PostAppFreigabenAsync(string mitarbeiterGuid, IEnumerable<string> appCodes);


    /// ################################################## Kunde ################################################################

    Task<Result<KundeResult>> GetKundeByKundeNrAsync(string kundeNr);
    /// <summary>
    /// Returns one KundeResult instead of a list, so the customers come inside the payload.
    /// </summary>
    Task<Result<KundeResult>> GetAlleKundeAsync();

    /// ################################################## Diagnosis ################################################################

    Task<Result<List<Errorlog>>> GetAllErrorLogsAsync();

    /// ################################################## Lizenzen ################################################################
    Task<Result<List<AppLizenzen>>> GetLicensesByCustomerIDAsync(string calvarioKundeGUID);
    Task<Result<LicenseResult>> GetLicenseApprovalsByCustomerIDAsync(string calvarioKundeGUID);
    Task<Result<LicenseResult>> PostNewLicenseAsync(string calvarioKundeGUID,  string lizenzAppCode);
    /// <summary>
    /// anzahlLizenzen and ablaufDatum are passed as strings, although AppLizenzen stores them as
    /// int and DateTime?, so callers must format them as text.
    /// </summary>
    Task<Result<LicenseResult>> PostUpdateLicenseAsync(string appLizenzenGUID, string anzahlLizenzen, string ablaufDatum);
    Task<Result<LicenseResult>> PostNewLicenseApprovalAsync(string appLizenzenGUID, string anzahlLizenzen);
    /// <summary>
    /// approved is a string here, while AppLizenzenApproval.Approved is an int.
    /// </summary>
    Task<Result<LicenseResult>> PostUpdateLicenseApprovalAsync(string appLizenzenApprovalGUID, string anzahlLizenzen,string approved);

}
