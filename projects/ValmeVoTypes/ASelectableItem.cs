using System.ComponentModel;

namespace ValmeVoTypes
{
    /// <summary>An item the user ticks on a bid sheet step; a change of IsSelected is announced.</summary>
    public abstract class ASelectableItem : INotifyPropertyChanged
    {
        private bool m_isSelected;

        public bool IsSelected
        {
            get { return m_isSelected; }
            set
            {
                if (value != m_isSelected)
                {
                    m_isSelected = value;
                    PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("IsSelected"));
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
