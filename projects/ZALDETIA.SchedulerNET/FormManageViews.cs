using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The saved views of a type, one of which the user picks (ZALDETIA.SchedulerNET's backlog report adds the picked view to a schedule).</summary>
    public class FormManageViews : Form
    {
        private readonly ListBox lstViews = new ListBox { Name = "lstViews", Dock = DockStyle.Fill, DisplayMember = "Name" };

        public IView SelectedViewObject
        {
            get { return lstViews.SelectedItem as IView; }
        }

        public FormManageViews(BaseDataAccess DataAccess, clsApplicationObject AppObject, ViewTypes ViewType, bool SelectView)
        {
            Text = "Views";
            Button ok = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(lstViews);
            Controls.Add(ok);
            AcceptButton = ok;
            foreach (IView view in DataAccess.GetAllViews(ViewType))
                lstViews.Items.Add(view);
        }
    }
}
