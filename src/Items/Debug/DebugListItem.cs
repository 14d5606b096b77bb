/*
 * A bindable row for a debug list, holding a Name plus eight Name/Param string pairs. Each setter
 * stores its value and raises PropertyChanged with the property's own name, so bound WPF views
 * refresh that one column.
 */
using System.ComponentModel;

namespace Pinger.Items.Debug
{
    public class DebugListItem : INotifyPropertyChanged
    {
        /// <summary>
        /// Starts with no subscribers; a binding attaches here.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged = null;
        /// <summary>
        /// Returns early when nothing is subscribed. Otherwise it raises the event on every set,
        /// even when the value is unchanged.
        /// </summary>
        protected virtual void OnPropertyChanged(string name)
        {
            if(PropertyChanged == null)
            {
                return;
            }
            PropertyChanged(this, new PropertyChangedEventArgs(name));
        }
        /// <summary>
        /// Every field starts as an empty string, so bindings show blank cells rather than null.
        /// </summary>
        private string name = "";
        /// <summary>
        /// Stands apart from the eight numbered pairs that follow.
        /// </summary>
        public string Name
        {
            // The string passed must match the property name exactly, or bound views won't refresh
            // this column.
            set { this.name = value; this.OnPropertyChanged("Name"); }
            get { return this.name; }
        }

        private string name1 = "";
        /// <summary>
        /// Name1 to Name8 each go with the Param of the same number; all sixteen follow the same
        /// set-then-notify pattern.
        /// </summary>
        public string Name1
        {
            set { this.name1 = value; this.OnPropertyChanged("Name1"); }
            get { return this.name1; }
        }

        private string param1 = "";
        public string Param1
        {
            set { this.param1 = value; this.OnPropertyChanged("Param1"); }
            get { return this.param1; }
        }

        private string name2 = "";
        public string Name2
        {
            set { this.name2 = value; this.OnPropertyChanged("Name2"); }
            get { return this.name2; }
        }

        private string param2 = "";
        public string Param2
        {
            set { this.param2 = value; this.OnPropertyChanged("Param2"); }
            get { return this.param2; }
        }

        private string name3 = "";
        public string Name3
        {
            set { this.name3 = value; this.OnPropertyChanged("Name3"); }
            get { return this.name3; }
        }

        private string param3 = "";
        public string Param3
        {
            set { this.param3 = value; this.OnPropertyChanged("Param3"); }
            get { return this.param3; }
        }

        private string name4 = "";
        public string Name4
        {
            set { this.name4 = value; this.OnPropertyChanged("Name4"); }
            get { return this.name4; }
        }

        private string param4 = "";
        public string Param4
        {
            set { this.param4 = value; this.OnPropertyChanged("Param4"); }
            get { return this.param4; }
        }

        private string name5 = "";
        public string Name5
        {
            set { this.name5 = value; this.OnPropertyChanged("Name5"); }
            get { return this.name5; }
        }

        private string param5 = "";
        public string Param5
        {
            set { this.param5 = value; this.OnPropertyChanged("Param5"); }
            get { return this.param5; }
        }

        private string name6 = "";
        public string Name6
        {
            set { this.name6 = value; this.OnPropertyChanged("Name6"); }
            get { return this.name6; }
        }

        private string param6 = "";
        public string Param6
        {
            set { this.param6 = value; this.OnPropertyChanged("Param6"); }
            get { return this.param6; }
        }

        private string name7 = "";
        public string Name7
        {
            set { this.name7 = value; this.OnPropertyChanged("Name7"); }
            get { return this.name7; }
        }

        private string param7 = "";
        public string Param7
        {
            set { this.param7 = value; this.OnPropertyChanged("Param7"); }
            get { return this.param7; }
        }

        private string name8 = "";
        public string Name8
        {
            set { this.name8 = value; this.OnPropertyChanged("Name8"); }
            get { return this.name8; }
        }

        private string param8 = "";
        public string Param8
        {
            set { this.param8 = value; this.OnPropertyChanged("Param8"); }
            get { return this.param8; }
        }
    }
}
