/*
 * Carries one discount to event handlers; the value may be null.
 */
using PrineDex;
using System;

namespace ObbeLor.ViewModels
{
  public class ClientDiscountChangedEventArgs : EventArgs
  {
    public ClientCompanyDiscount ClientDiscount { get; set; }
  }
}
