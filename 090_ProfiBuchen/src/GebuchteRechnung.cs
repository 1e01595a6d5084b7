/*
 * Holds one booked invoice row for data binding. Each setter stores its value and raises
 * PropertyChanged for itself and for any computed property that reads it, so bound views of
 * Lieferant and ShowPDFIcon refresh too. The constructor fills every field and subscribes the row
 * to DokuMan's editor-closed event. It then looks up the archived file, whose name sets XRechnung.
 * EditPDFCommand opens the archived document in the editor. When the editor closes with an OK code
 * for this row's document, the callback passed to the constructor is called with OPBuchungsNr.
 */
using Dokumentenmanagement;
using Dokumentenmanagement.API;
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace ProfiBuchen {
  internal class GebuchteRechnung : INotifyPropertyChanged {
    /// <summary>
    /// Callback from the constructor, which may be null. It is called only after the editor closed
    /// with ccOk for this row's ArchivDMSGUID.
    /// </summary>
    private PDFEditorChangedEventHandler PDFEditorChangedEvent;

    public delegate void PDFEditorChangedEventHandler(int opNr);

    public RelayCommand EditPDFCommand { get; set; }

    public IDokumentenmanagement DokuMan { get; }

    /// <summary>
    /// Also raises Lieferant, because that text is built from this value. The street, PLZ and Ort
    /// setters do the same.
    /// </summary>
    public string LieferantName { get { return _lief; }
      set {
        _lief = value;
        OnPropertyChanged("LieferantName");
        OnPropertyChanged("Lieferant");
      }
    }

    public DateTime? Datum { get { return _datum; }
      set {
        _datum = value;
        OnPropertyChanged("Datum");
      }
    }

    public string Status { get { return _status; }
      set {
        _status = value;
        OnPropertyChanged("Status");
      }
    }

    /// <summary>
    /// Also raises ShowPDFIcon, which is computed from this GUID.
    /// </summary>
    public string ArchivDMSGUID { get { return _archivGuid; }
      set {
        _archivGuid = value;
        OnPropertyChanged("ArchivDMSGUID");
        OnPropertyChanged("ShowPDFIcon");
      }
    }

    public int OPBuchungsNr { get { return _opNr; }
      set {
        _opNr = value;
        OnPropertyChanged("OPBuchungsNr");
      }
    }

    public string RechnungsNr { get { return _rechnr; }
      set {
        _rechnr = value;
        OnPropertyChanged("RechnungsNr");
      }
    }

    public string LieferantNr { get { return _liefnr; }
      set {
        _liefnr = value;
        OnPropertyChanged("LieferantNr");
      }
    }

    public double Betrag { get { return _betrag; }
      set {
        _betrag = value;
        OnPropertyChanged("Betrag");
      }
    }

    public double MWSt { get { return _mwst; }
      set {
        _mwst = value;
        OnPropertyChanged("MWSt");
      }
    }

    public int UserNr { get { return _usernr; }
      set {
        _usernr = value;
        OnPropertyChanged("UserNr");
      }
    }

    public string LieferantStrasse { get { return _liefstrasse; }
      set {
        _liefstrasse = value;
        OnPropertyChanged("LieferantStrasse");
        OnPropertyChanged("Lieferant");
      }
    }

    public string LieferantPLZ { get { return _liefplz; }
      set {
        _liefplz = value;
        OnPropertyChanged("LieferantPLZ");
        OnPropertyChanged("Lieferant");
      }
    }

    public string LieferantOrt { get { return _liefort; }
      set {
        _liefort = value;
        OnPropertyChanged("LieferantOrt");
        OnPropertyChanged("Lieferant");
      }
    }

    /// <summary>
    /// Read-only address built from the four supplier parts. For example, name "N", street "S", PLZ
    /// "12345" and Ort "O" give "N", "S" and "12345 O" on three lines. A null part concatenates as
    /// empty text.
    /// </summary>
    public string Lieferant {
      get {
        return LieferantName + Environment.NewLine + LieferantStrasse + Environment.NewLine + LieferantPLZ + " " + LieferantOrt;
      }
    }

    public string Buchungsart { get { return _buchungsart; }
      set {
        _buchungsart = value;
        OnPropertyChanged("Buchungsart");
      }
    }

    private string _lief = "";

    /// <summary>
    /// Starts as DateTime.MinValue rather than null. The constructor overwrites it with the passed
    /// date, which may be null.
    /// </summary>
    private DateTime? _datum = DateTime.MinValue;

    private string _status = "";

    private string _archivGuid = "";

    private string _rechnr = "";

    private string _liefnr = "";

    private string _liefstrasse = "";

    private string _liefplz = "";

    private string _liefort = "";

    private string _buchungsart = "";
    private int _opNr;
    private double _betrag;
    private double _mwst;
    private int _usernr;
    private bool _xRechnung;
    private string _filename;

    public bool XRechnung {
      get { return _xRechnung; }
      set {
        _xRechnung = value;
        OnPropertyChanged("XRechnung");
        OnPropertyChanged("ShowPDFEditor");
      }
    }

    /// <summary>
    /// True only for a non-XML document with a non-empty archive GUID. With a GUID set, Filename
    /// "a.pdf" gives true and "a.xml" gives false.
    /// </summary>
    public bool ShowPDFIcon { get { return !XRechnung && !string.IsNullOrEmpty(ArchivDMSGUID); } }

    public string Filename {
      get { return _filename; }
      set {
        _filename = value;
        OnPropertyChanged("Filename");
        // Case-insensitive suffix test: "Beleg.xml" and "BELEG.XML" set XRechnung to true,
        // "Beleg.pdf" sets it to false.
        XRechnung = _filename.ToUpper().EndsWith(".XML");
      }
    }

    /// <summary>
    /// Every value goes through its setter, so each assignment raises PropertyChanged even though
    /// no listener can be attached yet.
    /// </summary>
    public GebuchteRechnung(int opNr, string rechnungsNr, string lieferantnr, string lieferantname, string lieferantstrasse, string lieferantplz, string lieferantort, DateTime? datum, double betrag, double mwst, string status, int usernr, string archivDMSGUID, string buchungsart,
      IDokumentenmanagement dokuMan, PDFEditorChangedEventHandler editorClosedEventHandler) {
      OPBuchungsNr = opNr;
      RechnungsNr = rechnungsNr;
      LieferantNr = lieferantnr;
      LieferantName = lieferantname;
      LieferantStrasse = lieferantstrasse;
      LieferantPLZ = lieferantplz;
      LieferantOrt = lieferantort;
      Datum = datum;
      Betrag = betrag;
      MWSt = mwst;
      Status = status;
      Buchungsart = buchungsart;
      UserNr = usernr;
      ArchivDMSGUID = archivDMSGUID;
      DokuMan = dokuMan;
      // Receives every editor-closed event of DokuMan, and CodexEditorClosedEvent filters them by
      // GUID. DokuMan must be assigned before this line.
      DokuMan.CodexEditorClosed += CodexEditorClosedEvent;
      PDFEditorChangedEvent = editorClosedEventHandler;
      EditPDFCommand = new RelayCommand(o => { EditPDF(); }, o => { return true; });
      // Runs last because the lookup uses ArchivDMSGUID, which is set above. Through the Filename
      // setter, the result also sets XRechnung.
      Filename = DokuMan.GetDokumentDatei(ArchivDMSGUID);
    }

    /// <summary>
    /// Opens the archived document in the editor and shows DokuMan.LastError if it is non-empty
    /// afterwards. The outcome of editing arrives later through CodexEditorClosedEvent.
    /// </summary>
    private void EditPDF() {
      DokuMan.DokumentEditorOeffnen(ArchivDMSGUID);
      if (!string.IsNullOrEmpty(DokuMan.LastError)) {
        System.Windows.Forms.MessageBox.Show(DokuMan.LastError);
      }
    }

    /// <summary>
    /// Ignores any close with an exit code other than ccOk and any close of a different document,
    /// so only the matching row's callback fires.
    /// </summary>
    private void CodexEditorClosedEvent(string dokumentGUID, int exitCode) {
      if (exitCode == (int)CodexEditorExitCode.ccOk) {
        if (ArchivDMSGUID == dokumentGUID) {
          PDFEditorChangedEvent?.Invoke(OPBuchungsNr);
        }
      }
    }

    /// <summary>
    /// Event wird feuert, wenn Aenderung in den Daten geschieht
    /// </summary>
    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// Methode zum Feuern des PropertyChanged Event fuer die angegebene Property
    /// </summary>
    /// <param name="name"></param>
    protected void OnPropertyChanged([CallerMemberName] string name = null) {
      // An exception thrown by a listener is shown in an error box instead of propagating to the
      // setter that raised the change.
      try {
        PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
      } catch (Exception ex) {
        System.Windows.Forms.MessageBox.Show(ex.Message, "OnPropertyChanged", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
      }
    }
  }
}
