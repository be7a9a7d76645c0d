namespace TormeVex
{
    public enum Lockup
    {
    }
}
