using System;
using System.Windows.Input;

namespace TormeVex.WPF
{
    /// <summary>A command that runs the view model's method with the command parameter, when its check (if any) allows it.</summary>
    public class RelayCommand<T> : ICommand
    {
        private readonly Action<T> m_execute;
        private readonly Func<T, bool> m_canExecute;

        public RelayCommand(Action<T> execute) : this(execute, null) { }

        public RelayCommand(Action<T> execute, Func<T, bool> canExecute)
        {
            m_execute = execute;
            m_canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            return m_canExecute == null || m_canExecute(Parameter(parameter));
        }

        public void Execute(object parameter)
        {
            m_execute(Parameter(parameter));
        }

        /// <summary>The parameter as T; a binding's text ("True") is converted, nothing gives T's default.</summary>
        private static T Parameter(object parameter)
        {
            if (parameter == null)
                return default(T);
            if (parameter is T)
                return (T)parameter;
            return (T)Convert.ChangeType(parameter, typeof(T), System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
