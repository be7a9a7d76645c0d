/*
 * Fills rectangles, polygons and paths with a background that can come from an image file, for
 * server-side rendering. Each ApplyBackground overload hands any non-image fill style to the base
 * class. For an image fill it loads the file named by BackgroundImageUrl, resolving relative paths
 * against Request's physical application path, and falls back to the base fill when no URL is set
 * or loading throws. The loaded image is then tiled, centred over a back-colour fill, or stretched
 * according to BackgroundImageStyle. The URL is also written to and read back from the XML style
 * dictionary.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using Valdezo.Glib.Design.TypeConverters;
using Web = System.Web;
using System.IO;
using System.Xml;
using System.Web.UI;
using System.Web.UI.WebControls;
using Image = System.Drawing.Image;

namespace Valdezo.Elements.Background
{
    [
        TypeConverter(typeof(ExpandableObjectConverter))
    ]
    public sealed class BackgroundFillObjectWeb : BackgroundFillObject
    { 
        private string imageUrl;
        /// <summary>
        /// Supplies PhysicalApplicationPath for relative image URLs. While it is null, loading a
        /// relative URL throws inside the callers' try blocks, so the base fill is drawn instead.
        /// </summary>
        private Web.HttpRequest request;
	
        /// <summary>
        /// Passes true to the base constructor and starts with an empty URL, so image fills draw
        /// the base fill until a URL is set.
        /// </summary>
        public BackgroundFillObjectWeb():base(true) 
        {
            imageUrl=string.Empty;
        }

        [
            Browsable(false),
            EditorBrowsable(EditorBrowsableState.Never), 
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public Web.HttpRequest Request
        { 
            get { return request;}
            set { request=value;}
        }

        public override void ApplyBackground(Graphics g, byte alpha, RectangleF bound)
        {
            if (FillStyle != FillStyle.Image)
            {
                base.ApplyBackground(g,alpha,bound);
                return;
            }
            
            TextureBrush tb;
            Image image = null;
            // A null or empty URL skips loading. Any exception while loading, such as a missing
            // file, an unreadable format or no Request for a relative path, leaves image null.
            if ((imageUrl != null) && (!imageUrl.Equals(string.Empty)))
            {
                try
                {
                    image = LoadImageFromUrl();
                }
                catch
                {
                    image = null;
                }
            }
            if (image == null)
            {
                base.ApplyBackground(g,alpha,bound);
                return;
            }
            if (BackgroundImageStyle != BackgroundImageStyles.Stretch)
            {
                // Tiling is used unless the style is Wrap and the bounds are at least as large as
                // the image in both dimensions. For example, Wrap with a 200x100 bound and a
                // 250x40 image still tiles, because 200 < 250.
                if (BackgroundImageStyle != BackgroundImageStyles.Wrap
                    || bound.Width < image.Width 
                    || bound.Height < image.Height)
                {
                    // The tile bitmap and brush are disposed right after the fill. With no
                    // transform on the brush, the tiles line up with the Graphics origin rather
                    // than with bound.
                    Bitmap tile = new Bitmap(image);
                    tb = new TextureBrush(tile,WrapMode.Tile);
                    g.FillRectangle(tb,bound);
                    tile.Dispose();
                    tb.Dispose();                
                }
                else
                {
                    SolidBrush brush1 = new SolidBrush(Color.FromArgb(alpha,BackColor));
                    g.FillRectangle(brush1,bound);
                    brush1.Dispose();
                    // Centres the image in bound after painting BackColor at the given alpha. For
                    // bound (10,20,200,100) and a 50x40 image, the destination is x = 10 +
                    // (int)(100 - 25) = 85 and y = (int)(20 + 50 - 20) = 50.
                    g.DrawImage(image, new Rectangle((int)bound.Left + (int)(bound.Width / 2f - image.Width / 2f), (int)(bound.Top + bound.Height / 2f - image.Height / 2f), image.Width, image.Height),
                    0,0,image.Width,image.Height,GraphicsUnit.Pixel,GetImageAttributes(alpha));
                }
            }
            else
            {
                try
                {
                    // Stretch draws the whole image scaled into the rounded bound. If drawing
                    // throws, the message goes to Trace and the base fill is drawn instead.
                    g.DrawImage
                        (image, 
                        Rectangle.Round(bound),
                        0,0,
                        image.Width,image.Height,
                        GraphicsUnit.Pixel,
                        GetImageAttributes(alpha));
                }
                catch (Exception ex)
                {
                    System.Diagnostics.Trace.WriteLine(ex.Message);
                    base.ApplyBackground(g,alpha,bound);
                }
            }

            // Releases the loaded copy once drawing has finished.
            if (image != null) 
                image.Dispose();
        }

        public override void ApplyBackground(Graphics g, byte alpha, PointF[] pt)
        {
            if (FillStyle != FillStyle.Image)
            {
                base.ApplyBackground(g,alpha,pt);
            }
            else
            {
                // Image fills on a polygon wrap the points in a path and reuse the path overload,
                // so both follow the same image rules.
                GraphicsPath gp = new GraphicsPath();
                gp.AddPolygon(pt);
                ApplyBackground(g,alpha,gp);
                gp.Dispose();
            }
        }

        public override void ApplyBackground(Graphics g, byte alpha, GraphicsPath gp)
        {
            if (FillStyle != FillStyle.Image)
            {
                base.ApplyBackground(g,alpha,gp);
                return;
            }
            
            TextureBrush tb;
            Image image = null;
            // Follows the same loading and fallback rules as the rectangle overload.
            if ((imageUrl != null) && (!imageUrl.Equals(string.Empty)))
            {
                try
                {
                    image = LoadImageFromUrl();
                }
                catch(Exception)
                {
                    image = null;
                }
            }
            if (image == null)
            {
                base.ApplyBackground(g,alpha,gp);
                return;
            }
            // The path's bounding box stands in for the rectangle. Its ceiling size drives both
            // the tile-or-centre test and the centring.
            RectangleF pathBounds = gp.GetBounds();
            if (BackgroundImageStyle != BackgroundImageStyles.Stretch)
            {
                if (BackgroundImageStyle != BackgroundImageStyles.Wrap
                    || Size.Ceiling(gp.GetBounds().Size).Width < image.Width 
                    || Size.Ceiling(gp.GetBounds().Size).Height < image.Height)
                {
                    // The tiled texture is clipped to the path's shape by FillPath.
                    Bitmap tile = new Bitmap(image);
                    tb = new TextureBrush(tile,WrapMode.Tile);
                    g.FillPath(tb,gp);
                    tile.Dispose();
                    tb.Dispose();
                }
                else
                {
                    // The back colour fills the path shape, but the centred image is drawn as a
                    // plain rectangle and is not clipped to the path.
                    SolidBrush brush1 = new SolidBrush(Color.FromArgb(alpha,BackColor));
                    g.FillPath(brush1,gp);
                    brush1.Dispose();
                    // The centre offset adds the bounds position to half the bounds size, and
                    // the image is drawn with the given alpha.
                    g.DrawImage(image, new Rectangle((int)(pathBounds.Left + Size.Ceiling(pathBounds.Size).Width/2f - image.Width/2f),(int)(pathBounds.Top + Size.Ceiling(pathBounds.Size).Height/2f - image.Height/2f),image.Width,image.Height),
                    0,0,image.Width,image.Height,GraphicsUnit.Pixel,GetImageAttributes(alpha));
                }
            }
            else
            {
                // Stretch scales a bitmap to the ceiling of the path bounds, so 120.3x80.6 becomes
                // 121x81. The brush is then translated to the bounds' top-left so the stretched
                // image lines up with the path instead of the Graphics origin.
                Bitmap stretched = new Bitmap(image,Size.Ceiling(pathBounds.Size));
                tb = new TextureBrush(stretched);
                tb.TranslateTransform(pathBounds.X, pathBounds.Y);
                g.FillPath(tb,gp);
                stretched.Dispose();
                tb.Dispose(); 
            }

            if (image != null) 
                image.Dispose();
        }

        private Image LoadImageFromUrl()
        {
            string path;
            // A URL containing ':\\' is used as a full path. Anything else is appended to
            // PhysicalApplicationPath with no separator added, so 'img/bg.png' becomes that path
            // followed directly by 'img/bg.png'.
            if (imageUrl.IndexOf(":\\")!= -1)
                path=imageUrl;
            else
                path=request.PhysicalApplicationPath + imageUrl;
            // The stream is closed once an independent copy of the Bitmap has been made from it.
            FileStream fs=new FileStream(path,FileMode.Open,FileAccess.Read);
            try
            {
                // A Bitmap built on a stream needs the stream open for its lifetime. The first
                // Bitmap is therefore copied and disposed, which lets the finally block close the
                // file.
                using (Image image=new Bitmap(fs))
                    return new Bitmap(image);
            }
            finally
            {
                fs.Close();
            }
        }

        [
            DefaultValue(""),
            NotifyParentProperty(true),
            Description("The location of an image to display in the background object.")
        ]
        public string BackgroundImageUrl
        {
            get { return imageUrl; }
            set 
            { 
                // Calls Value_Changed only when the URL actually changes, so assigning the same
                // string again sends no notification.
                if (imageUrl!=value)
                {
                    imageUrl=value;
                    Value_Changed(EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Hidden from the property grid and from designer serialization. This class's own image
        /// drawing loads from BackgroundImageUrl, and these accessors only pass through to the
        /// base.
        /// </summary>
        [
			Browsable(false),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			NotifyParentProperty(true), 
			Description("The background image displayed in this object.")
		]
		public override Image BackgroundImage
		{
			get
			{
				return base.BackgroundImage;
			}
			set
			{
				base.BackgroundImage = value;
			}
		}
        
        public override IDictionary GenerateXmlStyle()
        {
            // Builds its own key set rather than extending a base dictionary. Colours are stored
            // as HTML strings via ColorTranslator, and GradientStyle is stored as its nested
            // dictionary.
            Hashtable styles=new Hashtable();
            styles.Add("Name","BackgroundFillObjectWeb");
            styles.Add("Type",this.GetType());
            styles.Add("ForeColor",ColorTranslator.ToHtml(this.ForeColor));
            styles.Add("BackColor",ColorTranslator.ToHtml(this.BackColor));
            styles.Add("HatchStyle",HatchStyle);
            styles.Add("BackgroundImageStyle",BackgroundImageStyle);
            styles.Add("BackgroundImageUrl",BackgroundImageUrl);
            styles.Add("Gradient",Gradient.ToString());
            styles.Add("GradientStyle",GradientStyle.GenerateXmlStyle());
            return styles;
        }

        public override bool RetrieveXmlStyle(XmlNode xmlDoc)
        {
            // The base call's result is not used. True is returned only when a BackgroundImageUrl
            // child exists; a missing child throws inside the try and yields false.
            base.RetrieveXmlStyle (xmlDoc);
            try
            {
                this.BackgroundImageUrl=((XmlNode)xmlDoc["BackgroundImageUrl"]).InnerXml ;
                return true;
            }
            catch
            {
                return false;
            }
        }
    }

}
