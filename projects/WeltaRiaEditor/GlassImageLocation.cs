/*
 * Seven glass image locations numbered 0 to 6; Back is the default.
 */
namespace WeltaRiaEditor
{
    public enum GlassImageLocation
    {
        Back,
        BehindSlab,
        BottomGA,
        Front,
        FrontOfSlab,
        InFrontOfSlab,
        PickView
    }
}
