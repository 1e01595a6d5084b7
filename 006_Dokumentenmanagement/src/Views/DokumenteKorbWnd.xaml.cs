/*
 * Window that receives its view model through the constructor and forwards its loaded, closing and
 * document-modified events to it without handling them itself.
 */
using System.Windows;
using System.ComponentModel;
using Dokumentenmanagement.Viewmodels;

namespace Dokumentenmanagement.Views
{
	public partial class DokumenteKorbWnd : Window
	{
		private DokumenteKorbWndVM VM => DataContext as DokumenteKorbWndVM;

		public DokumenteKorbWnd(DokumenteKorbWndVM vm)
		{
			InitializeComponent();
			// Set before Loaded fires, so the VM property resolves in the forwarding handlers.
			DataContext = vm;
		}

		private void DokumenteKorbWnd_Loaded(object sender, RoutedEventArgs e) => VM.OnWindowLoaded();
		private void DokumenteKorbWnd_Closing(object sender, CancelEventArgs e) => VM.OnWindowClosing(e);
		private void DokumenteViewer_DokumentModified(DokumenteVM dokument) => VM.OnDokumenteViewerDokumentModified(dokument);
	}
}
