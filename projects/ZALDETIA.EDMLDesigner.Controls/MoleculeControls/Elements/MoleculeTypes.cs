/*
 * Declares contracts for molecule drawing elements. One is a typed element that reports its bonded
 * parent atom, one is a physical element with a name, fill, hit-testing, size, location and
 * bounds, and one is a circular element with a diameter. It also lists the element kinds.
 */
using System.Drawing;

namespace ZALDETIA.EDMLDesigner.Controls.MoleculeControls.Elements
{
    public interface IMoleculeElement
    {
        MoleculeTypes Type { get; }
        AtomMoleculeElement GetParentBondedAtom();

    }
    public interface IPhysicalMoleculeElement
    {
        string Name { get; set; }
        Brush FillBrush { get; set; }
        bool IsPointInElement(PointF SourcePoint);
        SizeF GetSize();
        PointF GetLocation();
        RectangleF GetBounds();
        RectangleF GetOverallBounds();
        void AutoPositionElements (float StartAngleRange, float EndAngleRange);
    }
    public interface IPhysicalCircleMoleculeElement
    {
        float Diameter { get; set; }
    }
    /// <summary>
    /// NotSpecified comes first, so it is the value of any uninitialized MoleculeTypes.
    /// </summary>
    public enum MoleculeTypes
    {
        NotSpecified,
        Atom,
        Electron,
        Label
    }

}
