/*
 * Gives a WPF dialog's buttons commands that report a fixed answer: each command calls the dialog
 * view model's OnDialogClick with a nullable bool chosen when it is built. FalseCommand fixes
 * false and CancelCommand fixes null.
 */
using System;
using System.Windows.Input;

namespace ObbeLor.ViewModels
{
    /// <summary>A dialog button's command: raises the dialog's DialogClick with its answer.</summary>
    public class DialogAnswerCommand : ICommand
    {
        private readonly WPFWindowDialogViewModel _vm;
        private readonly bool? _result;

        public DialogAnswerCommand(WPFWindowDialogViewModel vm, bool? result)
        {
            _vm = vm;
            _result = result;
        }

        public bool CanExecute(object parameter)
        {
            return true;
        }

        public event EventHandler CanExecuteChanged
        {
            // The event forwards to CommandManager.RequerySuggested. Because CanExecute is always
            // true, the bound buttons stay enabled.
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public void Execute(object parameter)
        {
            // Every click sends new event args carrying the same answer.
            _vm.OnDialogClick(new DialogButtonClickEventArgs { Result = _result });
        }
    }

    /// <summary>The dialog's negative button: answers false.</summary>
    public class FalseCommand : DialogAnswerCommand
    {
        public FalseCommand(WPFWindowDialogViewModel vm) : base(vm, false)
        {
        }
    }

    /// <summary>The dialog's cancel button: answers null.</summary>
    public class CancelCommand : DialogAnswerCommand
    {
        public CancelCommand(WPFWindowDialogViewModel vm) : base(vm, null)
        {
        }
    }
}
