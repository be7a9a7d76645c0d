using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>
    /// Buttons available on a timed message box
    /// </summary>
    public enum ZALDETIATimedButton
    {
        /// <summary>
        /// The numbering starts at 0 with Yes, unlike StandardMessageBoxButtons, so the two enums
        /// cannot be cast into each other.
        /// </summary>
        Yes = 0,
        No = 1,
        OK = 2,
        Cancel = 3,
        None = 4
    }

    /// <summary>
    /// Supplies the items for a combo box
    /// </summary>
    public delegate IEnumerable<ComboBoxItemData> ComboBoxDataSourceFunc();

    /// <summary>
    /// Supplies the items for a combo box that depends on another value
    /// </summary>
    public delegate IEnumerable<ComboBoxItemData> ComboBoxDependentDataSourceFunc(int ID);

    /// <summary>
    /// Result of editing a grid row
    /// </summary>
    public enum DataGridViewEditResult
    {
        Cancel = 0,
        Commit = 1
    }

    /// <summary>
    /// Preferred format of a unit configuration
    /// </summary>
    public enum DesiredUnitConfigurationFormat
    {
        Native = 0,
        XML = 1,
        NoPreference = 2
    }

    /// <summary>
    /// Mode of the add/edit instruction form
    /// </summary>
    public enum FormAddEditInstructionMode
    {
        AddAssemblyInstruction = 0,
        EditAssemblyInstruction = 1,
        AddPartInstruction = 2,
        EditPartInstruction = 3
    }

    /// <summary>
    /// Kinds of grid controls
    /// </summary>
    public enum GridControlTypes
    {
        DataGridView = 0,
        iGrid = 1,
        RuleLookupsGrid
    }

    /// <summary>
    /// Copy and paste operations on a grid
    /// </summary>
    public enum GridCopyPasteFunctionTypes
    {
        Copy = 0,
        Paste = 1,
        InsertCopiedRows = 2,
        MultipleCellPaste = 3
    }

    /// <summary>
    /// Remote access to unit configurations
    /// </summary>
    public interface IRemotedUnitConfigurationDataAccess
    {
        /// <summary>
        /// The configuration is returned as raw bytes. FixXML is an out flag the caller must read
        /// alongside the data.
        /// </summary>
        byte[] GetUnitConfiguration(Guid LineItemMasterID, out bool FixXML);
    }

    /// <summary>
    /// Window show states
    /// </summary>
    public enum ShowWindowStyle
    {
        /// <summary>
        /// These values follow the Win32 ShowWindow nCmdShow codes, so they can be passed straight
        /// to that API as ints.
        /// </summary>
        SW_HIDE = 0,
        SW_SHOWNORMAL = 1,
        /// <summary>
        /// SW_NORMAL, SW_MAXIMIZE and SW_MAX share values with other members, so converting one of
        /// these values back to a name may give either name.
        /// </summary>
        SW_NORMAL = 1,
        SW_SHOWMINIMIZED = 2,
        SW_SHOWMAXIMIZED = 3,
        SW_MAXIMIZE = 3,
        SW_SHOWNOACTIVATE = 4,
        SW_SHOW = 5,
        SW_MINIMIZE = 6,
        SW_SHOWMINNOACTIVE = 7,
        SW_SHOWNA = 8,
        SW_RESTORE = 9,
        SW_SHOWDEFAULT = 10,
        SW_FORCEMINIMIZE = 11,
        SW_MAX = 11
    }

    /// <summary>
    /// Buttons of the standard message box
    /// </summary>
    public enum StandardMessageBoxButtons
    {
        /// <summary>
        /// The values from Cancel on are distinct bits. Ok is 0, so it adds nothing when combined
        /// with other buttons.
        /// </summary>
        Ok = 0,
        Cancel = 1,
        Yes = 2,
        No = 4,
        Abort = 8,
        Retry = 16,
        Ignore = 32
    }

    /// <summary>
    /// Icons of the standard message box
    /// </summary>
    public enum StandardMessageBoxIcons
    {
        None = 0,
        Asterisk = 1,
        Error = 2,
        Exclamation = 3,
        Hand = 4,
        Information = 5,
        Question = 6,
        Stop = 7,
        Warning = 8
    }

    /// <summary>
    /// Results of the standard message box
    /// </summary>
    public struct StandardMessageBoxResults
    {
        /// <summary>
        /// Results are plain strings, so callers compare them by text. Timeout has no matching
        /// button and reports a timed close.
        /// </summary>
        public const string Ok = "Ok";
        public const string Cancel = "Cancel";
        public const string Yes = "Yes";
        public const string No = "No";
        public const string Abort = "Abort";
        public const string Retry = "Retry";
        public const string Ignore = "Ignore";
        public const string Timeout = "Timeout";
    }

    /// <summary>
    /// Controls a style can be applied to
    /// </summary>
    public enum StyleTarget
    {
        /// <summary>
        /// The numbers are explicit, so keep existing values stable and add new targets at the end.
        /// </summary>
        Button = 0,
        ToggleButton = 1,
        Border = 2,
        Image = 3,
        GridSplitterHorizontal = 4,
        GridSplitterVertical = 5,
        TextBlock = 6,
        TextBox = 7,
        StackPanel = 8,
        Window = 9,
        RowDefinition = 10,
        ColumnDefinition = 11,
        UserControl = 12,
        Ellipse = 13,
        ListView = 14,
        ListViewItem = 15,
        Label = 16,
        CheckBox = 17,
        GroupBox = 18,
        GridViewColumnHeader = 19,
        TabItem = 20,
        TabControl = 21,
        Rectangle = 22,
        Grid = 23,
        VisualBrush = 24,
        BulletDecorator = 25,
        ComboBox = 26,
        ComboboxItem = 27,
        GroupItem = 28,
        Polygon = 29,
        MenuItem = 30,
        ContextMenu = 31,
        ScrollViewer = 32,
        WrapPanel = 33,
        RadioButton = 34,
        GlobalForm = 35
    }
}
