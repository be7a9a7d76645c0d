using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Windows;
using System.Drawing.Design;
using System.Drawing.Text;


namespace Valdezo.Glib.Design.UIEditors
{
	/// <summary> 
	/// Declares a hatch style editor
	/// </summary>
	public class HatchStyleEditor : UITypeEditor
	{
		/// <summary> 
		/// Paints a representation of the value of a given object to the provided canvas. 
		/// </summary> 
		public override bool GetPaintValueSupported (ITypeDescriptorContext context)
		{
			// Tells .Net that we will paint 
			return true;
		}

		/// <summary> 
		/// Paints the representation of the object. 
		/// </summary> 
		/// <param name="e">specifies the object to paint and the location to paint it in.</param> 
		public override void PaintValue (PaintValueEventArgs e)
		{
			// First, verify that the passed object is the one we expect 
			if (e.Value is HatchStyle)
			{
				// First fill
				e.Graphics.FillRectangle (Brushes.Blue, e.Bounds);
				//Then hatch
				HatchStyle hs = ( HatchStyle ) e.Value;

				// The hatch brush's opaque background covers the blue fill drawn just above. The
				// blue brush is a shared system brush.
				System.Drawing.Brush openCrossBrush = new System.Drawing.Drawing2D.HatchBrush (hs, SystemColors.WindowText, SystemColors.Window);
				e.Graphics.FillRectangle (openCrossBrush, e.Bounds);
            

				openCrossBrush.Dispose ();
			}
		}
	}


} // namespace
