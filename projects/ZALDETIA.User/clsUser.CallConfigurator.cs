namespace ZALDETIA.User
{
    public partial class clsUser
    {
        /// <summary>The user's plain values as text, for a configurator in another AppDomain.</summary>
        public string GetSerialization()
        {
            return TormeVex.ConfiguratorParameterSerialization.ToXml(this);
        }
    }
}
