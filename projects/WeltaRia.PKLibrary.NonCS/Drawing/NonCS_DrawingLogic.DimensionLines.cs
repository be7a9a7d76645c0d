using System.Collections.Generic;
using System.Drawing;
using ZALDETIA.Controls.RenderControl.Primes;

namespace WeltaRia.PKLibrary
{
    public partial class NonCS_DrawingLogic
    {
        /// <summary>Room between two rows of dimension lines, and between the unit and the first row.</summary>
        protected const float DimensionLineGap = 6f;

        /// <summary>
        /// Bay and bow units are measured along their projection, so their individual and overall
        /// width lines start off.
        /// </summary>
        protected virtual bool UseNewBayBowDimensionLineLogic(ProductConfigurations Configuration)
        {
            return Configuration == ProductConfigurations.Bay || Configuration == ProductConfigurations.Bow;
        }

        /// <summary>
        /// True when the section is a PK's dimension detail drawing; the base knows none, a PK that
        /// draws one overrides this.
        /// </summary>
        protected virtual bool DrawMeNumberIsDimensionDetail(DrawingSection SectionToDraw)
        {
            return false;
        }

        /// <summary>Lines a PK adds beside the standard ones; the base adds none.</summary>
        protected virtual void DrawMiscWindowDimensionLines(AVSAWrapping SourceWrap, DrawingSection SectionToDraw, DimensionDrawingSettings DrawingSettings, List<DrawDimensionClass> WidthDetailLines, List<DrawDimensionClass> HeightDetailLines, List<DrawDimensionClass> ExistingVerticalLines, List<DrawDimensionClass> ExistingHorizontalLines)
        {
        }

        /// <summary>
        /// Measures the wrapping's units: each unit's width and height, each windowset's overall
        /// width and height, the tip to tip lines and a PK's own; packs them into evenly spaced rows
        /// above (widths) and right of (heights) the units, and adds them to the wrapping's drawing
        /// as its "Dimensions" layer. ShowLines draws the guide lines from the unit to each row.
        /// </summary>
        protected virtual void DrawWindowDimensionLines(AVSAWrapping SourceWrap, DrawingSection SectionToDraw, bool ShowLines)
        {
            if (SourceWrap.WindowSets.Count == 0)
                return;

            DimensionDrawingSettings settings = GetDimensionDrawingSettings(SourceWrap, SectionToDraw);
            List<DrawDimensionClass> widths = new List<DrawDimensionClass>(), heights = new List<DrawDimensionClass>();
            List<DrawDimensionClass> existingVertical = new List<DrawDimensionClass>(), existingHorizontal = new List<DrawDimensionClass>();
            float top = float.MinValue, right = float.MinValue;

            DimensionDrawingDetail individual = settings.IndividualDetails;
            DimensionDrawingDetail overall = settings.OverallDetails;
            foreach (AWindowset windowset in SourceWrap.WindowSets)
            {
                float startX = float.MaxValue, endX = float.MinValue, startY = float.MaxValue, endY = float.MinValue;
                foreach (AWindow window in windowset.Windows)
                {
                    startX = System.Math.Min(startX, window.StartX);
                    endX = System.Math.Max(endX, window.EndX);
                    startY = System.Math.Min(startY, window.StartY);
                    endY = System.Math.Max(endY, window.EndY);
                    if (!individual.Draw)
                        continue;
                    if (individual.ShowWidth)
                        AddDrawDimension(existingHorizontal, widths, window.StartX, window.EndX, 0f, ConvertDistanceForDisplay(window.Width, settings), individual.FontSize, individual.FontFamily, GetColorForWindowDimension(individual.Color, window, MeasurementTypes.Width, SectionToDraw));
                    if (individual.ShowHeight)
                        AddDrawDimension(existingVertical, heights, window.StartY, window.EndY, 0f, ConvertDistanceForDisplay(window.Height, settings), individual.FontSize, individual.FontFamily, GetColorForWindowDimension(individual.Color, window, MeasurementTypes.Height, SectionToDraw));
                }
                if (startX > endX)
                    continue;
                top = System.Math.Max(top, endY);
                right = System.Math.Max(right, endX);
                if (!overall.Draw)
                    continue;
                if (overall.ShowWidth)
                    AddDrawDimension(existingHorizontal, widths, startX, endX, 1f, ConvertDistanceForDisplay(endX - startX, settings), overall.FontSize, overall.FontFamily, GetColorForWindowsetDimension(overall.Color, windowset, MeasurementTypes.Width, SectionToDraw));
                if (overall.ShowHeight)
                    AddDrawDimension(existingVertical, heights, startY, endY, 1f, ConvertDistanceForDisplay(endY - startY, settings), overall.FontSize, overall.FontFamily, GetColorForWindowsetDimension(overall.Color, windowset, MeasurementTypes.Height, SectionToDraw));
            }
            if (top == float.MinValue)
                return;

            DrawTipToTipDimensionLines(SourceWrap, SectionToDraw, settings, widths, heights, existingVertical, existingHorizontal);
            DrawMiscWindowDimensionLines(SourceWrap, SectionToDraw, settings, widths, heights, existingVertical, existingHorizontal);

            SetDimensionLineCoordinates(widths, DimensionLineGap, DimensionLineGap);
            SetDimensionLineCoordinates(heights, DimensionLineGap, DimensionLineGap);

            LayerContainer layer = new LayerContainer("Dimensions");
            foreach (DrawDimensionClass line in widths)
            {
                float row = top + line.LineCoordindate;
                layer.AddPrime(new DrawDimensionLine(line.StartCoordinate, row, line.EndCoordinate, row, line.TextOffset, line.DisplayText, line.FontSize, line.Color, line.FontFamily, 0, DimensionOrientation.Horizontal, ShowLines));
            }
            foreach (DrawDimensionClass line in heights)
            {
                float column = right + line.LineCoordindate;
                layer.AddPrime(new DrawDimensionLine(column, line.StartCoordinate, column, line.EndCoordinate, line.TextOffset, line.DisplayText, line.FontSize, line.Color, line.FontFamily, 0, DimensionOrientation.Vertical, ShowLines));
            }
            SourceWrap.oPC.AddLayer(layer);
        }
    }
}
