namespace ZALDETIA.Controls.PropControl
{
    public enum PropAttributeType
    {
        /// <summary>Picked from Values.</summary>
        List,
        /// <summary>Typed in.</summary>
        Float
    }
}
