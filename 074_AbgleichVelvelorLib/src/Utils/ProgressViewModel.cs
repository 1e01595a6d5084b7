/*
 * Progress state for data binding: two message texts, a current step and a step count, with a
 * percentage worked out from the two step values. Setters raise PropertyChanged only when the
 * value really changes. Changing either step value also raises PropertyChanged for
 * ProgressPercent, because that property has no setter of its own.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace AbgleichVelvelor.Lib.Utils
{
    internal class ProgressViewModel : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        private int _CurrentStep;
        public int CurrentStep
        {
            get {return _CurrentStep;}
            set
            {
                // Setting the same value again raises no event.
                if (value != _CurrentStep)
                {
                    _CurrentStep = value;
                    this.OnPropertyChanged();
                    // ProgressPercent is computed, so bound views only refresh it when they get
                    // this explicit notification.
                    this.OnPropertyChanged(nameof(ProgressPercent));
                }
            }
        }

        private string _ProgressMsg1;
        public string ProgressMsg1
        {
            get { return _ProgressMsg1; }
            set
            {
                if (value != _ProgressMsg1)
                {
                    _ProgressMsg1 = value;
                    this.OnPropertyChanged();
                }
            }
        }

        private string _ProgressMsg2;
        public string ProgressMsg2
        {
            get { return _ProgressMsg2; }
            set
            {
                if (value != _ProgressMsg2)
                {
                    _ProgressMsg2 = value;
                    this.OnPropertyChanged();
                }
            }
        }

        public double ProgressPercent
        {
            get
            {
                double percent = 0;

                // A step count of zero gives 0 instead of dividing by zero.
                if (StepsCount != 0)
                {
                    // e.g. step 3 of 8 gives 37.5; the clamp turns step 10 of 8 into 100 and a
                    // negative step into 0.
                    percent = CurrentStep * (100.0 / StepsCount);
                    percent = Math.Max(0, Math.Min(100, percent));
                }

                return percent;
            }
        }

        private int _StepsCount;
        public int StepsCount
        {
            get { return _StepsCount; }
            set
            {
                if (value != _StepsCount)
                {
                    _StepsCount = value;
                    this.OnPropertyChanged();
                    this.OnPropertyChanged(nameof(ProgressPercent));
                }
            }
        }

        /// <summary>
        /// Clear
        /// </summary>
        public void Clear()
        {
            // Clear goes through the setters, so bound views are told about each property whose
            // value was not already empty or zero.
            this.ProgressMsg1 = string.Empty;
            this.ProgressMsg2 = string.Empty;
            this.CurrentStep = 0;
            this.StepsCount = 0;
        }

        /// <summary>
        /// CallerMemberName fills in the calling property's name; with no subscribers, nothing is
        /// invoked.
        /// </summary>
        private void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
