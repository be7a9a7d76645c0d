using System.Windows.Controls;

namespace WeltaRia.TouchQuote
{
    /// <summary>The assessments window's main menu button (upper left); its look is the style it is given.</summary>
    public class MainMenuButton : Button
    {
    }

    /// <summary>A tile of the assessments window's slide-out menu.</summary>
    public class MenuTileButton : Button
    {
    }

    /// <summary>The mask over the assessments window while a modal user control is sited; a click on it goes to that control.</summary>
    public class ViewMaskButton : Button
    {
    }
}
