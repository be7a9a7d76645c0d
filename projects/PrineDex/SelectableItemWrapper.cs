using System.ComponentModel;

namespace PrineDex
{
    /// <summary>
    /// Used for getting all items checked in a checkboxlist
    /// </summary>
    public class SelectableItemWrapper<T> :  INotifyPropertyChanged
    {
        private bool m_bIsselected;
        public bool IsSelected 
        {
            get
            {
                return m_bIsselected;
            }

            set
            {
                // The event is raised only on a real change, so setting the same value twice
                // notifies nothing.
                if (m_bIsselected != value)
                {
                    m_bIsselected = value;
                    OnPropertyChanged("IsSelected");
                }
            }
        }
        public T Item { get; set; }


        // Create the OnPropertyChanged method to raise the event
        public event PropertyChangedEventHandler PropertyChanged;
        void OnPropertyChanged(string propertyName)
        {
            // The handler is copied to a local first, so a subscriber removed between the null
            // check and the call cannot cause a null reference.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
