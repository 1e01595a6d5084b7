/*
 * Drives a setup wizard that checks local payroll data, uploads it through a two-pass sync, and
 * then lets the user grant apps to an employee and create a registration code for them. The
 * constructor stores its injected repositories and service clients and immediately calls loadData.
 * loadData fills the bound collections, runs the Lohnart and employee checks, and picks the
 * mandant that matches the configured FirmenNr. The Hochladen and HochladenFehler commands lead
 * into ExecuteHochladen, which provisions login data, runs the sync and, on success, loads the
 * remote Mitarbeiter list. Selecting a Mitarbeiter loads that employee's grants into four flags,
 * which GetAppCodes turns back into codes for CheckAppFreigaben; failures are reported through a
 * MessageBox followed by an early return.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Calvario.AdminServiceClient;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using Syncfusion.Licensing;
using System.Windows;
using System.Windows.Controls;
using System.Runtime.CompilerServices;
using System.Collections.ObjectModel;
using Common.VB.Data.Entities;
using Syncfusion.Data.Extensions;
using WinConfig.Core.Contracts.Repositories;
using Calvario.AdminServiceClient.Contract;
using Registrierungsdaten = Calvario.AdminServiceClient.Contract.Registrierungsdaten;
using BauAppServices.Client.Contract;
using WinConfig.Core.Contracts.Services;
using Microsoft.Extensions.DependencyInjection;
using Calvario.Configuration.Contract;
using WinConfig.Contracts.Services;
using WinConfig.Models;
using WinConfig.Core.Services;
using WinConfig.Helpers;
using Common.VB.Data.Repositories;
using Ardalis.Result;
using Microsoft.IdentityModel.Tokens;

namespace WinConfig.ViewModels
{
    public partial class InitWizardViewModel : ObservableObject
    {
        /// <summary>
        /// The settings instance is resolved by key, so the container must register ISettings under
        /// SettingsDb.VelvelorGlobal.
        /// </summary>
        public InitWizardViewModel(IVelvelorXVelvelorGlobalSichtRepository sichtenRepo,
            IVelvelorMitarbeiterRepository mitarbeiterRepo,
            IVelvelorLohnartRepository lohnartRepo,
            IVelvelorFirmaRepository firmaRepo,
            ICustomerService customerService,
            IAbgleichService abgleichService,
            IAdminServiceClient administrationServices,
            AppConfig appConfig,
            [FromKeyedServices(SettingsDb.VelvelorGlobal)] ISettings velvelorGlobalSettings,
            IBauAppServicesClient bauAppServices,
            IAppRegService appRegService)
        {
            _sichtenRepo = sichtenRepo;
            _lohnartRepo = lohnartRepo;
            _firmaRepo = firmaRepo;
            _mitarbeiterRepo = mitarbeiterRepo;
            _administrationService = administrationServices;
            _abgleichService = abgleichService;
            _customerService = customerService;
            _appConfig = appConfig;
            _velvelorGlobalSettings = velvelorGlobalSettings;
            _bauAppServices = bauAppServices;
            _appRegService = appRegService;

            // Runs last because loadData reads the repositories and _appConfig, so every field
            // must already be assigned.
            loadData();
        }
        private readonly IVelvelorXVelvelorGlobalSichtRepository _sichtenRepo;
        private readonly IVelvelorLohnartRepository _lohnartRepo;
        private readonly IVelvelorFirmaRepository _firmaRepo;
        private readonly IVelvelorMitarbeiterRepository _mitarbeiterRepo;
        private readonly IAdminServiceClient _administrationService;
        private readonly IAbgleichService _abgleichService;
        private readonly ICustomerService _customerService;
        private readonly IBauAppServicesClient _bauAppServices;
        private readonly AppConfig _appConfig;
        private readonly ISettings _velvelorGlobalSettings;
        private readonly IAppRegService _appRegService;

        /// <summary>
        /// The generated property raises change notifications only when the whole collection is
        /// replaced, which is how loadData assigns it.
        /// </summary>
        [ObservableProperty]
        private ObservableCollection<XVelvelorGlobalSicht> xVelvelorGlobalSichts = [];

        /// <summary>
        /// Becomes true only when checkLohnarten finds none of the four required Lohnart kinds
        /// missing.
        /// </summary>
        [ObservableProperty]
        private bool lohnartsCorrect = false;
        /// <summary>
        /// Items are added in place, which raises no notification; the UI learns about them through
        /// MissingLohnartsCaption.
        /// </summary>
        [ObservableProperty]
        private List<string> missingLohnarts = [];
        [ObservableProperty]
        private ObservableCollection<Lohnart> lohnarts = [];
        [ObservableProperty]
        private string missingLohnartsCaption = "";

        [ObservableProperty]
        private ObservableCollection<VelvelorMitarbeiter> mitarbeiter = [];

        /// <summary>
        /// Becomes true only when checkMitarbeiter sees at least one local employee.
        /// </summary>
        [ObservableProperty]
        private bool localMitarbeiterCorrect = false;
        [ObservableProperty]
        private ObservableCollection<Mitarbeiter> localMitarbeiter = [];

        /// <summary>
        /// checkData sets this to true only when both checks pass, and IgnoreDataCheckbox flips it
        /// so the user can override a failed check.
        /// </summary>
        [ObservableProperty]
        private bool dataCorrect = false;
        [ObservableProperty]
        private bool dataCheckContinue = false;

        /// <summary>
        /// These four flags mirror the grants of SelectedMitarbeiter, and GetAppCodes maps them
        /// back to the codes O, F, T and A.
        /// </summary>
        [ObservableProperty]
        private bool istPhotoAppFreigegeben = false;
        [ObservableProperty]
        private bool istDokuAppFreigegeben = false;
        [ObservableProperty]
        private bool istArbeitszeitAppFreigegeben = false;
        [ObservableProperty]
        private bool istZeitAppFreigegeben = false;

        /// <summary>
        /// loadData overwrites this with the result of FirstOrDefault, which is null when no entry
        /// matches, so ExecuteHochladen checks it for null.
        /// </summary>
        [ObservableProperty]
        private XVelvelorGlobalSicht selectedMandant = new();

        /// <summary>
        /// Assigning this runs the generated OnSelectedMitarbeiterChanged hook.
        /// </summary>
        [ObservableProperty]
        private VelvelorMitarbeiter selectedMitarbeiter = new();

        [ObservableProperty]
        private ObservableCollection<AppFreigabe> selectedMitarbeiterAppFreigabes = [];

        [ObservableProperty]
        private bool mitarbeiterAusgewaehlt = false;

        [ObservableProperty]
        private bool initializedFinished = false;

        /// <summary>
        /// The upload status flags: Loading is true while the sync runs, and afterwards exactly one
        /// of Erledigt or Fehler is set.
        /// </summary>
        [ObservableProperty]
        private bool datenHochladenErledigt = false;
        [ObservableProperty]
        private bool datenHochladenLoading = false;
        [ObservableProperty]
        private bool datenHochladenFehler = false;

        /// <summary>
        /// Both values are taken from the server response in CreateRegCode, not from the locally
        /// built record.
        /// </summary>
        [ObservableProperty]
        private string regCode = "";

        [ObservableProperty]
        private DateTime regCodeAblaufdatum;

        /// <summary>
        /// A null new value changes nothing, so the previous flags and MitarbeiterAusgewaehlt stay
        /// as they were.
        /// </summary>
        partial void OnSelectedMitarbeiterChanged(VelvelorMitarbeiter? oldValue, VelvelorMitarbeiter? newValue)
        {
            if (newValue != null)
            {
                MitarbeiterAusgewaehlt = true;
                // The lookup runs on the thread pool, so the flag properties are written from that
                // thread. The reset comes first, so an employee without grants shows every box
                // unchecked instead of the previous employee's grants.
                Task.Run(async () =>
                {
                    ResetAppFreigabes();
                    var selectedMitarbeiterAppFreigabes = await _administrationService.GetListAppFreigabenByMitarbeiterGuidAsync(newValue.MitarbeiterGUID);
                    // If the call fails or returns no value, all four flags stay false after the
                    // reset.
                    if (selectedMitarbeiterAppFreigabes.IsSuccess && selectedMitarbeiterAppFreigabes.Value != null)
                    {
                        SelectedMitarbeiterAppFreigabes = new ObservableCollection<AppFreigabe>(selectedMitarbeiterAppFreigabes.Value);
                        SelectedMitarbeiterAppFreigabes.ForEach(appFreigabe =>
                        {
                            // Codes other than these four are ignored, and a repeated code just
                            // sets the same flag again.
                            switch (appFreigabe.AppCode)
                            {
                                case "O":
                                    IstDokuAppFreigegeben = true;
                                    break;
                                case "A":
                                    IstArbeitszeitAppFreigegeben = true;
                                    break;
                                case "F":
                                    IstPhotoAppFreigegeben = true;
                                    break;
                                case "T":
                                    IstZeitAppFreigegeben = true;
                                    break;
                            }
                        });
                    }
                });
            }
        }

        private void ResetAppFreigabes()
        {
            IstDokuAppFreigegeben = false;
            IstArbeitszeitAppFreigegeben = false;
            IstPhotoAppFreigegeben = false;
            IstZeitAppFreigegeben = false;
        }
        

        /// <summary>
        /// The collections must be filled before checkData, because checkLohnarten and
        /// checkMitarbeiter read Lohnarts and LocalMitarbeiter.
        /// </summary>
        private void loadData()
        {
            XVelvelorGlobalSichts = new ObservableCollection<XVelvelorGlobalSicht>(_sichtenRepo.GetList());
            Lohnarts = new ObservableCollection<Lohnart>(_lohnartRepo.GetList());
            LocalMitarbeiter = new ObservableCollection<Mitarbeiter>(_mitarbeiterRepo.GetList());
            checkData();
            SelectedMandant = XVelvelorGlobalSichts.Where(sicht => sicht.FirmenNr == _appConfig.FirmenNr).FirstOrDefault();
        }

        /// <summary>
        /// This method only ever sets the two flags to true, so a failed check leaves earlier
        /// values untouched.
        /// </summary>
        private void checkData()
        {
            checkLohnarten();
            checkMitarbeiter();

            if (LohnartsCorrect && LocalMitarbeiterCorrect)
            {
                DataCorrect = true;
                DataCheckContinue = true;
            }
        }

        /// <summary>
        /// Scans every Lohnart once and records whether any is the default and whether any has
        /// LohnartTyp 2, 3 or 4. Each kind that is absent adds its label to MissingLohnarts. For
        /// example, a list with a default Lohnart and types 2 and 4 produces the caption
        /// "Schlechtwetter", and an empty list produces "Standardlohnart, Pause, Schlechtwetter,
        /// Fahrtzeit".
        /// </summary>
        private void checkLohnarten()
        {
            bool defaultLohnart = false;
            bool pauseLohnart = false;
            bool schlechtwetterLohnart = false;
            bool fahrtzeitenLohnart = false;
            Lohnarts.ForEach(lohnart =>
            {
                if (lohnart.IsDefault)
                {
                    defaultLohnart = true;
                }

                if (lohnart.LohnartTyp == 2)
                {
                    pauseLohnart = true;
                }

                if (lohnart.LohnartTyp == 3)
                {
                    schlechtwetterLohnart = true;
                }

                if (lohnart.LohnartTyp == 4)
                {
                    fahrtzeitenLohnart = true;
                }
            });

            if (!defaultLohnart)
            {
                MissingLohnarts.Add("Standardlohnart");
            }
            if (!pauseLohnart)
            {
                MissingLohnarts.Add("Pause");
            }
            if (!schlechtwetterLohnart)
            {
                MissingLohnarts.Add("Schlechtwetter");
            }
            if (!fahrtzeitenLohnart)
            {
                MissingLohnarts.Add("Fahrtzeit");
            }

            if (MissingLohnarts.Count == 0)
            {
                LohnartsCorrect = true;
            }

            // Setting the caption is what notifies the UI, because the list itself was changed in
            // place.
            MissingLohnartsCaption = String.Join(", ", MissingLohnarts);
        }

        /// <summary>
        /// An empty local employee table leaves LocalMitarbeiterCorrect false, so DataCorrect stays
        /// false unless the user overrides it.
        /// </summary>
        private void checkMitarbeiter()
        {
            if (LocalMitarbeiter.Count > 0)
            {
                LocalMitarbeiterCorrect = true;
            }
        }

        /// <summary>
        /// Builds the codes in the fixed order O, F, T, A from the four flags; the list is empty
        /// when no flag is set, and it is rebuilt on every call.
        /// </summary>
        private List<string> GetAppCodes()
        {
            var appCodes = new List<string>();
            if (IstDokuAppFreigegeben)
            {
                appCodes.Add("O");
            }
            if (IstPhotoAppFreigegeben)
            {
                appCodes.Add("F");
            }
            if (IstZeitAppFreigegeben)
            {
                appCodes.Add("T");
            }
            if (IstArbeitszeitAppFreigegeben)
            {
                appCodes.Add("A");
            }
            return appCodes;
        }

        public void FinishUp()
        {
        }

        /// <summary>
        /// Fetches the grants of every employee in Mitarbeiter and keeps those whose code is
        /// currently ticked as the old grants. It requests a license for each ticked code the
        /// customer lacks, then loads existing licenses and approvals. AppFreigabeChecker decides
        /// whether the ticked codes may be stored. If so, they are posted for SelectedMitarbeiter;
        /// otherwise the rejected codes are listed in a warning.
        /// </summary>
        public async Task CheckAppFreigaben()
        {
            // Mitarbeiter is the remote list filled by loadMitarbeiter, so it stays empty until an
            // upload has succeeded.
            var mitarbeiterGuids = Mitarbeiter.Select(singleMitarbeiter => singleMitarbeiter.MitarbeiterGUID).ToList();
            var appFreigabenResult = await _administrationService.GetListAppFreigabenByMitarbeiterGUIDsAsync(mitarbeiterGuids);
            if (!appFreigabenResult.IsSuccess)
            {
                MessageBox.Show($"Die Mitarbeiterfreigaben konnten nicht geladen werden." + string.Join(" ", appFreigabenResult.Errors), "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }
            var appFreigabenMitarbeiter = appFreigabenResult.Value.ToList();
            var newAppFreigabes = GetAppCodes();
            var oldAppFreigabes = appFreigabenMitarbeiter.Where(appFreigabe => newAppFreigabes.Contains(appFreigabe.AppCode)).ToList();

            var newAppFreigaben = GetAppCodes();

            var lizenzenKunde = await _administrationService.GetLicensesByCustomerIDAsync(_customerService.GetKundeGUID());
            if (!lizenzenKunde.IsSuccess)
            {
                MessageBox.Show("Fehler beim Laden der Lizenzen.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }
            // A license request is posted only for codes with no entry in the customer's licenses.
            // For example, with O and F ticked and the customer holding only F, only O is
            // requested.
            newAppFreigaben.ForEach(async appfreigabe =>
            {
                if (lizenzenKunde.Value.Where(lizenz => lizenz.AppCode == appfreigabe).ToList().Count == 0)
                {
                    var result = await _administrationService.PostNewLicenseAsync(_customerService.GetKundeGUID(), appfreigabe);
                    if (!result.IsSuccess)
                    {
                        MessageBox.Show("Fehler beim Senden des Lizenzantrags! E0005");
                    }
                }
            });
            var licenseApprovalsResult = await _administrationService.GetLicenseApprovalsByCustomerIDAsync(_customerService.GetKundeGUID());
            if (!licenseApprovalsResult.IsSuccess)
            {
                MessageBox.Show("Fehler beim Laden der Lizenz-Anträge.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }

            List<AppLizenzen> lizenzenKundeBestehend = licenseApprovalsResult.Value.AppLizenzs.ToList();
            List<AppLizenzenApproval> lizenznApproval = licenseApprovalsResult.Value.AppLizenzApprovals.ToList();
            List<string> invalidApprovals = new List<string>();
            // The out list receives the codes the checker rejected; it is used only for the
            // warning in the else branch.
            bool success = AppFreigabeChecker.CheckAppFreigabe(oldAppFreigabes, newAppFreigaben, lizenzenKundeBestehend, lizenznApproval, out invalidApprovals);

            if (success)
            {
                // Grants are stored for SelectedMitarbeiter alone, even though the old grants were
                // gathered for all listed employees.
                var postResult = await _administrationService.PostAppFreigabenAsync(SelectedMitarbeiter.MitarbeiterGUID, newAppFreigaben);
                if (!postResult.IsSuccess)
                {
                    MessageBox.Show($"Fehler beim Hochladen der App-Freigaben\n{String.Join("\n", postResult.Errors)}", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                    return;
                }
                // One license request is sent per stored code, and a failure is shown for that
                // code without stopping the others.
                newAppFreigaben.ForEach(async appCode =>
                {
                    var result = await _administrationService.PostNewLicenseAsync(_customerService.GetKundeGUID(), appCode);
                    if (!result.IsSuccess)
                    {
                        MessageBox.Show("Fehler beim Senden des Lizenzantrags für Lizenz " + appCode + ". " + result.Errors);
                    }
                });
            }
            else
            {
                MessageBox.Show("Fehler beim setzen der AppFreigaben für " + String.Join(", ", invalidApprovals) + ". Bitte führen Sie diese Freigabe im Reiter 'Mitarbeiter' erneut aus.", "Hinweis", MessageBoxButton.OK, MessageBoxImage.Warning);
            }
        }

        [RelayCommand]
        private void Hochladen()
        {
            // Uses the default hideAbgleich value of true.
            ExecuteHochladen();
        }

        /// <summary>
        /// Reads the customer's existing registration records and lets IAppRegService derive the
        /// next code from their codes. The expiry is today at midnight plus the configured number
        /// of days, so 14 days gives the date two weeks from today. A record for
        /// SelectedMitarbeiter is then inserted. Returns false if either server call fails and true
        /// otherwise; on success the bound RegCode fields are updated.
        /// </summary>
        public async Task<bool> CreateRegCode()
        {
            // Falls vorhandene Regcodes per Kunde abgefragt werden sollen, können sie mit folgender Abfrage abgerufen werden
            var previousRegCodes = await _administrationService.GetListRegistrierungsdatenByCalvarioKundeGuidAsync(_customerService.GetKundeGUID());

            if (!previousRegCodes.IsSuccess)
            {
                MessageBox.Show($"Fehler beim Einlesen der Registrierungsdaten\n{String.Join("\n", previousRegCodes.Errors)}", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return false;
            }

            var days = _appRegService.GetRegCodeExpirationDays();
            var newRegCodeExpirationDate = DateTime.Today.AddDays(days);
            // If the result has no value, an empty sequence is passed, so the service sees no
            // earlier codes.
            var nextRegCode = _appRegService.GetNextRegCode(previousRegCodes.Value?.Select(x => x.RegCode) ?? []);

            var registrierungsdatenNeu = new Registrierungsdaten
            {
                RegistierungsdatenGuid = Guid.NewGuid().ToString(),
                CalvarioKundeGuid = _customerService.GetKundeGUID(),
                FirmenNr = SelectedMitarbeiter.FirmenNr,
                MitarbeiterGuid = SelectedMitarbeiter.MitarbeiterGUID,
                MitarbeiterName = SelectedMitarbeiter.Name1,
                RegCode = nextRegCode,
                RegCodeAblaufdatum = newRegCodeExpirationDate,
                //In VelveLor ist im Feld Name1 oft ein Vorname mit Leerzeichen. Den Namen ohne Leerzeichen bei der Benutzernamensapproximation nehmen.
                BenutzerNameVorschlag = SelectedMitarbeiter.Name1?.Replace(" ", ""),
                ErstellDatum = DateTime.Now
            };

            var insertRegDataResult = await _administrationService.InsertRegistrierungsdatenAsync(registrierungsdatenNeu);

            if (!insertRegDataResult.IsSuccess)
            {
                // Validation messages are shown when there are any; otherwise the general error
                // list is shown.
                var errors = insertRegDataResult.ValidationErrors.Count() > 0 ? insertRegDataResult.ValidationErrors.Select(x => x.ErrorMessage) : insertRegDataResult.Errors;
                MessageBox.Show($"Fehler beim Hochladen der Registrierungsdaten\n{String.Join("\n", errors)}", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return false;
            }
            else
            {
                // A successful insert that returns no value still returns true but leaves RegCode
                // and RegCodeAblaufdatum unchanged.
                if (insertRegDataResult.Value != null)
                {
                    RegCode = insertRegDataResult.Value.RegCode;
                    if (insertRegDataResult.Value.RegCodeAblaufdatum != null)
                    {
                        // The returned expiry replaces the bound value only when the server sends
                        // one; otherwise the previous value remains.
                        RegCodeAblaufdatum = (DateTime)insertRegDataResult.Value.RegCodeAblaufdatum;
                    }
                }
            }
            return true;
        }

        [RelayCommand]
        private void IgnoreDataCheckbox()
        {
            // Each press reverts the previous one, so pressing twice restores the state computed
            // by checkData.
            DataCorrect = !DataCorrect;
        }

        [RelayCommand]
        private void HochladenFehler()
        {
            // Runs the upload again with hideAbgleich false, which is the value passed on to
            // RunAbgleich for a repeated sync.
            ExecuteHochladen(false);
        }

        /// <summary>
        /// Steps: flag the selected mandant for cloud sync, require a Firma record and the customer
        /// GUID and number, and create or reuse the sync login. It then makes sure some mandant is
        /// flagged and runs the sync twice, loading the remote employees after both passes succeed.
        /// As an async void method, it is started by the commands without being awaited.
        /// </summary>
        private async void ExecuteHochladen(bool hideAbgleich = true)
        {
            //hideAbgleich wird übergeben. Sollen die  Anzeigen / Abfragen nicht angez. werden, muss der Parameter hier initial true sein.
            //Sollen die Anzeigen / Abfragen bei einem nachträglichen Abgleich angezeigt werden, muss der Parameter false sein!

            if (SelectedMandant != null)
            {
                // This is saved before any other check, so the flag stays saved even if a later
                // step returns early.
                SelectedMandant.AbgleichCloud = true;

                _sichtenRepo.Update(SelectedMandant);
            }

            // Only the first Firma record is used; its Firmenname is sent as the company name when
            // the login tables are set up.
            var firma = _firmaRepo.GetList().FirstOrDefault();

            if (firma == null)
            {
                MessageBox.Show("Der Kundenname muss eingetragen werden.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }

            var kundeGuid = _customerService.GetKundeGUID();
            if (String.IsNullOrEmpty(kundeGuid))
            {
                MessageBox.Show("Die Codex-Kunden-GUID konnte nicht ermittelt werden.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }
            var kundeNr = _customerService.GetKundeNr();
            if (String.IsNullOrEmpty(kundeNr))
            {
                MessageBox.Show("Die Codex-KundenNr konnte nicht ermittelt werden.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }

            // The last argument is a new GUID on every call.
            var regPostResult = await _administrationService.PostInitializeLoginTablesAsync(kundeGuid, kundeNr, firma.Firmenname!, "Abgleich-Benutzerkonto", Guid.NewGuid().ToString());
            if (!regPostResult.IsSuccess)
            {
                MessageBox.Show($"Fehler beim Anlegen der Login-Daten für den Abgleich:\n{String.Join("\n", regPostResult.Errors)}", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }

            // When the server reports that registration did not succeed, the upload continues only
            // if a sync username is already stored locally. When it succeeds, the returned
            // username and password hash are written with machine scope.
            if (!regPostResult.Value.RegistrierungOK)
            {
                string abgleichBenutzername = "";
                // The return value is ignored, and the emptiness check on the out value decides
                // whether to abort.
                _velvelorGlobalSettings.TryReadSetting("AbgleichVelveLor", "Benutzername", out abgleichBenutzername);
                if (abgleichBenutzername.IsNullOrEmpty())
                {
                    MessageBox.Show($"{regPostResult.Value.ErgebnisBeschreibung}{Environment.NewLine}Es konnte kein Abgleich-Benutzername gefunden werden. Dies sollte nicht auftreten. Bitte wenden Sie sich an den Codex Support!", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                    return;
                }
            }
            else
            {
                _velvelorGlobalSettings.WriteSetting("AbgleichVelveLor", "Benutzername", regPostResult.Value.BenutzerName, UserScope.Machine);
                _velvelorGlobalSettings.WriteSetting("AbgleichVelveLor", "Passwort", regPostResult.Value.PasswortHash, UserScope.Machine);
            }

            // Re-reads the views; if none is flagged, for example because SelectedMandant was
            // null, every view whose FirmenNr matches the configured one is flagged and saved.
            var sichten = _sichtenRepo.GetList();

            if (sichten.Where(sicht => sicht.AbgleichCloud == true).ToList().Count() == 0)
            {
                sichten.ForEach(sicht =>
                {
                    if (sicht.FirmenNr == _appConfig.FirmenNr)
                    {
                        sicht.AbgleichCloud = true;
                        _sichtenRepo.Update(sicht);
                    }
                });
            }

            DatenHochladenLoading = true;
            // The two passes differ only in their second argument, true first and then false; the
            // second pass runs only if the first succeeds.
            var result = await _abgleichService.RunAbgleich(0, true, true, hideAbgleich, hideAbgleich);
            if (!result.IsSuccess)
            {
                DatenHochladenFehler = true;
                DatenHochladenLoading = false;
            }
            else
            {
                result = await _abgleichService.RunAbgleich(0, false, true, hideAbgleich, hideAbgleich);
                if (result.IsSuccess)
                {
                    DatenHochladenErledigt = true;
                    DatenHochladenLoading = false;
                    // Refreshes Mitarbeiter so that employee selection and CheckAppFreigaben see
                    // the uploaded employees.
                    loadMitarbeiter();
                }
                else
                {
                    DatenHochladenFehler = true;
                    DatenHochladenLoading = false;
                }
            }
        }

        /// <summary>
        /// If the call fails, the current list is kept. On success the list is cleared and
        /// refilled, leaving out anyone whose exit date has passed: an exit date of yesterday is
        /// skipped, while an exit date next month or no exit date is kept.
        /// </summary>
        private async void loadMitarbeiter()
        {
            var kundenNr = _customerService.GetKundeNr();
            var mitarbeiterResult = await _bauAppServices.GetMitarbeiterByKundeAsync(kundenNr, "1", "1", "WinConfig", "codex");
            if (mitarbeiterResult.IsSuccess)
            {
                Mitarbeiter.Clear();

                foreach (var mitarbeiter in mitarbeiterResult.Value)
                {
                    if (mitarbeiter.DatumAustritt != null && mitarbeiter.DatumAustritt <= DateTime.Now)
                    {
                        continue;
                    }
                    Mitarbeiter.Add(mitarbeiter);
                }
            }
        }
    }
}
