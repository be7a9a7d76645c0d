/*
 * Provides a property-grid drop-down for picking a ValdezoContentAlignment from a 3x3 grid of
 * buttons plus an Auto button. EditValue gets the editor service, builds the control, stores the
 * incoming value, marks its button and then blocks in DropDownControl. A click on a different
 * button restyles the old and new buttons, stores the new value and raises ValueChanged. The
 * editor's handler for that event closes the drop-down, after which EditValue reads
 * CurrentSelection, unhooks the handler, disposes the control and returns the value.
 */
namespace Valdezo.Glib.Design.UIEditors {
	using System;
	using System.Windows.Forms;
	using System.ComponentModel;
	using System.Drawing.Design;
	using System.Drawing;
	using System.Windows.Forms.Design;
	using Valdezo.Glib.Styles;
	using Valdezo.Glib.Drawing.Drawing2D;
	
	/// <summary>
	/// Drop-down body for the alignment editor. The button of the current selection is shown with
	/// FlatStyle.Popup and the other nine with Standard, which is how the choice is marked.
	/// </summary>
	[Serializable()]
	class ValdezoContentAlignmentUI: System.Windows.Forms.UserControl {
		/// <summary>
		/// Each of these ten buttons matches one case in SetFlat, and every one has TabStop false,
		/// so focus reaches them only through Select calls or clicks.
		/// </summary>
		private System.Windows.Forms.Button topleft;
		private System.Windows.Forms.Button topcenter;
		private System.Windows.Forms.Button topright;
		private System.Windows.Forms.Button middleright;
		private System.Windows.Forms.Button middlecenter;
		private System.Windows.Forms.Button middleleft;
		private System.Windows.Forms.Button bottomright;
		private System.Windows.Forms.Button bottomcenter;
		private System.Windows.Forms.Button bottomleft;
		private System.Windows.Forms.Button auto;
		/// <summary>
		/// Backing delegate for ValueChanged; it stays null until a handler is added, which
		/// OnValueChanged checks before invoking.
		/// </summary>
		private System.EventHandler eg;
 
		private IWindowsFormsEditorService edSvc = null;
		/// <summary>
		/// Holds the enum's zero value until a caller sets CurrentSelection; the click handlers
		/// read it to find the button whose mark must be removed.
		/// </summary>
		private ValdezoContentAlignment valdezoContentAlignment;
 
		public IWindowsFormsEditorService EditorService{
			get{return edSvc;}
			set{edSvc = value;}
		}
 
		/// <summary>
		/// Setting this changes no button style and raises no ValueChanged. A caller that sets it
		/// has to call SetFlat itself, as EditValue does.
		/// </summary>
		public ValdezoContentAlignment CurrentSelection {
			get{return valdezoContentAlignment;}
			set {
				if(valdezoContentAlignment != value)
					valdezoContentAlignment = value;
			}
		}
 
		/// <summary>
		/// Explicit accessors combine handlers into eg rather than a compiler-generated field, so
		/// OnValueChanged invokes eg directly.
		/// </summary>
		public event EventHandler ValueChanged {add{eg += value;} remove{eg -= value;}}
		/// <summary>
		/// Sends this control as sender and EventArgs.Empty; with no subscriber nothing happens.
		/// </summary>
		protected virtual void OnValueChanged(){if(eg!=null)eg(this, EventArgs.Empty);}
 
		private System.ComponentModel.Container components = null;
		public ValdezoContentAlignmentUI() {
			InitializeComponent();
			// UserPaint with DoubleBuffer and AllPaintingInWmPaint paints through a back buffer
			// and skips separate background erasing, which reduces flicker.
			this.SetStyle(ControlStyles.UserPaint, true);
			this.SetStyle(ControlStyles.DoubleBuffer, true);
			this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			this.SetStyle(ControlStyles.ResizeRedraw, true);
			// Debug.Assert is compiled only into builds that define DEBUG; release builds skip
			// this check.
			System.Diagnostics.Debug.Assert(this.GetStyle(ControlStyles.ResizeRedraw), "Should be redraw!");
		}

		/// <summary>
		/// The buttons sit in Controls, so base.Dispose disposes them; components is released only
		/// when disposing is true.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if( components != null ) components.Dispose();
			}

			base.Dispose( disposing );
		}
		/// <summary>
		/// Three columns of 32, 56 and 32 px at x 0, 40 and 104 with 8 px gaps (32+8+56+8+32 =
		/// 136), and rows at y 0, 32 and 64. Auto is docked below, filling the 136x120 control.
		/// </summary>
		private void InitializeComponent() {
			this.topleft = new System.Windows.Forms.Button();
			this.topcenter = new System.Windows.Forms.Button();
			this.topright = new System.Windows.Forms.Button();
			this.middleright = new System.Windows.Forms.Button();
			this.middlecenter = new System.Windows.Forms.Button();
			this.middleleft = new System.Windows.Forms.Button();
			this.bottomright = new System.Windows.Forms.Button();
			this.bottomcenter = new System.Windows.Forms.Button();
			this.bottomleft = new System.Windows.Forms.Button();
			this.auto = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// topleft
			// 
			this.topleft.Name = "topleft";
			this.topleft.Size = new System.Drawing.Size(32, 24);
			this.topleft.TabIndex = 0;
			this.topleft.TabStop = false;
			this.topleft.Click += new System.EventHandler(this.topleft_Click);
			// 
			// topcenter
			// 
			this.topcenter.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.topcenter.Location = new System.Drawing.Point(40, 0);
			this.topcenter.Name = "topcenter";
			this.topcenter.Size = new System.Drawing.Size(56, 24);
			this.topcenter.TabIndex = 1;
			this.topcenter.TabStop = false;
			this.topcenter.Click += new System.EventHandler(this.topcenter_Click);
			// 
			// topright
			// 
			this.topright.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.topright.Location = new System.Drawing.Point(104, 0);
			this.topright.Name = "topright";
			this.topright.Size = new System.Drawing.Size(32, 24);
			this.topright.TabIndex = 2;
			this.topright.TabStop = false;
			this.topright.Click += new System.EventHandler(this.topright_Click);
			// 
			// middleright
			// 
			this.middleright.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.middleright.Location = new System.Drawing.Point(104, 32);
			this.middleright.Name = "middleright";
			this.middleright.Size = new System.Drawing.Size(32, 24);
			this.middleright.TabIndex = 5;
			this.middleright.TabStop = false;
			this.middleright.Click += new System.EventHandler(this.middleright_Click);
			// 
			// middlecenter
			// 
			this.middlecenter.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.middlecenter.Location = new System.Drawing.Point(40, 32);
			this.middlecenter.Name = "middlecenter";
			this.middlecenter.Size = new System.Drawing.Size(56, 24);
			this.middlecenter.TabIndex = 4;
			this.middlecenter.TabStop = false;
			this.middlecenter.Click += new System.EventHandler(this.middlecenter_Click);
			// 
			// middleleft
			// 
			this.middleleft.Location = new System.Drawing.Point(0, 32);
			this.middleleft.Name = "middleleft";
			this.middleleft.Size = new System.Drawing.Size(32, 24);
			this.middleleft.TabIndex = 3;
			this.middleleft.TabStop = false;
			this.middleleft.Click += new System.EventHandler(this.middleleft_Click);
			// 
			// bottomright
			// 
			this.bottomright.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.bottomright.Location = new System.Drawing.Point(104, 64);
			this.bottomright.Name = "bottomright";
			this.bottomright.Size = new System.Drawing.Size(32, 24);
			this.bottomright.TabIndex = 8;
			this.bottomright.TabStop = false;
			this.bottomright.Click += new System.EventHandler(this.bottomright_Click);
			// 
			// bottomcenter
			// 
			this.bottomcenter.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.bottomcenter.Location = new System.Drawing.Point(40, 64);
			this.bottomcenter.Name = "bottomcenter";
			this.bottomcenter.Size = new System.Drawing.Size(56, 24);
			this.bottomcenter.TabIndex = 7;
			this.bottomcenter.TabStop = false;
			this.bottomcenter.Click += new System.EventHandler(this.bottomcenter_Click);
			// 
			// bottomleft
			// 
			this.bottomleft.Location = new System.Drawing.Point(0, 64);
			this.bottomleft.Name = "bottomleft";
			this.bottomleft.Size = new System.Drawing.Size(32, 24);
			this.bottomleft.TabIndex = 6;
			this.bottomleft.TabStop = false;
			this.bottomleft.Click += new System.EventHandler(this.bottomleft_Click);
			// 
			// auto
			// 
			this.auto.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.auto.Location = new System.Drawing.Point(0, 96);
			this.auto.Name = "auto";
			this.auto.Size = new System.Drawing.Size(136, 24);
			this.auto.TabIndex = 9;
			this.auto.TabStop = false;
			this.auto.Text = "Auto";
			this.auto.Click += new System.EventHandler(this.auto_Click);
			// 
			// ValdezoContentAlignmentUI
			// 
			this.BackColor = System.Drawing.Color.SlateGray;
			this.Controls.AddRange(new System.Windows.Forms.Control[] {this.auto,
																		  this.bottomright,
																		  this.bottomcenter,
																		  this.bottomleft,
																		  this.middleright,
																		  this.middlecenter,
																		  this.middleleft,
																		  this.topright,
																		  this.topcenter,
																		  this.topleft});
			this.Name = "ValdezoContentAlignmentUI";
			this.Size = new System.Drawing.Size(136, 120);
			this.ResumeLayout(false);

		}
		
		/// <summary>
		/// Gives the button for align the given style and focus. A value not listed below matches
		/// no case and changes nothing.
		/// </summary>
		public void SetFlat(ValdezoContentAlignment align, FlatStyle style) {
			// Select moves keyboard focus, so the button styled last ends up focused. For example,
			// SetFlat(TopRight, Popup) flattens topright and focuses it.
			switch(align) {
				case ValdezoContentAlignment.Auto:
					this.auto.FlatStyle = style;
					this.auto.Select();
					break;
				case ValdezoContentAlignment.TopLeft:
					this.topleft.FlatStyle = style;
					this.topleft.Select();
					break;
				case ValdezoContentAlignment.TopCenter:
					this.topcenter.FlatStyle = style;
					this.topcenter.Select();
					break;
				case ValdezoContentAlignment.TopRight:
					this.topright.FlatStyle = style;
					this.topright.Select();
					break;
				case ValdezoContentAlignment.MiddleLeft:
					this.middleleft.FlatStyle = style;
					this.middleleft.Select();
					break;
				case ValdezoContentAlignment.MiddleCenter:
					this.middlecenter.FlatStyle = style;
					this.middlecenter.Select();
					break;
				case ValdezoContentAlignment.MiddleRight:
					this.middleright.FlatStyle = style;
					this.middleright.Select();
					break;
				case ValdezoContentAlignment.BottomLeft:
					this.bottomleft.FlatStyle = style;
					this.bottomleft.Select();
					break;
				case ValdezoContentAlignment.BottomCenter:
					this.bottomcenter.FlatStyle = style;
					this.bottomcenter.Select();
					break;
				case ValdezoContentAlignment.BottomRight:
					this.bottomright.FlatStyle = style;
					this.bottomright.Select();
					break;
			}
		}

		/// <summary>
		/// Clicking the button that is already selected does nothing, so the drop-down stays open.
		/// The old selection is restyled before CurrentSelection is overwritten because SetFlat
		/// needs the old value to find its button. ValueChanged is raised last so the listener sees
		/// the new value.
		/// </summary>
		private void topleft_Click(object sender, System.EventArgs e) {
			if (this.CurrentSelection != ValdezoContentAlignment.TopLeft) {
				SetFlat(this.CurrentSelection, FlatStyle.Standard);
				SetFlat(ValdezoContentAlignment.TopLeft, FlatStyle.Popup);
				this.CurrentSelection = ValdezoContentAlignment.TopLeft;	 
 
				this.OnValueChanged();
			}
		}

		/// <summary>
		/// Same steps as topleft_Click for TopCenter. For example, with MiddleLeft selected, a
		/// click here sets middleleft back to Standard, sets topcenter to Popup, stores TopCenter
		/// and raises ValueChanged, which closes the drop-down.
		/// </summary>
		private void topcenter_Click(object sender, System.EventArgs e) {
			if (this.CurrentSelection != ValdezoContentAlignment.TopCenter) {
				SetFlat(this.CurrentSelection, FlatStyle.Standard);
				SetFlat(ValdezoContentAlignment.TopCenter, FlatStyle.Popup);
				this.CurrentSelection = ValdezoContentAlignment.TopCenter;		
 
				this.OnValueChanged();
			}		
		}

		private void topright_Click(object sender, System.EventArgs e) {
			if (this.CurrentSelection != ValdezoContentAlignment.TopRight) {
				SetFlat(this.CurrentSelection, FlatStyle.Standard);
				SetFlat(ValdezoContentAlignment.TopRight, FlatStyle.Popup);
				this.CurrentSelection = ValdezoContentAlignment.TopRight;		 
 
				this.OnValueChanged();
			}		
		}

		/// <summary>
		/// Same steps as topleft_Click, with MiddleLeft as the target value.
		/// </summary>
		private void middleleft_Click(object sender, System.EventArgs e) {
			if (this.CurrentSelection != ValdezoContentAlignment.MiddleLeft) {
				SetFlat(this.CurrentSelection, FlatStyle.Standard);
				SetFlat(ValdezoContentAlignment.MiddleLeft, FlatStyle.Popup);
				this.CurrentSelection = ValdezoContentAlignment.MiddleLeft;
		 
				this.OnValueChanged();
			}		
		}
		
		private void middlecenter_Click(object sender, System.EventArgs e) {
			if (this.CurrentSelection != ValdezoContentAlignment.MiddleCenter) {
				SetFlat(this.CurrentSelection, FlatStyle.Standard);
				SetFlat(ValdezoContentAlignment.MiddleCenter, FlatStyle.Popup);
				this.CurrentSelection = ValdezoContentAlignment.MiddleCenter;		
 
				this.OnValueChanged();
			}			
		}

		private void middleright_Click(object sender, System.EventArgs e) {
			if (this.CurrentSelection != ValdezoContentAlignment.MiddleRight) {
				SetFlat(this.CurrentSelection, FlatStyle.Standard);
				SetFlat(ValdezoContentAlignment.MiddleRight, FlatStyle.Popup);
				this.CurrentSelection = ValdezoContentAlignment.MiddleRight;	  
 
				this.OnValueChanged();
			}		
		}
		
		/// <summary>
		/// Same steps as topleft_Click, with BottomLeft as the target value.
		/// </summary>
		private void bottomleft_Click(object sender, System.EventArgs e) {
			if (this.CurrentSelection != ValdezoContentAlignment.BottomLeft) {
				SetFlat(this.CurrentSelection, FlatStyle.Standard);
				SetFlat(ValdezoContentAlignment.BottomLeft, FlatStyle.Popup);
				this.CurrentSelection = ValdezoContentAlignment.BottomLeft;
 
				this.OnValueChanged();
			}		
		}

		private void bottomcenter_Click(object sender, System.EventArgs e) {
			if (this.CurrentSelection != ValdezoContentAlignment.BottomCenter) {
				SetFlat(this.CurrentSelection, FlatStyle.Standard);
				SetFlat(ValdezoContentAlignment.BottomCenter, FlatStyle.Popup);
				this.CurrentSelection = ValdezoContentAlignment.BottomCenter;		
 
				this.OnValueChanged();
			}			
		}
		
		private void bottomright_Click(object sender, System.EventArgs e) {
			if (this.CurrentSelection != ValdezoContentAlignment.BottomRight) {
				SetFlat(this.CurrentSelection, FlatStyle.Standard);
				SetFlat(ValdezoContentAlignment.BottomRight, FlatStyle.Popup);
				this.CurrentSelection = ValdezoContentAlignment.BottomRight;	 
 
				this.OnValueChanged();
			}	
		}
		
		/// <summary>
		/// Same steps as topleft_Click for Auto; the docked Auto button is handled exactly like the
		/// nine grid buttons.
		/// </summary>
		private void auto_Click(object sender, System.EventArgs e) {
			if (this.CurrentSelection != ValdezoContentAlignment.Auto) {
				SetFlat(this.CurrentSelection, FlatStyle.Standard);
				SetFlat(ValdezoContentAlignment.Auto, FlatStyle.Popup);
				this.CurrentSelection = ValdezoContentAlignment.Auto;		
 
				this.OnValueChanged();
			}					
		}
	}
 
	/// <summary>
	/// Offers ValdezoContentAlignmentUI as a drop-down editor. Both fields are overwritten on each
	/// EditValue call, and the ValueChanged handler closes the drop-down through the stored
	/// service.
	/// </summary>
	public class ValdezoContentAlignmentUIEditor : UITypeEditor {
		/// <summary>
		/// Written by EditValue and read by the ValueChanged handler; it keeps its last value after
		/// EditValue returns.
		/// </summary>
		IWindowsFormsEditorService edSvc = null;
		ValdezoContentAlignmentUI editorControl;
 
		/// <summary>
		/// DropDownControl blocks until CloseDropDown is called, so CurrentSelection is read only
		/// after the user has picked. The cast expects a boxed ValdezoContentAlignment; any other
		/// type throws. Without a context, instance, provider or editor service, value comes back
		/// unchanged.
		/// </summary>
		public override object EditValue( ITypeDescriptorContext context, IServiceProvider provider, object value) {
			
			if (context != null && context.Instance != null && provider != null){
				// GetService may return null, which the next check handles; a non-null service of
				// another type would make this cast throw.
				edSvc = (IWindowsFormsEditorService)
					provider.GetService(typeof(IWindowsFormsEditorService));
				
				if (edSvc != null) {
					editorControl = new ValdezoContentAlignmentUI();
					// Any change of selection closes the drop-down and so ends DropDownControl.
					editorControl.ValueChanged +=new EventHandler(ValueChanged);
					// Must come before SetFlat, because SetFlat is given the stored value to find
					// the button to mark.
					editorControl.CurrentSelection = (ValdezoContentAlignment)value;
					// Marks the incoming value before the drop-down is shown.
					editorControl.SetFlat(editorControl.CurrentSelection, FlatStyle.Popup) ;
					edSvc.DropDownControl(editorControl);
					// If the drop-down closes without a click on another button, this is still the
					// incoming value.
					value = editorControl.CurrentSelection;
					// Removing a new delegate instance works because delegates compare equal when
					// their target and method match.
					editorControl.ValueChanged -= new EventHandler(ValueChanged);
					// Disposed only after CurrentSelection is read; the control is not reused
					// between calls.
					editorControl.Dispose();
				}
			}	
			// On the fallback path this is the caller's object unchanged; otherwise it is the
			// boxed selection.
			return value;
		}
		
		/// <summary>
		/// A drop-down is offered only when there is an instance to edit; otherwise the base style
		/// applies.
		/// </summary>
		public override UITypeEditorEditStyle GetEditStyle( ITypeDescriptorContext context) {
			// Both checks match the guard in EditValue, so a drop-down is offered exactly when
			// EditValue can show one.
			if (context != null && context.Instance != null) {
				return UITypeEditorEditStyle.DropDown;
			}
			return base.GetEditStyle(context);
		}

		/// <summary>
		/// Uses the service stored by the latest EditValue call.
		/// </summary>
		private void ValueChanged(object sender, EventArgs e){
			// Any exception from CloseDropDown is caught here and shown as a message box with its
			// stack trace, so it does not leave the button's click handler.
			try{
				if (edSvc != null)
					edSvc.CloseDropDown();
			}
			catch( Exception ex ) {
				MessageBox.Show( ex.StackTrace );
			}
		}
	}
}
