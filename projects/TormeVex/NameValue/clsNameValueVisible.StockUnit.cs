namespace TormeVex.NameValue
{
    public partial class clsNameValueVisible
    {
        /// <summary>The name a pricing difference shows for this modifier.</summary>
        public string DisplayName
        {
            get { return Name; }
        }
    }
}
