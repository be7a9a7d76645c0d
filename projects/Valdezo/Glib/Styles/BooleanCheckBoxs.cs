/*
 * Base for groups of named boolean options stored in a Hashtable, with ValueChanged raised through
 * OnValueChanged.
 */
namespace Valdezo.Glib.Styles
{
	using System;
	using System.ComponentModel;
	using System.Collections;

	using Valdezo.Glib.Styles;

	[Editor(typeof(Valdezo.Glib.Design.UIEditors.CheckBoxsUIEditor), typeof(System.Drawing.Design.UITypeEditor))]
	[TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter)) ]
	public class BooleanCheckBoxs 
	{
		public event EventHandler ValueChanged;

		protected Hashtable values;

		protected BooleanCheckBoxs()
		{
			values = new Hashtable();
		}

		public BooleanCheckBoxs(Hashtable values): this()
		{
			// Hashtable.Clone is shallow but makes a separate table, so later edits to the
			// caller's table do not show here.
			this.values = (Hashtable)values.Clone();
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), RefreshProperties(RefreshProperties.All)]
		public Hashtable Items
		{
			get{ return values;}
			set
			{ 
				// Stores the given table itself, without copying.
				values = (Hashtable)value;
				OnValueChanged();
			}
		}

		protected void OnValueChanged()
		{
			if(ValueChanged != null) ValueChanged(this, EventArgs.Empty);
		}
	}
}
