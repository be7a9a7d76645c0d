/*
 * Holds the settings for filling an area with a solid color, a hatch, an image or one of several
 * gradient shapes, and turns them into GDI+ brushes and fills. Most property setters compare
 * against the stored value and raise ValueChanged only on a real change. The FillStyle and
 * DefaultImageName setters also load an embedded bitmap when an Image fill has no image.
 * GenerateXmlStyle writes the settings into a Hashtable and RetrieveXmlStyle reads them back from
 * an XmlNode, each handing the nested Gradient to its own methods. GetBrush builds a brush laid
 * out on a fixed 20 by 20 cell, while the ApplyBackground overloads paint a rectangle, polygon or
 * path directly and dispose the brushes they create.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Web.UI;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
using Valdezo.Glib.Design.UIEditors;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Utils.Resource;
using Valdezo.Utils.Serialization;

namespace Valdezo.Elements.Background
{
	/// <summary>
	/// The converter makes the fill settings expand as nested properties in a property grid. The
	/// private ShouldSerialize and Reset methods below follow the designer's naming convention for
	/// persisting each property.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class BackgroundFillObject : IStyleSerializer
	{
		private HatchStyle hatchStyleValue;
		/// <summary>
		/// Back color: the solid fill, the hatch background, the start color of linear gradients
		/// and the outer color of the path gradients.
		/// </summary>
		private Color color;
		/// <summary>
		/// Fore color: the hatch lines, the end color of linear gradients and the center color of
		/// the path gradients.
		/// </summary>
		private Color forecolor;
		private Image backgroundImage;
		private BackgroundImageStyles backgroundImageStyle;
		private FillStyle fillStyle;
		/// <summary>
		/// Gradient settings object. The brush code reads its GradientType, Angle, Start, Stop,
		/// Border, Center and SurroundColors, treating the numeric values as percentages, and the
		/// change handler reassigns this field to the sender.
		/// </summary>
		private Gradient gradient;
		private string defaultImageName;
		private string name;
		/// <summary>
		/// Stored and returned by IgnoreNode only.
		/// </summary>
		private object[] ignorNode;
		/// <summary>
		/// Copy of the gradient type kept by the Gradient property; the GradientStyle setter pushes
		/// it into a newly assigned Gradient.
		/// </summary>
		private GradientType gradientType;
		/// <summary>
		/// Passed to the Gradient constructor and copied onto any Gradient assigned through
		/// GradientStyle; it is not read elsewhere in this class.
		/// </summary>
		private bool webmode;

		/// <summary>
		/// Raised through Value_Changed when a setter stores a different value and when the
		/// Gradient reports a change. The Gradient type setter and the DefaultImageName setter
		/// raise nothing themselves.
		/// </summary>
		[CategoryAttribute("Style")]
		[DescriptionAttribute("Occurs when the Style Changed.")]
		public event EventHandler ValueChanged;

		/// <summary>
		/// Delegates with webmode set to false.
		/// </summary>
		public BackgroundFillObject()
			: this(webmode: false)
		{
		}

		/// <summary>
		/// Assigns the fields directly rather than through the setters, so construction raises no
		/// ValueChanged and loads no default image; the fill starts as Color.
		/// </summary>
		public BackgroundFillObject(bool webmode)
		{
			this.webmode = webmode;
			color = Color.Transparent;
			forecolor = SystemColors.HotTrack;
			fillStyle = FillStyle.Color;
			backgroundImageStyle = BackgroundImageStyles.Tile;
			gradient = new Gradient(this.webmode);
			defaultImageName = "default1";
			hatchStyleValue = HatchStyle.Percent10;
			gradientType = GradientType.Linear;
			// Forwards changes made inside this Gradient instance to this object's ValueChanged.
			gradient.ValueChanged += BackFill_Gradient_ValueChanged;
		}

		/// <summary>
		/// Copies settings from fillObject into this instance instead of creating a new one, and
		/// each setter raises ValueChanged when its value differs. BackgroundImage and the Gradient
		/// property are not assigned. The gradient is copied in place, so this object keeps its own
		/// Gradient instance. Any exception, including one from a null fillObject, returns false
		/// and keeps the properties already set.
		/// </summary>
		public bool Clone(BackgroundFillObject fillObject)
		{
			try
			{
				// FillStyle goes first. When it switches to Image with no image, its setter loads
				// the default bitmap using this object's current DefaultImageName.
				FillStyle = fillObject.FillStyle;
				BackColor = fillObject.BackColor;
				BackgroundImageStyle = fillObject.BackgroundImageStyle;
				ForeColor = fillObject.ForeColor;
				HatchStyle = fillObject.HatchStyle;
				DefaultImageName = fillObject.DefaultImageName;
				GradientStyle.Clone(fillObject.GradientStyle);
				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Builds a flat Hashtable of the style. Colors are stored as HTML color strings,
		/// HatchStyle and BackgroundImageStyle as boxed enum values, the gradient type as its enum
		/// name, and the nested gradient as its own dictionary. FillStyle, BackgroundImage and
		/// DefaultImageName are not written. Type holds the runtime type, so a subclass records
		/// itself.
		/// </summary>
		public virtual IDictionary GenerateXmlStyle()
		{
			Hashtable hashtable = new Hashtable();
			hashtable.Add("Name", "BackgroundFillObject");
			hashtable.Add("Type", GetType());
			hashtable.Add("ForeColor", ColorTranslator.ToHtml(ForeColor));
			hashtable.Add("BackColor", ColorTranslator.ToHtml(BackColor));
			hashtable.Add("HatchStyle", HatchStyle);
			hashtable.Add("BackgroundImageStyle", BackgroundImageStyle);
			hashtable.Add("Gradient", Gradient.ToString());
			hashtable.Add("GradientStyle", GradientStyle.GenerateXmlStyle());
			return hashtable;
		}

		/// <summary>
		/// Looks up child elements by name and applies them through the setters, so changed values
		/// raise ValueChanged. A missing element makes the indexer return null and the InnerXml
		/// access throw. That exception, like a bad enum name or color string, is caught and
		/// returns false, and the earlier assignments are kept. FillStyle is not restored here.
		/// </summary>
		public virtual bool RetrieveXmlStyle(XmlNode xmlDoc)
		{
			try
			{
				// Enum.Parse expects member names such as Tile or Percent10; it is case-sensitive
				// and throws on an unknown name.
				BackgroundImageStyle = (BackgroundImageStyles)Enum.Parse(typeof(BackgroundImageStyles), xmlDoc["BackgroundImageStyle"].InnerXml);
				HatchStyle = (HatchStyle)Enum.Parse(typeof(HatchStyle), xmlDoc["HatchStyle"].InnerXml);
				// A stored Transparent leaves BackColor at its current value instead of being
				// parsed.
				if (!xmlDoc["BackColor"].InnerXml.Equals("Transparent"))
				{
					BackColor = ColorTranslator.FromHtml(xmlDoc["BackColor"].InnerXml);
				}
				ForeColor = ColorTranslator.FromHtml(xmlDoc["ForeColor"].InnerXml);
				// The gradient type is set before the nested gradient is read, through the setter
				// that also writes it into the Gradient object.
				Gradient = (GradientType)Enum.Parse(typeof(GradientType), xmlDoc["Gradient"].InnerXml);
				// The gradient reads its own settings from the node that SerializeUtils.QueryXml
				// selects for it.
				GradientStyle.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc, GradientStyle));
				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Plain stored value with no change notification, hidden from the property grid and from
		/// designer code generation.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string XmlName
		{
			get
			{
				return name;
			}
			set
			{
				name = value;
			}
		}

		/// <summary>
		/// Stored as given, with no notification, and hidden like XmlName.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public object[] IgnoreNode
		{
			get
			{
				return ignorNode;
			}
			set
			{
				ignorNode = value;
			}
		}

		/// <summary>
		/// Name of the embedded bitmap used when the fill is Image and no image is set. The setter
		/// loads it only in that case, so an existing BackgroundImage is never replaced. A load
		/// raises ValueChanged through BackgroundImage; the setter raises none of its own.
		/// </summary>
		[Browsable(false)]
		[XmlIgnore]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DescriptionAttribute("The foreColor used to display graphics in the Chart.")]
		public string DefaultImageName
		{
			get
			{
				return defaultImageName;
			}
			set
			{
				if (defaultImageName != value)
				{
					defaultImageName = value;
					CheckDefaultImage();
				}
			}
		}

		/// <summary>
		/// The HotTrack default matches the constructor.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValueAttribute(typeof(Color), "HotTrack")]
		[DescriptionAttribute("The foreColor used to display graphics in the Chart.")]
		public Color ForeColor
		{
			get
			{
				return forecolor;
			}
			set
			{
				if (forecolor != value)
				{
					forecolor = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The Transparent default matches the constructor. With FillStyle Color, a Transparent
		/// back color draws nothing and GetBrush returns null.
		/// </summary>
		[DefaultValueAttribute(typeof(Color), "Transparent")]
		[NotifyParentProperty(true)]
		[DescriptionAttribute("The backColor used to display graphics in the Chart.")]
		public Color BackColor
		{
			get
			{
				return color;
			}
			set
			{
				if (color != value)
				{
					color = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Selects the branch in GetBrush and in the ApplyBackground overloads. Switching to Image
		/// with no image first loads the default bitmap, which raises ValueChanged once from
		/// BackgroundImage before this setter raises it again.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public FillStyle FillStyle
		{
			get
			{
				return fillStyle;
			}
			set
			{
				if (fillStyle != value)
				{
					fillStyle = value;
					CheckDefaultImage();
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Keeps gradientType and gradient.GradientType equal; the drawing code switches on the
		/// Gradient object's type. This setter raises no ValueChanged of its own.
		/// </summary>
		[DefaultValueAttribute(GradientType.Linear)]
		[DescriptionAttribute("The gradient fill styles.")]
		[NotifyParentProperty(true)]
		public GradientType Gradient
		{
			get
			{
				return gradientType;
			}
			set
			{
				if (gradientType != value)
				{
					gradientType = value;
					gradient.GradientType = value;
				}
			}
		}

		/// <summary>
		/// Replacing the Gradient copies this object's webmode and gradient type into the new
		/// instance, overwriting its own type, before raising ValueChanged.
		/// </summary>
		[PersistenceModeAttribute(PersistenceMode.InnerProperty)]
		[NotifyParentProperty(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[DescriptionAttribute("Indicates gradient to fill the object.")]
		public Gradient GradientStyle
		{
			get
			{
				return gradient;
			}
			set
			{
				if (gradient != value)
				{
					gradient = value;
					gradient.webmode = webmode;
					gradient.GradientType = gradientType;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Null is allowed; an Image fill then draws nothing and GetBrush returns null. Image has
		/// no equality operator, so the check compares references and assigning the same image
		/// again raises nothing.
		/// </summary>
		[NotifyParentProperty(true)]
		[DescriptionAttribute("The background image displayed in this object.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public virtual Image BackgroundImage
		{
			get
			{
				return backgroundImage;
			}
			set
			{
				if (backgroundImage != value)
				{
					backgroundImage = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Stretch and Tile take their own paths in ApplyBackground; any other value falls through
		/// to the repeating texture fill.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValueAttribute(BackgroundImageStyles.Tile)]
		[DescriptionAttribute("The background image fill style.")]
		public BackgroundImageStyles BackgroundImageStyle
		{
			get
			{
				return backgroundImageStyle;
			}
			set
			{
				if (backgroundImageStyle != value)
				{
					backgroundImageStyle = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Used only by Hatching fills, with ForeColor as the hatch lines and BackColor as the
		/// background.
		/// </summary>
		[NotifyParentProperty(true)]
		[DescriptionAttribute("The hatch style of this object.")]
		[DefaultValueAttribute(HatchStyle.Percent10)]
		[Editor(typeof(HatchStyleEditor), typeof(UITypeEditor))]
		public HatchStyle HatchStyle
		{
			get
			{
				return hatchStyleValue;
			}
			set
			{
				if (hatchStyleValue != value)
				{
					hatchStyleValue = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Designer persistence hook found by name: the gradient type is written only for Gradient
		/// fills.
		/// </summary>
		private bool ShouldSerializeGradient()
		{
			return fillStyle == FillStyle.Gradient;
		}

		/// <summary>
		/// Skipped for Image fills; otherwise written whenever the color differs from
		/// SystemColors.Control.
		/// </summary>
		private bool ShouldSerializeBackColor()
		{
			if (fillStyle != FillStyle.Image)
			{
				return color != SystemColors.Control;
			}
			return false;
		}

		/// <summary>
		/// Same rule as ShouldSerializeGradient, for the nested gradient object.
		/// </summary>
		private bool ShouldSerializeGradientStyle()
		{
			return fillStyle == FillStyle.Gradient;
		}

		/// <summary>
		/// Skipped for Image fills; otherwise written whenever the color differs from the HotTrack
		/// default.
		/// </summary>
		private bool ShouldSerializeForeColor()
		{
			if (fillStyle != FillStyle.Image)
			{
				return forecolor != SystemColors.HotTrack;
			}
			return false;
		}

		private bool ShouldSerializeHatchStyle()
		{
			if (fillStyle != FillStyle.Hatching)
			{
				return hatchStyleValue != HatchStyle.Horizontal;
			}
			return false;
		}

		/// <summary>
		/// The image is persisted only by an Image fill that has an image set.
		/// </summary>
		private bool ShouldSerializeBackgroundImage()
		{
			if (fillStyle == FillStyle.Image)
			{
				return backgroundImage != null;
			}
			return false;
		}

		/// <summary>
		/// Only Image fills persist an image style other than Tile.
		/// </summary>
		private bool ShouldSerializeBackgroundImageStyle()
		{
			if (fillStyle == FillStyle.Image)
			{
				return backgroundImageStyle != BackgroundImageStyles.Tile;
			}
			return false;
		}

		/// <summary>
		/// Designer reset hook. It clears the field directly, so no ValueChanged is raised.
		/// </summary>
		private void ResetBackgroundImage()
		{
			backgroundImage = null;
		}

		/// <summary>
		/// Loads the default bitmap through ResourceUtils, keyed by this object's runtime type, the
		/// resource base name and DefaultImageName. It runs only for Image fills with no image, and
		/// the assignment goes through BackgroundImage so listeners are notified.
		/// </summary>
		private void CheckDefaultImage()
		{
			if (fillStyle == FillStyle.Image && BackgroundImage == null)
			{
				ResourceUtils resourceUtils = new ResourceUtils();
				BackgroundImage = resourceUtils.LoadBitmapFormResource(GetType(), "Valdezo.Resources.Background", DefaultImageName);
			}
		}

		/// <summary>
		/// Converts polar coordinates to Cartesian, with the angle in degrees from the positive X
		/// axis. Because GDI+ Y grows downward, larger angles turn clockwise on screen: center
		/// (10,10), radius 5 and angle 90 give about (10,15), below the center.
		/// </summary>
		private PointF PointinArc(PointF center, float radius, float angle)
		{
			PointF result = default(PointF);
			result.X = (float)((double)center.X + (double)radius * Math.Cos(GraphicsUtil.ToRadians(angle)));
			result.Y = (float)((double)center.Y + (double)radius * Math.Sin(GraphicsUtil.ToRadians(angle)));
			return result;
		}

		/// <summary>
		/// Returns a new brush the caller must dispose, or null for a Transparent Color fill, an
		/// Image fill with no image, or an unhandled gradient type. Gradient shapes are laid out on
		/// a fixed 20 by 20 rectangle and tiled with WrapMode.Tile, so their size does not follow
		/// the area being filled; ApplyBackground lays them out on the target bounds instead.
		/// </summary>
		public Brush GetBrush(byte alpha)
		{
			Rectangle rectangle = new Rectangle(0, 0, 20, 20);
			switch (fillStyle)
			{
				case FillStyle.Color:
					{
						if (this.color == Color.Transparent)
						{
							return null;
						}
						// The given alpha replaces the color's own alpha rather than multiplying
						// it.
						Color color = Color.FromArgb(alpha, this.color);
						return new SolidBrush(color);
					}
				case FillStyle.Hatching:
					{
						HatchBrush hatchBrush = new HatchBrush(hatchStyleValue, Color.FromArgb(alpha, forecolor), Color.FromArgb(alpha, color));
						return hatchBrush;
					}
				case FillStyle.Image:
					{
						if (backgroundImage == null)
						{
							return null;
						}
						// The texture brush ignores both alpha and BackgroundImageStyle.
						return new TextureBrush(backgroundImage);
					}
				case FillStyle.Gradient:
					{
						switch (gradient.GradientType)
						{
							case GradientType.Linear:
								{
									// The BrushFactory.MakeBrush result is cast, so it must be a
									// LinearGradientBrush. It runs from BackColor to ForeColor at
									// the gradient angle.
									LinearGradientBrush linearGradientBrush = (LinearGradientBrush)BrushFactory.MakeBrush(rectangle, Color.FromArgb(alpha, this.color), Color.FromArgb(alpha, forecolor), gradient.Angle);
									Blend blend = new Blend();
									// Blend factors give the share of ForeColor at positions 0,
									// 0.5 and 1. Start 0 and Stop 100 give pure BackColor at the
									// start, an even mix in the middle and pure ForeColor at the
									// end.
									blend.Factors = new float[3]
									{
										gradient.Start * 0.01f,
										0.5f,
										gradient.Stop * 0.01f
									};
									blend.Positions = new float[3]
									{
										0f,
										0.5f,
										1f
									};
									linearGradientBrush.Blend = blend;
									linearGradientBrush.WrapMode = WrapMode.Tile;
									return linearGradientBrush;
								}
							case GradientType.Star:
								{
									// A zero Stop or Border is raised to 1, so neither one scales
									// the radius below to zero.
									int stop = gradient.Stop;
									if (stop == 0)
									{
										stop = 1;
									}
									int border = gradient.Border;
									if (border == 0)
									{
										border = 1;
									}
									// Eleven points at 36 degree steps (360 / 10) alternate
									// between the inner and outer radius. Index 0 and index 10
									// both lie on the inner radius, at Angle + 18 and Angle + 378,
									// which is the same spot, so the figure is a five-pointed
									// star.
									PointF[] points = new PointF[11];
									float step = 360 / (points.Length - 1);
									// Center is a percentage of Left + Right and Top + Bottom, so
									// 50 always lands on the midpoint: here 50 gives 0.5 × 20 =
									// 10.
									float centerX = gradient.Center.X * 0.01f * (rectangle.Left + rectangle.Right);
									float centerY = gradient.Center.Y * 0.01f * (rectangle.Top + rectangle.Bottom);
									// The radius is Border percent of the shorter side, then
									// scaled by Stop percent, and the outer radius applies Stop
									// again. With the 20 by 20 cell, Border 100, Stop 50 and Start
									// 40, the radius becomes 20 and then 10, the inner radius 4
									// and the outer radius 5.
									float radius = border * 0.01f * (float)Math.Min(rectangle.Width, rectangle.Height);
									radius = stop * 0.01f * radius;
									float innerRadius = gradient.Start * 0.01f * radius;
									float outerRadius = stop * 0.01f * radius;
									for (int index = 0; index < points.Length; index++)
									{
										// Odd indexes are the star tips on the outer radius; even
										// indexes are the notches on the inner radius.
										if (index % 2 != 0)
										{
											points[index] = PointinArc(new PointF(centerX, centerY), outerRadius, step / 2f + gradient.Angle + (float)index * step);
										}
										else
										{
											points[index] = PointinArc(new PointF(centerX, centerY), innerRadius, step / 2f + gradient.Angle + (float)index * step);
										}
									}
									GraphicsPath graphicsPath = new GraphicsPath();
									graphicsPath.AddLines(points);
									graphicsPath.CloseFigure();
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									// Without SurroundColors the whole edge uses BackColor.
									// Otherwise the list is repeated over the 11 points, so 3
									// colors give the order 0, 1, 2, 0, 1 and so on. An empty list
									// throws DivideByZeroException at the modulo.
									if (gradient.SurroundColors == null)
									{
										pathGradientBrush.SurroundColors = new Color[1]
										{
											Color.FromArgb(alpha, BackColor)
										};
									}
									else
									{
										Color[] surroundColors = new Color[points.Length];
										int colorCount = gradient.SurroundColors.Length;
										for (int i = 0; i < points.Length; i++)
										{
											surroundColors[i] = Color.FromArgb(alpha, gradient.SurroundColors[i % colorCount]);
										}
										pathGradientBrush.SurroundColors = surroundColors;
									}
									// CenterPoint is left at the brush default, the middle of the
									// path, so Center moves the star as a whole.
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									pathGradientBrush.WrapMode = WrapMode.Tile;
									return pathGradientBrush;
								}
							case GradientType.Ellipsoid:
								{
									// Same rule for Stop as in the star case.
									int stop = gradient.Stop;
									if (stop == 0)
									{
										stop = 1;
									}
									float centerX = gradient.Center.X * 0.01f * (rectangle.Left + rectangle.Right);
									float centerY = gradient.Center.Y * 0.01f * (rectangle.Top + rectangle.Bottom);
									// The ellipse is Stop percent of the cell's width and height
									// and is centered on Center.
									float width = rectangle.Width * stop * 0.01f;
									float height = rectangle.Height * stop * 0.01f;
									GraphicsPath graphicsPath = new GraphicsPath();
									graphicsPath.AddEllipse(centerX - width / 2f, centerY - height / 2f, width, height);
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									pathGradientBrush.SurroundColors = new Color[1]
									{
										Color.FromArgb(alpha, BackColor)
									};
									// FocusScales size the solid ForeColor core as Border percent.
									// The Y scale is multiplied by width over height, which is 1
									// for the square cell.
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f * ((float)rectangle.Width / (float)rectangle.Height));
									pathGradientBrush.WrapMode = WrapMode.Tile;
									return pathGradientBrush;
								}
							case GradientType.Radial:
								{
									int stop = gradient.Stop;
									if (stop == 0)
									{
										stop = 1;
									}
									float centerX = gradient.Center.X * 0.01f * (rectangle.Left + rectangle.Right);
									float centerY = gradient.Center.Y * 0.01f * (rectangle.Top + rectangle.Bottom);
									// A circle whose diameter is Stop percent of the shorter side;
									// Stop 80 gives 16 in the 20 by 20 cell.
									float diameter = stop * 0.01f * (float)Math.Min(rectangle.Width, rectangle.Height);
									GraphicsPath graphicsPath = new GraphicsPath();
									graphicsPath.AddEllipse(centerX - diameter / 2f, centerY - diameter / 2f, diameter, diameter);
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									pathGradientBrush.SurroundColors = new Color[1]
									{
										Color.FromArgb(alpha, BackColor)
									};
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f);
									pathGradientBrush.WrapMode = WrapMode.Tile;
									return pathGradientBrush;
								}
							case GradientType.Quadratic:
								{
									// A rectangle from the origin to the cell's bottom-right
									// corner.
									PointF[] points = new PointF[4]
									{
										new PointF(0f, 0f),
										new PointF(rectangle.Right, 0f),
										new PointF(rectangle.Right, rectangle.Bottom),
										new PointF(0f, rectangle.Bottom)
									};
									// The TileFlipXY given here is replaced by Tile below.
									PathGradientBrush pathGradientBrush = new PathGradientBrush(points, WrapMode.TileFlipXY);
									float centerX = gradient.Center.X * 0.01f * (rectangle.Left + rectangle.Right);
									float centerY = gradient.Center.Y * 0.01f * (rectangle.Top + rectangle.Bottom);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									pathGradientBrush.SurroundColors = new Color[1]
									{
										Color.FromArgb(alpha, BackColor)
									};
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f);
									pathGradientBrush.WrapMode = WrapMode.Tile;
									return pathGradientBrush;
								}
							case GradientType.Square:
								{
									// The path is the whole cell, so the brush's four corners take
									// the surround colors.
									GraphicsPath graphicsPath = new GraphicsPath();
									graphicsPath.AddRectangle(rectangle);
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									float centerX = gradient.Center.X * 0.01f * (rectangle.Left + rectangle.Right);
									float centerY = gradient.Center.Y * 0.01f * (rectangle.Top + rectangle.Bottom);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									if (gradient.SurroundColors == null)
									{
										pathGradientBrush.SurroundColors = new Color[1]
										{
											Color.FromArgb(alpha, BackColor)
										};
									}
									else
									{
										// Four entries, one per corner, cycled from SurroundColors
										// as in the star case; an empty list throws here as well.
										int colorCount = gradient.SurroundColors.Length;
										Color[] surroundColors = new Color[4];
										for (int j = 0; j < 4; j++)
										{
											surroundColors[j] = Color.FromArgb(alpha, gradient.SurroundColors[j % colorCount]);
										}
										pathGradientBrush.SurroundColors = surroundColors;
									}
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f);
									pathGradientBrush.WrapMode = WrapMode.Tile;
									return pathGradientBrush;
								}
							// Any other gradient type yields null.
							default:
								return null;
						}
					}
				// Any other FillStyle value gets a solid BackColor brush, even when that color is
				// Transparent.
				default:
					{
						Color color = Color.FromArgb(alpha, this.color);
						return new SolidBrush(color);
					}
			}
		}

		/// <summary>
		/// Paints the settings into bound, with shapes sized to that rectangle rather than to
		/// GetBrush's fixed cell, and disposes each brush it creates. A zero or negative size draws
		/// nothing, which also keeps the width over height ratio in the Ellipsoid branch from
		/// dividing by zero.
		/// </summary>
		public virtual void ApplyBackground(Graphics g, byte alpha, RectangleF bound)
		{
			if (bound.Width <= 0f || bound.Height <= 0f)
			{
				return;
			}
			switch (fillStyle)
			{
				case FillStyle.Color:
					{
						if (this.color == Color.Transparent)
						{
							break;
						}
						Color color = Color.FromArgb(alpha, this.color);
						SolidBrush solidBrush = new SolidBrush(color);
						g.FillRectangle(solidBrush, bound);
						solidBrush.Dispose();
						break;
					}
				case FillStyle.Hatching:
					{
						HatchBrush hatchBrush = new HatchBrush(hatchStyleValue, Color.FromArgb(alpha, forecolor), Color.FromArgb(alpha, color));
						g.FillRectangle(hatchBrush, bound);
						hatchBrush.Dispose();
						break;
					}
				case FillStyle.Image:
					{
						if (backgroundImage == null)
						{
							break;
						}
						// Stretch scales the whole image into the rounded bound, with alpha
						// applied through GetImageAttributes. A drawing exception is shown in a
						// message box instead of being thrown.
						if (backgroundImageStyle == BackgroundImageStyles.Stretch)
						{
							try
							{
								g.DrawImage(backgroundImage, Rectangle.Round(bound), 0, 0, backgroundImage.Width, backgroundImage.Height, GraphicsUnit.Pixel, GetImageAttributes(alpha));
							}
							catch (Exception ex)
							{
								MessageBox.Show(ex.Message.ToString());
							}
						}
						else if (backgroundImageStyle == BackgroundImageStyles.Tile && bound.Width >= (float)backgroundImage.Width && bound.Height >= (float)backgroundImage.Height)
						{
							// Tile with a bound at least as large as the image fills BackColor
							// first, then draws one copy centered with alpha. For bound
							// (10,20,100,80) and a 40 by 30 image, the copy goes at X = 10 + (50 -
							// 20) = 40 and Y = (int)(20 + 40 - 15) = 45.
							Color color = Color.FromArgb(alpha, this.color);
							SolidBrush solidBrush = new SolidBrush(color);
							g.FillRectangle(solidBrush, bound);
							solidBrush.Dispose();
							g.DrawImage(backgroundImage, new Rectangle((int)bound.Left + (int)(bound.Width / 2f - backgroundImage.Width / 2f), (int)(bound.Top + bound.Height / 2f - backgroundImage.Height / 2f), backgroundImage.Width, backgroundImage.Height), 0, 0, backgroundImage.Width, backgroundImage.Height, GraphicsUnit.Pixel, GetImageAttributes(alpha));
						}
						else
						{
							// Each tiled fill wraps a new copy of the image in the texture brush.
							// The brush and the copy are disposed here.
							Bitmap tile = new Bitmap(backgroundImage);
							// This branch is reached by a bound smaller than the image or by a
							// style other than Stretch and Tile. The repeating texture is aligned
							// to the drawing origin and ignores alpha.
							TextureBrush brush = new TextureBrush(tile, WrapMode.Tile);
							g.FillRectangle(brush, bound);
							tile.Dispose();
							brush.Dispose();
						}
						break;
					}
				case FillStyle.Gradient:
					{
						switch (gradient.GradientType)
						{
							case GradientType.Linear:
								{
									// Same blend as in GetBrush, but spanning bound and keeping
									// the brush's default wrap mode.
									LinearGradientBrush linearGradientBrush = (LinearGradientBrush)BrushFactory.MakeBrush(bound, Color.FromArgb(alpha, color), Color.FromArgb(alpha, forecolor), gradient.Angle);
									Blend blend = new Blend();
									blend.Factors = new float[3]
									{
										gradient.Start * 0.01f,
										0.5f,
										gradient.Stop * 0.01f
									};
									blend.Positions = new float[3]
									{
										0f,
										0.5f,
										1f
									};
									linearGradientBrush.Blend = blend;
									g.FillRectangle(linearGradientBrush, bound);
									linearGradientBrush.Dispose();
									break;
								}
							case GradientType.Star:
								{
									// BackColor is laid down first unless it is Transparent,
									// because the path brush paints only inside the star even
									// though the whole rectangle is filled.
									if (BackColor != Color.Transparent)
									{
										SolidBrush solidBrush = new SolidBrush(Color.FromArgb(alpha, BackColor));
										g.FillRectangle(solidBrush, bound);
										solidBrush.Dispose();
									}
									int stop = gradient.Stop;
									if (stop == 0)
									{
										stop = 1;
									}
									int border = gradient.Border;
									if (border == 0)
									{
										border = 1;
									}
									PointF[] points = new PointF[11];
									float step = 360 / (points.Length - 1);
									// Same star geometry as in GetBrush, measured from bound. With
									// bound Left 100 and Right 200, a Center of 50 gives 0.5 × 300
									// = 150, the midpoint.
									float centerX = gradient.Center.X * 0.01f * (bound.Left + bound.Right);
									float centerY = gradient.Center.Y * 0.01f * (bound.Top + bound.Bottom);
									float radius = border * 0.01f * (float)Math.Min(bound.Width, bound.Height);
									radius = stop * 0.01f * radius;
									float innerRadius = gradient.Start * 0.01f * radius;
									float outerRadius = stop * 0.01f * radius;
									for (int index = 0; index < points.Length; index++)
									{
										if (index % 2 != 0)
										{
											points[index] = PointinArc(new PointF(centerX, centerY), outerRadius, step / 2f + gradient.Angle + (float)index * step);
										}
										else
										{
											points[index] = PointinArc(new PointF(centerX, centerY), innerRadius, step / 2f + gradient.Angle + (float)index * step);
										}
									}
									GraphicsPath graphicsPath = new GraphicsPath();
									graphicsPath.AddLines(points);
									graphicsPath.CloseFigure();
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									if (gradient.SurroundColors == null)
									{
										pathGradientBrush.SurroundColors = new Color[1]
										{
											Color.FromArgb(alpha, BackColor)
										};
									}
									else
									{
										Color[] surroundColors = new Color[points.Length];
										int colorCount = gradient.SurroundColors.Length;
										for (int i = 0; i < points.Length; i++)
										{
											surroundColors[i] = Color.FromArgb(alpha, gradient.SurroundColors[i % colorCount]);
										}
										pathGradientBrush.SurroundColors = surroundColors;
									}
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									g.FillRectangle(pathGradientBrush, bound);
									pathGradientBrush.Dispose();
									break;
								}
							case GradientType.Ellipsoid:
								{
									// Ellipsoid and Radial always lay down BackColor first, even a
									// Transparent one, so the area outside the shape has the back
									// color.
									SolidBrush solidBrush = new SolidBrush(Color.FromArgb(alpha, BackColor));
									g.FillRectangle(solidBrush, bound);
									solidBrush.Dispose();
									int stop = gradient.Stop;
									if (stop == 0)
									{
										stop = 1;
									}
									float centerX = gradient.Center.X * 0.01f * (bound.Left + bound.Right);
									float centerY = gradient.Center.Y * 0.01f * (bound.Top + bound.Bottom);
									float width = bound.Width * stop * 0.01f;
									float height = bound.Height * stop * 0.01f;
									GraphicsPath graphicsPath = new GraphicsPath();
									graphicsPath.AddEllipse(centerX - width / 2f, centerY - height / 2f, width, height);
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									pathGradientBrush.SurroundColors = new Color[1]
									{
										Color.FromArgb(alpha, BackColor)
									};
									// The Y focus scale is multiplied by the aspect ratio: a 200
									// by 100 bound with Border 40 gives scales of 0.4 and 0.8.
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f * (bound.Width / bound.Height));
									g.FillRectangle(pathGradientBrush, bound);
									pathGradientBrush.Dispose();
									break;
								}
							case GradientType.Radial:
								{
									SolidBrush solidBrush = new SolidBrush(Color.FromArgb(alpha, BackColor));
									g.FillRectangle(solidBrush, bound);
									solidBrush.Dispose();
									int stop = gradient.Stop;
									if (stop == 0)
									{
										stop = 1;
									}
									float centerX = gradient.Center.X * 0.01f * (bound.Left + bound.Right);
									float centerY = gradient.Center.Y * 0.01f * (bound.Top + bound.Bottom);
									float diameter = stop * 0.01f * (float)Math.Min(bound.Width, bound.Height);
									GraphicsPath graphicsPath = new GraphicsPath();
									graphicsPath.AddEllipse(centerX - diameter / 2f, centerY - diameter / 2f, diameter, diameter);
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									pathGradientBrush.SurroundColors = new Color[1]
									{
										Color.FromArgb(alpha, BackColor)
									};
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f);
									g.FillRectangle(pathGradientBrush, bound);
									pathGradientBrush.Dispose();
									break;
								}
							case GradientType.Quadratic:
								{
									// The polygon spans from the origin to bound's bottom-right
									// corner, and unlike in GetBrush its TileFlipXY wrap mode is
									// kept.
									PointF[] points = new PointF[4]
									{
										new PointF(0f, 0f),
										new PointF(bound.Right, 0f),
										new PointF(bound.Right, bound.Bottom),
										new PointF(0f, bound.Bottom)
									};
									PathGradientBrush pathGradientBrush = new PathGradientBrush(points, WrapMode.TileFlipXY);
									float centerX = gradient.Center.X * 0.01f * (bound.Left + bound.Right);
									float centerY = gradient.Center.Y * 0.01f * (bound.Top + bound.Bottom);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									pathGradientBrush.SurroundColors = new Color[1]
									{
										Color.FromArgb(alpha, BackColor)
									};
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f);
									g.FillRectangle(pathGradientBrush, bound);
									pathGradientBrush.Dispose();
									break;
								}
							case GradientType.Square:
								{
									// The path is bound itself, so the four corners take the
									// surround colors and no background fill comes first.
									GraphicsPath graphicsPath = new GraphicsPath();
									graphicsPath.AddRectangle(bound);
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									float centerX = gradient.Center.X * 0.01f * (bound.Left + bound.Right);
									float centerY = gradient.Center.Y * 0.01f * (bound.Top + bound.Bottom);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									if (gradient.SurroundColors == null)
									{
										pathGradientBrush.SurroundColors = new Color[1]
										{
											Color.FromArgb(alpha, BackColor)
										};
									}
									else
									{
										int colorCount = gradient.SurroundColors.Length;
										Color[] surroundColors = new Color[4];
										for (int j = 0; j < 4; j++)
										{
											surroundColors[j] = Color.FromArgb(alpha, gradient.SurroundColors[j % colorCount]);
										}
										pathGradientBrush.SurroundColors = surroundColors;
									}
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f);
									g.FillRectangle(pathGradientBrush, bound);
									pathGradientBrush.Dispose();
									break;
								}
						}
						// A gradient type without a case draws nothing.
						break;
					}
				// Any other FillStyle value fills with BackColor at the given alpha.
				default:
					{
						Color color = Color.FromArgb(alpha, this.color);
						SolidBrush solidBrush = new SolidBrush(color);
						g.FillRectangle(solidBrush, bound);
						solidBrush.Dispose();
						break;
					}
			}
		}

		/// <summary>
		/// Wraps the points in a temporary path with the default alternate fill mode, delegates to
		/// the path overload and then disposes the path.
		/// </summary>
		public virtual void ApplyBackground(Graphics g, byte alpha, PointF[] pt)
		{
			GraphicsPath graphicsPath = new GraphicsPath();
			graphicsPath.AddPolygon(pt);
			ApplyBackground(g, alpha, graphicsPath);
			graphicsPath.Dispose();
		}

		/// <summary>
		/// Uses the same branches as the rectangle overload, but every fill is clipped to gp and
		/// each shape is sized from gp's bounding box, computed with an identity matrix.
		/// </summary>
		public virtual void ApplyBackground(Graphics g, byte alpha, GraphicsPath gp)
		{
			RectangleF bounds = gp.GetBounds(new Matrix());
			switch (fillStyle)
			{
				case FillStyle.Color:
					{
						if (this.color == Color.Transparent)
						{
							break;
						}
						Color color = Color.FromArgb(alpha, this.color);
						SolidBrush solidBrush = new SolidBrush(color);
						g.FillPath(solidBrush, gp);
						solidBrush.Dispose();
						break;
					}
				case FillStyle.Hatching:
					{
						HatchBrush hatchBrush = new HatchBrush(hatchStyleValue, Color.FromArgb(alpha, forecolor), Color.FromArgb(alpha, color));
						g.FillPath(hatchBrush, gp);
						hatchBrush.Dispose();
						break;
					}
				case FillStyle.Image:
					{
						if (backgroundImage == null)
						{
							break;
						}
						if (backgroundImageStyle == BackgroundImageStyles.Stretch)
						{
							// Stretch rescales a copy of the image to the path's bounding size.
							// The texture starts at the path's top-left corner.
							Bitmap stretched = new Bitmap(backgroundImage, Size.Ceiling(bounds.Size));
							TextureBrush stretchBrush = new TextureBrush(stretched);
							stretchBrush.TranslateTransform(bounds.X, bounds.Y);
							g.FillPath(stretchBrush, gp);
							stretched.Dispose();
							stretchBrush.Dispose();
						}
						else if (backgroundImageStyle == BackgroundImageStyles.Tile && Size.Ceiling(gp.GetBounds(new Matrix()).Size).Width >= backgroundImage.Width && Size.Ceiling(gp.GetBounds(new Matrix()).Size).Height >= backgroundImage.Height)
						{
							// Tile with bounds, rounded up, at least as large as the image fills
							// the path with BackColor before the single copy is drawn.
							Color color = Color.FromArgb(alpha, this.color);
							SolidBrush solidBrush = new SolidBrush(color);
							g.FillPath(solidBrush, gp);
							solidBrush.Dispose();
							// The centred image is placed from the bounds position plus half the bounds
							// size, and is drawn with the alpha attributes.
							g.DrawImage(backgroundImage, new Rectangle((int)(bounds.Left + Size.Ceiling(bounds.Size).Width / 2f - backgroundImage.Width / 2f), (int)(bounds.Top + Size.Ceiling(bounds.Size).Height / 2f - backgroundImage.Height / 2f), backgroundImage.Width, backgroundImage.Height), 0, 0, backgroundImage.Width, backgroundImage.Height, GraphicsUnit.Pixel, GetImageAttributes(alpha));
						}
						else
						{
							// Otherwise the path gets a repeating texture aligned to the drawing
							// origin, which ignores alpha.
							Bitmap tile = new Bitmap(backgroundImage);
							TextureBrush brush = new TextureBrush(tile, WrapMode.Tile);
							g.FillPath(brush, gp);
							tile.Dispose();
							brush.Dispose();
						}
						break;
					}
				case FillStyle.Gradient:
					{
						switch (gradient.GradientType)
						{
							case GradientType.Linear:
								{
									// The linear gradient spans the path's bounding box.
									LinearGradientBrush linearGradientBrush = (LinearGradientBrush)BrushFactory.MakeBrush(gp.GetBounds(new Matrix()), Color.FromArgb(alpha, color), Color.FromArgb(alpha, forecolor), gradient.Angle);
									Blend blend = new Blend();
									blend.Factors = new float[3]
									{
										gradient.Start * 0.01f,
										0.5f,
										gradient.Stop * 0.01f
									};
									blend.Positions = new float[3]
									{
										0f,
										0.5f,
										1f
									};
									linearGradientBrush.Blend = blend;
									g.FillPath(linearGradientBrush, gp);
									linearGradientBrush.Dispose();
									break;
								}
							case GradientType.Star:
								{
									// As in the rectangle overload, the back color goes under the
									// star unless it is Transparent, here clipped to the path.
									if (BackColor != Color.Transparent)
									{
										SolidBrush solidBrush = new SolidBrush(Color.FromArgb(alpha, BackColor));
										g.FillPath(solidBrush, gp);
										solidBrush.Dispose();
									}
									// Border is read before Stop here; the radii still come out
									// the same as in the other overloads.
									int border = gradient.Border;
									if (border == 0)
									{
										border = 1;
									}
									PointF[] points = new PointF[11];
									float step = 360 / (points.Length - 1);
									float centerX = gradient.Center.X * 0.01f * (bounds.Left + bounds.Right);
									float centerY = gradient.Center.Y * 0.01f * (bounds.Top + bounds.Bottom);
									float radius = border * 0.01f * (float)Math.Min(bounds.Width, bounds.Height);
									int stop = gradient.Stop;
									if (stop == 0)
									{
										stop = 1;
									}
									radius = stop * 0.01f * radius;
									float innerRadius = gradient.Start * 0.01f * radius;
									float outerRadius = stop * 0.01f * radius;
									for (int index = 0; index < points.Length; index++)
									{
										if (index % 2 != 0)
										{
											points[index] = PointinArc(new PointF(centerX, centerY), outerRadius, step / 2f + gradient.Angle + (float)index * step);
										}
										else
										{
											points[index] = PointinArc(new PointF(centerX, centerY), innerRadius, step / 2f + gradient.Angle + (float)index * step);
										}
									}
									GraphicsPath graphicsPath = new GraphicsPath();
									graphicsPath.AddLines(points);
									graphicsPath.CloseFigure();
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									if (gradient.SurroundColors == null)
									{
										pathGradientBrush.SurroundColors = new Color[1]
										{
											Color.FromArgb(alpha, BackColor)
										};
									}
									else
									{
										Color[] surroundColors = new Color[points.Length];
										int colorCount = gradient.SurroundColors.Length;
										for (int i = 0; i < points.Length; i++)
										{
											surroundColors[i] = Color.FromArgb(alpha, gradient.SurroundColors[i % colorCount]);
										}
										pathGradientBrush.SurroundColors = surroundColors;
									}
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									g.FillPath(pathGradientBrush, gp);
									pathGradientBrush.Dispose();
									break;
								}
							case GradientType.Ellipsoid:
								{
									// BackColor is filled inside the path first, even when
									// Transparent.
									SolidBrush solidBrush = new SolidBrush(Color.FromArgb(alpha, BackColor));
									g.FillPath(solidBrush, gp);
									solidBrush.Dispose();
									int stop = gradient.Stop;
									if (stop == 0)
									{
										stop = 1;
									}
									float centerX = gradient.Center.X * 0.01f * (bounds.Left + bounds.Right);
									float centerY = gradient.Center.Y * 0.01f * (bounds.Top + bounds.Bottom);
									float width = bounds.Width * stop * 0.01f;
									float height = bounds.Height * stop * 0.01f;
									GraphicsPath graphicsPath = new GraphicsPath();
									graphicsPath.AddEllipse(centerX - width / 2f, centerY - height / 2f, width, height);
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									pathGradientBrush.SurroundColors = new Color[1]
									{
										Color.FromArgb(alpha, BackColor)
									};
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f * (bounds.Width / bounds.Height));
									g.FillPath(pathGradientBrush, gp);
									pathGradientBrush.Dispose();
									break;
								}
							case GradientType.Radial:
								{
									SolidBrush solidBrush = new SolidBrush(Color.FromArgb(alpha, BackColor));
									g.FillPath(solidBrush, gp);
									solidBrush.Dispose();
									int stop = gradient.Stop;
									if (stop == 0)
									{
										stop = 1;
									}
									float centerX = gradient.Center.X * 0.01f * (bounds.Left + bounds.Right);
									float centerY = gradient.Center.Y * 0.01f * (bounds.Top + bounds.Bottom);
									float diameter = stop * 0.01f * (float)Math.Min(bounds.Width, bounds.Height);
									GraphicsPath graphicsPath = new GraphicsPath();
									graphicsPath.AddEllipse(centerX - diameter / 2f, centerY - diameter / 2f, diameter, diameter);
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									pathGradientBrush.SurroundColors = new Color[1]
									{
										Color.FromArgb(alpha, BackColor)
									};
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f);
									g.FillPath(pathGradientBrush, gp);
									pathGradientBrush.Dispose();
									break;
								}
							case GradientType.Quadratic:
								{
									// The polygon spans from the origin to the bounds'
									// bottom-right corner and keeps the TileFlipXY wrap mode.
									PointF[] points = new PointF[4]
									{
										new PointF(0f, 0f),
										new PointF(bounds.Right, 0f),
										new PointF(bounds.Right, bounds.Bottom),
										new PointF(0f, bounds.Bottom)
									};
									PathGradientBrush pathGradientBrush = new PathGradientBrush(points, WrapMode.TileFlipXY);
									float centerX = gradient.Center.X * 0.01f * (bounds.Left + bounds.Right);
									float centerY = gradient.Center.Y * 0.01f * (bounds.Top + bounds.Bottom);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									pathGradientBrush.SurroundColors = new Color[1]
									{
										Color.FromArgb(alpha, BackColor)
									};
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f);
									g.FillPath(pathGradientBrush, gp);
									pathGradientBrush.Dispose();
									break;
								}
							case GradientType.Square:
								{
									GraphicsPath graphicsPath = new GraphicsPath();
									// The path is the bounding box, so its corners take the
									// surround colors while the fill itself is clipped to gp.
									graphicsPath.AddRectangle(bounds);
									PathGradientBrush pathGradientBrush = new PathGradientBrush(graphicsPath);
									float centerX = gradient.Center.X * 0.01f * (bounds.Left + bounds.Right);
									float centerY = gradient.Center.Y * 0.01f * (bounds.Top + bounds.Bottom);
									pathGradientBrush.CenterPoint = new PointF(centerX, centerY);
									pathGradientBrush.CenterColor = Color.FromArgb(alpha, ForeColor);
									if (gradient.SurroundColors == null)
									{
										pathGradientBrush.SurroundColors = new Color[1]
										{
											Color.FromArgb(alpha, BackColor)
										};
									}
									else
									{
										int colorCount = gradient.SurroundColors.Length;
										Color[] surroundColors = new Color[4];
										for (int j = 0; j < 4; j++)
										{
											surroundColors[j] = Color.FromArgb(alpha, gradient.SurroundColors[j % colorCount]);
										}
										pathGradientBrush.SurroundColors = surroundColors;
									}
									pathGradientBrush.FocusScales = new PointF((float)gradient.Border * 0.01f, (float)gradient.Border * 0.01f);
									g.FillPath(pathGradientBrush, gp);
									pathGradientBrush.Dispose();
									break;
								}
						}
						break;
					}
				// Any other FillStyle value fills the path opaque red, ignoring alpha and both
				// colors.
				default:
					{
						Color color = Color.FromArgb(byte.MaxValue, Color.Red);
						SolidBrush solidBrush = new SolidBrush(color);
						g.FillPath(solidBrush, gp);
						solidBrush.Dispose();
						break;
					}
			}
		}

		/// <summary>
		/// Builds an identity color matrix whose alpha entry is alpha / 255, so each pixel's alpha
		/// is multiplied by it: 128 gives about 0.502, roughly half opacity. The adjustment applies
		/// to bitmaps only, and each call returns a new ImageAttributes.
		/// </summary>
		protected ImageAttributes GetImageAttributes(byte alpha)
		{
			float opacity = alpha / 255f;
			ColorMatrix colorMatrix = new ColorMatrix(new float[5][]
			{
				new float[5]
				{
					1f,
					0f,
					0f,
					0f,
					0f
				},
				new float[5]
				{
					0f,
					1f,
					0f,
					0f,
					0f
				},
				new float[5]
				{
					0f,
					0f,
					1f,
					0f,
					0f
				},
				new float[5]
				{
					0f,
					0f,
					0f,
					opacity,
					0f
				},
				new float[5]
				{
					0f,
					0f,
					0f,
					0f,
					1f
				}
			});
			ImageAttributes imageAttributes = new ImageAttributes();
			imageAttributes.SetColorMatrix(colorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
			return imageAttributes;
		}

		/// <summary>
		/// Raises ValueChanged with this object as sender when any handler is attached; it is
		/// protected so derived types can signal their own changes.
		/// </summary>
		protected void Value_Changed(EventArgs e)
		{
			if (this.ValueChanged != null)
			{
				this.ValueChanged(this, e);
			}
		}

		/// <summary>
		/// The sender is cast to Gradient and stored as the current gradient, then the event is
		/// raised again from this object with the same arguments.
		/// </summary>
		private void BackFill_Gradient_ValueChanged(object sender, EventArgs e)
		{
			gradient = (Gradient)sender;
			Value_Changed(e);
		}
	}
}
