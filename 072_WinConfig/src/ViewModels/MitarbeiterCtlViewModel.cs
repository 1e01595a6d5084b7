/*
 * Fetches a customer's companies and employees from the BauApp service and keeps three views of
 * the employees: all of them, an active subset, and the list actually displayed. The constructor
 * only reads the customer number and the employee flag. Loading happens when MitarbeiterLaden is
 * called, for example after the init wizard closes. FilteredMitarbeiter is the displayed list. The
 * filter toggle, the filter text and each reload all replace it.
 */
using BauAppServices.Client.Contract;
using Calvario.AdminServiceClient.Contract;
using Calvario.Configuration.Contract;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using Microsoft.Extensions.DependencyInjection;
using Syncfusion.Data.Extensions;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using WinConfig.Contracts.Services;
using WinConfig.Core.Contracts.Repositories;
using WinConfig.Core.Contracts.Services;
using WinConfig.Models;
using WinConfig.Views;
using XVelvelorGlobalSicht = Common.VB.Data.Entities.XVelvelorGlobalSicht;

namespace WinConfig.ViewModels;

public partial class MitarbeiterCtlViewModel : ObservableObject
{
    private readonly IVelvelorMitarbeiterRepository _mitarbRepo;
    private readonly IVelvelorFirmaRepository _firmaRepo;
    private readonly IBauAppServicesClient _bauappService;
    private readonly IAdminServiceClient _administrationService;
    private readonly ISettings _velvelorGlobalSettings;
    private readonly IAbgleichService _abgleichService;
    private readonly ICustomerService _customerService;
    private readonly AppConfig _appConfig;

    [ObservableProperty]
    private bool _databaseInitiated = false;

    [ObservableProperty]
    private bool _godMode = false;

    [ObservableProperty]
    private bool _ladeMitarbeiter = false;

    [ObservableProperty]
    private bool _ladeFirmen = false;

    [ObservableProperty]
    private string _kundeNr;

    [ObservableProperty]
    private string _mandantenAbgleichString = "1";

    [ObservableProperty]
    private string _mitarbeiterFilterText = "";

    private InitWizardViewModel _initWizardViewModel;

    #region MitarbeiterFirmung
    [ObservableProperty]
    private MitarbeiterFirma _selektierterMitarbeiter;

    /// <summary>
    /// Mitarbeiter holds every loaded employee. AktiveMitarbeiter holds only those with no past
    /// departure date whose company has AbgleichCloud set. MitarbeiterLaden clears and refills
    /// both.
    /// </summary>
    private ObservableCollection<MitarbeiterFirma> Mitarbeiter { get; } = new();
    private ObservableCollection<MitarbeiterFirma> AktiveMitarbeiter { get; } = new();

    [ObservableProperty]
    private ObservableCollection<MitarbeiterFirma> _filteredMitarbeiter;

    [ObservableProperty]
    private string _mitarbeiterFilterButtonText = "Alle Mitarbeiter anzeigen";

    /// <summary>
    /// MitarbeiterLaden fills this first, and employees are then matched to it by FirmenNr.
    /// </summary>
    private ObservableCollection<XVELVELORGlobal_Sichten> Firmen { get; } = new();

    #endregion

    public MitarbeiterCtlViewModel(
        IBauAppServicesClient bauappService,
        IVelvelorMitarbeiterRepository mitarbRepo,
        IVelvelorFirmaRepository firmaRepo,
        IAdminServiceClient administrationService,
        IAbgleichService abgleichService,
        [FromKeyedServices(SettingsDb.VelveLorGlobal)] ISettings velvelorGlobalSettings,
        ICustomerService customerService,
        AppConfig appConfig,
        InitWizardViewModel initWizardViewModel
    )
    {
        _mitarbRepo = mitarbRepo;
        _firmaRepo = firmaRepo;
        _bauappService = bauappService;
        _administrationService = administrationService;
        _velvelorGlobalSettings = velvelorGlobalSettings;
        _abgleichService = abgleichService;
        _customerService = customerService;
        _appConfig = appConfig;
        _initWizardViewModel = initWizardViewModel;

        LoadKundeNr();
    }

    [RelayCommand]
    private void UnselectMitarbeiter()
    {
        SelektierterMitarbeiter = null;
    }

    [RelayCommand]
    private void InitiateBauApp()
    {
        var initWizard = new InitWizard(_initWizardViewModel);
        initWizard.ShowDialog();
        // The reload uses the customer number read fresh from the customer service, not the stored
        // KundeNr.
        MitarbeiterLaden(_customerService.GetKundeNr());
    }

    public void LoadKundeNr()
    {
        var kundeNrString = _customerService.GetKundeNr();

        // If the number is empty, KundeNr and GodMode keep their previous values.
        if (string.IsNullOrEmpty(kundeNrString))
        {
            MessageBox.Show("Die Codex-Kunden-GUID konnte nicht ermittelt werden.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
            return;
        }

        KundeNr = kundeNrString;
        GodMode = _customerService.isCodexEmployee();
    }

    [RelayCommand]
    private void ToggleMitarbeiterFilter()
    {
        // Equal counts are taken to mean "all shown", so a reload returns to the active list.
        // Example: with 10 loaded and 6 active, the first toggle shows 10; the next sees 10 == 10
        // and reloads, giving 6. With no employees and a null list, 0 == 0 also reloads.
        if (Mitarbeiter.Count == (FilteredMitarbeiter?.Count ?? 0))
        {
            MitarbeiterLaden(KundeNr);
            MitarbeiterFilterButtonText = "Alle Mitarbeiter anzeigen";
        }
        else
        {
            FilteredMitarbeiter = [.. Mitarbeiter];
            MitarbeiterFilterButtonText = "Aktive Mitarbeiter anzeigen";
        }
    }

    private ObservableCollection<MitarbeiterFirma> FilterMitarbeiter(string filterText)
    {
        // Only active employees are searched. Each space- or comma-separated term narrows the
        // result further, and matching ignores case because both sides are uppercased. An empty
        // term from a double space matches everything. The text compared is built with string.Join
        // from Name1, Nummer and the company name.
        var result = AktiveMitarbeiter.AsEnumerable();
        var filters = filterText.Split([' ', ',']);
        foreach (var filter in filters)
            result = result.Where(m => string.Join(m.Mitarbeiter.Name1, m.Mitarbeiter.Nummer, m.Firma.Firmenname).ToUpper().Contains(filter.ToUpper()));

        return result.ToObservableCollection();
    }

    /// <summary>
    /// Because the method is async void, callers cannot await it. LadeMitarbeiter flags the load as
    /// in progress until the end.
    /// </summary>
    public async void MitarbeiterLaden(string kundeNr)
    {
        LadeMitarbeiter = true;

        // A failed company request clears DatabaseInitiated, but loading continues. The employee
        // result decides the final state.
        var firmenResult = await _bauappService.GetFirmenByKundeAsync(kundeNr, "1", "1", "WinConfig", "codex");
        if (firmenResult.IsSuccess)
        {
            Firmen.Clear();
            foreach (var firma in firmenResult.Value)
                Firmen.Add(firma);
        }
        else
            DatabaseInitiated = false;

        var mitarbeiterResult = await _bauappService.GetMitarbeiterByKundeAsync(kundeNr, "1", "1", "WinConfig", "codex");
        if (mitarbeiterResult.IsSuccess)
        {
            DatabaseInitiated = true;

            // Company membership for the active list is checked by company name, not by number.
            List<string> firmenNamenMitAbgleichCloud = Firmen.Where(firma => firma.AbgleichCloud).Select(firma => firma.Firmenname).ToList();

            Mitarbeiter.Clear();
            AktiveMitarbeiter.Clear();

            foreach (var mitarb in mitarbeiterResult.Value)
            {
                // An employee whose company is not in Firmen gets an empty company record, so the
                // model always has a company.
                var mitarbeiterFirma = Firmen.FirstOrDefault(x => x.FirmenNr == mitarb.FirmenNr) ?? new XVELVELORGlobal_Sichten();
                var mitarbeiterFirmaModel = new MitarbeiterFirma(kundeNr, mitarb, mitarbeiterFirma);

                Mitarbeiter.Add(mitarbeiterFirmaModel);

                // Example: a departure date of yesterday keeps the employee in Mitarbeiter but
                // leaves them out of AktiveMitarbeiter.
                if (mitarb.DatumAustritt.HasValue && mitarb.DatumAustritt <= DateTime.Now)
                    continue;

                if (firmenNamenMitAbgleichCloud.Contains(mitarbeiterFirma.Firmenname))
                    AktiveMitarbeiter.Add(mitarbeiterFirmaModel);
            }

            // The list is sorted by Name1. This replaces any text filter result, though
            // MitarbeiterFilterText is left unchanged.
            FilteredMitarbeiter = AktiveMitarbeiter
                .OrderBy(x => x.Mitarbeiter.Name1)
                .ToObservableCollection();
        }
        else if (string.Join(" ", mitarbeiterResult.Errors).Contains("7027"))
        {
            MessageBox.Show("Fehler beim Laden der Mitarbeiter: " + string.Join(" ", mitarbeiterResult.Errors));
        }

        // Selects the first employee of the full, unsorted list, or null when it is empty.
        if (Mitarbeiter is not null)
            SelektierterMitarbeiter = Mitarbeiter.FirstOrDefault();
        LadeMitarbeiter = false;
    }

    partial void OnMitarbeiterFilterTextChanged(string oldValue, string newValue)
    {
        // Blank text shows the AktiveMitarbeiter instance itself, in load order rather than sorted
        // by name.
        if (string.IsNullOrWhiteSpace(newValue))
            FilteredMitarbeiter = AktiveMitarbeiter;
        else
            FilteredMitarbeiter = FilterMitarbeiter(newValue);
    }
}
