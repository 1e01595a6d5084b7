/*
 * Bindable model for one split amount: gross, net and VAT values plus account, discount-account
 * and description texts. The three numeric setters raise their own EventHandler field only when
 * the value really changes, while every setter raises PropertyChanged. Listeners on those fields
 * can recalculate the other amounts, and writing back an equal value does not fire the change
 * handler again.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;

namespace ProfiBuchen {
  internal class SplitBetrag : INotifyPropertyChanged {
    internal IDatabaseFunction dbFunction { get; set; }

    private double _bruttobetrag;

    /// <summary>
    /// These are public delegate fields, not events, so outside code can add, remove or overwrite
    /// handlers directly. Each one is raised from its setter with this instance as sender.
    /// </summary>
    public EventHandler NettoBetragChanged;
    public EventHandler BruttoBetragChanged;
    public EventHandler MwstChanged;

    private double _nettobetrag;
    private double _mwst;
    public RelayCommand TestCommand { get; set; }

    private string _kontonr = "";
    private string _skontokontonr = "";
    private string _bezeichnung = "";

    public SplitBetrag(IDatabaseFunction dbFunc) {
      TestCommand = new RelayCommand(o => { Test(); }, o => { return true; });
      dbFunction = dbFunc;
    }

    public void Test() {
    }

    public double Bruttobetrag {
      get { return _bruttobetrag; }
      set {
        // Setting 100 when the value is already 100 skips BruttoBetragChanged, so a handler that
        // writes an amount back cannot loop; PropertyChanged still fires below.
        if (_bruttobetrag != value) {
          _bruttobetrag = value;
          if (BruttoBetragChanged != null) {
            BruttoBetragChanged(this, new EventArgs());
          }
        }

        OnPropertyChanged("Bruttobetrag");
      }
    }

    public double Nettobetrag {
      get { return _nettobetrag; }
      set {
        // Same guard as Bruttobetrag: NettoBetragChanged fires only for a new value.
        if (_nettobetrag != value) {
          _nettobetrag = value;
          if (NettoBetragChanged != null) {
            NettoBetragChanged(this, new EventArgs());
          }
        }

        OnPropertyChanged("Nettobetrag");
      }
    }

    public string KontoNr {
      get { return _kontonr; }
      set {
        _kontonr = value;
        OnPropertyChanged("KontoNr");
      }
    }

    public double Mwst {
      get { return _mwst; }
      set {
        // Same guard: MwstChanged fires only for a new value, but PropertyChanged("Mwst") always
        // fires.
        if (_mwst != value) {
          _mwst = value;
          if (MwstChanged != null) {
            MwstChanged(this, new EventArgs());
          }
        }

        OnPropertyChanged("Mwst");
      }
    }

    public string SkontoKontoNr {
      get { return _skontokontonr; }
      set {
        _skontokontonr = value;
        OnPropertyChanged("SkontoKontoNr");
      }
    }

    public string Bezeichnung {
      get { return _bezeichnung; }
      set {
        _bezeichnung = value;
        OnPropertyChanged("Bezeichnung");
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
      // setter.
      try {
        PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
      } catch (Exception ex) {
        System.Windows.Forms.MessageBox.Show(ex.Message, "OnPropertyChanged", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
      }
    }
  }
}
