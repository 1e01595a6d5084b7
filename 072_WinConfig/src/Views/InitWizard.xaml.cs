/*
 * Runs the setup wizard window on the view model it is given. Finish calls FinishUp and then
 * closes the window, and Cancel just closes it. Moving on from the page named appFreigaben first
 * awaits CreateRegCode and then CheckAppFreigaben.
 */
using System.Windows;
using Color = System.Windows.Media.Color;

using WinConfig.ViewModels;
using CommunityToolkit.Mvvm.Messaging;
using Microsoft.Extensions.DependencyInjection;
using System.Windows.Media;
using Calvario.Configuration;


namespace WinConfig.Views;
/// <summary>
/// Interaktionslogik für InitWizard.xaml
/// </summary>
public partial class InitWizard : Window
{
    InitWizardViewModel viewModel;
    public InitWizard(InitWizardViewModel initWizardViewModel)
    {
        InitializeComponent();
        viewModel = initWizardViewModel;
        DataContext = viewModel;
    }

    private void wizardControl_Finish(object sender, RoutedEventArgs e)
    {
        viewModel.FinishUp();
        this.Close();
    }

    private void wizardControl_Cancel(object sender, RoutedEventArgs e)
    { 
        this.Close();
    }

    /// <summary>
    /// The handler is async void because it is a WPF event handler. A false result from
    /// CreateRegCode only shows a message, and CheckAppFreigaben still runs.
    /// </summary>
    private async void wizardControl_Next(object sender, RoutedEventArgs e)
    {
        // The match is on the page's XAML Name, so renaming that page in the markup turns this
        // step off.
        if(wizardControl.SelectedWizardPage.Name == "appFreigaben")
        {
            var result = await viewModel.CreateRegCode();
            if (!result)
            {
                MessageBox.Show("Fehler in der RegCode Erstellung aufgetreten");
            }

            await viewModel.CheckAppFreigaben();

        }
        
    }
}
