/*
 * Keeps a list of split rows against a total (Summe); each row has a net amount, a gross amount
 * and a VAT rate. The rows are recalculated when the total, the overall VAT rate or a row's amount
 * changes. Each new row is wired to callbacks that call CalculateBeträge, which recomputes the
 * counterpart amount of every row. The getter of Restbetrag derives the remainder as Summe minus
 * the sum of the rows' gross amounts. Account numbers are copied into a row when it is added, and
 * otherwise only when UpdateKontoAndSkontoKonto is called.
 */
using Syncfusion.Windows.Shared;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace ProfiBuchen
{
    internal class SplitBeträge : INotifyPropertyChanged
    {
        private double _overallmwst;
        private double _restbetrag;
        private ObservableCollection<SplitBetrag> _beträge;
        private double _summe;
        private string _konto;
        private string _skontoKonto;

        internal IDatabaseFunction dbFunction { get; set; }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Starts with exactly one row; because Summe is still 0, its amounts are 0 and its
        /// accounts are null.
        /// </summary>
        internal SplitBeträge(IDatabaseFunction dbFunc)
        {
            dbFunction = dbFunc;
            _beträge = new ObservableCollection<SplitBetrag>();
            AddNewBetrag();
        }

        public void AddNewBetrag()
        {
            SplitBetrag neuerBetrag = new SplitBetrag(dbFunction);

            neuerBetrag.KontoNr = this.Konto;
            neuerBetrag.SkontoKontoNr = this.SkontoKonto;

            // The new row takes the whole current remainder as its gross amount, with net = gross
            // / (1 + VAT/100): a remainder of 119 at 19 % gives a net amount of 100.
            neuerBetrag.Nettobetrag = this.Restbetrag / ((100 + this.OverallMwst) / 100);
            neuerBetrag.Bruttobetrag = this.Restbetrag;
            neuerBetrag.Mwst = this.OverallMwst;

            neuerBetrag.BruttoBetragChanged = BruttoBetragChanged;
            neuerBetrag.NettoBetragChanged = NettoBetragChanged;
            neuerBetrag.MwstChanged = MwstChanged;
            this.Beträge.Add(neuerBetrag);
            // After the new row has absorbed the remainder, this assignment recomputes Restbetrag
            // as 0 and raises the change notification.
            Restbetrag = 0.0;
        }

        /// <summary>
        /// The Konto and SkontoKonto setters do not touch the rows, so after changing either one
        /// this must be called to copy both into every row.
        /// </summary>
        public void UpdateKontoAndSkontoKonto()
        {
            foreach (SplitBetrag betrag in this.Beträge)
            {
                betrag.KontoNr = Konto;
                betrag.SkontoKontoNr = SkontoKonto;
            }
        }

        private void NettoBetragChanged(object sender, EventArgs e)
        {
            CalculateBeträge("Netto");
        }

        private void BruttoBetragChanged(object sender, EventArgs e)
        {
            CalculateBeträge("Brutto");
        }

        /// <summary>
        /// A VAT change keeps the gross amount and recomputes the net amount: a gross of 119 at a
        /// new rate of 7 % gives a net of 111.21.
        /// </summary>
        private void MwstChanged(object sender, EventArgs e)
        {
            CalculateBeträge("Brutto");
        }

        public double OverallMwst
        {
            get { return _overallmwst; }
            set
            {
                _overallmwst = value;
                // Every row is given the new rate, and then "Beide" sets every row back to the
                // full Summe as its gross amount.
                foreach (SplitBetrag betrag in this.Beträge)
                {
                    betrag.Mwst = _overallmwst;
                }
                CalculateBeträge("Beide");

                OnPropertyChanged("OverallMwst");

            }
        }

        /// <summary>
        /// Applies to all rows, not only the row that changed. "Netto" derives gross from net,
        /// "Brutto" derives net from gross, and any other value, here "Beide", sets each row's
        /// gross amount to the whole Summe: a Summe of 238 at 19 % gives gross 238 and net 200 in
        /// each row.
        /// </summary>
        private void CalculateBeträge(string typeOfBetrag)
        {
            foreach (SplitBetrag betrag in this.Beträge)
            {
                switch (typeOfBetrag)
                {
                    case "Netto":
                        betrag.Bruttobetrag = betrag.Nettobetrag * ((100 + betrag.Mwst) / 100);
                        break;
                    case "Brutto":
                        betrag.Nettobetrag = betrag.Bruttobetrag / ((100 + betrag.Mwst) / 100);
                        break;
                    default:
                        betrag.Bruttobetrag = this.Summe;
                        betrag.Nettobetrag = this.Summe / ((100 + betrag.Mwst) / 100);
                        break;
                }
            }
            Restbetrag = 0.0;
        }

        public double Restbetrag
        {
            get
            {
                double sum = this.Summe;
                foreach (SplitBetrag betrag in this.Beträge)
                {
                    sum -= betrag.Bruttobetrag;
                }
                return sum;
            }
            // The assigned value is never used. The setter recomputes Summe minus all gross
            // amounts into _restbetrag, which the getter does not read, and raises
            // PropertyChanged, so assigning 0.0 elsewhere acts as a recalculation-and-notify
            // trigger.
            set
            {
                double sum = this.Summe;
                foreach (SplitBetrag betrag in this.Beträge)
                {
                    sum -= betrag.Bruttobetrag;
                }
                _restbetrag = sum;
                OnPropertyChanged("Restbetrag");
            }
        }

        public ObservableCollection<SplitBetrag> Beträge
        {
            get { return _beträge; }
            set
            {
                _beträge = value;
                OnPropertyChanged("Beträge");
            }
        }

        public double Summe
        {
            get { return _summe; }
            set
            {
                // Recalculation happens only on an actual change of value, but the notification is
                // raised on every assignment.
                if (_summe != value)
                {
                    _summe = value;
                    CalculateBeträge("Beide");
                }

                OnPropertyChanged("Summe");

            }
        }

        public string Konto
        {
            get { return _konto; }
            set { _konto = value; OnPropertyChanged("Konto"); }
        }

        public string SkontoKonto
        {
            get { return _skontoKonto; }
            set { _skontoKonto = value; OnPropertyChanged("SkontoKonto"); }
        }

        protected void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string name = null)
        {
            // An exception thrown by a PropertyChanged handler is shown in a Windows Forms message
            // box instead of propagating to the caller of the setter.
            try
            {
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));

            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, "OnPropertyChanged", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
            }

        }
    }

}
