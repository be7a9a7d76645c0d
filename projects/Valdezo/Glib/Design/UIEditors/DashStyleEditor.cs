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
  /// Declares a dash style editor for editing the line style
  /// </summary>
  public class DashStyleEditor : UITypeEditor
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
      if (e.Value is DashStyle) 
      { 
        // It is, so cast it as such 
        DashStyle myValue = (DashStyle) e.Value; 
        
        // Create an example Pen with the passed style 
        Pen examplePen = new Pen(Color.Black, 2);     
        // Preview uses a 2-pixel black pen so the dash pattern stays visible in the small swatch.
        examplePen.DashStyle = myValue; 
        
        // Draw a line representing the new object 
        int l = e.Bounds.Left; 
        // For example, bounds with Top 2 and Height 15 give y = 2 + 8 = 10. Note that 7.5 rounds
        // to even.
        int y = e.Bounds.Top + Convert.ToInt32(e.Bounds.Height/2f); 
        int r = e.Bounds.Right; 

        // The pen is not disposed if drawing throws.
        e.Graphics.DrawLine(examplePen, l, y, r, y);


        // And clean up the Pen 
        examplePen.Dispose();
      } 
    } 
  } 





}
