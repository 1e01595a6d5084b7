/*
 * Constant relative paths of the admin service, all built as api/{area}/V1/{call}, with no leading
 * slash. Because they are const, the compiler copies each value into every calling assembly, so
 * changing a path only takes effect once the callers are rebuilt. Spelling and casing must match
 * the service exactly; the areas used are Registrierungsdaten, AppFreigaben, Device, User, Kunde,
 * Errorlog and License.
 */
namespace Calvario.Mapping;

/// <summary>
/// Paths of the admin web service, relative to AdminServiceClientConfiguration.Endpoint (which ends with "/"),
/// in the form of the licence call that 096 uses: api/{Bereich}/V1/{Aufruf}.
/// </summary>
public static class StringKeyHttpEndpoints
{
    /// <summary>
    /// Each constant's name equals the last segment of its path, e.g. GetRegistrierungsdatenByGuid
    /// ends in "/GetRegistrierungsdatenByGuid".
    /// </summary>
    public const string GetRegistrierungsdatenByGuid = "api/Registrierungsdaten/V1/GetRegistrierungsdatenByGuid";
    public const string GetListRegistrierungsdatenByCalvarioKundeGuid = "api/Registrierungsdaten/V1/GetListRegistrierungsdatenByCalvarioKundeGuid";
    public const string GetListRegistrierungsdatenByMitarbeiterGuid = "api/Registrierungsdaten/V1/GetListRegistrierungsdatenByMitarbeiterGuid";
    public const string InsertRegistrierungsdaten = "api/Registrierungsdaten/V1/InsertRegistrierungsdaten";
    public const string GetListAppFreigabenByMitarbeiterGuid = "api/AppFreigaben/V1/GetListAppFreigabenByMitarbeiterGuid";
    /// <summary>
    /// This path is spelled "GUIDs" while the line above uses "Guid"; the two segments differ in
    /// casing as well as in plural.
    /// </summary>
    public const string GetListAppFreigabenByMitarbeiterGUIDs = "api/AppFreigaben/V1/GetListAppFreigabenByMitarbeiterGUIDs";
    public const string PostAppFreigaben = "api/AppFreigaben/V1/PostAppFreigaben";
    public const string GetDevicesByUser = "api/Device/V1/GetDevicesByUser";
    public const string GetDeviceByUserID = "api/Device/V1/GetDeviceByUserID";
    public const string GetDeviceByID = "api/Device/V1/GetDeviceByID";
    public const string GetDevicesByCustomer = "api/Device/V1/GetDevicesByCustomer";
    /// <summary>
    /// This call and DeleteDeviceByID below are separate paths under the same Device area.
    /// </summary>
    public const string DeleteDeviceFromUserByID = "api/Device/V1/DeleteDeviceFromUserByID";
    public const string DeleteDeviceByID = "api/Device/V1/DeleteDeviceByID";
    public const string GetUserByID = "api/User/V1/GetUserByID";
    public const string DeleteUserByID = "api/User/V1/DeleteUserByID";
    /// <summary>
    /// The two User calls from here take the Post prefix, unlike the Get and Delete calls above.
    /// </summary>
    public const string PostInitializeLoginTables = "api/User/V1/PostInitializeLoginTables";
    public const string PostRegistration = "api/User/V1/PostRegistration";
    public const string GetKundeByKundeNr = "api/Kunde/V1/GetKundeByKundeNr";
    public const string GetAlleKunde = "api/Kunde/V1/GetAlleKunde";
    /// <summary>
    /// The area segment is written "Errorlog", with a lower-case "l".
    /// </summary>
    public const string GetAllErrorLogs = "api/Errorlog/V1/GetAllErrorLogs";
    /// <summary>
    /// The six License paths share one area; the Post calls come in pairs of New and Update.
    /// </summary>
    public const string GetLicensesByCustomerID = "api/License/V1/GetLicensesByCustomerID";
    public const string GetLicenseApprovalsByCustomerID = "api/License/V1/GetLicenseApprovalsByCustomerID";
    public const string PostNewLicense = "api/License/V1/PostNewLicense";
    public const string PostUpdateLicense = "api/License/V1/PostUpdateLicense";
    public const string PostNewLicenseApproval = "api/License/V1/PostNewLicenseApproval";
    public const string PostUpdateLicenseApproval = "api/License/V1/PostUpdateLicenseApproval";
}
