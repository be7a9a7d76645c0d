using System;
using System.Drawing.Design;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Valdezo.Glib.Styles
{
	/// <summary>
	/// Frame round corner setting.
	/// </summary>
	public class FrameRoundCorner:BooleanCheckBoxs
	{
		public FrameRoundCorner()
		{
			InitValue();
		}
	
		public void InitValue()
		{
			// The getters cast these entries to bool, so all four keys must exist before any
			// corner property is read.
			values.Add("TopLeft",false);
			values.Add("TopRight",false);
			values.Add("BottomLeft",false);
			values.Add("BottomRight",false);
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsRound
		{
			get
			{
				// True when any corner is round. It is derived from the four corners, so it is
				// hidden from the designer and not serialized.
				return ((bool)values["TopLeft"]) 
					|| ((bool)values["TopRight"]) 
					|| ((bool)values["BottomLeft"]) 
					|| ((bool)values["BottomRight"]) ;
			}
		}

		/// <summary>
		/// Determines whether the frame top left is round or shape corner.
		/// </summary>
		[Description("Determines whether the frame top left is round or shape corner.")]
		[NotifyParentPropertyAttribute(true)]
		[DefaultValue(false)]
		public bool TopLeft
		{
			get
			{
				return (bool)values["TopLeft"];  
			}
			set	
			{
				// Compares first so OnValueChanged fires only on a real change.
				if(!values["TopLeft"].Equals(value))
				{
					values["TopLeft"]=value ; 
					OnValueChanged();
				}
			}
		}
		
		/// <summary>
		/// Determines whether the frame top right is round or shape corner.
		/// </summary>
		[DefaultValue(false)]
		[Description("Determines whether the frame top right is round or shape corner.")]
		[NotifyParentPropertyAttribute(true)]
		public bool TopRight
		{
			get { return (bool)values["TopRight"]; }
			
			set	
			{
				if(!values["TopRight"].Equals(value))
				{
					values["TopRight"]=value ; 
					OnValueChanged();
				}
			}
		}

		/// <summary>
		/// Determines whether the frame bottom left is round or shape corner.
		/// </summary>
		[Description("Determines whether the frame bottom left is round or shape corner.")]
		[ NotifyParentPropertyAttribute(true)]
		[DefaultValue(false)]
		public bool BottomLeft
		{
			get
			{
				return (bool)values["BottomLeft"];   
			}
			set	
			{
				if(!values["BottomLeft"].Equals(value))
				{
					values["BottomLeft"]=value ; 
					OnValueChanged();
				}
			}
		}

		/// <summary>
		/// Determines whether the frame bottom right is round or shape corner.
		/// </summary>
		[ NotifyParentPropertyAttribute(true)]
		[Description("Determines whether the frame bottom right is round or shape corner.")]
		[DefaultValue(false)]
		public bool BottomRight
		{
			get
			{
				return (bool)values["BottomRight"];  
			}
			set	
			{
				if(!values["BottomRight"].Equals(value))
				{
					values["BottomRight"]=value ; 
					OnValueChanged();
				}
			}
		}

		/// <summary>
		/// Fixed order TopLeft, TopRight, BottomLeft, BottomRight; rounding only the top corners
		/// gives {true, true, false, false}.
		/// </summary>
		public bool [] GetRoundCornerFactor()
		{
			bool [] roundfactors=new bool[4];
			roundfactors[0]=this.TopLeft;
			roundfactors[1]=this.TopRight;
			roundfactors[2]=this.BottomLeft;
			roundfactors[3]=this.BottomRight;
			return roundfactors;
		}
		
		public void SetRoundFactor(bool topleft,bool topright,bool bottomleft,bool bottomright)
		{
			// Writes the entries directly, bypassing the setters, so OnValueChanged is raised
			// exactly once, even when nothing changed.
			values["TopLeft"]=topleft;
			values["TopRight"]=topright;
			values["BottomLeft"]=bottomleft;
			values["BottomRight"]=bottomright;
			this.OnValueChanged();
		}
		
	}

}
