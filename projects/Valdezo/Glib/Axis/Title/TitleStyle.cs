/*
 * Holds an axis title's text, colors, font, alignment and visibility as a property object that the
 * designer can expand and edit. Each setter stores a new value only when it differs from the
 * current one, then raises ValueChanged, so listeners hear only real changes. Clone copies every
 * property from another instance through those setters. The ShouldSerialize methods let the
 * designer save only values that differ from the defaults, and while the title is hidden they skip
 * everything except Visible.
 */
#region Using Directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms.Design;

#endregion

namespace Valdezo.Glib.Axis.Title {
	#region TitleStyle class
	[DefaultEvent("ValueChanged"),
	DefaultProperty("Text"),
	Category("Title Style"),
	Description("Represents the style for a axis title. "),
	TypeConverter(typeof (System.ComponentModel.ExpandableObjectConverter))]
	public sealed class TitleStyle {
		#region private Fields
		private String txt;
		private Color backColor;
		private Color foreColor;
		private Boolean visible;
		private Font font;
		private ContentAlignment textAlign;
		#endregion private Fields
		#region Public Constructor
		/// <summary>
		/// These defaults must stay in step with the DefaultValue attributes and the
		/// ShouldSerialize checks below, or the designer will misjudge which values are
		/// non-default.
		/// </summary>
		public TitleStyle() {
			visible	= true;
			backColor	= Color.Transparent;
			foreColor	= Color.FromKnownColor(KnownColor.ControlText);
			textAlign 	= ContentAlignment.MiddleCenter;
			font		= new Font("Tahoma", 8);
			txt		= "Axis Title";
		}
		#endregion Public Constructor

		#region Public Methods
		/// <summary>
		/// Copying through the setters fires ValueChanged once for each value that changed. Any
		/// exception makes the method return false, for example from a null source or from a
		/// handler, possibly after some properties were already copied.
		/// </summary>
		public bool Clone(TitleStyle source) {
			try {
				this.Visible	= source.Visible;
				this.TextAlign	= source.TextAlign;
				this.Text	= source.Text;
				this.BackColor	= source.BackColor;
				this.ForeColor	= source.ForeColor;
				// Font is a reference type, so both instances then share one Font object.
				this.Font	= source.Font;
				return true;
			} catch { return false; }
		}
		#endregion
		#region Public Properties
		[Description("Indicating whether the title is displayed."),
		DefaultValue(true),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.Repaint)]
		public Boolean Visible {
			get { return visible; }
			set {
				if (visible!=value) {
					visible = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}
		[Description("The text associated with this title."),
		DefaultValue("Axis Title"), 
		NotifyParentProperty(true)]
		public String Text {
			get { return txt; }
			set { if (txt != value) { 
					txt=value; Value_Changed(EventArgs.Empty); 
				} 
			}
		}
		[Description("The background color for the title."),
		DefaultValue(typeof (Color), "Transparent"),
		NotifyParentProperty(true)]
		public Color BackColor {
			get { return backColor; }
			set {
				if (backColor!=value) {
					backColor=value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}
		[Description("The foreground color of the title."),
		DefaultValue(typeof (Color),"ControlText"),
		NotifyParentProperty(true)]
		public Color ForeColor {
			get { return foreColor; }
			set {
				if (foreColor != value) {
					foreColor = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}
		[Description("The font of the text displayed by the title."),
		DefaultValue(typeof (Font), "Tahoma, 8pt"),
		NotifyParentProperty(true)]
		public Font Font {
			get { return font; }
			set { 
				if (font != value) {
					font = value; 
					Value_Changed(EventArgs.Empty); 
				}
			}
		}
		[Description("The alignment of text in the title."),
		DefaultValue(ContentAlignment.MiddleCenter), 
		NotifyParentProperty(true)]
		public ContentAlignment TextAlign {
			get { return textAlign; }
			set {
				if (textAlign!=value) {
					textAlign = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}
		#endregion Public Property

		#region Serialization Methods
		bool ShouldSerializeBackColor() {
			// Checking the visible flag means a hidden title saves none of its styling.
			return ((backColor != Color.Transparent)	&& visible == true) ? true : false;
		}
		bool ShouldSerializeForeColor() {
			return ((foreColor != Color.FromKnownColor(KnownColor.ControlText))	&& visible == true) ? true : false;
		}
		bool ShouldSerializeFont() {
			bool equals;
			// A temporary default font is built only for the value comparison and is disposed
			// right after.
			Font fff = new Font("Tahoma", 8);
			equals = font.Equals(fff);
			fff.Dispose();
			return (!equals && visible == true) ? true : false;
		}

		bool ShouldSerializeTextAlign() {
			return ((textAlign != ContentAlignment.MiddleCenter) && visible == true) ? true : false;
		}
		bool ShouldSerializeVisible() {
			bool defaultValue = true;
			// Visible is saved only when it is false, because true is the default.
			return (visible.Equals(defaultValue)) ? false : true;
		}
		bool ShouldSerializeText() {
			return ((txt != "Axis Title") && visible == true) ? true : false;
		}
		#endregion
		#region TitleStyle Events
		[Browsable (false)]
		public event EventHandler ValueChanged;

		/// <summary>
		/// The sender is this instance, and nothing happens when there are no subscribers.
		/// </summary>
		private void Value_Changed(EventArgs e) {
			if (ValueChanged!=null)
				ValueChanged(this, e);
		}
		#endregion
		#region Object Overrides Methods
		/// <summary>
		/// The property grid shows this text on the collapsed entry. It can be null if Text was set
		/// to null.
		/// </summary>
		public override string ToString() {
			return txt;
		}
		#endregion
	}
	#endregion
}
