namespace ZALDETIA.SchedulerNET.BarCoding
{
    public class FormScanBase : System.Windows.Forms.Form
    {
        protected virtual void OnClearClick() { }
        protected virtual void OnFormActivated() { }
        protected virtual bool OnFormClosing() { return true; }
        protected virtual void OnKeyEnter(string s) { }
    }
}
