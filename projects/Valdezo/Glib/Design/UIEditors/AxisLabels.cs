/*
 * Provides a drop-down property editor for a set of named on/off options held in a Hashtable that
 * maps each name to a bool. CheckBoxsUIEditor.EditValue creates a CheckBoxsUI, loads the options
 * with SetItems and shows the control through the Windows Forms editor service. Once the OK button
 * closes the drop-down, it copies the edited table back into the value and reports the change.
 * Inside the control, row 0 is an All entry and the sorted keys follow, so keys[i] sits at row
 * i+1. A suspend flag keeps the check handler from reacting to changes the code makes itself.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing.Drawing2D;
using System.Windows;
using System.Drawing.Design;

namespace Valdezo.Glib.Design.UIEditors
{
	/// <summary>
	/// A drop-down list of check boxes to switch a set of named options on and off
	/// </summary>
	internal class CheckBoxsUI : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Edited state, mapping each name to a bool. SetItems replaces it, and the editor reads it
		/// back through Items.
		/// </summary>
		private System.Collections.Hashtable items = null;
		/// <summary>
		/// Sorted option names. Index i matches list row i+1 because row 0 is All.
		/// </summary>
		private string[] keys = null;


		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.CheckedListBox checkedListBox1;
		private System.Windows.Forms.Button okButton;
		private System.Windows.Forms.Panel panel2;


		/// <summary>
		/// Backing delegate for ValueChanged, invoked by OnValueChanged.
		/// </summary>
		private System.EventHandler ef;

		/// <summary>
		/// The service that opened the drop-down; the OK button uses it to close the drop-down.
		/// </summary>
		private IWindowsFormsEditorService ownerSrv;

		/// <summary>
		/// True while the code itself is changing check states, so checkedListBox1_ItemCheck
		/// returns at once.
		/// </summary>
		bool suspend = false;

		public event System.EventHandler ValueChanged
		{
			add { this.ef += value; }
			remove { this.ef -= value; }
		}

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public CheckBoxsUI (IWindowsFormsEditorService srv)
		{

			// This call is required by the Windows.Forms Designer.
			InitializeComponent ();

			this.ownerSrv = srv;

			// Double buffering, with all painting done in WM_PAINT, reduces flicker. ResizeRedraw
			// repaints the control on every resize.
			this.SetStyle (ControlStyles.DoubleBuffer, true);
			this.SetStyle (ControlStyles.UserPaint, true);
			this.SetStyle (
			               ControlStyles.AllPaintingInWmPaint, true);
			this.SetStyle (ControlStyles.ResizeRedraw, true);

			// Starts as an empty table so Items is non-null before SetItems runs.
			items = new Hashtable ();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose (bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose ();
			}
			base.Dispose (disposing);
		}


		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent ()
		{

			this.panel1 = new System.Windows.Forms.Panel ();
			this.okButton = new System.Windows.Forms.Button ();
			this.checkedListBox1 = new System.Windows.Forms.CheckedListBox ();
			this.panel2 = new System.Windows.Forms.Panel ();
			this.panel1.SuspendLayout ();
			this.panel2.SuspendLayout ();
			this.SuspendLayout ();

			this.panel1.BackColor = System.Drawing.Color.SlateGray;
			// panel1 is the bottom strip and holds only the OK button; panel2 fills the rest with
			// the check list.
			this.panel1.Controls.AddRange (new System.Windows.Forms.Control[] {this.okButton});
			this.panel1.Dock = DockStyle.Bottom;

			this.panel1.Location = new System.Drawing.Point (0, 88);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size (152, 32);
			this.panel1.TabIndex = 1;

			this.okButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.okButton.Location = new System.Drawing.Point (84, 3 + 2);
			this.okButton.Name = "okButton";
			this.okButton.Size = new System.Drawing.Size (64, 24);
			this.okButton.TabIndex = 13;
			this.okButton.Text = "OK";
			this.okButton.Click += new System.EventHandler (this.okButton_Click);

			this.checkedListBox1.BackColor = System.Drawing.SystemColors.ControlLight;
			this.checkedListBox1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.checkedListBox1.Font = new System.Drawing.Font ("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 222);
			this.checkedListBox1.ForeColor = System.Drawing.SystemColors.HighlightText;
			this.checkedListBox1.Name = "checkedListBox1";
			this.checkedListBox1.Size = new System.Drawing.Size (152, 84);
			this.checkedListBox1.TabIndex = 2;
			// ItemCheck fires before the check state changes, which is why the handler reads
			// e.NewValue rather than asking the list.
			this.checkedListBox1.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler (this.checkedListBox1_ItemCheck);


			this.panel2.Controls.AddRange (new System.Windows.Forms.Control[] {this.checkedListBox1});
			this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size (152, 88);
			this.panel2.TabIndex = 3;


			// panel2 comes first in the collection. Windows Forms docks controls in reverse order,
			// so panel1 takes the bottom strip before panel2 fills what remains.
			this.Controls.AddRange (new System.Windows.Forms.Control[] {this.panel2, this.panel1});
			this.Name = "CheckBoxsUI";
			this.Size = new System.Drawing.Size (152, 120);

			this.panel1.ResumeLayout (false);
			this.panel2.ResumeLayout (false);
			this.ResumeLayout (false);

		}
		#endregion



		/// <summary>
		/// Rebuilds items from newItems and fills the list: All first, then each key in sorted
		/// order with its current state.
		/// </summary>
		public void SetItems (Hashtable newItems)
		{
			try
			{
				// synchronize the elements list with the ctrl list
				this.SuspendLayout ();

				// Set before any row is added, so check events raised while the list fills are
				// ignored.
				suspend = true;



				this.items = new Hashtable ();

				keys = new string [newItems.Count];
				newItems.Keys.CopyTo (keys, 0);
				Array.Sort (keys);

				bool AllSelected = true;

				this.checkedListBox1.Items.Add ("All", CheckState.Unchecked);

				for (int i = 0; i < newItems.Count; i++)
				{
					// Every value must be a bool. Any other type throws, the catch logs it, and
					// the list stays partly filled.
					var v = ( bool ) newItems[keys[i]];
					items.Add (keys[i], v);
					this.checkedListBox1.Items.Add (keys[i], v);
					if (!v)
					{
						if (AllSelected)
							AllSelected = false;
					}

				} // for

				// All starts checked only when every option is on. With an empty table the loop
				// never runs, AllSelected stays true and All is checked. Example: {A:true,
				// B:false} leaves All unchecked.
				if (AllSelected)
					this.checkedListBox1.SetItemChecked (0, true);

			}
			catch (System.Exception ex)
			{
				Valdezo.Utils.Debug.MDebug.Log ("Generate UI Editor for Check Box False " + ex.Message.ToString (),
				                              Valdezo.Utils.Debug.MDebug.Level.Red);
			}

			// Reset after the try/catch, so the handler is active again even when filling failed.
			suspend = false;
			this.ResumeLayout ();

		} // SetItems


		/// <summary>
		/// Returns the table that SetItems rebuilt, not the one passed to it; the editor copies
		/// this table back into the edited object.
		/// </summary>
		public Hashtable Items
		{
			get { return this.items; }
			set { items = value; }
		}

		private void OnValueChanged ()
		{
			if (ef != null)
				ef (this, EventArgs.Empty);
		}


		private void checkedListBox1_ItemCheck (object sender, ItemCheckEventArgs e)
		{
			if (suspend) return;

			// The All row is recognised by SelectedIndex being 0. Toggling it sets every key and
			// checks or unchecks rows 1 to n with suspend set, because each SetItemChecked call
			// would otherwise re-enter this handler.
			if (e.NewValue != e.CurrentValue)
				if (checkedListBox1.SelectedIndex == 0) // Select all
				{
					suspend = true;
					if (e.NewValue == CheckState.Checked)
					{
						for (int i = 0; i < keys.Length; i++)
						{
							items[keys[i]] = true;
							this.checkedListBox1.SetItemChecked (i + 1, true);

						}
					}
					else if (e.NewValue == CheckState.Unchecked)
					{
						for (int i = 0; i < keys.Length; i++)
						{
							items[keys[i]] = false;
							this.checkedListBox1.SetItemChecked (i + 1, false);
						}
					}
					suspend = false;
				}
				else
				{
					// An ordinary row maps to its key through e.Index - 1. An indeterminate new
					// state changes nothing.
					if (e.NewValue == CheckState.Checked)
						items[keys[e.Index - 1]] = true;
					else if (e.NewValue == CheckState.Unchecked)
						items[keys[e.Index - 1]] = false;
				}

		} // checkedListBox1_ItemCheck

	


		/// <summary>
		/// Closing the drop-down makes DropDownControl return inside EditValue.
		/// </summary>
		private void okButton_Click (object sender, System.EventArgs e)
		{
			ownerSrv.CloseDropDown ();
		}



	}

	/// <summary>
	/// Edits a BooleanCheckBoxs value through a CheckBoxsUI drop-down. The two services and the
	/// control are kept in fields but are set afresh on each edit.
	/// </summary>
	public class CheckBoxsUIEditor : UITypeEditor
	{

		private IWindowsFormsEditorService edSvc = null;
		private IComponentChangeService changeService = null;
		private CheckBoxsUI editorControl;




		public override object EditValue (ITypeDescriptorContext context, IServiceProvider provider, object value)
		{


			// The edit reads and writes this object's Items, so value is expected to be a
			// BooleanCheckBoxs.
			var boolCheckBoxs = value as Glib.Styles.BooleanCheckBoxs;

			// Without a context instance or a provider, the value comes back untouched.
			if (context != null && context.Instance != null && provider != null)
			{
				// edSvc
				edSvc = ( IWindowsFormsEditorService ) provider.GetService (
				                                                           typeof (IWindowsFormsEditorService));
				if (edSvc != null)
				{

					changeService = ( IComponentChangeService ) provider.GetService (typeof (IComponentChangeService));

					editorControl = new CheckBoxsUI (edSvc); // Pass the edSvc as param

					editorControl.SetItems (boolCheckBoxs.Items);

					// Blocks until the drop-down closes, through the OK button or otherwise.
					edSvc.DropDownControl (editorControl);

					// The edited table is written into the same object that came in, so the value
					// returned is the same reference.
					boolCheckBoxs.Items = editorControl.Items;
					editorControl.Dispose ();

					// Skipped when the provider offers no IComponentChangeService. The
					// notification marks the component as modified so the designer saves it.
					if (changeService != null)
						changeService.OnComponentChanged (context.Instance, null, boolCheckBoxs, boolCheckBoxs);

					return boolCheckBoxs;
				} // if
			} // if
			return boolCheckBoxs;
		}

		/// <summary>
		/// Returns DropDown only when there is an instance to edit, matching the checks in
		/// EditValue; otherwise the base style applies.
		/// </summary>
		public override UITypeEditorEditStyle GetEditStyle (ITypeDescriptorContext context)
		{
			if (context != null && context.Instance != null)
			{
				return UITypeEditorEditStyle.DropDown;
			}
			else
				return base.GetEditStyle (context);

		} // GetEditStyle





	}


} // namespace
