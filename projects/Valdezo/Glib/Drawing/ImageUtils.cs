/*
 * Builds ImageAttributes for drawing bitmaps with changed colors. One swaps a single exact color
 * for another, and the other shifts every pixel's channels.
 */
using System.Drawing;
using System.Drawing.Imaging;

namespace Valdezo.Glib.Drawing
{
	public class ImageUtils
	{
		public ImageUtils()
		{
		}
		public static ImageAttributes RecolorBitmap(Color oldColor, Color newColor)
		{
			ImageAttributes ia = new ImageAttributes();
			ColorMap cm= new ColorMap();
			cm.OldColor = oldColor;
			cm.NewColor = newColor;
			ColorMap[] colorMap = {cm};
			ia.SetRemapTable(colorMap, ColorAdjustType.Bitmap);
			ia.SetNoOp();
			return ia;
		}

		public static ImageAttributes RecolorBitmapNew(Color oldColor)
		{
			ImageAttributes ia = new ImageAttributes();
			// The last row adds oldColor's channels scaled to 0..1 to red, green and blue, so R
			// 255 adds a full 1.0 and saturates red; alpha is unchanged.
			float[][] grayMatrix = {
									   new float[]{1,0,0,0,0},
									   new float[]{0,1,0,0,0},
									   new float[]{0,0,1,0,0}, 
									   new float[]{0,0,0,1,0}, 
									   new float[]{(float)oldColor.R/255,(float)oldColor.G/255,(float)oldColor.B/255,0,1}
								   }; 
			ColorMatrix ccm = new ColorMatrix(grayMatrix);
			ia.SetColorMatrix(ccm,ColorMatrixFlag.Default,ColorAdjustType.Bitmap);
			
			return ia;
		}
	}
}
