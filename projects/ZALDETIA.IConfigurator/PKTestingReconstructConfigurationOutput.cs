namespace WeltaRia
{
    public partial class PKTestingReconstructConfigurationOutput
    {
    }
}
