/*
 * Holds the message text, button labels and visibility flags a dialog shows, and one command per
 * button. The constructor hands itself to each command, and TrueCommand reports a click by raising
 * DialogClick with Result true through OnDialogClick.
 */
using System;
using System.Windows.Input;

namespace ObbeLor.ViewModels
{
  public class WPFWindowDialogViewModel
  {
    public string Text { get; set; }
    public string PositiveButtonName { get; set; }
    public string NegativeButtonName { get; set; }
    public string CancelButtonName { get; set; }
    public bool ShowPositiveButton { get; set; }
    public bool ShowNegativeButton { get; set; }
    public bool ShowCancelButton { get; set; }
    public ICommand TrueCommand { get; set; }
    public ICommand FalseCommand { get; set; }
    public ICommand CancelCommand { get; set; }

    public WPFWindowDialogViewModel()
    {
      TrueCommand = new TrueCommand(this);
      FalseCommand = new FalseCommand(this);
      CancelCommand = new CancelCommand(this);
    }

    public event EventHandler<DialogButtonClickEventArgs> DialogClick;

    public virtual void OnDialogClick(DialogButtonClickEventArgs e)
    {
      // The delegate is copied first so a handler removed between the null check and the call
      // cannot cause a null reference.
      var handler = this.DialogClick;
      if (handler != null)
      {
        handler(this, e);
      }
    }
  }

  public class TrueCommand : ICommand
  {
    private readonly WPFWindowDialogViewModel _vm;

    public TrueCommand(WPFWindowDialogViewModel vm)
    {
      _vm = vm;
    }

    public bool CanExecute(object parameter)
    {
      return true;
    }

    public event EventHandler CanExecuteChanged
    {
      // This ties the command to WPF's global requery, so bound buttons recheck CanExecute
      // whenever CommandManager suggests it.
      add { CommandManager.RequerySuggested += value; }
      remove { CommandManager.RequerySuggested -= value; }
    }

    public void Execute(object parameter)
    {
      var ev = new DialogButtonClickEventArgs();
      ev.Result = true;
      _vm.OnDialogClick(ev);
    }
  }
}
