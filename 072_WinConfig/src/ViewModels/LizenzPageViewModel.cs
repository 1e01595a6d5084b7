/*
 * Drives the license page: it loads the customer's app licenses, open approvals and per-app
 * employee releases into LizenzContainers, lets the user raise or lower the requested count per
 * app, and sends changed counts as license requests. LoadData first fills KundeNr and KundeGUID
 * synchronously, then starts the async loaders that add and update containers. The add and remove
 * commands edit AnzahlAntrag in place and set AntraegeChanged. LizenzenBeantragen compares
 * AnzahlAntrag with AppLizenzen.AnzahlLizenzen and calls AntragSchicken for each difference. A
 * negative count marks a demo license, and for non-employees reductions are limited by the booked
 * and released counts.
 */
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows;

using Ardalis.Result;

using BauAppServices.Client.Contract;

using Calvario.AdminServiceClient.Contract;

using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;

using Syncfusion.Data.Extensions;

using WinConfig.Contracts.Services;
using WinConfig.Helpers;
using WinConfig.Core.Models;

namespace WinConfig.ViewModels;

public partial class LizenzPageViewModel : ObservableObject
{
    #region Fields and properties
    private readonly IAdminServiceClient _administrationService;

    private readonly IBauAppServicesClient _bauAppServicesClient;
    private readonly ICustomerService _customerService;

    [ObservableProperty]
    private string kundeNr;

    [ObservableProperty]
    private string kundeGUID;

    [ObservableProperty]
    private bool godMode;

    /// <summary>
    /// Set to true by AddLizenz and RemoveLizenz after every click, even when RemoveLizenz refused
    /// the reduction.
    /// </summary>
    [ObservableProperty]
    private bool antraegeChanged;

    [ObservableProperty]
    public ObservableCollection<LizenzContainer> lizenzContainers = new ObservableCollection<LizenzContainer>();

    /// <summary>
    /// The four demo flags start true and are only cleared by LadeLizenzen when a license for the
    /// matching app code exists; LoadData does not reset them.
    /// </summary>
    [ObservableProperty]
    private bool photoAppDemoAvailable = true;

    [ObservableProperty]
    private bool dokuAppDemoAvailable = true;

    [ObservableProperty]
    private bool zeitAppDemoAvailable = true;

    [ObservableProperty]
    private bool arbeitszeitAppDemoAvailable = true;
    #endregion
    public LizenzPageViewModel(IAdminServiceClient administrationService, ICustomerService customerService, IBauAppServicesClient bauAppServicesClient)
    {
        _administrationService = administrationService;
        _customerService = customerService;
        _bauAppServicesClient = bauAppServicesClient;

        // daten aus der DB laden
        LoadData();

        // vorbelegen
        GodMode = _customerService.isCodexEmployee();
    }

    /// <summary>
    /// Replaces the collection rather than clearing it, so bindings get a change notification for
    /// LizenzContainers. LadeVelvelorDaten runs first because the loaders read KundeNr and
    /// KundeGUID. The other three are async void and hand control back at their first await.
    /// </summary>
    private void LoadData()
    {
        LizenzContainers = new ObservableCollection<LizenzContainer>();
        LadeVelvelorDaten();
        LadeLizenzen();
        LadeLizenzenApprovals();
        LadeAppFreigaben();
    }

    private async void LadeAppFreigaben()
    {
        // Looks up the customer's employees by KundeNr and uses their GUIDs to fetch app releases.
        // Each release raises AnzahlFreigabe by one on every container with the same AppCode, e.g.
        // two "T" releases add 2 to the "T" container.
        Result<List<VelvelorMitarbeiter>> result = await _bauAppServicesClient.GetMitarbeiterByKundeAsync(KundeNr, "1", "1", "WinConfig", "codex");
        if (result.IsSuccess)
        {
            List<string> mitarbeiterGuids = result.Value.Select(m => m.MitarbeiterGUID).ToList();
            Result<List<AppFreigabe>> appFreigabe = await _administrationService.GetListAppFreigabenByMitarbeiterGUIDsAsync(mitarbeiterGuids);
            if (appFreigabe.IsSuccess)
            {
                appFreigabe.Value.ToList().ForEach(appFreigabe =>
                {
                    LizenzContainers.ForEach(lizenzContainer =>
                    {
                        if (appFreigabe.AppCode == lizenzContainer.AppLizenzen.AppCode)
                        {
                            lizenzContainer.AnzahlFreigabe += 1;
                        }
                    });
                });
            }
        }
        else
        {
            MessageBox.Show("Fehler beim Laden der Mitarbeiter: " + string.Join(" ", result.Errors), "WinConfig - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
        }
    }

    [RelayCommand]
    private void AddLizenz(string appCode)
    {
        // für die angeklickte Lizenz die Anzahl um 1 erwöhen
        LizenzContainers.ForEach(lizenzContainer =>
        {
            if (lizenzContainer.LizenzCode == appCode)
            {
                // For non-employees a negative count (demo state) jumps to the number of released
                // employees, or to 1 if there are none, e.g. -1 with 3 releases becomes 3.
                // Otherwise the count goes up by one, so for an employee -1 becomes 0.
                if (!_customerService.isCodexEmployee() && lizenzContainer.AnzahlAntrag < 0)
                    lizenzContainer.AnzahlAntrag = lizenzContainer.AnzahlFreigabe > 0
                        ? lizenzContainer.AnzahlFreigabe
                        : 1;
                else
                    lizenzContainer.AnzahlAntrag += 1;
            }
        });

        AntraegeChanged = true;
    }

    [RelayCommand]
    private void RemoveLizenz(string appCode)
    {
        // für die angeklickte Lizenz die Anzahl um 1 reduzieren solange diese größer 0 ist
        LizenzContainers.ForEach(lizenzContainer =>
        {
            if (lizenzContainer.LizenzCode == appCode)
            {
                bool ok = true;
                // Non-employees may not reduce during a demo, nor drop below the booked count
                // AnzahlLizenzen or the number of released employees. For example, with 5 booked
                // and AnzahlAntrag 5, the step down to 4 is refused.
                if (!_customerService.isCodexEmployee())
                {
                    if (HatDemo(appCode) && lizenzContainer.AnzahlAntrag <= 0)
                    {
                        MessageBox.Show("Während der Testlaufzeit können keine Lizenzen reduziert werden.", "WinConfig");
                        ok = false;
                    }
                    else if (lizenzContainer.AppLizenzen.AnzahlLizenzen > (lizenzContainer.AnzahlAntrag - 1))
                    {
                        MessageBox.Show("Eine weitere Reduzierung der " + lizenzContainer.LizenzName + "-Lizenzen auf " + (lizenzContainer.AnzahlAntrag - 1) + " ist nicht möglich. Bitte kontaktieren Sie hierfür unseren Vertrieb.", "WinConfig", MessageBoxButton.OK, MessageBoxImage.Warning);
                        ok = false;
                    }
                    else if (lizenzContainer.AnzahlFreigabe > (lizenzContainer.AnzahlAntrag - 1))
                    {
                        MessageBox.Show("Reduzieren Sie die Ihren Mitarbeitern freigegebenen Lizenzen für diese App auf " + (lizenzContainer.AnzahlAntrag - 1) + ".", "WinConfig");
                        ok = false;
                    }
                }

                // Math.Max keeps the count at zero or above, e.g. an employee clicking at 0 stays
                // at 0.
                if (ok)
                {
                    // Anzahl um 1 reduzieren
                    lizenzContainer.AnzahlAntrag = Math.Max(lizenzContainer.AnzahlAntrag - 1, 0);
                }

                // Runs whether or not the reduction was allowed: for a demo app a count of 0 is
                // turned into -1, the value AddLizenz treats as the demo state.
                if (HatDemo(appCode) && lizenzContainer.AnzahlAntrag == 0)
                {
                    lizenzContainer.AnzahlAntrag = -1;
                }


            }
        });

        AntraegeChanged = true;
    }

    [RelayCommand]
    private void LizenzenBeantragen()
    {
        // The dialog defaults to No, so only an explicit Yes sends anything.
        if (MessageBox.Show("Diese Änderung ist eventuell kostenpflichtig. Möchten Sie die Lizenzänderungen wirklich bestellen? ", "Kostenpflichtige Lizenzänderung", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) == MessageBoxResult.Yes)
        {
            // über die lizenz container gehen und nur anträge schicken, die geändert wurden
            LizenzContainers.ForEach(lizenzContainer =>
            {
                // Only containers whose requested count differs from the booked count are sent.
                // AntragSchicken is async void, so the requests are started one after another
                // without waiting for replies.
                if (lizenzContainer.AppLizenzen.AnzahlLizenzen != lizenzContainer.AnzahlAntrag)
                {
                    AntragSchicken(lizenzContainer.AppLizenzen.AppCode, lizenzContainer.AppLizenzen.AppLizenzenGuid, lizenzContainer.AnzahlAntrag.ToString());
                }
            });
        }
    }

    [RelayCommand]
    private async void StartDemoForLicense(string appCode)
    {
        // LoadData runs even after a failed request and rebuilds the containers from the server.
        Result<LicenseResult?> result = await _administrationService.PostNewLicenseAsync(KundeGUID, appCode);
        if (!result.IsSuccess)
        {
            MessageBox.Show("Fehler beim Senden des Lizenzantrags! (E0005)", "WinConfig - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
        }
        LoadData();
    }

    // Lizenz beantragen
    private async void AntragSchicken(string appCode, string? appLizenzenGUID, string anzahl)
    {
        // Without an existing license GUID, a new license is posted and anzahl is not sent;
        // otherwise an approval with the new count is posted. E0001 and E0003 mark a failed call,
        // while E0002 and E0004 mark a reply with LicenseOK false, whose ErgebnisBeschreibung is
        // shown.
        if (appLizenzenGUID == null)
        {
            Result<LicenseResult?> result = await _administrationService.PostNewLicenseAsync(KundeGUID, appCode);
            if (!result.IsSuccess)
            {
                MessageBox.Show("Fehler beim Senden des Lizenzantrags! (E0001)", "WinConfig - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
            }
            else
            {
                if (result.Value!.LicenseOK == false)
                {
                    MessageBox.Show("Fehler beim Senden des Lizenzantrags! (E0002)\n " + result.Value.ErgebnisBeschreibung, "WinConfig - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                }
            }
        }
        else
        {
            Result<LicenseResult?> result = await _administrationService.PostNewLicenseApprovalAsync(appLizenzenGUID, anzahl);
            if (!result.IsSuccess)
            {
                MessageBox.Show("Fehler beim Senden des Lizenzantrags! (E0003)", "WinConfig - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
            }
            else
            {
                if (result.Value!.LicenseOK == false)
                {
                    MessageBox.Show("Fehler beim Senden des Lizenzantrags! (E0004)\n " + result.Value.ErgebnisBeschreibung, "WinConfig - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                }
            }
        }
    }

    /// <summary>
    /// Returns true when any container for appCode holds a negative booked count AnzahlLizenzen,
    /// which the commands treat as a demo license. It matches on AppLizenzen.AppCode, the same
    /// value LadeLizenzen copies into LizenzCode.
    /// </summary>
    private bool HatDemo(String appCode)
    {
        foreach (var lizenzContainer in LizenzContainers)
        {
            if (lizenzContainer.AppLizenzen.AppCode.Equals(appCode))
            {
                if (lizenzContainer.AppLizenzen.AnzahlLizenzen < 0)
                {
                    return true;
                }
            }
        }
        return false;
    }

    //Kundendaten aus der DB laden
    public void LadeVelvelorDaten()
    {
        KundeNr = _customerService.GetKundeNr();
        KundeGUID = _customerService.GetKundeGUID();
    }

    //Lizenzen aus der DB laden
    public async void LadeLizenzen()
    {
        // Builds one container per license. AnzahlAntrag starts equal to AnzahlLizenzen, so an
        // untouched container is skipped by LizenzenBeantragen; the display name comes from
        // GetAppName.
        Result<List<AppLizenzen>?> result = await _administrationService.GetLicensesByCustomerIDAsync(KundeGUID);
        if (result.IsSuccess)
        {
            foreach (var appLizenz in result.Value!)
            {

                LizenzContainer appViewContainer = new LizenzContainer();
                appViewContainer.AppLizenzen = appLizenz;
                appViewContainer.LizenzCode = appLizenz.AppCode;
                appViewContainer.AnzahlAntrag = appLizenz.AnzahlLizenzen;
                appViewContainer.LizenzName = CodexAppCode.GetAppName(appLizenz.AppCode);
                LizenzContainers.Add(appViewContainer);
                // Any license for code F, O, T or A clears the matching demo flag, whatever its
                // count.
                if (PhotoAppDemoAvailable && appLizenz.AppCode == "F")
                {
                    PhotoAppDemoAvailable = false;
                }
                if (DokuAppDemoAvailable && appLizenz.AppCode == "O")
                {
                    DokuAppDemoAvailable = false;
                }
                if (ZeitAppDemoAvailable && appLizenz.AppCode == "T")
                {
                    ZeitAppDemoAvailable = false;
                }
                if (ArbeitszeitAppDemoAvailable && appLizenz.AppCode == "A")
                {
                    ArbeitszeitAppDemoAvailable = false;
                }
            }
        }
        else
        {
            MessageBox.Show(String.Join(" ", result.Errors));
        }
    }

    public async void LadeLizenzenApprovals()
    {
        // For each approval, every container with the same AppLizenzenGuid stores the approval and
        // shows its NeueAnzahl as the requested count. A container with no matching approval keeps
        // the count set by LadeLizenzen.
        Result<LicenseResult?> result = await _administrationService.GetLicenseApprovalsByCustomerIDAsync(KundeGUID);
        if (result.IsSuccess)
        {
            if (result.Value!.AppLizenzApprovals != null)
            {
                foreach (var approval in result.Value!.AppLizenzApprovals)
                {
                    LizenzContainers.ForEach(lc =>
                        {
                            if (lc.AppLizenzen.AppLizenzenGuid == approval.AppLizenzenGuid)
                            {
                                lc.Approval = approval;
                                lc.AnzahlAntrag = approval.NeueAnzahl;
                            }
                        }
                    );
                }
            }
        }
        else
        {
            MessageBox.Show(String.Join(" ", result.Errors));
        }
    }
}
