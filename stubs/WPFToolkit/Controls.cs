// Stand-in for the WPF Toolkit (WPFToolkit.dll), which no package serves: only the grid and date
// picker members BrataTec names, over WPF's own DataGrid and DatePicker (net48 holds both).
using System;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.microsoft.com/wpf/2008/toolkit", "Microsoft.Windows.Controls")]

namespace Microsoft.Windows.Controls
{
    /// <summary>WPF's DataGrid; its BeginningEdit hands on the toolkit's event arguments.</summary>
    public class DataGrid : System.Windows.Controls.DataGrid
    {
        public new event EventHandler<DataGridBeginningEditEventArgs> BeginningEdit;

        protected override void OnBeginningEdit(System.Windows.Controls.DataGridBeginningEditEventArgs e)
        {
            base.OnBeginningEdit(e);
            var args = new DataGridBeginningEditEventArgs(e);
            BeginningEdit?.Invoke(this, args);
            e.Cancel = args.Cancel;
        }
    }

    public class DataGridTextColumn : System.Windows.Controls.DataGridTextColumn { }

    public class DataGridTemplateColumn : System.Windows.Controls.DataGridTemplateColumn { }

    public class DatePicker : System.Windows.Controls.DatePicker { }

    /// <summary>The cell about to be edited: its column and row; Cancel stops the edit.</summary>
    public class DataGridBeginningEditEventArgs : EventArgs
    {
        public DataGridBeginningEditEventArgs(System.Windows.Controls.DataGridBeginningEditEventArgs e)
        {
            Column = e.Column;
            Row = e.Row;
            Cancel = e.Cancel;
        }

        public System.Windows.Controls.DataGridColumn Column { get; }

        public System.Windows.Controls.DataGridRow Row { get; }

        public bool Cancel { get; set; }
    }
}
