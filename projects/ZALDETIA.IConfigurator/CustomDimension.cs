namespace WeltaRia
{
    public partial class CustomDimension
    {
    }
}
