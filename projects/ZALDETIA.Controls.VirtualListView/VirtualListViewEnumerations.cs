namespace ZALDETIA.Controls.VirtualListView
{
    #region Private Enumerations
    using System.Diagnostics.CodeAnalysis;
    #region Custom Draw Enumerations

    /// <summary>
    /// Draw stage values for custom draw notices; item and subitem flags are combined with the base
    /// stage.
    /// </summary>
    [System.FlagsAttribute]
    [SuppressMessage("Microsoft.Design", "CA1027:MarkEnumsWithFlags", Justification = "By design")]
    internal enum CustomDrawDrawStateFlags
    {
        PREPAINT = 0x0001,
        POSTPAINT = 0x0002,
        PREERASE = 0x0003,
        POSTERASE = 0x0004,
        // the dwItemSpec field is the index of the item
        ITEM = 0x00010000,
        /// <summary>
        /// Stage sent before each item is drawn.
        /// </summary>
        ITEMPREPAINT = (ITEM | PREPAINT),
        ITEMPOSTPAINT = (ITEM | POSTPAINT),
        ITEMPREERASE = (ITEM | PREERASE),
        ITEMPOSTERASE = (ITEM | POSTERASE),
        // the dwItemSpec field is the index of the subitem
        SUBITEM = 0x00020000
    }

    [System.FlagsAttribute]
    internal enum CustomDrawItemStateFlags :
        uint
    {
        CDIS_SELECTED = 0x0001,
        CDIS_GRAYED = 0x0002,
        CDIS_DISABLED = 0x0004,
        CDIS_CHECKED = 0x0008,
        CDIS_FOCUS = 0x0010,
        CDIS_DEFAULT = 0x0020,
        CDIS_HOT = 0x0040,
        CDIS_MARKED = 0x0080,
        CDIS_INDETERMINATE = 0x0100
    }

    internal enum CustomDrawReturnFlags
    {
        DODEFAULT = 0x00000000,// draw happens right away      
        NEWFONT = 0x00000002,// custom font used        
        SKIPDEFAULT = 0x00000004,// do nothing       
        NOTIFYPOSTPAINT = 0x00000010,// call me later - only valid if NOTIFYITEMDRAW is set       
        NOTIFYITEMDRAW = 0x00000020,// call me before item is drawn -  
        /// <summary>
        /// Same value as NOTIFYITEMDRAW; which one applies depends on the draw stage it answers.
        /// </summary>
        NOTIFYSUBITEMDRAW = 0x00000020,//same as NOTIFYITEMDRAW
        NOTIFYPOSTERASE = 0x00000040,// call me later - only valid if NOTIFYITEMERASE 
    }
    #endregion
    #endregion
}
