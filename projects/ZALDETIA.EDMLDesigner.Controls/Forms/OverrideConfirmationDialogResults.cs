/*
 * Names the two outcomes of an overwrite confirmation: skip the item or overwrite it.
 */
namespace ZALDETIA.EDMLDesigner.Controls.Forms
{
    public enum OverrideConfirmationDialogResults
    {
        Skip,
        Overwrite
    }
}
