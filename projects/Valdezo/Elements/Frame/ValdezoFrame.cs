/*
 * Implements a Windows Forms container control that paints a decorative frame around a child
 * DisplayPanel, in one of four modes chosen by FrameType: none, a solid or dashed color border, a
 * hatch-pattern border, or a recolored bitmap loaded from embedded resources along with a
 * comma-separated settings string. Style setters feed three notifiers. OnFrameStyleChanged only
 * repaints. OnInternalPathChanged rebuilds the panel's clipping path through SetDisplayPath and
 * repaints. OnFrameTypeChanged and OnImageFrameStyleChanged load the bitmap and its settings
 * before the path is rebuilt. The path is also rebuilt on every resize once the panel exists, and
 * style can be copied from another frame or round-tripped through a hashtable and an XmlNode that
 * use matching element names.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;
using System.Globalization;

using Valdezo.Glib.Drawing;
using Valdezo.Utils.Serialization;
using Valdezo.Glib.Styles;
using Valdezo.Utils;
using Valdezo.Utils.Resource;
using Valdezo.Utils.Debug;

using Valdezo.Elements.Background;

namespace Valdezo.Elements.Frame
{
	#region 2006/08/02 : 

	/// <summary>
	/// DesignTimeVisible(false) and ToolboxItem(false) keep this control out of the toolbox and the
	/// designer's component list.
	/// </summary>
	[DesignTimeVisible(false),ToolboxItem(false)]
	public class ValdezoFrame : Control, IValdezoFrame, Valdezo.Glib.Drawing.IDrawable, IStyleSerializer
	{
		#region Private Variable

		private bool visible;
		private DashStyle dashStyle;
		private int borderWidth = 0;
		private HatchStyle hatchStyle;
		private Color frameColor;
		private Color frameBackColor;
		private Color frameShadowColor;
		private Color transparentKey;
		private ImageFrameStyle imageFrameStyle;
		private Image frameImage;
		private FrameRoundCorner roundCorner;
		private int shadowAngle;
		private FrameType frameType;
		private string xmlname = String.Empty;
		private object[] ignorNode = null;
		
		private bool testMode = false;
		/// <summary>
		/// Inset factors for the image frame's inner path, read from the resource settings by
		/// GetImageFrameProperties; they stay zero until an image frame type is first selected.
		/// </summary>
		private float leftFactor;
		private float rightFactor;
		private float topFactor;
		private float bottomFactor;
		/// <summary>
		/// Shadow width; a value above 0 enables the shadow, and for image frames
		/// GetImageFrameProperties overwrites it with the resource value without raising any change
		/// event.
		/// </summary>
		private float shadow;
		/// <summary>
		/// Corner radius passed to every path and frame drawing call; non-image frames are reset to
		/// 45 on each path rebuild, while image frames take it from the resource settings.
		/// </summary>
		private float roundRadius;

		/// <summary>
		/// Inset in pixels applied on each side by DrawFrameImage; at 0 the image fills the whole
		/// client area.
		/// </summary>
		private int outInfectFactor = 0;

		private bool customProperties;

		/// <summary>
		/// Child panel that shows the framed content; SetDisplayPath sets its Region, ControlPath,
		/// Location and Size from the inner path.
		/// </summary>
		private DisplayPanel displayPanel;
		/// <summary>
		/// Created on first use by LoadImageFrameResource; GetImageFrameProperties uses it without
		/// a null check, so that method must run after at least one image load.
		/// </summary>
		private ResourceUtils ru;

		#endregion
		/// <summary>
		/// 設計時必須的變數。
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// 建構函式
		/// </summary>
		public ValdezoFrame()
		{
			// 需要這項呼叫以提供給 Windows.Forms 表單設計工具的支援
			InitializeComponent();
			// UserPaint, AllPaintingInWmPaint and DoubleBuffer together let all painting happen in
			// OnPaintBackground into a back buffer without flicker; SupportsTransparentBackColor
			// permits a BackColor with alpha.
			SetStyle(ControlStyles.UserPaint,true);
			SetStyle(ControlStyles.AllPaintingInWmPaint,true);
			SetStyle(ControlStyles.DoubleBuffer,true);
			SetStyle(ControlStyles.SupportsTransparentBackColor,true);

			// Fields are set directly rather than through the properties, so no change events fire
			// and no path is built here; these values must match the DefaultValue attributes and
			// ShouldSerializeFrameColor so the designer does not persist them as changes.
			frameColor = Color.Indigo;
			hatchStyle = HatchStyle.DiagonalBrick;
			frameBackColor = Color.Gainsboro;
			frameShadowColor = Color.Gray;
			borderWidth = 10;
			roundRadius = 45f;
			shadowAngle = 135;
			shadow = 0f;			
			frameType = FrameType.None;
			imageFrameStyle = ImageFrameStyle.stainedglass;
			// The round-corner object is created before the panel because, once the panel exists,
			// every resize calls SetDisplayPath, which reads RoundCorner.
			InitializeRoundCorner();
			InitializeDisplayPanel();
		}

		/// <summary>
		/// Initialize Round Corner 
		/// </summary>
		private void InitializeRoundCorner()
		{
			// Subscribing here means that toggling any corner rebuilds the inner path and repaints
			// the frame.
			roundCorner = new FrameRoundCorner();
			roundCorner.ValueChanged += new EventHandler(Frame_RoundCornerChanged);			
		}

		/// <summary>
		/// 清除任何使用中的資源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
				// The frame owns the bitmap loaded from resources and releases it here; nulling
				// the field keeps later paints from reaching a disposed image.
				if(frameImage != null)
				{
					frameImage.Dispose();
					frameImage = null;
				}
			}
			base.Dispose( disposing );
		}

		#region 元件設計工具產生的程式碼
		/// <summary>
		/// 此為設計工具支援所必須的方法 - 請勿使用程式碼編輯器修改
		/// 這個方法的內容。 
		/// </summary>
		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// ValdezoFrame
			// 
			this.Size = new System.Drawing.Size(100, 100);
			this.ResumeLayout(false);
		}
		#endregion

		#region Public Property
		
		#region FrameType
		/// <summary>
		/// Determines the frame type.
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(FrameType.None),
		Category("Styles"), 
		Description("Determines the frame type.")]
		public FrameType FrameType
		{
			get{ return frameType;}
			set
			{	
				// Only a real change reaches OnFrameTypeChanged, which may load the frame bitmap
				// and always rebuilds the display path.
				if(frameType != value)
				{
					frameType = value;
					OnFrameTypeChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Occurs when the Frame Type is changed.
		/// </summary>
		[Description("Occurs when the Frame Type is changed.")]
		public event System.EventHandler FrameTypeChanged;
		#endregion

		#region Shadow
		[DefaultValue(0),
		Category("Styles"), 
		Description("Determines whether the frame shadow is visible or hidden.")]
		public float Shadow
		{
			get{ return shadow;}
			set
			{
				// A change rebuilds the display path; for example, setting 3 on a Color frame
				// turns the shadow on, because isDrawShadow requires a value above 0.
				if(shadow != value)
				{
					shadow = value;
					OnInternalPathChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region ShadowAngle
	
		[DefaultValue(135), Category("Styles"), 
		Editor(typeof(Valdezo.Glib.Design.UIEditors.RadiusScrollUIEditor), typeof(System.Drawing.Design.UITypeEditor)),
		Description("The angle of the Frame Shadow.")]
		public int ShadowAngle
		{
			get{ return shadowAngle;}
			set
			{	
				// The angle is passed into the inner path builders, so changing it rebuilds the
				// display path and not just the paint.
				if(shadowAngle!=value)
				{
					shadowAngle = value;
					OnInternalPathChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region ShadowColor
		[DefaultValue(typeof(Color), "Gray"), Category("Styles"), 
		Description("A Color structure that represents the shadow color for this Frame.")]
		public Color ShadowColor
		{
			get{ return frameShadowColor;}
			set
			{	
				// Shadow color affects painting only, so a repaint is enough.
				if(frameShadowColor != value)
				{
					frameShadowColor = value;
					OnFrameStyleChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region ShowFrame
		[DefaultValue(false), 
		Category("Styles"), 
		Description("Determines whether the frame is visible or hidden.")]
		public bool ShowFrame
		{
			get{ return visible;}
			set
			{				
				if(visible != value)
				{
					visible = value;
					OnInternalPathChanged(EventArgs.Empty);
					OnFrameStyleChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region DashStyle

		[Category("Styles"),
		DefaultValue((DashStyle)DashStyle.Solid),
		Description("The style used for dashed lines drawn with this Frame object."),
		Editor(typeof(Valdezo.Glib.Design.UIEditors.DashStyleEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public DashStyle DashStyle
		{
			get{return dashStyle;}
			set
			{				
				// DashStyle.Custom is ignored because the frame has no dash pattern to supply with
				// it; the field starts at the enum's zero value, Solid, which matches
				// DefaultValue.
				if(dashStyle != value && value != DashStyle.Custom)
				{
					dashStyle = value;
					OnFrameStyleChanged(EventArgs.Empty);
				}
			}
		}

		#endregion

		#region HatchStyle
		[DefaultValue(HatchStyle.DiagonalBrick), Category("Styles"), 
		Description("A HatchStyle enumeration that represents the pattern of this Frame.")]
		public HatchStyle HatchStyle
		{
			get{ return hatchStyle;}
			set
			{
				if(hatchStyle != value)
				{
					hatchStyle = value;
					OnFrameStyleChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region FrameColor
		[Category("Styles"), 
		Description("A Color structure that represents the foreground color for this Frame.")]
		public Color FrameColor
		{
			get{ return frameColor;}
			set
			{
				if(frameColor != value)
				{
					frameColor = value;
					OnFrameStyleChanged(EventArgs.Empty);
				}
			}
		}
		
		/// <summary>
		/// Designer serialization hook used in place of a DefaultValue attribute: FrameColor is
		/// written only when it differs from the Indigo set in the constructor.
		/// </summary>
		private bool ShouldSerializeFrameColor() 
		{
			return !frameColor.Equals(Color.Indigo);
		}
		#endregion

		#region FrameBackColor

		[DefaultValue(typeof(Color), "Gainsboro"), 
		Category("Styles"), 
		Description("A Color structure that represents the background color for this Frame.")]
		public Color FrameBackColor
		{
			get{ return frameBackColor;}
			set
			{
				if(frameBackColor != value)
				{
					frameBackColor = value;
					OnFrameStyleChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region BorderWidth

		[Category("Styles"), DefaultValue(10), 
		Description("The width of the Frame Border.")]
		public int BorderWidth
		{
			get{ return borderWidth;}
			set
			{
				// Border width changes the inner path as well as the drawn border, so both
				// notifiers run.
				if(borderWidth != value)
				{
					borderWidth = value;
					OnInternalPathChanged(EventArgs.Empty);
					OnFrameStyleChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region ImageType
		[DefaultValue(ImageFrameStyle.stainedglass), 
		Category("Styles"), 
		Description("A ImageStyle enumeration that represents the image for this Frame.")]
		public ImageFrameStyle ImageFrameStyle
		{
			get{ return imageFrameStyle;}
			set
			{
				// The new bitmap and its resource settings are loaded first, so the path rebuild
				// that follows sees the new inset factors; the load happens even when FrameType is
				// not ImageFrame.
				if(imageFrameStyle != value)
				{
					imageFrameStyle = value;
					OnImageFrameStyleChanged(EventArgs.Empty);
					OnInternalPathChanged(EventArgs.Empty);
					OnFrameStyleChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Occurs when the Frame Type is changed.
		/// </summary>
		[Description("Occurs when the Frame Type is changed.")]
        public event System.EventHandler ImageFrameStyleChanged;
		#endregion

		#region TestMode
		public bool TestMode
		{
			get { return testMode; }
			set
			{
				// Only rebuilds the path and repaints; no drawing branch in this class reads the
				// flag.
				if (testMode != value)
				{
					testMode = value;
					OnInternalPathChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region RoundCorner
		[Category("Styles"),
		Description("Determines innerpath frame is round corner.")]
		public FrameRoundCorner RoundCorner
		{
			get{return roundCorner;}
			set
			{				
				// Replacing the instance moves the ValueChanged handler to the new object.
				if (roundCorner != value)
				{					
					if (roundCorner != null)
						roundCorner.ValueChanged -= new EventHandler(Frame_RoundCornerChanged);
					roundCorner = value;
					if (roundCorner != null)
						roundCorner.ValueChanged += new EventHandler(Frame_RoundCornerChanged);
					OnInternalPathChanged(EventArgs.Empty);
				}
			}
		}
		#endregion
		#endregion 

		#region Private Property

		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		internal BackgroundStyle DisplayPanelBackground
		{
			// Passes straight through to the panel, so it must not be used before
			// InitializeDisplayPanel has run.
			get{return displayPanel.DisplayBackground;}
			set{displayPanel.DisplayBackground = value;}
		}

		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		private bool SupportCustom
		{
			get{ return customProperties;}
			set{customProperties = value;}
		}

		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		internal DisplayPanel DisplayPanel
		{
			get{ return displayPanel;}
			set{ displayPanel =value; }
		}

		#endregion

		#region Private Property


		#region Image
		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		private Image Image
		{
			get{ return frameImage;}
			set
			{
				// Only swaps the reference; the previous bitmap is disposed in
				// OnImageFrameStyleChanged and Dispose.
				if (frameImage != value)
					frameImage = value;
			}
		}
		#endregion

		#region CornerRadius
		private float CornerRadius
		{
			get{ return roundRadius;}
			set { roundRadius = value; }
		}

		#endregion

		#region Bound_LeftFactor
		private float Bound_LeftFactor
		{
			get{ return leftFactor;}
			set { leftFactor = value; }
		}
		#endregion

		#region Bound_RightFactor
		private float Bound_RightFactor
		{
			get{ return rightFactor;}
			set { rightFactor = value; }
		}
		#endregion

		#region Bound_TopFactor
		private float Bound_TopFactor
		{
			get{ return topFactor; }
			set { topFactor = value; }
		}

		#endregion

		#region Bound_BottomFactor
		private float Bound_BottomFactor
		{
			get{ return bottomFactor;}
			set { bottomFactor = value; }
		}

		#endregion

		#region FrameTransparentKey
		private Color FrameTransparentKey
		{
			get {return transparentKey;}
			set 
			{
				if (transparentKey != value)
					transparentKey = value;
			}
		}
		#endregion
		
		#endregion

		private bool isHatchFrame()
		{
			return frameType.Equals(FrameType.HatchFrame);
		}

		private bool isImageFrame()
		{
			return this.FrameType.Equals(FrameType.ImageFrame);
		}

		private bool isInternalImageFrame()
		{
			// Shade and shade2 image frames are drawn differently: the bitmap is drawn unchanged,
			// and a covering path filled with FrameColor is painted over it.
			return this.FrameType.Equals(FrameType.ImageFrame) &&
				(this.ImageFrameStyle.Equals(ImageFrameStyle.shade) ||
				 this.ImageFrameStyle.Equals(ImageFrameStyle.shade2));			 
		}

		private bool isColor()
		{
			return this.FrameType.Equals(FrameType.ColorFrame);
		}

		private bool isDrawShadow()
		{
			// True only when Shadow is positive and a frame is actually drawn; with FrameType.None
			// no shadow appears, whatever Shadow holds.
			return Shadow>0f && ((isColor()||isHatchFrame())||isImageFrame());
		}

		private Image LoadImageFrameResource()
		{
			if(ru==null) ru = new ResourceUtils();

			// Settings are applied before the bitmap is fetched, so the inset factors, radius and
			// corners are in place for the path rebuild the caller runs next.
			GetImageFrameProperties();

			return ru.LoadBitmapFrameResource(this.GetType(),"Valdezo.Resources.FrameImages",imageFrameStyle);
		}

		private void GetImageFrameProperties()
		{	
			string sfgConfig=null;
			// The settings string is looked up with the same resource set and style key as the
			// bitmap.
			sfgConfig = ru.LoadStringResource(this.GetType(),"Valdezo.Resources.FrameImages",imageFrameStyle); 			

			//BOUND_LEFTFACTOR, BOUND_RIGHTFACTOR, BOUND_TOPFACTOR, BOUND_BOTTOMFACTOR, CORNERRADIUS, SHADOW, TOPLEFT, TOPRIGHT, BOTTOMLEFT, BOTTOMRIGHT, CUSTOM, TRANSPARENTCOLOR
			float bound_leftFactor=0, bound_rightFactor=0, bound_topFactor=0, bound_bottomFactor=0, shadow=0, cornerRadius=0;
			bool roundTopLeft=false, roundTopRight=false, roundBottomLeft=false, roundBottomRight=false;
			bool customProperties=false;
			Color transparentKey = Color.Transparent;

			try
			{
				// Expects at least twelve comma-separated fields in the order listed above, for
				// example 0.1,0.1,0.2,0.2,20,4,True,True,False,False,False,White; numbers are
				// parsed with the invariant culture, so the decimal separator is always a period.
				string[] list  =  sfgConfig.Split(',');
				bound_leftFactor = float.Parse(list[0], CultureInfo.InvariantCulture);
				bound_rightFactor = float.Parse(list[1], CultureInfo.InvariantCulture);
				bound_topFactor = float.Parse(list[2], CultureInfo.InvariantCulture);
				bound_bottomFactor = float.Parse(list[3], CultureInfo.InvariantCulture);
				cornerRadius = float.Parse(list[4], CultureInfo.InvariantCulture);
				shadow = float.Parse(list[5], CultureInfo.InvariantCulture);
				roundTopLeft = bool.Parse(list[6]);
				roundTopRight = bool.Parse(list[7]);
				roundBottomLeft = bool.Parse(list[8]);
				roundBottomRight = bool.Parse(list[9]);
				customProperties = bool.Parse(list[10]);
				transparentKey = Color.FromName(list[11]);
			}
			catch
			{
				// On a null string, too few fields or a bad value, parsing stops at the first
				// failure. Fields parsed before it keep their values, the rest stay 0, false or
				// Transparent, and all of them are still applied below.
				MDebug.MessageShow("(Wrong Format)Can't Convert ImageFrame Properties from resource ",MDebug.Level.Red);
			}

			// SupportCustom is set to true while the values are applied, then replaced by the
			// resource flag at the end.
			this.SupportCustom = true;
			this.Bound_LeftFactor  = bound_leftFactor;
			this.Bound_RightFactor = bound_rightFactor;
			this.Bound_TopFactor = bound_topFactor;
			this.Bound_BottomFactor = bound_bottomFactor;
			// Writes the field, not the Shadow property, so no path rebuild or event happens here;
			// callers rebuild the path themselves.
			this.shadow = shadow;
			this.CornerRadius = cornerRadius;
			this.FrameTransparentKey = transparentKey;
			this.RoundCorner.SetRoundFactor(roundTopLeft, roundTopRight, roundBottomLeft, roundBottomRight);

			this.SupportCustom = customProperties;
		}

		#region IStyleSerializer Members

		/// <summary>
		/// Copies style through the public setters, so each value fires its normal events.
		/// FrameType goes first so an image frame's bitmap and settings load before the other
		/// values. Corners and Shadow come after ImageFrameStyle because loading image settings
		/// overwrites them. XmlName, IgnoreNode and TestMode are not copied. On an exception,
		/// values already copied stay in place and false is returned.
		/// </summary>
		public bool Clone(ValdezoFrame valdezoFrame)
		{
			try
			{
				//IStyleSerializer
				this.FrameType = valdezoFrame.FrameType;
				this.FrameBackColor = valdezoFrame.FrameBackColor;
				this.BorderWidth = valdezoFrame.BorderWidth;
				this.FrameColor = valdezoFrame.FrameColor;
				this.DashStyle = valdezoFrame.DashStyle;
				this.HatchStyle = valdezoFrame.HatchStyle;
				this.ImageFrameStyle = valdezoFrame.ImageFrameStyle;
				this.ShadowAngle = valdezoFrame.ShadowAngle;
				this.ShadowColor = valdezoFrame.ShadowColor;
				this.RoundCorner.BottomLeft = valdezoFrame.RoundCorner.BottomLeft;
				this.RoundCorner.BottomRight = valdezoFrame.RoundCorner.BottomRight;
				this.RoundCorner.TopLeft = valdezoFrame.RoundCorner.TopLeft;
				this.RoundCorner.TopRight = valdezoFrame.RoundCorner.TopRight;
				this.Shadow = valdezoFrame.Shadow;					

				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Keys pair with the element names read by RetrieveXmlStyle, except Name and Type, which
		/// it does not read. Colors are stored as HTML strings through ColorTranslator.ToHtml, and
		/// the other values as the raw enum, int, float or bool objects.
		/// </summary>
		public System.Collections.IDictionary GenerateXmlStyle()
		{
			System.Collections.Hashtable ht = new System.Collections.Hashtable();			
			ht.Add("Name",this.XmlName);
			ht.Add("Type",this.GetType());
			ht.Add("FrameType",frameType);
			ht.Add("BackColor",System.Drawing.ColorTranslator.ToHtml(this.FrameBackColor));
			ht.Add("BorderWidth",borderWidth);
			ht.Add("Color",System.Drawing.ColorTranslator.ToHtml(this.FrameColor));
			ht.Add("DashStyle",dashStyle);
			ht.Add("HatchStyle",hatchStyle);
			ht.Add("ImageFrameStyle",imageFrameStyle);
			ht.Add("InternalShadowAngle",shadowAngle);
			ht.Add("InternalShadowColor",System.Drawing.ColorTranslator.ToHtml(this.ShadowColor));
			ht.Add("InternalShadowWidth",shadow);
			ht.Add("RoundTopLeft",roundCorner.TopLeft);
			ht.Add("RoundTopRight",roundCorner.TopRight);
			ht.Add("RoundBottomLeft",roundCorner.BottomLeft);
			ht.Add("RoundBottomRight",roundCorner.BottomRight);
			return ht;
		}

		/// <summary>
		/// Reads each value from the child element of the same name and assigns it through the
		/// setters in the same order as Clone, so Shadow and the corners are applied after the
		/// image settings. A missing element makes the indexer return null and throw on InnerXml,
		/// as does any unparsable text; the method then returns false with earlier values already
		/// applied.
		/// </summary>
		public bool RetrieveXmlStyle(XmlNode xmlDoc)
		{	
			try
			{		
				//IStyleSerializer
                this.FrameType = (FrameType)Enum.Parse(typeof(FrameType), xmlDoc["FrameType"].InnerXml);
                this.FrameBackColor = System.Drawing.ColorTranslator.FromHtml(xmlDoc["BackColor"].InnerXml);
                this.BorderWidth = Int32.Parse(xmlDoc["BorderWidth"].InnerXml);
                this.FrameColor = System.Drawing.ColorTranslator.FromHtml(xmlDoc["Color"].InnerXml);
                this.DashStyle = (DashStyle)Enum.Parse(typeof(DashStyle), xmlDoc["DashStyle"].InnerXml);
                this.HatchStyle = (HatchStyle)Enum.Parse(typeof(HatchStyle), xmlDoc["HatchStyle"].InnerXml);
                this.ImageFrameStyle = (ImageFrameStyle)Enum.Parse(typeof(ImageFrameStyle), xmlDoc["ImageFrameStyle"].InnerXml);
				this.ShadowAngle = Int32.Parse(xmlDoc["InternalShadowAngle"].InnerXml);
				this.ShadowColor = System.Drawing.ColorTranslator.FromHtml(xmlDoc["InternalShadowColor"].InnerXml);
				// Single.Parse here uses the current culture, unlike the invariant-culture parsing
				// of the resource settings.
				this.Shadow = Single.Parse(xmlDoc["InternalShadowWidth"].InnerXml);
				this.RoundCorner.SetRoundFactor(Boolean.Parse(xmlDoc["RoundTopLeft"].InnerXml),Boolean.Parse(xmlDoc["RoundTopRight"].InnerXml),
					Boolean.Parse(xmlDoc["RoundBottomLeft"].InnerXml),Boolean.Parse(xmlDoc["RoundBottomRight"].InnerXml));

				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Name of this object used in Xml Persistance
		/// </summary>
		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string XmlName
		{
			get{return xmlname;}
			set
			{
				// Changing the name only triggers a repaint and FrameStyleChanged; the path is not
				// rebuilt.
				if(xmlname !=value)
				{					
					xmlname =value;
					OnFrameStyleChanged(EventArgs.Empty);
				}
			}
		}

		#endregion

		#region IIgnoreProperties Members

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Browsable(false)]
		public object[] IgnoreNode
		{
			get{return this.ignorNode;}
			set{this.ignorNode = value;}
		}

		#endregion

		#region IDrawable Renderer
		
		/// <summary>
		/// Same frame rendering as the first half of OnPaintBackground, without the shadow, for
		/// callers that draw the frame onto their own Graphics. isInternalImageFrame is tested
		/// before isImageFrame because every shade image frame also satisfies isImageFrame.
		/// </summary>
		void Valdezo.Glib.Drawing.IDrawable.Draw(Graphics g)
		{	
			if(isColor())
			{
				DrawingUtils.DrawColorFrame(g,ClientRectangle,borderWidth,CornerRadius,FrameColor,DashStyle,RoundCorner.GetRoundCornerFactor());					
			}
			else if (isHatchFrame())
			{
				DrawingUtils.DrawHatchFrame(g,ClientRectangle,borderWidth,CornerRadius,FrameColor,FrameBackColor,DashStyle,HatchStyle,RoundCorner.GetRoundCornerFactor());					
			}
			else if(isInternalImageFrame())
			{
				g.DrawImage(Image,ClientRectangle,0,0,Image.Width, Image.Height, GraphicsUnit.Pixel);										
				GraphicsPath gp = DrawingUtils.GetCoveringPath(imageFrameStyle,this.Size);
				SolidBrush sb = new SolidBrush(FrameColor);									
				g.FillPath(sb,gp);
				sb.Dispose();
				gp.Dispose();
			}
			else if (isImageFrame()) 
			{	// Image must be monochromatic																		
				// Stretches the whole bitmap over ClientRectangle, tinted through image attributes
				// built from FrameColor.
				using (System.Drawing.Imaging.ImageAttributes ia = ImageUtils.RecolorBitmapNew(FrameColor))
					g.DrawImage(Image,ClientRectangle,0,0,Image.Width, Image.Height, GraphicsUnit.Pixel,ia);
			}			 
		}

		/// <summary>
		/// Draws only the shadow. It builds the same inner path as SetDisplayPath, offset by the
		/// control's Location, and fills its shadow with ShadowColor at ShadowAngle.
		/// </summary>
		internal void DrawShadow(Graphics g)
		{	
			if(this.isDrawShadow())
			{
				GraphicsPath path;
				if(isImageFrame())
					path = DrawingUtils.DefineImageFrameInnerPath(this.Location.X,  this.Location.Y,  this.Width,  this.Height, 
						leftFactor, rightFactor, topFactor, bottomFactor, 
						CornerRadius, ShadowAngle,00f, RoundCorner.GetRoundCornerFactor());
				else
					path = DrawingUtils.DefineInternalPath(this.Location.X,  this.Location.Y,  this.Width,  this.Height, 
						CornerRadius, BorderWidth, ShadowAngle,00f, RoundCorner.GetRoundCornerFactor());

				DrawingUtils.FillPathShadow(g,path, Shadow,ShadowAngle ,ShadowColor);
				path.Dispose();				
			}
		}		
		#endregion Draw			

		#region Event
		/// <summary>
		/// OnPaintBackground
		/// </summary>
		/// <param name="pe"></param>
		protected override void OnPaintBackground(PaintEventArgs pe)
		{
			// The base call paints BackColor first; the frame is drawn over it and the shadow
			// last, so the shadow lies on top of the border.
			base.OnPaintBackground (pe);			

			Graphics g = pe.Graphics;

			// High-quality smoothing antialiases the rounded corners and dashed edges.
			g.SmoothingMode = SmoothingMode.HighQuality;			
	
			if(isColor())
			{
				DrawingUtils.DrawColorFrame(g,ClientRectangle,borderWidth,CornerRadius, FrameColor,DashStyle,RoundCorner.GetRoundCornerFactor());					
			}
			else if (isHatchFrame())
			{
				DrawingUtils.DrawHatchFrame(g,ClientRectangle,borderWidth,CornerRadius, FrameColor,FrameBackColor,DashStyle,HatchStyle,RoundCorner.GetRoundCornerFactor());					
			}
			else if(isInternalImageFrame())
			{
				g.DrawImage(Image,ClientRectangle,0,0,Image.Width, Image.Height, GraphicsUnit.Pixel);										
				GraphicsPath gp = DrawingUtils.GetCoveringPath(imageFrameStyle,this.Size);
				SolidBrush sb = new SolidBrush(FrameColor);									
				g.FillPath(sb,gp);
				sb.Dispose();
				gp.Dispose();
			}
			else if (isImageFrame()) 
			{	// Image must be monochromatic																		
				using (System.Drawing.Imaging.ImageAttributes ia = ImageUtils.RecolorBitmapNew(FrameColor))
					g.DrawImage(Image,ClientRectangle,0,0,Image.Width, Image.Height, GraphicsUnit.Pixel,ia);
			}		

			// Same shadow step as DrawShadow, run after the frame so the inner shadow shows over
			// it.
			if(isDrawShadow())
			{
				GraphicsPath path;
				if(isImageFrame())
					path = DrawingUtils.DefineImageFrameInnerPath(this.Location.X,  this.Location.Y,  this.Width,  this.Height, 
						this.leftFactor, this.rightFactor, this.topFactor, this.bottomFactor, 
						CornerRadius, ShadowAngle,00f, RoundCorner.GetRoundCornerFactor());
				else
					path = DrawingUtils.DefineInternalPath(this.Location.X,  this.Location.Y,  this.Width,  this.Height, 
						CornerRadius, BorderWidth, ShadowAngle,00f, RoundCorner.GetRoundCornerFactor());

				DrawingUtils.FillPathShadow(g,path, Shadow,ShadowAngle ,ShadowColor);
				path.Dispose();								
			}
		}

		/// <summary>
		/// Draws a bitmap tinted with FrameColor, stretched into the client area shrunk by
		/// outInfectFactor on every side; for example, a 100x100 control with an inset of 5 gives a
		/// 90x90 target at (5,5).
		/// </summary>
		protected void DrawFrameImage(Image image, Graphics g)
		{ 			
			Rectangle innerRc = ClientRectangle;
			innerRc.Inflate(-outInfectFactor, -outInfectFactor);
			// The cast requires the image to be a Bitmap; any other Image subtype throws
			// InvalidCastException.
			System.Drawing.Bitmap bmp = (Bitmap)image;			
			Rectangle targetRc = new Rectangle(0, 0, bmp.Width, bmp.Height);
			GraphicsPath path = null;

			if(path == null)
				g.DrawImage(image, innerRc, targetRc.X, targetRc.Y,targetRc.Width,targetRc.Height,GraphicsUnit.Pixel, ImageUtils.RecolorBitmapNew(FrameColor)); 

			else
			{
				g.DrawImage(image, innerRc, targetRc.X, targetRc.Y,targetRc.Width,targetRc.Height,GraphicsUnit.Pixel);
				g.FillPath(new SolidBrush(FrameColor),path);
			}
		}

		/// <summary>
		/// 產生框線與展示區域
		/// </summary>
		private void SetDisplayPath()
		{
			this.SuspendLayout();
			GraphicsPath path;			
			// Image frames use the resource inset factors, and color and hatch frames use the
			// border width. FrameType.None uses a plain rectangle of the client area, so the panel
			// fills the control.
			if(isImageFrame())
				path = DrawingUtils.DefineImageFrameInnerPath(this.Location.X, this.Location.Y, this.Width, this.Height, 
					leftFactor, rightFactor, topFactor, bottomFactor, 
					CornerRadius, ShadowAngle, 0f, RoundCorner.GetRoundCornerFactor());
			else if(isColor()||isHatchFrame())
				path = DrawingUtils.DefineInternalPath(this.Location.X, this.Location.Y, this.Width, this.Height, 
					CornerRadius, BorderWidth, ShadowAngle, 0f, RoundCorner.GetRoundCornerFactor());
			else
			{
				path = new GraphicsPath();
				path.AddRectangle(this.ClientRectangle);					
			}
			
			// Rectangle.Ceiling rounds each component up, then the path is shifted so its bounds
			// start at (0,0) in panel coordinates. For instance, bounds of (10.4, 10.4, 79.2,
			// 79.2) become (11, 11, 80, 80), the path moves by (-11, -11), and the panel is placed
			// at (11, 11) with size 80x80.
			Rectangle pathBounds = Rectangle.Ceiling(path.GetBounds());
			Matrix matrix = new Matrix();
			matrix.Translate(-pathBounds.X, -pathBounds.Y);
			path.Transform(matrix);
			displayPanel.Region = new Region(path);
			// The panel receives its own clone, so disposing the local path below does not affect
			// it.
			displayPanel.ControlPath = (GraphicsPath)path.Clone();
			displayPanel.Location = pathBounds.Location;
			displayPanel.Size = pathBounds.Size;

			matrix.Dispose();
			path.Dispose();
			this.ResumeLayout(true);
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			// InitializeComponent sets Size before the panel exists, so the resize raised during
			// construction is skipped here.
			if (displayPanel == null)
				return;				
			
			SetDisplayPath();
			Invalidate();
		}

		/// <summary>
		/// Initialize Display Panel
		/// </summary>
		private void InitializeDisplayPanel()
		{
			displayPanel = new DisplayPanel();
			this.SuspendLayout();
			displayPanel.Name = "DisplayPanel";
			displayPanel.Location = new Point(0, 0);
			// Matches the 100x100 size set by InitializeComponent, so the panel covers the whole
			// control until a path is first built.
			displayPanel.Size = new Size(Width, Height);			
			// A change to the panel's background repaints the whole frame through
			// Child_Invalidated.
			displayPanel.BackgroundObjectChanged += new EventHandler(Child_Invalidated);
			this.Controls.Add(displayPanel);
			this.ResumeLayout(false);	
		}

		private void Child_Invalidated(object sender, EventArgs ie)
		{
			MDebug.Log(" (ValdezoFrame) Child_Invalidated");
			// Invalidate(true) repaints the panel as well as the frame, and FrameStyleChanged then
			// tells listeners the look has changed.
			Invalidate(true);
			OnFrameStyleChanged(EventArgs.Empty);
		}

		/// <summary>
		/// On Frame Type Changed 
		/// </summary>
		/// <param name="e"></param>
		private void OnFrameTypeChanged(EventArgs e)
		{				
			if(isImageFrame())
			{	
				// The image is only loaded when none is held, so switching away and back keeps the
				// image already loaded; its resource settings are read again in that case.
				if(Image==null)
					Image = LoadImageFrameResource();
				else
					GetImageFrameProperties();
			}
			else
				roundRadius = 45f;
			
			// The path rebuild comes after the image settings are loaded, so it uses the new inset
			// factors and radius; FrameTypeChanged is raised last.
			OnInternalPathChanged(EventArgs.Empty);
			if (FrameTypeChanged != null)
				FrameTypeChanged(this, e);
		}

		/// <summary>
		/// On Frame Style Changed 
		/// </summary>
		/// <param name="e"></param>
		private void OnFrameStyleChanged(EventArgs e)
		{	
			// Invalidating with children repaints the panel too, since its content sits inside the
			// frame.
			Invalidate(true);
			if (FrameStyleChanged != null)
				FrameStyleChanged(this, e);
		}

		/// <summary>
		/// On Inner Path Changed 
		/// </summary>
		/// <param name="e"></param>
		private void OnInternalPathChanged(EventArgs e)
		{
			// Every path rebuild for a non-image frame restores the 45 radius, so a radius read
			// from image settings never carries over to color or hatch frames.
			if (!isImageFrame())
				roundRadius = 45f;			

			SetDisplayPath();
			Invalidate(true);			
			if (InternalPathChanged != null)
				InternalPathChanged(this, EventArgs.Empty);
		}

		/// <summary>
		/// On Image Frame Style Changed 
		/// </summary>
		/// <param name="e"></param>
		private void OnImageFrameStyleChanged(EventArgs e)
		{
			// The previous bitmap is kept until the new one is loaded, and it is disposed only if
			// the reference changed, so a resource call that returns the same instance leaves it
			// usable.
			System.Drawing.Image oldImage = frameImage;
			Image = LoadImageFrameResource();
			if (oldImage != null && oldImage != frameImage)
				oldImage.Dispose();
			if (ImageFrameStyleChanged != null)
				ImageFrameStyleChanged(this, e);
		}

		/// <summary>
		/// Occurs When Frame Round Corner ValueChanged 
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void Frame_RoundCornerChanged(object sender, EventArgs e)
		{	
			// Corner toggles change the inner shape, so the path is rebuilt; the style
			// notification that follows repaints again and raises FrameStyleChanged.
			OnInternalPathChanged(EventArgs.Empty);
			OnFrameStyleChanged(e);
		}

		/// <summary>
		/// Occurs when the Frame Style is changed.
		/// </summary>
		[Description("Occurs when the Frame Style is changed.")]
		public event EventHandler FrameStyleChanged;

		/// <summary>
		/// Occurs when internal path of the frame is changed.
		/// </summary>
		[Description("Occurs when internal path of the frame is changed.")]
		public event System.EventHandler InternalPathChanged;
		#endregion
	}

	#endregion
}
