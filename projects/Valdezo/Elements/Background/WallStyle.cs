/*
 * Keeps five named wall flags in the inherited Hashtable and exposes each as a bool property.
 * Every setter raises ValueChanged, even when the value is unchanged.
 */
namespace Valdezo.Elements.Background
{
	using Valdezo.Glib.Styles;
	using System.ComponentModel;

    /// <summary>
    /// 벽面 出力을 위한 값을 보관한다.
    /// </summary>
	public class WallStyle: BooleanCheckBoxs
	{
        /// <summary>
        /// Constructor
        /// </summary>
        public WallStyle()
		{
			InitValue();
		}

		/// <summary>
		/// Uses Hashtable.Add, so a second call throws ArgumentException on the duplicate keys. The
		/// values match the DefaultValue attributes below.
		/// </summary>
		public void InitValue()
		{
			values.Add("Left", true);
			values.Add("Right", false);
			values.Add("Top", false);
			values.Add("Bottom", true);
			values.Add("Back", true);
		}

		#region Property
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public bool All
		{
			get{ return ((bool)values["Left"] && (bool)values["Right"] && (bool)values["Top"] 
				&& (bool)values["Bottom"] && (bool)values["Back"]); }
		}

		[DefaultValue(true)]
		[NotifyParentProperty(true)]
		public bool Left
		{
			// Unboxes the stored entry. If Items was replaced by a table lacking this key,
			// unboxing null throws NullReferenceException.
			get{ return (bool)values["Left"]; }
			set{ values["Left"] = value; OnValueChanged(); }
		}
		[DefaultValue(false)]
		[NotifyParentProperty(true)]
		public bool Right
		{
			get{ return (bool)values["Right"]; }
			set{ values["Right"] = value; OnValueChanged(); }
		}
		[DefaultValue(false)]
		[NotifyParentProperty(true)]
		public bool Top
		{
			get{ return (bool)values["Top"]; }
			set{ values["Top"] = value; OnValueChanged(); }
		}
		[DefaultValue(true)]
		[NotifyParentProperty(true)]
		public bool Bottom
		{
			get{ return (bool)values["Bottom"]; }
			set{ values["Bottom"] = value; OnValueChanged(); }
		}
		[DefaultValue(true)]
		[NotifyParentProperty(true)]
		public bool Back
		{
			get{ return (bool)values["Back"]; }
			set{ values["Back"] = value; OnValueChanged(); }
		}
		#endregion
	}
}
