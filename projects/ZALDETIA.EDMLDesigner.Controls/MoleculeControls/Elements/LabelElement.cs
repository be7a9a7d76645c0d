/*
 * Models a rectangular text label placed at an explicit centre Location with a Size, which can
 * hang off one electron in place of a bonded atom. Its BondedElectron setter mirrors the
 * electron's BondedLabel setter to keep the link two-way. GetParentBondedAtom walks through that
 * electron to its owning atom. Text changes raise both PropertyChanged and TextChanged.
 */
using System;
using System.Drawing;

namespace ZALDETIA.EDMLDesigner.Controls.MoleculeControls.Elements
{
    public class LabelElement
		: APhysicalMoleculeElement
	{
		public const float POINT_IN_ELEMENT_TESTING_TOLERANCE = 0.001f;
		private ElectronMoleculeElement oBondedElectron;
		private object oValue;
		private SizeF oSize;
		private PointF oLocation;

		public enum LabelElementEntryTypes
		{ 
			Standard,  
			DropDown,
			DropDownList,
	}
		
		private string sText = "";
		
		public LabelElement()
		{
			FillBrush = Brushes.White;
		}
		
		public LabelElement(string NewName) : base(NewName)
		{
			FillBrush = Brushes.White;
		}

		public LabelElement(string NewName, string NewText)
			: this(NewName)
		{
			this.sText = NewText;
		}
		public LabelElement(string NewName, string NewText, SizeF NewSize)
			: this(NewName, NewText)
		{
			oSize = NewSize;
		}
		public LabelElement(string NewName, string NewText, SizeF NewSize, PointF NewLocation)
				: this(NewName, NewText, NewSize)
		{
			oLocation = NewLocation;
		}

		/// <summary>
		/// Assigned through the property so that the electron's BondedLabel is set too.
		/// </summary>
		public LabelElement(string NewName, string NewText, SizeF NewSize, PointF NewLocation, ElectronMoleculeElement NewBondedElectron) : this(NewName, NewText, NewSize, NewLocation)
		{
			BondedElectron = NewBondedElectron;
		}

		public ElectronMoleculeElement BondedElectron
		{
			get
			{
				return oBondedElectron;
			}
			set
			{
				if (oBondedElectron != value)
				{
					if (oBondedElectron != null
						&& oBondedElectron != value)
					{
						ElectronMoleculeElement oOldElectron = oBondedElectron;
						// Clearing the field first means the old electron's reentrant call into
						// this setter sees no change and stops.
						oBondedElectron = null;
						oOldElectron.BondedLabel = null;
					}

					oBondedElectron = value;

					if (oBondedElectron != null)
						oBondedElectron.BondedLabel = this;

					OnPropertyChanged("BondedElectron");
				}
			}
		}
		
		public string Text
		{
			get
			{
				return sText;
			}
			set
			{
				if (sText != value)
				{
					sText = value;
					// PropertyChanged is raised before TextChanged, and both run after the new
					// text is stored.
					OnPropertyChanged("Text");
					OnTextChanged();
				}
			}
		}
		
		public object Value
		{
			get
			{
				return oValue;
			}
			set
			{
				// Value is an object, so != compares references: assigning a separately boxed
				// equal number still raises Value.
				if (oValue != value)
				{
					oValue = value;
					OnPropertyChanged("Value");
				}
			}
		}
		
		public SizeF Size
		{
			get
			{
				return oSize;
			}
			set
			{
				if (oSize != value)
				{
					oSize = value;
					OnPropertyChanged("Size");
				}
			}
		}
		
		public PointF Location
		{
			get
			{
				return oLocation;
			}
			set
			{
				if (oLocation != value)
				{
					oLocation = value;
					OnPropertyChanged("Location");
				}
			}
		}
		
		public override MoleculeTypes Type
		{
			get
			{
				return MoleculeTypes.Label;
			}
		}

		public override bool IsPointInElement(PointF SourcePoint)
		{
			RectangleF oBounds = GetBounds();

			// This is a rectangle test with a small slack on each side, in the y-up convention.
			// For Location (0,0) and Size (10,4), X from -5.001 to 5.001 and Y from -2.001 to
			// 2.001 count as inside.
			if ((SourcePoint.X) < oBounds.Left - POINT_IN_ELEMENT_TESTING_TOLERANCE)
				return false;
			if ((SourcePoint.X) > oBounds.Right + POINT_IN_ELEMENT_TESTING_TOLERANCE)
				return false;
			if ((SourcePoint.Y) < oBounds.Bottom - POINT_IN_ELEMENT_TESTING_TOLERANCE)
				return false;
			if ((SourcePoint.Y) > oBounds.Top + POINT_IN_ELEMENT_TESTING_TOLERANCE)
				return false;

			return true;
		}

		public override PointF GetLocation()
		{
			return oLocation;
		}
		
		public override SizeF GetSize()
		{
			return oSize;
		}
		
		public override RectangleF GetBounds()
		{
			// Centred on Location with Top above Bottom, matching the atom's y-up bounds; Height
			// comes out negative.
			return RectangleF.FromLTRB(Location.X - Size.Width / 2, Location.Y + Size.Height / 2, Location.X + Size.Width / 2, Location.Y - Size.Height / 2);
		}
		
		public override RectangleF GetOverallBounds()
		{
			// A label has no children, so its overall bounds are its own bounds.
			return GetBounds();
		}
		
		public override AtomMoleculeElement GetParentBondedAtom()
		{
				// A label that is not attached to an electron has no parent atom and returns null.
				if (BondedElectron != null)
				return BondedElectron.ParentAtom;

				return null;
		}
		
		public delegate void TextChangedHandler(object sender, EventArgs e);
		
		public event TextChangedHandler TextChanged;

		protected virtual void OnTextChanged()
		{
			if (TextChanged != null)
				TextChanged(this, new EventArgs());
		}
	}
}
