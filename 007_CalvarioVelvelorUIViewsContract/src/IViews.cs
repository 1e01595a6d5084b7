namespace Calvario.Velvelor.UI.Views.Contract
{
    // The view types of Calvario.Velvelor.UI.Views (149) as a host sees them.
    public interface IAnschriftView { }

    public interface IAufmassExportView { }

    public interface IFirmDatView { }

    public interface IPrjVorView { }
}
