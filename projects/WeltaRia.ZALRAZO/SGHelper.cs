using System;
using System.Collections;
using ZALDETIA.Controls.PropControl;
using ZALDETIA.Controls.RenderControl;

namespace WeltaRia.ZALRAZO
{
    /// <summary>
    /// What the stained-glass editor's tabs share: the design being edited, its drawing and the
    /// database, set by the editor before a tab's Initialize; and the look-ups and unit texts they show.
    /// </summary>
    public class SGHelper
    {
        /// <summary>The units a measure is shown in: lengths in inches, areas in square inches.</summary>
        public enum Unit
        {
            Inch,
            SqIn
        }

        public static AStainedGlass oSG;
        public static RenderControl oRD;
        public static WeltaRia.Data.IDataAccess oDA;

        /// <summary>The name of the box channel category.</summary>
        public static string sBoxChannel = "Box Channel";

        /// <summary>The unit a component's measures are shown in; only the default unit is known.</summary>
        public static Unit GetDisplayUnit(object oComponent, Unit eDefault)
        {
            return eDefault;
        }

        /// <summary>A measure held in inches or square inches, as text in the unit.</summary>
        public static string Text(double dValue, Unit eUnit)
        {
            return dValue.ToString("0.###") + (eUnit == Unit.SqIn ? " sq in" : " in");
        }

        /// <summary>The thicknesses offered: the database's TotalThickness list, then "Other".</summary>
        public static ArrayList GetTotalThickness()
        {
            ArrayList arlThickness = new ArrayList();
            string sThickness = "TotalThickness";
            if(oDA.GetSGDimension(ref sThickness) > 0)
            {
                foreach(string str in sThickness.Split(','))
                    if(str.Trim().Length > 0)
                        arlThickness.Add(str.Trim());
            }
            arlThickness.Add("Other");
            return arlThickness;
        }

        /// <summary>The part number of the glass chosen for the layer; empty when none is.</summary>
        public static string CheckGlassPartNumber(string sLayerName)
        {
            SGLayer oLayer = FindLayer(sLayerName);
            return oLayer != null && oLayer.Piece != null ? oLayer.Piece.PartNumber : "";
        }

        /// <summary>The grain angle, in degrees, of the glass chosen for the layer; empty when none is.</summary>
        public static string CheckGlassGrainDirection(string sLayerName)
        {
            SGLayer oLayer = FindLayer(sLayerName);
            return oLayer != null && oLayer.Piece != null ? oLayer.Piece.GrainDirection.ToString() : "";
        }

        /// <summary>The part number of the named cluster; empty when there is no such cluster.</summary>
        public static string CheckClusterPartNumber(string sClusterName)
        {
            foreach(ClusterLayer oCluster in oSG.ClusterList)
                if(oCluster.Name == sClusterName)
                    return oCluster.PartNumber;
            return "";
        }

        /// <summary>Selects, in the drawing, the layer whose row was selected (the row's Tag names it).</summary>
        public static void HighlightImage(PropChangeEventArgs e)
        {
            SGLayer oLayer = FindLayer(e.Attribute.Tag as string);
            if(oLayer == null || oRD == null)
                return;
            oRD.SelectedImageID = oLayer.ImageID;
            oRD.Redraw();
        }

        private static SGLayer FindLayer(string sLayerName)
        {
            foreach(SGLayer oLayer in oSG.SGList)
                if(oLayer.Name == sLayerName)
                    return oLayer;
            return null;
        }
    }
}
