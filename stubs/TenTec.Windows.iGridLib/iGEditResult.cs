// Stand-in for 10Tec iGrid's answer to an edit about to be committed (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public enum iGEditResult
    {
        Proceed,
        Cancel,
        Acceptable,
        Reject
    }
}
