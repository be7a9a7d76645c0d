namespace WeltaRia
{
    public class CustomDimension
    {
    }
}
