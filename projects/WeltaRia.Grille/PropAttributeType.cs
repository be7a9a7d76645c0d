namespace ZALDETIA.Controls.PropControl
{
    public enum PropAttributeType
    {
        /// <summary>Picked from Values.</summary>
        List,
        /// <summary>Typed in.</summary>
        Float,
        /// <summary>Picked from Values.</summary>
        DropDownList,
        /// <summary>Typed in.</summary>
        Edit,
        /// <summary>Typed in, with a button that raises the control's ButtonClick.</summary>
        ButtonEdit,
        /// <summary>Shown with the icon of its ImageListIcon.</summary>
        DropDownImageList,
        Normal,
    }
}
