using System;
using System.Windows.Input;

namespace ObbeLor.ViewModels
{
    /// <summary>The dialog's negative button: answers false.</summary>
    public class FalseCommand : ICommand
    {
        private readonly WPFWindowDialogViewModel _vm;

        public FalseCommand(WPFWindowDialogViewModel vm)
        {
            _vm = vm;
        }

        public bool CanExecute(object parameter)
        {
            return true;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public void Execute(object parameter)
        {
            _vm.OnDialogClick(new DialogButtonClickEventArgs { Result = false });
        }
    }

    /// <summary>The dialog's cancel button: answers null.</summary>
    public class CancelCommand : ICommand
    {
        private readonly WPFWindowDialogViewModel _vm;

        public CancelCommand(WPFWindowDialogViewModel vm)
        {
            _vm = vm;
        }

        public bool CanExecute(object parameter)
        {
            return true;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public void Execute(object parameter)
        {
            _vm.OnDialogClick(new DialogButtonClickEventArgs { Result = null });
        }
    }
}
