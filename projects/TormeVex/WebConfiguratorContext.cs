namespace TormeVex
{
    public enum WebConfiguratorContext
    {
        NotSet,

    }
}
