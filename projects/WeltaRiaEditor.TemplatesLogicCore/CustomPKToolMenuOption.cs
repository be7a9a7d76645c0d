/*
 * Pairs a display name with a click handler whose delegate uses the standard sender and EventArgs
 * signature.
 */
using System;

namespace WeltaRiaEditor
{
  public class CustomPKToolMenuOption
  {
    public string Name { get; set; }
    private MenuOptionClickEvent m_clickEvent;
    public MenuOptionClickEvent ClickEvent { get { return m_clickEvent; } set { m_clickEvent = value; } }

    public delegate void MenuOptionClickEvent(object sender, EventArgs e);
  }

}
