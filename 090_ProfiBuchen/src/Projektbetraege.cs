using Dokumentenmanagement.API;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Media;

namespace ProfiBuchen
{
    /// <summary>
    /// One project share of an invoice for job costing (Nachkalkulation): project, its search term
    /// and the net amount booked to it.
    /// </summary>
    public class Projektbetrag : INotifyPropertyChanged
    {
        private readonly IDatabaseFunction dbFunction;
        private string _projektNr = "";
        private string _projektSuchbegriff = "";
        private double _betrag;
        private Brush _projektNrColor = Brushes.White;

        internal Projektbetrag(IDatabaseFunction dbFunc)
        {
            dbFunction = dbFunc;
        }

        /// <summary>
        /// Setting the project number looks up its search term, so a number typed into the grid
        /// shows whether the project exists.
        /// </summary>
        public string ProjektNr
        {
            get { return _projektNr; }
            set
            {
                _projektNr = value ?? "";
                OnPropertyChanged();
                ProjektSuchbegriff = _projektNr.Length > 0 ? dbFunction?.GetProjektSuchbegriff(_projektNr) : "";
            }
        }

        public string ProjektSuchbegriff
        {
            get { return _projektSuchbegriff; }
            set
            {
                _projektSuchbegriff = value;
                OnPropertyChanged();
            }
        }

        public double Betrag
        {
            get { return _betrag; }
            set
            {
                _betrag = value;
                OnPropertyChanged();
            }
        }

        public Brush ProjektNrColor
        {
            get { return _projektNrColor; }
            set
            {
                _projektNrColor = value;
                OnPropertyChanged();
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged([CallerMemberName] string name = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }

    /// <summary>
    /// The project shares of one invoice. Starts with one line, which takes the whole net sum; a
    /// further line takes what the others leave of it.
    /// </summary>
    public class Projektbeträge : INotifyPropertyChanged
    {
        private double _summe;

        internal IDatabaseFunction DbFunction { get; }

        internal IDokumentenmanagement DokuMan { get; }

        internal Projektbeträge(IDatabaseFunction dbFunc, IDokumentenmanagement dokuMan)
        {
            DbFunction = dbFunc;
            DokuMan = dokuMan;
            Beträge = new ObservableCollection<Projektbetrag>();
            AddBetrag();
        }

        public ObservableCollection<Projektbetrag> Beträge { get; }

        /// <summary>
        /// Net sum of the invoice. With a single line that line follows it.
        /// </summary>
        public double Summe
        {
            get { return _summe; }
            set
            {
                _summe = value;
                if (Beträge.Count == 1)
                {
                    Beträge[0].Betrag = value;
                }
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// True when at least one line names a project.
        /// </summary>
        public bool NachkaVorhanden => Beträge.Any(b => !string.IsNullOrEmpty(b.ProjektNr));

        public Projektbetrag AddBetrag()
        {
            var betrag = new Projektbetrag(DbFunction) { Betrag = Summe - Beträge.Sum(b => b.Betrag) };
            Beträge.Add(betrag);
            return betrag;
        }

        public void ClearBeträge()
        {
            Beträge.Clear();
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged([CallerMemberName] string name = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }
}
