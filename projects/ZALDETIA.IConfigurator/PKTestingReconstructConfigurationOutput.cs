namespace WeltaRia
{
    public class PKTestingReconstructConfigurationOutput
    {
    }
}
