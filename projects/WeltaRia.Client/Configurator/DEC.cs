using TormeVex;

namespace ZALDETIA.DEC
{
    /// <summary>How the configurator's editing dialogs end (172 compares the result of each dialog with these;
    /// its older pieces spell Cancel as Calcel).</summary>
    public enum DecDialogResults
    {
        OK,
        Cancel,
        Calcel = Cancel,
        Accept,
        AcceptNew,
        Memo,
        Switch,
        ChangeConfigType
    }

    /// <summary>What WindowAndDoorConfigurator reads and sets on an editing dialog (the classic DEC form or the graphic one), which is
    /// also a Form.</summary>
    public partial interface IDecInterface
    {
        bool PartsButtonVisible { set; }
        bool AcceptNewVisible { set; }
        DecDialogResults DecDialogResult { get; }
        int GrillePrefsUsed { get; }
        int WindowPrefsUsed { get; }
        string QuickCodeForSwitch { get; }
        ConfiguratorTypes TypeForSwitch { get; }
    }
}
