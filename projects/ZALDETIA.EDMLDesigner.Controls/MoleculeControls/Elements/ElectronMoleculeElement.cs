/*
 * Models an electron as a small circle riding on its parent atom's edge at an angle in radians,
 * optionally bonded to one other atom or one label. Both bonds are two-way, kept in step with the
 * partner's BondedElectron setter. The electron re-raises any property change of its bonded
 * partner under its own BondedAtom or BondedLabel name. AutoPositionElements places the bonded
 * partner further out along the same angle and recurses into it with a narrowed angle range.
 */
using System;
using System.Drawing;
using System.ComponentModel;

namespace ZALDETIA.EDMLDesigner.Controls.MoleculeControls.Elements
{
    public class ElectronMoleculeElement
		: APhysicalCircleMoleculeElement
	{
		private AtomMoleculeElement oParentAtom;
		private float fOrbitalPosition;
		private AtomMoleculeElement oBondedAtom;
		private LabelElement oBondedLabel;

		public ElectronMoleculeElement(AtomMoleculeElement NewParentAtom)
		{
			// The parent has no setter and is dereferenced by GetLocation and
			// AutoPositionElements, so it must not be null. Construction does not add this
			// electron to the parent's Electrons list.
			oParentAtom = NewParentAtom;
            FillBrush = Brushes.Yellow;
		}

		public ElectronMoleculeElement(AtomMoleculeElement NewParentAtom, string NewName) : base(NewName)
		{
			oParentAtom = NewParentAtom;
            FillBrush = Brushes.Yellow;
		}

		public ElectronMoleculeElement(AtomMoleculeElement NewParentAtom, string NewName, float NewSize) : base(NewName, NewSize)
		{
			oParentAtom = NewParentAtom;
            FillBrush = Brushes.Yellow;
		}
		
		public ElectronMoleculeElement(AtomMoleculeElement NewParentAtom, string NewName, float NewSize, float NewOrbitalPosition) : this(NewParentAtom, NewName, NewSize)
		{
			fOrbitalPosition = NewOrbitalPosition;
		}

		public ElectronMoleculeElement(AtomMoleculeElement NewParentAtom, string NewName, float NewSize, float NewOrbitalPosition, AtomMoleculeElement NewBondedAtom) : this(NewParentAtom, NewName, NewSize, NewOrbitalPosition)
		{
			// Assigning through the property rather than the field also sets the atom's
			// BondedElectron and subscribes to its changes.
			BondedAtom = NewBondedAtom;
		}

		public ElectronMoleculeElement(AtomMoleculeElement NewParentAtom, string NewName, float NewSize, float NewOrbitalPosition, LabelElement NewBondedLabel) : this(NewParentAtom, NewName, NewSize, NewOrbitalPosition)
		{
			BondedLabel = NewBondedLabel;
		}

		public AtomMoleculeElement ParentAtom
		{
			get
			{
				return oParentAtom;
			}
		}
		
		public float OrbitalPosition
		{
			get
			{
				return fOrbitalPosition;
			}
			set
			{
				if (fOrbitalPosition != value)
				{
					fOrbitalPosition = value;
					OnPropertyChanged("OrbitalPosition");
				}
			}
		}

		public AtomMoleculeElement BondedAtom
		{
			get
			{
				return oBondedAtom;
			}
			set
			{
				if (oBondedAtom != value)
				{
					if (oBondedAtom != null)
					{
						// Unsubscribing first stops the BondedElectron change that the old atom
						// raises while detaching from being re-raised here.
						oBondedAtom.PropertyChanged -= new System.ComponentModel.PropertyChangedEventHandler(oBondedAtom_PropertyChanged);
						oBondedAtom.BondedElectron = null;
					}
					
					oBondedAtom = value;

					if (oBondedAtom != null)
					{
						// The field already holds the new atom, so the atom's setter calling back
						// into this one finds no change and returns. That atom's setter also
						// detaches any electron it was bonded to before.
						oBondedAtom.BondedElectron = this;
						oBondedAtom.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(oBondedAtom_PropertyChanged);
					}

					OnPropertyChanged("BondedAtom");
				}
			}
		}
		
		public LabelElement BondedLabel
		{
			get
			{
				return oBondedLabel;
			}
			set
			{
				if (oBondedLabel != value)
				{
					if (oBondedLabel != null
						&& oBondedLabel != value)
					{
						oBondedLabel.PropertyChanged -= new System.ComponentModel.PropertyChangedEventHandler(oBondedLabel_PropertyChanged);
						oBondedLabel.BondedElectron = null;
					}
					
					oBondedLabel = value;

					if (oBondedLabel != null)
					{
						oBondedLabel.BondedElectron = this;
						oBondedLabel.PropertyChanged +=  new System.ComponentModel.PropertyChangedEventHandler(oBondedLabel_PropertyChanged);
					}

					OnPropertyChanged("BondedLabel");
				}
			}
		}

		public override MoleculeTypes Type
		{
			get
			{
				return MoleculeTypes.Electron;
			}
		}

		public override PointF GetLocation()
		{
			// The centre sits on the parent's circumference at the angle in radians: a parent at
			// (0,0) with diameter 20 and OrbitalPosition π/2 puts the electron at (0,10).
			return new PointF((float)(oParentAtom.Location.X + (oParentAtom.Diameter / 2f) * Math.Cos(fOrbitalPosition)),
							(float)(oParentAtom.Location.Y + (oParentAtom.Diameter / 2f) * Math.Sin(fOrbitalPosition)));
		}
		
		public override SizeF GetSize()
		{
			return new SizeF(Diameter, Diameter);
		}
		
		public override RectangleF GetBounds()
		{
			PointF oLocation = GetLocation();
			SizeF oSize = GetSize();

			// Unlike the atom's box, this box is not centred. Its left-bottom corner is the
			// computed location, and it extends by Diameter to the right and upward in the y-up
			// convention.
			return RectangleF.FromLTRB(oLocation.X, oLocation.Y + oSize.Height, oLocation.X + oSize.Width, oLocation.Y);
		}
		
		public override RectangleF GetOverallBounds()
		{
			RectangleF oRectangle = GetBounds();
			float fLeft = oRectangle.Left;
			float fRight = oRectangle.Right;
			float fTop = oRectangle.Top;
			float fBottom = oRectangle.Bottom;
			
			// Merging a bonded atom pulls in its whole subtree, since the atom's overall bounds
			// include its electrons.
			if (BondedAtom != null)
			{
				RectangleF oRect = BondedAtom.GetOverallBounds();
				
				if (oRect.Left < fLeft)
					fLeft = oRect.Left;
				
				if (oRect.Right > fRight)
					fRight = oRect.Right;
				
				if (oRect.Bottom < fBottom)
					fBottom = oRect.Bottom;
				
				if (oRect.Top > fTop)
					fTop = oRect.Top;
			}
			if (BondedLabel != null)
			{
				RectangleF oRect = BondedLabel.GetOverallBounds();
				
				if (oRect.Left < fLeft)
					fLeft = oRect.Left;
				
				if (oRect.Right > fRight)
					fRight = oRect.Right;
				
				if (oRect.Bottom < fBottom)
					fBottom = oRect.Bottom;
				
				if (oRect.Top > fTop)
					fTop = oRect.Top;
			}
			
			return RectangleF.FromLTRB(fLeft, fTop, fRight, fBottom);
		}

		public override void AutoPositionElements(float StartAngleRange, float EndAngleRange)
		{
			base.AutoPositionElements(StartAngleRange, EndAngleRange);
			
			// Bonded children get a 90° fan, 45° either side of this electron's angle, for laying
			// out their own electrons.
			float fRange = (float) (45 * Math.PI / 180);
			// IndexOf returns -1 when this electron is not in the parent's list, which shrinks the
			// distance below to just the parent's radius.
			int iPosition = ParentAtom.Electrons.IndexOf(this);

			if (BondedAtom != null)
			{
				// The distance grows by 100 per list index, so branches from later electrons sit
				// further out: a parent at (0,0) with diameter 20, index 1 and angle 0 gives
				// (210,0).
				BondedAtom.Location = new PointF((float)(ParentAtom.Location.X + (ParentAtom.Diameter / 2f + 100f + 100*iPosition) * Math.Cos(OrbitalPosition)),
								(float)(ParentAtom.Location.Y + (ParentAtom.Diameter / 2f + 100f + 100*iPosition) * Math.Sin(OrbitalPosition)));
				BondedAtom.AutoPositionElements(OrbitalPosition - fRange, OrbitalPosition + fRange);
			}
			if (BondedLabel != null)
			{
				BondedLabel.Location = new PointF((float)(ParentAtom.Location.X + (ParentAtom.Diameter / 2f + 100f + 100*iPosition) * Math.Cos(OrbitalPosition)),
								(float)(ParentAtom.Location.Y + (ParentAtom.Diameter / 2f + 100f + 100*iPosition) * Math.Sin(OrbitalPosition)));
				BondedLabel.AutoPositionElements(OrbitalPosition - fRange, OrbitalPosition + fRange);
			}
		}

        public delegate void ElectronBondedElementUpdatedHandler(object sender, EventArgs e);

		public event ElectronBondedElementUpdatedHandler ElectronBondedElementUpdated;

		public override AtomMoleculeElement GetParentBondedAtom()
		{
				return ParentAtom;
		}

		protected void OnElectronBondedElementUpdated()
		{
			if (ElectronBondedElementUpdated != null)
				ElectronBondedElementUpdated(this, new EventArgs());
		}

		private void oBondedAtom_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// Any change on the bonded atom, including its Location during layout, is reported as
			// a BondedAtom change on this electron, which the parent atom's electron list can pass
			// upward.
			OnPropertyChanged("BondedAtom");
		}

		private void oBondedLabel_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			OnPropertyChanged("BondedLabel");
		}
        
    }
}
