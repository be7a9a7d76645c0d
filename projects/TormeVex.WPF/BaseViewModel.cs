using System.ComponentModel;

namespace TormeVex.WPF
{
    /// <summary>The base of the WPF view models: tells the bound views which property changed.</summary>
    public class BaseViewModel : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
