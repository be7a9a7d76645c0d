/*
 * Models an atom as a circle at an explicit Location that owns a list of electrons. Each electron
 * can bond to another atom, which forms a tree. AutoPositionElements lays that tree out outward,
 * and GetOverallBounds measures it recursively. The atom-to-electron bond is kept two-way together
 * with the electron's BondedAtom setter. Item changes reported by the electron list are forwarded
 * as ElectronPropertyChanged.
 */
using System;
using System.Drawing;
using System.ComponentModel;

namespace ZALDETIA.EDMLDesigner.Controls.MoleculeControls.Elements
{
	public class AtomMoleculeElement : APhysicalCircleMoleculeElement
	{
		private ElectronMoleculeElement oBondedElectron;
		private PointF oLocation;

		public AtomMoleculeElement()
		{
			base.FillBrush = Brushes.LightBlue;
			// The list is created by its field initializer, which runs before this body, so it
			// already exists when the handler is attached.
			oElectrons.ListChanged += new ListChangedEventHandler(oElectrons_ListChanged);
		}

		private BindingList<ElectronMoleculeElement> oElectrons = new BindingList<ElectronMoleculeElement>();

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
						// Clearing the field before detaching the old electron means that
						// electron's reentrant call back into this setter sees no change and
						// stops.
						oBondedElectron = null;
						oOldElectron.BondedAtom = null;
					}

					oBondedElectron = value;

					// The electron's setter calls back here with this same electron, and the
					// inequality check turns that call into a no-op.
					if (oBondedElectron != null) 
						oBondedElectron.BondedAtom = this;

					OnPropertyChanged("BondedElectron");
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
			
		public BindingList<ElectronMoleculeElement> Electrons
		{
			get
			{
				return oElectrons;
			}
		}
		
		public override MoleculeTypes Type
		{
			get
			{
				return MoleculeTypes.Atom;
			}
		}

		public override PointF GetLocation()
		{
			return this.Location;
		}
		
		public override SizeF GetSize()
		{
			return new SizeF(Diameter, Diameter);
		}
		
		public override RectangleF GetBounds()
		{
			PointF oLocation = GetLocation();
			SizeF oSize = GetSize();
			
			// Bounds are y-up: Top is the centre plus the radius and Bottom is the centre minus
			// the radius, so Height is negative. At (10,20) with diameter 4 this gives Left 8,
			// Right 12, Top 22 and Bottom 18.
			return RectangleF.FromLTRB(oLocation.X - oSize.Width / 2, oLocation.Y + oSize.Height / 2, oLocation.X + oSize.Width / 2, oLocation.Y - oSize.Height / 2);
		}
		
		public override RectangleF GetOverallBounds()
		{
			RectangleF oRectangle = GetBounds();
			float fLeft = oRectangle.Left;
			float fRight = oRectangle.Right;
			float fTop = oRectangle.Top;
			float fBottom = oRectangle.Bottom;
			
			// Each electron's overall bounds include its bonded atom's subtree, so the result
			// covers the whole branch; merging keeps y-up order, taking the lowest Bottom and the
			// highest Top.
			foreach (ElectronMoleculeElement oElement in Electrons)
			{
				RectangleF oRect = oElement.GetOverallBounds();
				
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

			for (int i = 0; i < Electrons.Count; i++)
			{
				// Electrons are spread evenly with the end angle excluded. A range of 0 to 2π with
				// 4 electrons gives 0, π/2, π and 3π/2, so over a full circle no two electrons
				// land on the same spot.
				Electrons[i].OrbitalPosition = (float) (StartAngleRange + (EndAngleRange - StartAngleRange) * ((float)i / Electrons.Count));
				Electrons[i].AutoPositionElements(StartAngleRange, EndAngleRange);
			}
		}

		/// <summary>
		/// The parent is the atom that owns the electron this atom is bonded to; an unbonded root
		/// atom returns null.
		/// </summary>
		public override AtomMoleculeElement GetParentBondedAtom()
		{
			if (BondedElectron != null && BondedElectron.ParentAtom != null)
				return BondedElectron.ParentAtom;

			return null;
		}

		public delegate void ElectronPropertyChangedHandler(object sender, ElectronPropertyChangedEventArgs e);

		public event ElectronPropertyChangedHandler ElectronPropertyChanged;

		public class ElectronPropertyChangedEventArgs
			: EventArgs
		{
			private ElectronMoleculeElement oChangedElectron;

			public ElectronPropertyChangedEventArgs(ElectronMoleculeElement NewChangedElectron)
			{
				oChangedElectron = NewChangedElectron;
			}

			public ElectronMoleculeElement ChangedElectron
			{
				get
				{
					return oChangedElectron;
				}
			}
		}

		protected void OnElectronPropertyChanged(ElectronMoleculeElement SourceElectron)
		{
			if (ElectronPropertyChanged != null)
				ElectronPropertyChanged(this, new ElectronPropertyChangedEventArgs(SourceElectron));
		}
		
		private void oElectrons_ListChanged(object sender, ListChangedEventArgs e)
		{
			switch (e.ListChangedType)
			{
				case ListChangedType.ItemAdded:
				case ListChangedType.ItemDeleted:
				case ListChangedType.ItemMoved:
						break;
				case ListChangedType.ItemChanged:
					// Only ItemChanged is forwarded, carrying the electron at NewIndex; adds,
					// deletes, moves and resets raise nothing.
					OnElectronPropertyChanged(oElectrons[e.NewIndex]);
					break;
			}
		}
	}
}
