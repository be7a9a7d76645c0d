/*
 * Bit flags for context menu commands, so several choices can be combined with bitwise OR and each
 * tested on its own.
 */
using System;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    [Flags]
    public enum ContextMenuChoices
    {
        None = 0x0000,
        Edit = 0x0001,
        Delete = 0x0002,
        Insert = 0x0004,
        Copy = 0x0008,
        MoveIntoNewGroup = 0x0010,
        CopyDescriptionToClipboard = 0x0020,
        OpenReadOnly = 0x0040,
        History = 0x0080
    }
}
