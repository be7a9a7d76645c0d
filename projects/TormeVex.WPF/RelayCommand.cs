/*
 * Wraps a parameterless view-model action as a WPF ICommand. CanExecute asks the optional check,
 * Execute runs the action, and WPF's CommandManager tells bound controls when to ask again.
 */
using System;
using System.Windows.Input;

namespace TormeVex.WPF
{
    /// <summary>A command that runs the view model's method, when its check (if any) allows it.</summary>
    public class RelayCommand : ICommand
    {
        private readonly Action m_execute;
        private readonly Func<bool> m_canExecute;

        public RelayCommand(Action execute) : this(execute, null) { }

        public RelayCommand(Action execute, Func<bool> canExecute)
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
            // With no check given, the command is always enabled. The command parameter is ignored
            // here and in Execute.
            return m_canExecute == null || m_canExecute();
        }

        public void Execute(object parameter)
        {
            m_execute();
        }
    }
}
