/*
 * Holds the image for the editor and guards closing. The view model decodes the raw bytes into a
 * frozen bitmap and keeps IsSaved. The window sets IsSaved once a save is reported, and App reads
 * it after the modal dialog returns. Saves go to the original path or to a free copy name. Closing
 * with unsaved edits asks first.
 */
using System;
using System.ComponentModel;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media.Imaging;
using CommunityToolkit.Mvvm.ComponentModel;
using Syncfusion.SfSkinManager;
using Syncfusion.Themes.Windows11Dark.WPF;
using Syncfusion.UI.Xaml.ImageEditor;
using static CodexImageEditor.Helpers.FileHelper;
using static CodexImageEditor.Helpers.ImageHelper;

namespace CodexImageEditor;

public partial class EditorWindowViewModel : ObservableObject {
    [ObservableProperty]
    private bool _isLoading;

    [ObservableProperty]
    private BitmapImage? _image;

    internal string ImagePath { get; private set; }
    internal bool IsSaved { get; set; }

    public EditorWindowViewModel(string imagePath, byte[] imageData) {
        ImagePath = imagePath;
        LoadImage(imageData);
    }

    private void LoadImage(string path) {
        IsLoading = true;

        Image = Load(path);

        IsLoading = false;
    }
    private void LoadImage(byte[] imageData) {
        IsLoading = true;

        Image = Convert(imageData);

        IsLoading = false;
    }
    private async void LoadImageAsync(string path) {
        await Task.Run(() => LoadImage(path));
    }
    private async void LoadImageAsync(byte[] imageData) {
        await Task.Run(() => LoadImage(imageData));
    }
}

/// <summary>
/// Uses the style registered for SfImageEditor, because a subclass would otherwise look up a style
/// keyed by its own type.
/// </summary>
public class ImageEditor : SfImageEditor {
    public ImageEditor() {
        SetResourceReference(StyleProperty, typeof(SfImageEditor));
    }
}
public partial class EditorWindow : Window {
    /// <summary>
    /// This cast is only valid after the constructor has set DataContext to the view model.
    /// </summary>
    private EditorWindowViewModel VM => (EditorWindowViewModel)DataContext;

    public EditorWindow(EditorWindowViewModel vm) {
        DataContext = vm;

        var windowsTheme = new Windows11DarkThemeSettings() {
            PrimaryBackground = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(227, 6, 19)) // CD-Rot
        };
        // Registered before InitializeComponent so the theme settings are in place when the XAML
        // elements are created.
        SfSkinManager.RegisterThemeSettings("Windows11Dark", windowsTheme);

        InitializeComponent();
    }

    /// <summary>
    /// Edits count as unsaved only until a save has been reported, and after that closing goes
    /// ahead without asking.
    /// </summary>
    private bool IsEdited() => imageEditor.IsImageEdited && !VM.IsSaved;

    private void EditorWindow_Closing(object sender, CancelEventArgs e) {
        if (IsEdited()) {
            MessageBoxResult result = MessageBox.Show($"Sie haben Änderungen gemacht, diese aber nicht gespeichert.\n\nMöchten Sie Ihre Änderungen vor dem Schließen speichern?",
                "Bild-Editor", MessageBoxButton.YesNoCancel, MessageBoxImage.Warning);

            // Yes cancels this close. Once the save reaches ImageEditor_ImageSaved, it marks the
            // image saved and calls Close again, and that close no longer prompts. No lets the
            // close proceed and discards the edits.
            if (result == MessageBoxResult.Yes) {
                imageEditor.Save(null, default, VM.ImagePath);
                e.Cancel = true;
            }
            if (result == MessageBoxResult.Cancel) {
                e.Cancel = true;
            }
        }
    }
    /// <summary>
    /// Any reported save, including a save as a copy, marks the session saved and closes the
    /// window, so App returns OkSaved.
    /// </summary>
    private void ImageEditor_ImageSaved(object sender, ImageSavedEventArgs e) {
        VM.IsSaved = true;
        Close();
    }
    private void ButtonSave_Click(object sender, RoutedEventArgs e) {
        imageEditor.Save(null, default, VM.ImagePath);
    }
    private void ButtonSaveAsCopy_Click(object sender, RoutedEventArgs e) {
        // The original file is left untouched. For example, photo.png is saved as photo-Kopie.png,
        // or as photo-Kopie-2.png if that name is taken.
        imageEditor.Save(null, default, GetCopyFileName(VM.ImagePath));
    }
    private void ButtonCancel_Click(object sender, RoutedEventArgs e) {
        Close();
    }

    private void ButtonSettings_Click(object sender, RoutedEventArgs e) {
        var settingsWindow = new SettingsWindow();
        settingsWindow.ShowDialog();
    }
}
