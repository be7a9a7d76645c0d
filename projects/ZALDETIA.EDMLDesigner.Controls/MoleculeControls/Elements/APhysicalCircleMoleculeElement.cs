/*
 * Adds a diameter to a physical molecule element and hit-tests points against a circle centred on
 * whatever GetLocation returns, so subclasses only have to supply a location.
 */
using System;
using System.Drawing;

namespace ZALDETIA.EDMLDesigner.Controls.MoleculeControls.Elements
{
    public abstract class APhysicalCircleMoleculeElement
		: APhysicalMoleculeElement, IPhysicalCircleMoleculeElement
	{
		public const float POINT_IN_ELEMENT_TESTING_TOLERANCE = 0.001f;

		private float fSize;
		
		public APhysicalCircleMoleculeElement() : base()
		{
		}
		
		public APhysicalCircleMoleculeElement(string NewName) : base(NewName)
		{
		}
		
		public APhysicalCircleMoleculeElement(string NewName, float NewSize) : this(NewName)
		{
			fSize = NewSize;
		}
		
		public virtual float Diameter
		{
			get
			{
				return fSize;
			}
			set
			{
				if (fSize != value)
				{
					fSize = value;
					// The change is announced under the name "Size", so listeners must watch that
					// name rather than "Diameter".
					OnPropertyChanged("Size");
				}
			}
		}
		
		public override bool IsPointInElement(PointF SourcePoint)
		{
			PointF oLocation = GetLocation();
			PointF fOffsetPoint = new PointF(SourcePoint.X - oLocation.X, SourcePoint.Y - oLocation.Y);

			// A point is inside when its distance from the centre is below the radius plus the
			// tolerance: with diameter 10 at (0,0), the point (3,4) is 5 away, which is below
			// 5.001, so it passes.
			if ((float) Math.Sqrt(Math.Pow(fOffsetPoint.X, 2) + Math.Pow(fOffsetPoint.Y, 2)) < fSize / 2 + POINT_IN_ELEMENT_TESTING_TOLERANCE)
				return true;

			return false;
		}
	}
}
