/*
 * Base for drawable molecule elements. It holds a name and a fill brush and calls
 * OnPropertyChanged only when a value really differs. It supplies neutral geometry defaults: no
 * hit, empty size, location and bounds, and no auto-positioning. The atom, electron and label
 * subclasses override these defaults.
 */
using System.Drawing;

namespace ZALDETIA.EDMLDesigner.Controls.MoleculeControls.Elements
{
    public abstract class APhysicalMoleculeElement
		: AMoleculeElement, IPhysicalMoleculeElement
	{
		private string sName = "";
		private Brush oFillBrush = Brushes.LightBlue;
		
		public APhysicalMoleculeElement()
		{
		}
		
		public APhysicalMoleculeElement(string NewName) : this()
		{
			this.sName = NewName;
		}
		
		public virtual string Name
		{
			get
			{
				return sName;
			}
			set
			{
				if (sName != value)
				{
					sName = value;
					OnPropertyChanged("Name");
				}
			}
		}
		
		public virtual Brush FillBrush
		{
			get
			{
				return oFillBrush;
			}
			set
			{
				// Brush has no equality overload, so this compares references; assigning a new
				// brush of the same colour still raises FillBrush.
				if (oFillBrush != value)
				{
					oFillBrush = value;
					OnPropertyChanged("FillBrush");
				}
			}
		}
		
		public virtual bool IsPointInElement(PointF SourcePoint)
		{
			return false;
		}
		
		public virtual SizeF GetSize()
		{
			return SizeF.Empty;
		}
		
		public virtual PointF GetLocation()
		{
			return PointF.Empty;
		}
		
		public virtual RectangleF GetBounds()
		{
			return RectangleF.Empty;
		}
		
		public virtual RectangleF GetOverallBounds()
		{
			return RectangleF.Empty;
		}
		
		public virtual void AutoPositionElements(float StartAngleRange, float EndAngleRange)
		{
		}
	}
}
