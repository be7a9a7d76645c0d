/*
 * Exports drawing primes as DXF text and adds a title-block label showing the quote number, line
 * number and quantity, room and date. DrawPrimesDXF takes one of two paths. In actual-size mode it
 * measures the drawing, builds the label at sheet scale, then scales and shifts only the label
 * layer so it sits centered below the drawing. Otherwise it fits the whole drawing onto an 11 by
 * 8.5 sheet and may add a border and the label in sheet coordinates. Moving is done by
 * MoveAllPoints, which builds a new container list and assigns it to oAL. WriteEntities writes the
 * ENTITIES section and sets dimension text size from the scale found earlier.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using TormeVex.Quotation;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.Primes;
using ZALDETIA.Controls.RenderControl.DrawDXF;
using ZALDETIA.ApplicationObject;
using TalsaVel.Resources;
using TormeVex;
using ZALDETIA.Configuration;

namespace TalsaVel
{
    /// <summary>
    /// The layout mode is set at construction. CalculateScalingFactors fills the scale and offset
    /// fields that DrawPrimesDXF and WriteEntities read later in the same export.
    /// </summary>
    public class AlveVioRenderDXF : RenderDXF
    {
        /// <summary>
        /// Sheet size in inches, landscape letter; the border corners 10.875 and 8.375 are these
        /// values minus PADDING_VALUE.
        /// </summary>
        private const float TOTAL_HEIGHT = (float) 8.5;
        private const float TOTAL_WIDTH = (float)11.0;
        /// <summary>
        /// Margin unit: the fit area is the sheet minus four paddings (10.5 by 8.0), and
        /// dimension-line text size is this value times the dimension scale.
        /// </summary>
        private const float PADDING_VALUE = (float)0.125;
        /// <summary>
        /// Extra left space reserved before the drawing; at zero it adds nothing to the horizontal
        /// offset in RepositionDrawingForPaperSize.
        /// </summary>
        private const float DESCRIPTION_SECTION_WIDTH = (float)0.0;
        private const float LOGO_SECTION_HEIGHT_3_LINES = (float)1.0;
        /// <summary>
        /// Full label height, four rows of LOGO_SECTION_HEIGHT_PER_LINE each (4 × 0.3333 = 1.3332);
        /// it is also reserved below the drawing when the actual-size target height is computed.
        /// </summary>
        private const float LOGO_SECTION_HEIGHT_4_LINES = (float)1.3332;
        /// <summary>
        /// Row height of the label and radius of its left corner arcs; the right corners use a
        /// third of it (0.1111).
        /// </summary>
        private const float LOGO_SECTION_HEIGHT_PER_LINE = (float)0.3333;
        private const int LOGO_SECTION_LINE_COUNT = 4;
        /// <summary>
        /// Label width; before it is moved the label spans x from 0 to this value.
        /// </summary>
        private const float LOGO_SECTION_WIDTH = (float)6.25;
        /// <summary>
        /// Width of the left label cell holding the name text; the vertical divider and the
        /// right-column text start here.
        /// </summary>
        private const float LOGO_PICTURE_WIDTH = (float)2.0;
        /// <summary>
        /// Line width given to every border and label line and arc; RepositionDrawingForPaperSize
        /// also uses 0.75 of it (1.5) for the bottom clearance when a border is drawn.
        /// </summary>
        private const float BORDER_LINE_WIDTH = (float)2.0;

        private const float DESCRIPTION_LINE_HEIGHT = (float)0.15;

        private bool m_bUseBorder;
        private bool m_bShowInfoLabel;
        private bool m_bUseActualSize;
        /// <summary>
        /// Where the label origin lands in drawing units. CalculateScalingFactors sets it, and
        /// MoveAllPoints adds it after scaling.
        /// </summary>
        private float m_fInfoLabelOffsetX;
        private float m_fInfoLabelOffsetY;
        /// <summary>
        /// Drawing units per sheet inch, found by CalculateScalingFactors. MoveAllPoints multiplies
        /// the label coordinates by it, so 1.0 leaves the label at sheet size when no bounding box
        /// was found.
        /// </summary>
        private float m_fScalingFactor = (float)1.0;
        /// <summary>
        /// Multiplier for dimension-line text size in actual-size mode; CalculateScalingFactors
        /// sets it to the larger of the width and height ratios.
        /// </summary>
        private float m_fDimTextScalingFactor = (float)1.0;

        /// <summary>
        /// Source of the quote number in the label; when null the label shows Strings.Unknown.
        /// </summary>
        private clsQuotation m_oQuote;
        /// <summary>
        /// Source of the line number, quantity and first line item's room; null gives
        /// Strings.Unknown for number and quantity.
        /// </summary>
        private clsLineItemMaster m_oLineItemMaster;

        /// <summary>
        /// Builds an exporter with no quote or line item, so the label's data fields fall back to
        /// their unknown texts.
        /// </summary>
        public AlveVioRenderDXF(PrimeContainerList primeContainerList) :
            this(primeContainerList, null,
					null, false)
        {

        }

        public AlveVioRenderDXF(PrimeContainerList primeContainerList, clsQuotation quote,
					clsLineItemMaster lineItemMaster, bool useBorder) :
            base(primeContainerList)
        {
            m_oQuote = quote;
            m_oLineItemMaster = lineItemMaster;
            m_bUseBorder = useBorder;
            // Actual-size mode with the info label is the starting state, which sends
            // DrawPrimesDXF into its first branch.
            m_bShowInfoLabel = true;
            m_bUseActualSize = true;
            m_bUseBorder = false;
        }

        /// <summary>
        /// Prepares oAL for the chosen mode before handing off to the base exporter. Each step
        /// reads or replaces oAL, so their order matters.
        /// </summary>
        public override string DrawPrimesDXF(ArrayList oLayers)
        {
            if (m_bUseActualSize)
            {
                if (m_bShowInfoLabel)
                {
                    // Measures the drawing before the label exists, so the label's own primes do
                    // not enter the bounding box that sets its scale and position.
                    CalculateScalingFactors(oAL);
                    // The label is built at sheet scale (inches). The following MoveAllPoints then
                    // scales and shifts only the "AlveVio Info Label" layer into the drawing's
                    // units, below the drawing.
                    AddAlveVioInfoLabelPaperSize(oAL);
                    MoveAllPoints(oAL, m_fInfoLabelOffsetX, m_fInfoLabelOffsetY, m_fScalingFactor);
                }
            }
            else
            {
                // Fits every existing layer onto the sheet first. The border and label added
                // afterwards are already in sheet coordinates and are not moved.
                RepositionDrawingForPaperSize(oAL);
                if (m_bUseBorder)
                {
                    AddAlveVioBorder(oAL);
                    AddAlveVioInfoLabelPaperSize(oAL);
                }
            }

            return base.DrawPrimesDXF(oLayers);
        }

        /// <summary>
        /// Writes the DXF ENTITIES section. The group-code pairs "  0/SECTION" and "  2/ENTITIES"
        /// open it and "  0/ENDSEC" closes it, with each visible layer of each container written in
        /// between.
        /// </summary>
        protected override void WriteEntities(ref StringBuilder stringBuilder, ArrayList visibilityLayers, ArrayList primes)
        {
            stringBuilder.Append("  0\n" + "SECTION\n" + "  2\n" + "ENTITIES" + "\n");
            for (int i = 0; i < primes.Count; i++)
            {
                PrimeContainer oContainer = (PrimeContainer)primes[i];
                for (int j = 0; j < oContainer.oLayers.Count; j++)
                {
                    LayerContainer oLayer = (LayerContainer)oContainer.oLayers[j];

                    // A layer is written when it is not marked invisible and either the visibility
                    // list is null or empty (meaning all layers) or RenderDrawing.IsLayerVisible
                    // accepts its name.
                    if (!oLayer.Invisible && (visibilityLayers == null || visibilityLayers.Count == 0
                        || RenderDrawing.IsLayerVisible(visibilityLayers, oLayer.sLayerName)))
                    {
                        // Layers flagged bSaveAsPoly go out whole through DrawDXFAsPoly, unless
                        // the exporter is set to write polylines as separate lines and arcs.
                        if (!bExportPolylineAsLineArcs && oLayer.bSaveAsPoly)
                        {
                            // Draw-order value passed as hex text: container i=0, layer j=0 gives
                            // 26, written "1A"; i=1, j=2 gives 38, written "26".
                            int iLayerDrawOrder = (16 + ((i + 1) * 10)) + j;
                            oLayer.DrawDXFAsPoly(ref stringBuilder, oContainer.sName, iLayerDrawOrder.ToString("X"), bExportDimensionLine, m_bExportDrawText);
                        }
                        else
                        {
                            // Prime-by-prime path: each prime goes through the two filters below
                            // before it is written.
                            for (int l = 0; l < oLayer.oPrimes.Count; l++)
                            {
                                // Dimension lines are skipped unless bExportDimensionLine is set.
                                // The check goes by the type name's suffix, so any type whose name
                                // ends in DrawDimensionLine is caught.
                                if (!oLayer.oPrimes[l].GetType().ToString().EndsWith("DrawDimensionLine") || bExportDimensionLine)
                                {
                                    // DrawText primes are written only when m_bExportDrawText is
                                    // set.
                                    if (!(oLayer.oPrimes[l] is DrawText) || m_bExportDrawText)
                                    {
                                        if (oLayer.oPrimes[l] is DrawDimensionLine)
                                        {
                                            // Dimension lines are written through an
                                            // AlveVioDrawDimensionLine wrapper so their Size can
                                            // be set from this class's constants.
                                            AlveVioDrawDimensionLine oAlveVioDrawDimensionLine = new AlveVioDrawDimensionLine((DrawDimensionLine)oLayer.oPrimes[l]);
                                            oAlveVioDrawDimensionLine.Size = AlveVioRenderDXF.PADDING_VALUE;
                                            if (m_bUseActualSize)
                                            {
                                                // In actual-size mode the text size follows the
                                                // drawing scale. A dimension factor of 8 gives 0.125
                                                // × 8 = 1.0 drawing units; otherwise the size stays
                                                // 0.125.
                                                oAlveVioDrawDimensionLine.Size = (float)(AlveVioRenderDXF.PADDING_VALUE * m_fDimTextScalingFactor);
                                            }
                                            oAlveVioDrawDimensionLine.DrawThisPrimeDXF(ref stringBuilder, oLayer.sLayerName);
                                        }
                                        else
                                        {
                                            ((IDrawItems)oLayer.oPrimes[l]).DrawThisPrimeDXF(ref stringBuilder, oLayer.sLayerName);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            stringBuilder.Append("  0\n" + "ENDSEC\n");
        }

        // Reposition the drawing so it doesn't overlap the info label or interfere with paper size
        private void RepositionDrawingForPaperSize(ArrayList primeContainers)
        {
            // Bounding box over X1, X2, Y1 and Y2 of every prime in every layer. The start values
            // are opposite extremes, so the first prime sets all four.
            float maxX = float.MinValue,
                  maxY = float.MinValue,
                  minX = float.MaxValue,
                  minY = float.MaxValue;

            PrimeContainer oContainer;
            LayerContainer oLayer;
            IDrawItems oItem;
            for (int i = 0; i < primeContainers.Count; i++)
            {
                oContainer = (PrimeContainer)primeContainers[i];
                for (int j = 0; j < oContainer.oLayers.Count; j++)
                {
                    oLayer = (LayerContainer)oContainer.oLayers[j];
                    for (int k = 0; k < oLayer.oPrimes.Count; k++)
                    {
                        oItem = (IDrawItems)oLayer.oPrimes[k];
                        if (oItem.X1 < minX)
                        {
                            minX = oItem.X1;
                        }
                        if (oItem.X2 < minX)
                        {
                            minX = oItem.X2;
                        }
                        if (oItem.X1 > maxX)
                        {
                            maxX = oItem.X1;
                        }
                        if (oItem.X2 > maxX)
                        {
                            maxX = oItem.X2;
                        }
                        if (oItem.Y1 < minY)
                        {
                            minY = oItem.Y1;
                        }
                        if (oItem.Y2 < minY)
                        {
                            minY = oItem.Y2;
                        }
                        if (oItem.Y1 > maxY)
                        {
                            maxY = oItem.Y1;
                        }
                        if (oItem.Y2 > maxY)
                        {
                            maxY = oItem.Y2;
                        }
                    }
                }
            }

            // if the bounding box is not correct then exit
            if (minX == Single.MaxValue || maxX == Single.MinValue || minY == Single.MaxValue || maxY == Single.MinValue)
            {
                // With no primes the start values remain and nothing is moved.
                return;
            }

            // Available area without a border is 11 − 0.5 = 10.5 wide and 8.5 − 0.5 = 8.0 high.
            // The drawing starts 0.25 in from the left and bottom.
            float excessWidth = TOTAL_WIDTH - (PADDING_VALUE * 4);
            float excessHeight = TOTAL_HEIGHT - (PADDING_VALUE * 4);
            float xOffset = DESCRIPTION_SECTION_WIDTH + (float)(PADDING_VALUE * 2.0);
            float yOffset = (float)(PADDING_VALUE * 2.0);
            if (m_bUseBorder)
            {
                // With a border the area shrinks to 10.25 by 6.625 and the start moves to (0.375,
                // 1.5); the 1.375 and 1.25 terms come from 0.75 × BORDER_LINE_WIDTH = 1.5.
                excessWidth += - (PADDING_VALUE * 2);
                excessHeight += - (BORDER_LINE_WIDTH * 0.75f - PADDING_VALUE);
                xOffset += PADDING_VALUE;
                yOffset += BORDER_LINE_WIDTH * 0.75f - (PADDING_VALUE * 2);
            }

            // Sheet inches per drawing unit on each axis; the smaller one is used so the drawing
            // fits both ways.
            float widthScaling = excessWidth / (maxX - minX);
            float heightScaling = excessHeight / (maxY - minY);
            float scaling = (float)1.0;
            // The spare length on the other axis is split evenly to center the drawing. Without a
            // border, a drawing 21 wide and 8 tall gives ratios 0.5 and 1.0, so scaling is 0.5 and
            // yOffset becomes 0.25 + 4.0 − 2.0 = 2.25.
            if (widthScaling < heightScaling)
            {
                scaling = widthScaling;
                yOffset += (excessHeight / 2.0f) - ((maxY - minY) / 2.0f * widthScaling);
            }
            else
            {
                scaling = heightScaling;
                xOffset += (excessWidth / 2.0f) - ((maxX - minX) / 2.0f * heightScaling);
            }

            // make sure to leave space for border, if not
            // move everything all the way to left/bottom
            // spot would be padding

            if (minX != 0.5)
            {
                // After this shift minX maps to minX × scaling + xOffset, which equals the earlier
                // xOffset + 0.5 × scaling.
                float xOffsetForLeftBorder = (-minX + 0.5f) * scaling;
                xOffset = xOffset + xOffsetForLeftBorder;
            }
            if (minY != 0.5)
            {
                // Same for the bottom edge: minY lands at the earlier yOffset + 0.5 × scaling.
                float yOffsetForBottomBorder = (-minY + 0.5f) * scaling;
                yOffset = yOffset + yOffsetForBottomBorder;
            }

            // On this path m_bUseActualSize is false, so MoveAllPoints transforms every layer.
            MoveAllPoints(primeContainers, xOffset, yOffset, scaling);
        }

        /// <summary>
        /// Builds a new list of containers whose layers hold transformed copies, then assigns it to
        /// oAL. Each point p becomes p × scaling + offset and each length is multiplied by scaling.
        /// In actual-size mode only layers named "AlveVio Info Label" are transformed.
        /// </summary>
        private void MoveAllPoints(ArrayList primeContainers, float xOffset, float yOffset, float scaling)
        {
            ArrayList oPrimeContainers = new ArrayList();
            
            PrimeContainer oContainer = null;
            LayerContainer oLayer = null;

            DrawArc oDrawArc = null;
            DrawArc oNewDrawArc = null;
            DrawConnectionPoint oDrawConnectionPoint = null;
            DrawConnectionPoint oNewDrawConnectionPoint = null;
            DrawDimensionLine oDrawDimensionLine = null;
            DrawDimensionLine oNewDrawDimensionLine = null;
            DrawEllipse oDrawEllipse = null;
            DrawEllipse oNewDrawEllipse = null;
            DrawEllipticalArc oDrawEllipticalArc = null;
            DrawEllipticalArc oNewDrawEllipticalArc = null;
            DrawImage oDrawImage = null;
            DrawImage oNewDrawImage = null;
            DrawGrid oDrawGrid = null;
            DrawGrid oNewDrawGrid = null;
            DrawLine oDrawLine = null;
            DrawLine oNewDrawLine = null;
            DrawRectangle oDrawRectangle = null;
            DrawRectangle oNewDrawRectangle = null;
            DrawRegion oDrawRegion = null;
            DrawText oDrawText = null;
            DrawText oNewDrawText = null;

            for (int i = 0; i < primeContainers.Count; i++)
            {
                PrimeContainer oPrimeContainer = (PrimeContainer)primeContainers[i];

                oContainer = new PrimeContainer();
                // The container copy takes its settings through a serialization round trip. Its
                // primes and layers are then cleared and re-added below.
                oContainer.LoadSerialization(oPrimeContainer.GetSerialization());
                oContainer.oPrimes.Clear();
                oContainer.oLayers.Clear();
                
                for (int j = 0; j < oPrimeContainer.oLayers.Count; j++)
                {
                    LayerContainer oLayerContainer = (LayerContainer)oPrimeContainer.oLayers[j];

                    // In actual-size mode every other layer is added as the same object,
                    // untouched, so the drawing keeps its own units and only the label moves.
                    if (m_bUseActualSize && oLayerContainer.sLayerName != "AlveVio Info Label")
                    {
                        oContainer.AddLayer(oLayerContainer);
                    }
                    else
                    {
                        oLayer = new LayerContainer();
                        // A fresh layer with the source layer's settings but no primes receives
                        // the transformed copies.
                        oLayer.LoadSerialization(oLayerContainer.GetSerialization());
                        oLayer.oPrimes.Clear();

                        for (int k = 0; k < oLayerContainer.oPrimes.Count; k++)
                        {
                            IDrawItems oDrawItem = (IDrawItems)oLayerContainer.oPrimes[k];
                            switch (oDrawItem.PrimeType)
                            {
                                case PrimeTypes.Arc:
                                    oDrawArc = (DrawArc)oDrawItem;
                                    // Arcs are rebuilt through the constructor rather than cloned,
                                    // so grouping, draw order, ID and BOM entries are copied by
                                    // hand afterwards. Angles stay as they are because both axes
                                    // use the same factor.
                                    oNewDrawArc = new DrawArc(
                                        oDrawArc.CenterX * scaling + xOffset,
                                        oDrawArc.CenterY * scaling + yOffset,
                                        oDrawArc.Radius * scaling,
                                        oDrawArc.StartAngleRaw,
                                        oDrawArc.EndAngleRaw,
                                        oDrawArc.LineWidth,
                                        oDrawArc.LineColor,
                                        oDrawArc.LineStyle);
                                    oNewDrawArc.Group = oDrawArc.Group;
                                    oNewDrawArc.PolyGroup = oDrawArc.PolyGroup;
                                    oNewDrawArc.KeepColorWhenSelected = oDrawArc.KeepColorWhenSelected;
                                    oNewDrawArc.DrawOrder = oDrawArc.DrawOrder;
                                    oNewDrawArc.ID = oDrawArc.ID;
                                    if (oDrawArc.MultiLevelBOM != null)
                                        oNewDrawArc.MultiLevelBOM.AddRange(oDrawArc.MultiLevelBOM);

                                    oLayer.oPrimes.Add(oNewDrawArc);
                                    oDrawArc = null;
                                    oNewDrawArc = null;
                                    break;
                                case PrimeTypes.Connection_point:
                                    oDrawConnectionPoint = (DrawConnectionPoint)oDrawItem;
                                    // Connection points move their single point and scale their
                                    // radius; everything else comes from Clone.
                                    oNewDrawConnectionPoint = (DrawConnectionPoint)oDrawConnectionPoint.Clone();
                                    oNewDrawConnectionPoint.X1 = oDrawConnectionPoint.X1 * scaling + xOffset;
                                    oNewDrawConnectionPoint.Y1 = oDrawConnectionPoint.Y1 * scaling + yOffset;
                                    oNewDrawConnectionPoint.Radius = oDrawConnectionPoint.Radius * scaling;
                                    oLayer.oPrimes.Add(oNewDrawConnectionPoint);
                                    oDrawConnectionPoint = null;
                                    oNewDrawConnectionPoint = null;
                                    break;
                                case PrimeTypes.Dimension_line:
                                    oDrawDimensionLine = (DrawDimensionLine)oDrawItem;
                                    oNewDrawDimensionLine = (DrawDimensionLine)oDrawDimensionLine.Clone();
                                    // The text is set again from the source after Clone; only the
                                    // two end points are transformed.
                                    oNewDrawDimensionLine.DimensionText = oDrawDimensionLine.DimensionText;
                                    oNewDrawDimensionLine.X1 = oDrawDimensionLine.X1 * scaling + xOffset;
                                    oNewDrawDimensionLine.Y1 = oDrawDimensionLine.Y1 * scaling + yOffset;
                                    oNewDrawDimensionLine.X2 = oDrawDimensionLine.X2 * scaling + xOffset;
                                    oNewDrawDimensionLine.Y2 = oDrawDimensionLine.Y2 * scaling + yOffset;
                                    oLayer.oPrimes.Add(oNewDrawDimensionLine);
                                    oDrawDimensionLine = null;
                                    oNewDrawDimensionLine = null;
                                    break;
                                case PrimeTypes.Ellipse:
                                    oDrawEllipse = (DrawEllipse)oDrawItem;
                                    oNewDrawEllipse = (DrawEllipse)oDrawEllipse.Clone();
                                    oNewDrawEllipse.X1 = oDrawEllipse.X1 * scaling + xOffset;
                                    oNewDrawEllipse.Y1 = oDrawEllipse.Y1 * scaling + yOffset;
                                    oNewDrawEllipse.Width = oDrawEllipse.Width * scaling;
                                    oNewDrawEllipse.Height = oDrawEllipse.Height * scaling;
                                    oLayer.oPrimes.Add(oNewDrawEllipse);
                                    oDrawEllipse = null;
                                    oNewDrawEllipse = null;
                                    break;
                                case PrimeTypes.Elliptical_Arc:
                                    oDrawEllipticalArc = (DrawEllipticalArc)oDrawItem;
                                    oNewDrawEllipticalArc = (DrawEllipticalArc)oDrawEllipticalArc.Clone();
                                    // The arc's bounding rectangle is rebuilt from its X and Y
                                    // with a scaled size; the angles come from the clone.
                                    RectangleF newRect = new RectangleF(
                                        oDrawEllipticalArc.X * scaling + xOffset,
                                        oDrawEllipticalArc.Y * scaling + yOffset,
                                        oDrawEllipticalArc.Rectangle.Width * scaling,
                                        oDrawEllipticalArc.Rectangle.Height * scaling);
                                    oNewDrawEllipticalArc.Rectangle = newRect;
                                    oLayer.oPrimes.Add(oNewDrawEllipticalArc);
                                    oDrawEllipticalArc = null;
                                    oNewDrawEllipticalArc = null;
                                    break;
                                case PrimeTypes.Grid:
                                    oDrawGrid = (DrawGrid)oDrawItem;
                                    // A grid has spacing but no position, so no offset is added.
                                    oNewDrawGrid = (DrawGrid)oDrawGrid.Clone();
                                    oNewDrawGrid.Spacing = oDrawGrid.Spacing * scaling;
                                    oNewDrawGrid.DotWidth = (short)(oDrawGrid.DotWidth * (short)scaling);
                                    oLayer.oPrimes.Add(oNewDrawGrid);
                                    oDrawGrid = null;
                                    oNewDrawGrid = null;
                                    break;
                                case PrimeTypes.Image:
                                    oDrawImage = (DrawImage)oDrawItem;
                                    oNewDrawImage = (DrawImage)oDrawImage.Clone();
                                    oNewDrawImage.X1 = oDrawImage.X1 * scaling + xOffset;
                                    oNewDrawImage.Y1 = oDrawImage.Y1 * scaling + yOffset;
                                    oNewDrawImage.Width = oDrawImage.Width * scaling;
                                    oNewDrawImage.Height = oDrawImage.Height * scaling;
                                    oLayer.oPrimes.Add(oNewDrawImage);
                                    oDrawImage = null;
                                    oNewDrawImage = null;
                                    break;
                                case PrimeTypes.Line:
                                    oDrawLine = (DrawLine)oDrawItem;
                                    oNewDrawLine = (DrawLine)oDrawLine.Clone();
                                    oNewDrawLine.X1 = oDrawLine.X1 * scaling + xOffset;
                                    oNewDrawLine.Y1 = oDrawLine.Y1 * scaling + yOffset;
                                    oNewDrawLine.X2 = oDrawLine.X2 * scaling + xOffset;
                                    oNewDrawLine.Y2 = oDrawLine.Y2 * scaling + yOffset;
                                    oLayer.oPrimes.Add(oNewDrawLine);
                                    oDrawLine = null;
                                    oNewDrawLine = null;
                                    break;
                                case PrimeTypes.Rectangle:
                                    oDrawRectangle = (DrawRectangle)oDrawItem;
                                    oNewDrawRectangle = (DrawRectangle)oDrawRectangle.Clone();
                                    oNewDrawRectangle.X1 = oDrawRectangle.X1 * scaling + xOffset;
                                    oNewDrawRectangle.Y1 = oDrawRectangle.Y1 * scaling + yOffset;
                                    oNewDrawRectangle.Width = oDrawRectangle.Width * scaling;
                                    oNewDrawRectangle.Height = oDrawRectangle.Height * scaling;
                                    oLayer.oPrimes.Add(oNewDrawRectangle);
                                    oDrawRectangle = null;
                                    oNewDrawRectangle = null;
                                    break;
                                case PrimeTypes.Region:
                                    // The region is cloned first and then changed through the
                                    // clone's RegionItems. Arc and line items move their points
                                    // and bounding rectangles, image items scale only tile size
                                    // and text items scale only size.
                                    oDrawRegion = (DrawRegion)((DrawRegion)oDrawItem).Clone();
                                    foreach (DrawRegion.RegionItem item in oDrawRegion.RegionItems)
                                    {
                                        switch (item.Type)
                                        {
                                            case DrawRegion.RegionType.Arc:
                                                DrawRegion.RegionArc oRegionArc = (DrawRegion.RegionArc)item.Item;
                                                oRegionArc.CenterX = oRegionArc.CenterX * scaling + xOffset;
                                                oRegionArc.CenterY = oRegionArc.CenterY * scaling + yOffset;
                                                oRegionArc.Radius = oRegionArc.Radius * scaling;
                                                oRegionArc.rect.X = oRegionArc.rect.X * scaling + xOffset;
                                                oRegionArc.rect.Y = oRegionArc.rect.Y * scaling + yOffset;
                                                oRegionArc.rect.Width = oRegionArc.rect.Width * scaling;
                                                oRegionArc.rect.Height = oRegionArc.rect.Height * scaling;
                                                break;
                                            case DrawRegion.RegionType.Image:
                                                DrawRegion.RegionImage oRegionImage = (DrawRegion.RegionImage)item.Item;
                                                oRegionImage.TileWidth = oRegionImage.TileWidth * scaling;
                                                oRegionImage.TileHeight = oRegionImage.TileHeight * scaling;
                                                break;
                                            case DrawRegion.RegionType.Line:
                                                DrawRegion.RegionLine oRegionLine = (DrawRegion.RegionLine)item.Item;
                                                oRegionLine.X1 = oRegionLine.X1 * scaling + xOffset;
                                                oRegionLine.X2 = oRegionLine.X2 * scaling + xOffset;
                                                oRegionLine.Y1 = oRegionLine.Y1 * scaling + yOffset;
                                                oRegionLine.Y2 = oRegionLine.Y2 * scaling + yOffset;
                                                oRegionLine.rect.X = oRegionLine.rect.X * scaling + xOffset;
                                                oRegionLine.rect.Y = oRegionLine.rect.Y * scaling + yOffset;
                                                oRegionLine.rect.Width = oRegionLine.rect.Width * scaling;
                                                oRegionLine.rect.Height = oRegionLine.rect.Height * scaling;
                                                break;
                                            case DrawRegion.RegionType.Text:
                                                DrawRegion.RegionText oRegionText = (DrawRegion.RegionText)item.Item;
                                                oRegionText.Size *= scaling;
                                                break;
                                        }
                                    }
                                    // The clone with its changed items takes the source region's
                                    // place in the new layer.
                                    oLayer.oPrimes.Add(oDrawRegion);
                                    oDrawRegion = null;
                                    break;
                                case PrimeTypes.Text:
                                    oDrawText = (DrawText)oDrawItem;
                                    oNewDrawText = (DrawText)oDrawText.Clone();
                                    oNewDrawText.X1 = oDrawText.X1 * scaling + xOffset;
                                    oNewDrawText.Y1 = oDrawText.Y1 * scaling + yOffset;
                                    oNewDrawText.Size = oDrawText.Size * scaling;
                                    oLayer.oPrimes.Add(oNewDrawText);
                                    oDrawText = null;
                                    oNewDrawText = null;
                                    break; 
                                // Primes of any other PrimeType are not added, so they are dropped
                                // from the moved layer.
                                default:
                                    break;
                            }
                        }

                        oContainer.AddLayer(oLayer);
                    }
                }

                oPrimeContainers.Add(oContainer);
            }

            // oAL now refers to the new list. AddAlveVioBorder and AddAlveVioInfoLabelPaperSize,
            // called after this on the fitting path, add their layers to that list.
            oAL = oPrimeContainers;
        }

        /// <summary>
        /// Adds an "AlveVio Border" layer: four lines forming a rectangle inset 0.125 from each
        /// sheet edge, with corners (0.125, 0.125) and (10.875, 8.375). Only the first container
        /// with at least one layer gets it; the break ends the loop there.
        /// </summary>
        private void AddAlveVioBorder(ArrayList primeContainers)
        {
            PrimeContainer oContainer = null;
            for (int i = 0; i < primeContainers.Count; i++)
            {
                oContainer = (PrimeContainer)primeContainers[i];
                if (oContainer.oLayers.Count > 0)
                {
                    LayerContainer oLayer = new LayerContainer("AlveVio Border");
                    IDrawItems oItem = new DrawLine(PADDING_VALUE, PADDING_VALUE, PADDING_VALUE, (float)8.375, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);
                    oItem = new DrawLine(PADDING_VALUE, (float)8.375, (float)10.875, (float)8.375, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);
                    oItem = new DrawLine((float)10.875, (float)8.375, (float)10.875, PADDING_VALUE, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);
                    oItem = new DrawLine((float)10.875, PADDING_VALUE, PADDING_VALUE, PADDING_VALUE, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);
                    oContainer.oLayers.Add(oLayer);
                    break;
                }
            }
        }

        /// <summary>
        /// Builds the "AlveVio Info Label" layer at the origin in sheet inches: a 6.25 by 1.3332
        /// box with rounded corners. A divider at x = 2 separates the name cell on the left from
        /// four text rows on the right. Like the border, it goes only into the first container that
        /// has a layer.
        /// </summary>
        private void AddAlveVioInfoLabelPaperSize(ArrayList primeContainers)
        {
            PrimeContainer oContainer = null;
            for (int i = 0; i < primeContainers.Count; i++)
            {
                oContainer = (PrimeContainer)primeContainers[i];
                if (oContainer.oLayers.Count > 0)
                {
                    LayerContainer oLayer = new LayerContainer("AlveVio Info Label");

                    // Row boundaries lie at y = 0.3333, 0.6666 and 0.9999 from the bottom; the top
                    // edge is at LOGO_SECTION_HEIGHT_4_LINES.
                    float sectionH2Start = LOGO_SECTION_HEIGHT_PER_LINE;
                    float sectionH1Start = (LOGO_SECTION_HEIGHT_PER_LINE) * 2;
                    float sectionH0Start = (LOGO_SECTION_HEIGHT_PER_LINE) * 3;

                    // The right corners have radius 0.1111, centered at x = 6.1389 and y = 0.1111
                    // and 1.2221. The right edge therefore runs from y = 0.1111 to 1.2221 at x =
                    // 6.25.
                    float curveStartX = LOGO_SECTION_WIDTH - (LOGO_SECTION_HEIGHT_PER_LINE / 3);
                    float curveEndY = LOGO_SECTION_HEIGHT_4_LINES - (LOGO_SECTION_HEIGHT_PER_LINE / 3);

                    float curveStartY = LOGO_SECTION_HEIGHT_PER_LINE / 3;
                    float curveRadius = LOGO_SECTION_HEIGHT_PER_LINE / 3;

                    IDrawItems oItem = null;

                    // left side top curve
                    oItem = new DrawArc(sectionH2Start, sectionH0Start, LOGO_SECTION_HEIGHT_PER_LINE, 90.0F, 180.0F, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);
                    // left edge
                    oItem = new DrawLine(0, sectionH2Start, 0, sectionH0Start, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);
                    // left side bottom curve
                    oItem = new DrawArc(sectionH2Start, sectionH2Start, LOGO_SECTION_HEIGHT_PER_LINE, 180.0F, 270.0F, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);

                    // right side top curve
                    oItem = new DrawArc(curveStartX, curveEndY, curveRadius, 0.0F, 90.0F, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);

                    // right edge
                    oItem = new DrawLine(LOGO_SECTION_WIDTH, curveStartY, LOGO_SECTION_WIDTH, curveEndY, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);
                    // right side bottom curve
                    oItem = new DrawArc(curveStartX, curveStartY, curveRadius, 270.0F, 360.0F, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);

                    // four lines of text
                    //y4
                    oItem = new DrawLine(sectionH2Start, LOGO_SECTION_HEIGHT_4_LINES, curveStartX, LOGO_SECTION_HEIGHT_4_LINES, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);
                    // y0
                    oItem = new DrawLine(sectionH2Start, 0, curveStartX, 0, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);
                    // x2
                    oItem = new DrawLine(LOGO_PICTURE_WIDTH, 0, LOGO_PICTURE_WIDTH, LOGO_SECTION_HEIGHT_4_LINES, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);

                    // Row separators cross only the right column, from x = 2 to the right edge.
                    oItem = new DrawLine(2, LOGO_SECTION_HEIGHT_PER_LINE, LOGO_SECTION_WIDTH, LOGO_SECTION_HEIGHT_PER_LINE, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);
                    oItem = new DrawLine(2, LOGO_SECTION_HEIGHT_PER_LINE * 2, LOGO_SECTION_WIDTH, LOGO_SECTION_HEIGHT_PER_LINE * 2, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);
                    oItem = new DrawLine(2, LOGO_SECTION_HEIGHT_PER_LINE * 3, LOGO_SECTION_WIDTH, LOGO_SECTION_HEIGHT_PER_LINE * 3, BORDER_LINE_WIDTH, Color.Black, (short)5);
                    oLayer.oPrimes.Add(oItem);

                    // Text sits 0.0625 above each row's bottom line. The name text is at x = 0.5,
                    // y = 0.0625 + 0.49995 ≈ 0.5625, the middle of the left cell.
                    float textStart = (float) 0.0625;
                    oItem = new DrawText((float)0.5, textStart + (sectionH2Start + sectionH1Start) / (float)2, (float)7, Color.Black, "AlveVio", "");
                    oLayer.oPrimes.Add(oItem);
                    // Quote number shows Strings.Unknown when no quote is set and Strings.TBD when
                    // its number is null or empty. It goes in the top row at y = 1.0624.
                    string sQuoteNumber = (m_oQuote != null ? (string.IsNullOrEmpty(m_oQuote.QuoteNumber) ? Strings.TBD : m_oQuote.QuoteNumber) : Strings.Unknown);
                    oItem = new DrawText(textStart + LOGO_PICTURE_WIDTH, textStart + sectionH0Start, (float)7, Color.Black, string.Format(Strings.QuoteNumber, sQuoteNumber), "");
                    oLayer.oPrimes.Add(oItem);
                    // Line number and quantity share one format string in the second row; each
                    // falls back to Strings.Unknown without a line item master.
                    string sLineMasterNumberQty = string.Format(Strings.LineNumberAndQuantity, ((m_oLineItemMaster != null) ? (m_oLineItemMaster.Number.ToString()) : Strings.Unknown),
                                                                                               ((m_oLineItemMaster != null) ? (m_oLineItemMaster.Quantity.ToString()) : Strings.Unknown));
                    oItem = new DrawText(textStart + LOGO_PICTURE_WIDTH, textStart + sectionH1Start, (float)7, Color.Black, sLineMasterNumberQty, "");
                    oLayer.oPrimes.Add(oItem);
                    // sCustomerName holds the room of the first line item. It stays empty with no
                    // master or no line items, and becomes "None Assigned" when the first item is
                    // null or its room is empty.
                    string sCustomerName = string.Empty;
                    if (m_oLineItemMaster != null)
                    {
                        // the room of the first line item is shown here
                        if (m_oLineItemMaster.LineItems != null
                            && m_oLineItemMaster.LineItems.Count > 0)
                        {
                            clsLineItem tmpLineItem = (clsLineItem)m_oLineItemMaster.LineItems[0];
                            if (tmpLineItem != null)
                            {
                                sCustomerName = tmpLineItem.Room;
                            }

                            if (sCustomerName.Equals(string.Empty) || sCustomerName.Equals(""))
                            {
                                sCustomerName = "None Assigned";
                            }
                        }
                    }
                    oItem = new DrawText(textStart + LOGO_PICTURE_WIDTH, textStart + sectionH2Start, (float)7, Color.Black, string.Format(Strings.Room, sCustomerName), "");
                    oLayer.oPrimes.Add(oItem);
                    // Bottom row shows the export date from DateTime.Now in the current culture's
                    // short date format.
                    oItem = new DrawText(textStart + LOGO_PICTURE_WIDTH, textStart, (float)7, Color.Black, string.Format(Strings.Date, DateTime.Now.ToShortDateString()), "");
                    oLayer.oPrimes.Add(oItem);

                    oContainer.oLayers.Add(oLayer);

                    break;
                }
            }
        }

        // on most browser plugins a single pixel is 0.75pt, the dxf uses 72pt/inch
        // we can find out the x and y ratios to use to position the passed surround
        // (not physically moving any of the primes in the surround)
        private void CalculateScalingFactors(ArrayList primeContainers)
        {
            PrimeContainer oContainer;
            LayerContainer oLayer;
            IDrawItems oItem;

            // Same bounding-box scan as RepositionDrawingForPaperSize. With no primes it returns
            // early and the fields keep their current values, 1.0 for the factors and 0 for the
            // offsets on a new instance.
            float maxX = float.MinValue,
                   maxY = float.MinValue,
                   minX = float.MaxValue,
                   minY = float.MaxValue;

            for (int i = 0; i < primeContainers.Count; i++)
            {
                oContainer = (PrimeContainer)primeContainers[i];
                for (int j = 0; j < oContainer.oLayers.Count; j++)
                {
                    oLayer = (LayerContainer)oContainer.oLayers[j];
                    for (int k = 0; k < oLayer.oPrimes.Count; k++)
                    {
                        oItem = (IDrawItems)oLayer.oPrimes[k];
                        if (oItem.X1 < minX)
                        {
                            minX = oItem.X1;
                        }
                        if (oItem.X2 < minX)
                        {
                            minX = oItem.X2;
                        }
                        if (oItem.X1 > maxX)
                        {
                            maxX = oItem.X1;
                        }
                        if (oItem.X2 > maxX)
                        {
                            maxX = oItem.X2;
                        }
                        if (oItem.Y1 < minY)
                        {
                            minY = oItem.Y1;
                        }
                        if (oItem.Y2 < minY)
                        {
                            minY = oItem.Y2;
                        }
                        if (oItem.Y1 > maxY)
                        {
                            maxY = oItem.Y1;
                        }
                        if (oItem.Y2 > maxY)
                        {
                            maxY = oItem.Y2;
                        }
                    }
                }
            }

            // if the bounding box is not correct then exit
            if (minX == Single.MaxValue || maxX == Single.MinValue || minY == Single.MaxValue || maxY == Single.MinValue)
            {
                return;
            }

            // Target area is 10.5 by 8.0. In actual-size mode the label height plus three paddings
            // (1.3332 + 0.375) is taken off, leaving 6.2918 high.
            float targetWidth = TOTAL_WIDTH - (PADDING_VALUE * 4);
            float targetHeight = TOTAL_HEIGHT - (PADDING_VALUE * 4);
            if (m_bUseActualSize)
            {
                targetHeight -= LOGO_SECTION_HEIGHT_4_LINES + (PADDING_VALUE * 3);
            }

            // Drawing units per sheet inch, the inverse of the ratio in
            // RepositionDrawingForPaperSize; a drawing 105 wide gives 105 / 10.5 = 10.
            float widthScaling = (float)(maxX - minX) / targetWidth;
            float heightScaling = (float)(maxY - minY) / targetHeight;
            if (m_bUseActualSize)
            {
                // The label is scaled by the width ratio alone, so it spans 6.25 / 10.5 of the
                // drawing's width whatever the drawing's height.
                m_fScalingFactor = widthScaling;
                // Centers the label under the drawing. With minX = 0, width 105 and ratio 10, the
                // label is 62.5 wide and starts at (105 − 62.5) / 2 = 21.25.
                float centerXAdjust = (float)(maxX - minX);
                centerXAdjust -= LOGO_SECTION_WIDTH * widthScaling;
                centerXAdjust /= (float)2.0;
                centerXAdjust += minX;
                m_fInfoLabelOffsetX = centerXAdjust;
                // After scaling, the label's top edge at 1.3332 × ratio + this offset lands at
                // minY − 2.975, below the drawing.
                m_fInfoLabelOffsetY = (float)(minY - (LOGO_SECTION_HEIGHT_4_LINES * m_fScalingFactor) - 2.975); //magic number
                // Scale dimension lines based on the larger scaling factor
                if (widthScaling > heightScaling)
                {
                    m_fDimTextScalingFactor = widthScaling;
                }
                else
                {
                    m_fDimTextScalingFactor = heightScaling;
                }
            }
            else
            {
                // Outside actual-size mode, dimension text keeps its base size and
                // m_fScalingFactor takes the larger of the two ratios.
                m_fDimTextScalingFactor = 1.0f;
                if (widthScaling > heightScaling)
                {
                    m_fScalingFactor = widthScaling;
                }
                else
                {
                    m_fScalingFactor = heightScaling;
                }
            }
        }
    }
}
