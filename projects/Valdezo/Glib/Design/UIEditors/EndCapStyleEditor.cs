using System;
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
  /// Declares a style editor class used for editing cap styles
  /// </summary>
  public class EndCapStyleEditor : UITypeEditor
  {
    /// <summary> 
    /// Paints a representation of the value of a given object to the provided canvas. 
    /// </summary> 
    public override bool GetPaintValueSupported(ITypeDescriptorContext context) 
    {
      // Tells .Net that we will paint 
      return true; 
    }
    
    /// <summary> 
    /// Paints the representation of the object. 
    /// </summary> 
    /// <param name="e">specifies the object to paint and the location to paint it in.</param> 
    public override void PaintValue(PaintValueEventArgs e) 
    { 
      // First, verify that the passed object is the one we expect 
      if (e.Value is LineCap) 
      { 
        // It is, so cast it as such 
        LineCap myValue = (LineCap) e.Value; 
        
        // Create an example Pen with the passed style 
        Pen examplePen = new Pen(Color.Black, 1);     
        // Only the end cap is set, so the cap shows at the right end of the line.
        examplePen.EndCap = myValue; 
        
        // Draw a line representing the new object 
        int l = e.Bounds.Left; 
        int y = e.Bounds.Top + Convert.ToInt32(e.Bounds.Height/2f); 
        // Stopping 5 pixels before the right edge leaves room for caps that extend past the line
        // end.
        int r = e.Bounds.Right - 5; 

        e.Graphics.DrawLine(examplePen, l, y, r, y);


        // And clean up the Pen 
        examplePen.Dispose();
      } 
    } 
  } 

}
