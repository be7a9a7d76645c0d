/*
 * Finds which drawing primes form the outer outline of a shape, which primes enclose a given
 * point, and how far a point or an end point lies from a line or arc. GetOuterPrimes gathers
 * primes from containers or layers into one LayerContainer and splits rectangles and regions into
 * lines and arcs. It then segmentizes them and sweeps vertical and horizontal scan lines across
 * the limits, keeping the indices of the extreme pieces on each scan line. GetEnclosingPrimes
 * casts rays from a point and grows a list of covered angle ranges until they close a full turn.
 * The container and list overloads funnel into the LayerContainer overloads, which do the work.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    public partial class PrimeHelper
    {
        #region GetOuterPrimes

        /// <summary>
        /// Takes an outline from each container first, built from all its primes or only from
        /// layers matching LayerNameKeywordList. It then pools those outline primes into a single
        /// LayerContainer and runs the outline scan again over the pool, so only pieces that stay
        /// extreme on some scan line across the whole pool remain. Combining and clockwise sorting
        /// happen once, on the final list, and only when asked.
        /// </summary>
        public static ArrayList GetOuterPrimes(ArrayList PrimeContainers, ArrayList LayerNameKeywordList, bool TryCombinePrimes, bool SortClockWise, float SortTolerance, float LoopTolerance)
        {
            LayerContainer MasterLayerContainer = new LayerContainer();
            ArrayList PrimeList = new ArrayList();

            foreach (PrimeContainer PC in PrimeContainers)
            {
                // The per-container calls pass false for sorting because the order is rebuilt
                // after the merge; the items of each returned list are appended to PrimeList.
                PrimeList.AddRange(GetOuterPrimes(PC, LayerNameKeywordList, false, SortTolerance, LoopTolerance).ToArray());
            }
            foreach (IDrawItems DI in PrimeList)
            {
                MasterLayerContainer.AddPrime(DI);
            }
            // An empty PrimeContainers gives an empty pool, which the LayerContainer overload
            // returns as an empty list since it holds fewer than two primes.
            ArrayList returnme = GetOuterPrimes(MasterLayerContainer, false, SortTolerance, LoopTolerance);
            if (TryCombinePrimes)
            {
                // CombinePrimes receives the list by ref with a fixed 0.125 tolerance; the
                // clockwise sort then works on whatever list it leaves in returnme.
                CombinePrimes(ref returnme, 0.125f);

            }
            if (SortClockWise)
            {
                SortPrimesClockWise(ref returnme, true, SortTolerance);
            }
            return returnme;
        }

        /// <summary>
        /// Passing null for the keyword list means no layer filter: top-level primes and the primes
        /// of every layer all go into the scan.
        /// </summary>
        public static ArrayList GetOuterPrimes(PrimeContainer PC, bool SortClockWise, float SortTolerance, float LoopTolerance)
        {
            return GetOuterPrimes(PC, null, SortClockWise, SortTolerance, LoopTolerance);
        }

        // Pass in a list of RegEx strings to match layer names to keep only items from those layers
        public static ArrayList GetOuterPrimes(PrimeContainer PC, ArrayList LayerNameKeywordList, bool SortClockWise, float SortTolerance, float LoopTolerance)
        {
            // Lc collects the primes to scan. With keywords, only primes from layers whose names
            // match are taken, and PC.oPrimes is not read at all. A layer that matches several
            // patterns has its primes added once per matching pattern. An empty keyword list
            // leaves Lc empty, which the scan returns as an empty list.
            LayerContainer Lc = new LayerContainer();

            // Match the layer names passed in to keep only those Layers and remove all other layers
            if (LayerNameKeywordList != null)
            {
                Regex RegEx = null;
                foreach (string LayerNameToMatch in LayerNameKeywordList)
                {
                    // Each pattern is compiled with IgnoreCase, and IsMatch looks for a match
                    // anywhere in the name, so "wall" matches a layer named "Outer_WALL_2" unless
                    // the pattern is anchored with ^ and $. A malformed pattern makes the Regex
                    // constructor throw ArgumentException.
                    RegEx = new Regex(LayerNameToMatch, RegexOptions.IgnoreCase);
                    if (PC.oLayers != null && PC.oLayers.Count > 0)
                    {
                        // Eg LayerNameToMatch of .* would match any/all layer names
                        foreach (LayerContainer LC in PC.oLayers)
                        {
                            // Check this layer's name against the RegEx pattern
                            if (RegEx.IsMatch(LC.sLayerName))
                            {
                                // Index Matched!
                                foreach (IDrawItems DI in LC.oPrimes)
                                {
                                    Lc.AddPrime(DI);
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                // Without a filter, the top-level primes go in first, then each layer's primes in
                // layer order; oLayers may be null or empty here.
                foreach (IDrawItems DI in PC.oPrimes)
                {
                    Lc.AddPrime(DI);
                }
                if (PC.oLayers != null && PC.oLayers.Count > 0)
                {
                    foreach (LayerContainer LC in PC.oLayers)
                    {
                        foreach (IDrawItems DI in LC.oPrimes)
                        {
                            Lc.AddPrime(DI);
                        }
                    }
                }
            }

           return GetOuterPrimes(Lc, SortClockWise, SortTolerance, LoopTolerance);
        }

        /// <summary>
        /// Outline scan on the LC returned by InputLC.GetClone. It reduces every prime to lines and
        /// arcs, then sweeps vertical scan lines across X and horizontal ones across Y, at a step
        /// derived from the smallest piece. On each scan line, the pieces reaching lowest and
        /// highest are recorded by index in Sorter. Duplicates are then dropped, and the surviving
        /// pieces are returned in discovery order, or sorted clockwise when asked.
        /// </summary>
        public static ArrayList GetOuterPrimes(LayerContainer InputLC, bool SortClockWise, float SortTolerance, float LoopTolerance)
        {
            // Get a copy of the input Layer Container
            LayerContainer LC = InputLC.GetClone();

            ArrayList PotentialPrimeList = new ArrayList();

            // Need to split up all the PRimes Down into Arcs and Lines For Easier Arithmetic Comparison
            for (int i = 0; i < LC.oPrimes.Count; i++)
            {
                // Anything not already a line or arc is replaced: rectangles become four edge
                // lines, regions become their arc and line items, and other types are only
                // removed. New pieces are appended at the end of oPrimes, so the loop reaches them
                // later and skips them as lines or arcs.
                if (!(LC.oPrimes[i] is DrawArc) && !(LC.oPrimes[i] is DrawLine))
                {
                    if (LC.oPrimes[i] is DrawRectangle)
                    {
                        DrawRectangle Rect = (DrawRectangle)LC.oPrimes[i];

                        // The edges share the corner points. For X1 = 1, Y1 = 2, Width = 3, Height
                        // = 4, the four lines are (1,2)-(4,2), (1,2)-(1,6), (4,2)-(4,6) and
                        // (1,6)-(4,6), each carrying the rectangle's width, colour and style.
                        DrawLine Top = new DrawLine(Rect.X1, Rect.Y1, Rect.X1 + Rect.Width, Rect.Y1, Rect.LineWidth, Rect.LineColor, Rect.LineStyle);
                        DrawLine Left = new DrawLine(Rect.X1, Rect.Y1, Rect.X1, Rect.Y1 + Rect.Height, Rect.LineWidth, Rect.LineColor, Rect.LineStyle);
                        DrawLine Right = new DrawLine(Rect.X1 + Rect.Width, Rect.Y1, Rect.X1 + Rect.Width, Rect.Y1 + Rect.Height, Rect.LineWidth, Rect.LineColor, Rect.LineStyle);
                        DrawLine Bot = new DrawLine(Rect.X1, Rect.Y1 + Rect.Height, Rect.X1 + Rect.Width, Rect.Y1 + Rect.Height, Rect.LineWidth, Rect.LineColor, Rect.LineStyle);
                        LC.AddPrime(Top);
                        LC.AddPrime(Left);
                        LC.AddPrime(Right);
                        LC.AddPrime(Bot);
                    }
                    else if (LC.oPrimes[i] is DrawRegion)
                    {
                        // Region items of any type other than Arc or Line are ignored; the region
                        // itself is still removed below.
                        ArrayList RegionItems = ((DrawRegion)LC.oPrimes[i]).RegionItems;
                        for (int j = 0; j < RegionItems.Count; j++)
                        {
                            DrawRegion.RegionItem Item = (DrawRegion.RegionItem)RegionItems[j];
                            if (Item.Type == DrawRegion.RegionType.Arc)
                            {
                                DrawRegion.RegionArc RegionArc = (DrawRegion.RegionArc)Item.Item;

                                // calculate the startAngle
                                // I need to convert Logical to Mathmatical clockwise angles for the StartAngle
                                // Mathmatical angles go from 0 - 360 form the (+x) axis increasing in a CCW

                                float startAngle = (360 - RegionArc.StartAngle - RegionArc.EndAngle) % 360;
                                // Both angles are mirrored by subtracting from 360 and wrapped
                                // with %. StartAngle 30 and EndAngle 60 give startAngle 270 and
                                // endAngle 330. The C# % keeps the dividend's sign, so StartAngle
                                // 300 with EndAngle 90 gives startAngle -30 rather than 330.
                                float endAngle = (360 - RegionArc.StartAngle) % 360;

                                // AutoCAD Arcs sometimes have a negative end angle
                                int group = 0;
                                // With a negative EndAngle the two formulas swap roles: StartAngle
                                // 30 and EndAngle -60 give startAngle 330 and endAngle 30, an arc
                                // that crosses zero.
                                if (RegionArc.EndAngle < 0)
                                {
                                    startAngle = (360 - RegionArc.StartAngle) % 360;
                                    endAngle = (360 - RegionArc.StartAngle - RegionArc.EndAngle) % 360;

                                    // AutoCAD arcs that are like this are "negative arcs" 
                                    // They are for purposes of Cutouts - Knockouts
                                    group = -1;
                                }

                                // Region pieces are built with width 0, Color.White and style 0;
                                // the scan below reads only their coordinates.
                                DrawArc Arc = new DrawArc(RegionArc.CenterX, RegionArc.CenterY, RegionArc.Radius,
                                    startAngle, endAngle, 0, Color.White, 0);

                                // AutoCAD Specific To Denote 'Negative' arcs for Cutouts
                                Arc.Group = group;

                                // Recalc this DrawArc into its bounding rect for bounding purposes
                                Arc.RectF = new PrimeHelper().GetArcBounds(Arc);

                                LC.AddPrime(Arc);
                            }
                            else if (Item.Type == DrawRegion.RegionType.Line)
                            {
                                DrawRegion.RegionLine RegionLine = (DrawRegion.RegionLine)Item.Item;
                                DrawLine Line = new DrawLine(RegionLine.X1, RegionLine.Y1, RegionLine.X2, RegionLine.Y2, 0, Color.White, 0);
                                LC.AddPrime(Line);
                            }
                        }
                    }

                    // RemoveAt(i--) steps back, so the item that slides into slot i is not
                    // skipped.
                    LC.oPrimes.RemoveAt(i--);
                }
            }

            // Too few pieces, or limits thinner than 0.001 on either side, leave nothing to scan.
            // The lines and arcs are then returned as they stand, unsorted even when SortClockWise
            // is set. This test reads LC.Limits before RecalculateLimits runs.
            if (LC.oPrimes.Count < 2 || LC.Limits.Height < 0.001 || LC.Limits.Width < 0.001)
            {
                for (int i = 0; i < LC.oPrimes.Count; i++)
                {
                    if (LC.oPrimes[i] is DrawArc || LC.oPrimes[i] is DrawLine)
                    {
                        PotentialPrimeList.Add(LC.oPrimes[i]);
                    }
                }
                return PotentialPrimeList;
            }
            // The splits above changed oPrimes, and the scan range below is read from the limits
            // recalculated here.
            RecalculateLimits(LC);

            float StartPointX = LC.Limits.X;
            float EndPointX = LC.Limits.X + LC.Limits.Width;
            float StartPointY = LC.Limits.Y;
            float EndPointY = LC.Limits.Y + LC.Limits.Height;

            // The smallest positive bounding width and height over all pieces set the scan step;
            // float.MaxValue remains when none is found.
            float shape_minWidth = float.MaxValue;
            float shape_minHeight = float.MaxValue;

            foreach (IDrawItems oDraw in LC.oPrimes)
            {
                // Arcs
                if (oDraw is DrawArc)
                {
                    DrawArc ArcToCheck = (DrawArc)oDraw;

                    RectangleF boundingRect = new PrimeHelper().GetArcBounds(ArcToCheck);
                    
                    // Zero sizes are skipped, so a vertical line does not force a zero-width step,
                    // nor a horizontal line a zero-height one.
                    shape_minWidth = boundingRect.Width > 0 && boundingRect.Width < shape_minWidth ? boundingRect.Width : shape_minWidth;
                    shape_minHeight = boundingRect.Height > 0 && boundingRect.Height < shape_minHeight ? boundingRect.Height : shape_minHeight;
                }
                else if(oDraw is DrawLine)
                {
                    DrawLine LineBounds = (DrawLine)oDraw;
                    RectangleF boundingRect = LineBounds.GetThisPrimeBounds();

                    shape_minWidth = boundingRect.Width > 0 && boundingRect.Width < shape_minWidth ? boundingRect.Width : shape_minWidth;
                    shape_minHeight = boundingRect.Height > 0 && boundingRect.Height < shape_minHeight ? boundingRect.Height : shape_minHeight;
                }
            }
            
            // This does not require resolution control because we get an accurate width of the shape from the bounding objects
            shape_minWidth = shape_minWidth / 3.0f > LoopTolerance ? shape_minWidth / 3.0f : LoopTolerance;
            // The step is a third of the smallest piece, but never below LoopTolerance: smallest
            // width 0.3 with LoopTolerance 0.05 gives 0.1. When no piece has a positive width, the
            // step stays near float.MaxValue and only the column at StartPointX is scanned.
            shape_minHeight = shape_minHeight / 3.0f > LoopTolerance ? shape_minHeight / 3.0f : LoopTolerance;

            // Horizontal Tolerance is used to capture overlapping lines that form at elevated points using intersection arithmetic points
            // Shapes like
            // xxx
            // x  x  Need to find x6
            // x  xxxx
            //  x   x
            //  xxxxx 
            float x_offset = 0.00001f;
            // Coordinates below are nudged by x_offset and cut to four decimals by scaling by
            // divisor, truncating to int and dividing back: 1.23456 becomes 1.2345. The int cast
            // truncates toward zero, so -1.23456 becomes -1.2345.
            float divisor = 10000f;

            // Segmentize runs after the limits and step are fixed and takes LC by ref; every index
            // j and every entry of Sorter refers to the oPrimes list it leaves.
            Segmentize(ref LC, 0.004f, SortTolerance);

            // Run Pass To get points that intersect the minimum X values
            ArrayList Sorter = new ArrayList();
            // Vertical scan columns run from StartPointX in shape_minWidth steps while at least
            // 0.0001 of the width remains, so the last column lies at least 0.0001 below
            // EndPointX.
            for (float i = StartPointX; (EndPointX - i) >= 0.0001f; i += shape_minWidth)
            {
                float intersect_ymin = (StartPointY);
                float intersect_ymax = (EndPointY);
                int candidate_ymin_index = 0;
                int candidate_ymax_index = 0;
                bool isFirst = true;
                bool Match = false;
                // TiedPoints holds {index, value} pairs for pieces that equalled the current
                // lowest or highest value when they were checked.
                List<float[]> TiedPoints = new List<float[]>();
                for (int j = 0; j < LC.oPrimes.Count; j++)
                {
                    bool IsValidCandidate = true;
                    float AX1 = 0;
                    float AX2 = 0;
                    float AY1 = 0;
                    float AY2 = 0;
                    // GetType() requires the exact type, so a subclass of DrawArc or DrawLine is
                    // not scanned here, even though the split loop above kept it.
                    if (LC.oPrimes[j].GetType() == typeof(DrawArc))
                    {
                        DrawArc ArcToCheck = (DrawArc)LC.oPrimes[j];
                        RectangleF rectBoundingArc = new PrimeHelper().GetArcBounds(ArcToCheck);

                        // An arc is represented by the corners of its bounding rectangle from
                        // GetArcBounds, so for arcs AX1 <= AX2 and AY1 <= AY2.
                        AX1 = (int)((rectBoundingArc.X + x_offset) * divisor) / divisor;
                        AX2 = (int)((rectBoundingArc.X + x_offset + rectBoundingArc.Width) * divisor) / divisor;
                        AY1 = (int)((rectBoundingArc.Y + x_offset) * divisor) / divisor;
                        AY2 = (int)((rectBoundingArc.Y + x_offset + rectBoundingArc.Height) * divisor) / divisor;
                    }
                    else if (LC.oPrimes[j].GetType() == typeof(DrawLine))
                    {
                        DrawLine LineToDraw = (DrawLine)LC.oPrimes[j];
                        // A line uses its own end points, which may come in either order; the
                        // tests below accept both orders.
                        AX1 = (int)((LineToDraw.X1 + x_offset) * divisor) / divisor;
                        AX2 = (int)((LineToDraw.X2 + x_offset) * divisor) / divisor;
                        AY1 = (int)((LineToDraw.Y1 + x_offset) * divisor) / divisor;
                        AY2 = (int)((LineToDraw.Y2 + x_offset) * divisor) / divisor;
                    }
                    else
                    {
                        IsValidCandidate = false;   // Control isn't a line or an arc of any form
                    }

                    if (IsValidCandidate)
                    {
                        // Match turns true as soon as any line or arc is seen, whether or not it
                        // crosses this column, so a column crossed by nothing still adds the
                        // initial index 0 below.
                        Match = Match || IsValidCandidate;

                        // Exclude this comparison as we need to combine this interval rather than look for overlap
                        if (AX1 != AX2)
                        {
                            // Vertical lines (AX1 == AX2) are excluded. A piece crosses the column
                            // when i lies within its X span widened by 0.0001 on each side, in
                            // either end order.
                            if ((AX1 - i <= 0.0001f && i - AX2 <= 0.0001f) || (AX2 - i <= 0.0001f && i - AX1 <= 0.0001f))
                            {
                                if (isFirst)
                                {
                                    isFirst = false;
                                    candidate_ymin_index = j;
                                    candidate_ymax_index = j;
                                    // The first crossing piece sets both extremes to its own lower
                                    // and higher Y.
                                    intersect_ymin = AY1 < AY2 ? AY1 : AY2;
                                    intersect_ymax = AY1 > AY2 ? AY1 : AY2;
                                }
                                else
                                {
                                    // Later pieces are ranked by their end-point or bounding-box Y
                                    // values, not by the Y where they meet the column. A lower
                                    // value takes over the minimum candidate, and an equal one is
                                    // kept as a tie.
                                    if (AY1 < intersect_ymin)
                                    {
                                        candidate_ymin_index = j;
                                        intersect_ymin = AY1;
                                    }
                                    else if (AY1 == intersect_ymin)
                                    {
                                        // A tie is measured against the extreme current at that
                                        // moment, so a later piece may outrank it; the filter
                                        // after the loop drops such ties.
                                        TiedPoints.Add(new float[] { j, AY1 });
                                    }
                                    if (AY2 < intersect_ymin)
                                    {
                                        candidate_ymin_index = j;
                                        intersect_ymin = AY2;
                                    }
                                    else if (AY2 == intersect_ymin)
                                    {
                                        TiedPoints.Add(new float[] { j, AY2 });
                                    }

                                    if (AY1 > intersect_ymax)
                                    {
                                        candidate_ymax_index = j;
                                        intersect_ymax = AY1;
                                    }
                                    else if (AY1 == intersect_ymax)
                                    {
                                        TiedPoints.Add(new float[] { j, AY1 });
                                    }
                                    if (AY2 > intersect_ymax)
                                    {
                                        candidate_ymax_index = j;
                                        intersect_ymax = AY2;
                                    }
                                    else if (AY2 == intersect_ymax)
                                    {
                                        TiedPoints.Add(new float[] { j, AY2 });
                                    }
                                } // eof else 
                            } // eof this point crosses the min and max
                        }
                    } // eof intersection index is valid
                } // eof for

                // Sorter keeps unique indices across both passes; ArrayList.Contains compares
                // boxed ints by value.
                if (Match && !Sorter.Contains(candidate_ymin_index))
                {
                    Sorter.Add(candidate_ymin_index);
                }

                if (Match && !Sorter.Contains(candidate_ymax_index))
                {
                    Sorter.Add(candidate_ymax_index);
                }

                // Only ties still equal to the final minimum or maximum are kept, so several
                // pieces meeting at the same lowest or highest point all join Sorter. Indices were
                // stored as float and are cast back; they stay exact up to 16,777,216.
                foreach (float[] f in TiedPoints)
                {
                    if (f[1] == intersect_ymin || f[1] == intersect_ymax)
                    {
                        if (!Sorter.Contains((int)f[0]))
                        {
                            Sorter.Add((int)f[0]);
                        }
                    }
                }
                TiedPoints.Clear();
            } // eof for i 

            // Run Pass Horizontally now
            for (float i = StartPointY; (EndPointY - i) >= 0.0001f; i += shape_minHeight)
            {
                // The horizontal pass mirrors the vertical one with X and Y exchanged: rows run
                // from StartPointY in shape_minHeight steps, and the leftmost and rightmost pieces
                // on each row go into the same Sorter.
                float intersect_xmin = (StartPointX);
                float intersect_xmax = (EndPointX);
                int candidate_xmin_index = 0;
                int candidate_xmax_index = 0;
                bool isFirst = true;
                bool Match = false;
                ArrayList TiedPoints = new ArrayList();
                for (int j = 0; j < LC.oPrimes.Count; j++)
                {
                    bool IsValidCandidate = true;
                    float AX1 = 0;
                    float AX2 = 0;
                    float AY1 = 0;
                    float AY2 = 0;
                    if (LC.oPrimes[j].GetType() == typeof(DrawArc))
                    {
                        DrawArc ArcToCheck = (DrawArc)LC.oPrimes[j];
                        RectangleF rectBoundingArc = new PrimeHelper().GetArcBounds(ArcToCheck);
                        AX1 = (int)((rectBoundingArc.X + x_offset) * divisor) / divisor;
                        AX2 = (int)((rectBoundingArc.X + x_offset + rectBoundingArc.Width) * divisor) / divisor;
                        AY1 = (int)((rectBoundingArc.Y + x_offset) * divisor) / divisor;
                        AY2 = (int)((rectBoundingArc.Y + x_offset + rectBoundingArc.Height) * divisor) / divisor;
                    }
                    else if (LC.oPrimes[j].GetType() == typeof(DrawLine))
                    {
                        DrawLine LineToDraw = (DrawLine)LC.oPrimes[j];
                        AX1 = (int)((LineToDraw.X1 + x_offset) * divisor) / divisor;
                        AX2 = (int)((LineToDraw.X2 + x_offset) * divisor) / divisor;
                        AY1 = (int)((LineToDraw.Y1 + x_offset) * divisor) / divisor;
                        AY2 = (int)((LineToDraw.Y2 + x_offset) * divisor) / divisor;
                    }
                    else
                    {
                        IsValidCandidate = false;   // Control isn't a line or an arc of any form
                        // Unlike the vertical pass, a piece of any other exact type ends the scan
                        // of this row, so later pieces in oPrimes are not checked for it.
                        break;
                    }

                    if (IsValidCandidate)
                    {
                        Match = Match || IsValidCandidate;

                        // Exclude this comparison as we need to combine this interval rather than look for overlap
                        if (AY1 != AY2)
                        {
                            // Horizontal lines (AY1 == AY2) are excluded, and the row test is
                            // inclusive without the 0.0001 slack that the vertical pass allows.
                            if ((AY1 <= i && i <= AY2) || (AY2 <= i && i <= AY1))
                            {
                                if (isFirst)
                                {
                                    isFirst = false;
                                    candidate_xmin_index = j;
                                    candidate_xmax_index = j;
                                    intersect_xmin = AX1 < AX2 ? AX1 : AX2;
                                    intersect_xmax = AX1 > AX2 ? AX1 : AX2;
                                }
                                else
                                {
                                    if (AX1 < intersect_xmin)
                                    {
                                        candidate_xmin_index = j;
                                        intersect_xmin = AX1;
                                    }
                                    else if (AX1 == intersect_xmin)
                                    {
                                        TiedPoints.Add(new float[] { j, AX1 });
                                    }
                                    if (AX2 < intersect_xmin)
                                    {
                                        candidate_xmin_index = j;
                                        intersect_xmin = AX2;
                                    }
                                    else if (AX2 == intersect_xmin)
                                    {
                                        TiedPoints.Add(new float[] { j, AX2 });
                                    }

                                    if (AX1 > intersect_xmax)
                                    {
                                        candidate_xmax_index = j;
                                        intersect_xmax = AX1;
                                    }
                                    else if (AX1 == intersect_xmax)
                                    {
                                        TiedPoints.Add(new float[] { j, AX1 });
                                    }
                                    if (AX2 > intersect_xmax)
                                    {
                                        candidate_xmax_index = j;
                                        intersect_xmax = AX2;
                                    }
                                    else if (AX2 == intersect_xmax)
                                    {
                                        TiedPoints.Add(new float[] { j, AX2 });
                                    }
                                } // eof else 
                            } // eof this point crosses the min and max
                        }
                    } // eof intersection index is valid
                } // eof for

                // Indices already found by the vertical pass are not added twice.
                if (Match && !Sorter.Contains(candidate_xmin_index))
                {
                    Sorter.Add(candidate_xmin_index);
                }

                if (Match && !Sorter.Contains(candidate_xmax_index))
                {
                    Sorter.Add(candidate_xmax_index);
                }

                foreach (float[] f in TiedPoints)
                {
                    if (f[1] == intersect_xmin || f[1] == intersect_xmax)
                    {
                        if (!Sorter.Contains((int)f[0]))
                        {
                            Sorter.Add((int)f[0]);
                        }
                    }
                }
                TiedPoints.Clear();
            } // eof for i 

            // Using greedy algorithm, loop until all vertices have been checked
            for (int k = 0; k < Sorter.Count; k++)
            {
                // Each pair of recorded pieces is compared, and entry l is removed when it matches
                // entry k; RemoveAt(l--) keeps l on the entry that slides into its slot.
                for (int l = 0; l < Sorter.Count; l++)
                {
                    // Removals with l below k shift entries down, so this guard stops the inner
                    // loop once the list has shrunk to k entries or fewer.
                    if (k >= Sorter.Count)
                        break;

                    if (k != l)
                    {
                        int ik = (int)Sorter[k];
                        int il = (int)Sorter[l];

                        // No Duplicate Lines (non cutouts say ProGen)
                        if (LC.oPrimes[ik] is DrawLine && LC.oPrimes[il] is DrawLine)
                        {
                            DrawLine LK = (DrawLine)LC.oPrimes[ik];
                            DrawLine LL = (DrawLine)LC.oPrimes[il];
                            // A non-negative result from ComparePointsTo counts as the same line.
                            if (LK.ComparePointsTo(LL) >= 0)
                            {
                                Sorter.RemoveAt(l--);
                            }
                        }
                        // No duplicate arcs (non cutouts say ProGen)
                        else if (LC.oPrimes[ik] is DrawArc && LC.oPrimes[il] is DrawArc)
                        {
                            DrawArc AK = (DrawArc)LC.oPrimes[ik];
                            DrawArc AL = (DrawArc)LC.oPrimes[il];

                            // Do a few basic checks first
                            if (AK.CenterX.Equals(AL.CenterX))
                            {
                                // Arcs count as duplicates only with exactly equal centers, a
                                // non-negative ComparePointsTo, and equal raw start and end
                                // angles.
                                if (AK.CenterY.Equals(AL.CenterY))
                                {
                                    if ((AK.ComparePointsTo(AL) >= 0) && (AK.StartAngleRaw == AL.StartAngleRaw) && (AK.EndAngleRaw == AL.EndAngleRaw))
                                    {
                                        Sorter.RemoveAt(l--);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Pieces come out in Sorter order: vertical-pass columns in increasing X, then
            // horizontal-pass rows in increasing Y, unless sorted below.
            for (int i = 0; i < Sorter.Count; i++)
            {
                PotentialPrimeList.Add(LC.oPrimes[(int)Sorter[i]]);
            }

            if (SortClockWise)
            {
                // SortPrimesClockWise takes the list by ref with SortTolerance, and the list it
                // leaves is what returns.
                SortPrimesClockWise(ref PotentialPrimeList, true, SortTolerance);
            }
            
            return PotentialPrimeList;
        }


        #endregion GetOuterPrimes

        #region GetEnclosingPrimes

        /// <summary>
        /// Pools the top-level and layer primes of every container into one LayerContainer, with no
        /// per-container bounds check, and searches it with segmentation on.
        /// </summary>
        public static ArrayList GetEnclosingPrimes(float X, float Y, ArrayList PrimeContainers)
        {
            LayerContainer LC = new LayerContainer();

            foreach (PrimeContainer PC in PrimeContainers)
            {
                // Items are appended to oPrimes directly rather than through AddPrime, and
                // rectangles or regions are passed on unsplit.
                LC.oPrimes.AddRange(PC.oPrimes.ToArray());
                foreach (LayerContainer L in PC.oLayers)
                {
                    LC.oPrimes.AddRange(L.oPrimes.ToArray());
                }
            }
            return GetEnclosingPrimes(X,Y, LC,true);
        }

        /// <summary>
        /// A point outside the container's limits gives an empty list at once; points on an edge
        /// count as inside.
        /// </summary>
        public static ArrayList GetEnclosingPrimes(float X, float Y, PrimeContainer PC)
        {
            // No primes if X, Y is not within the Prime Container
            if (X < PC.Limits.X || X > PC.Limits.X + PC.Limits.Width ||
                Y < PC.Limits.Y || Y > PC.Limits.Y + PC.Limits.Height)
            {
                return new ArrayList();
            }
            LayerContainer LC = new LayerContainer();
            foreach (IDrawItems DI in PC.oPrimes)
            {
                LC.AddPrime(DI);
            }
            if (PC.oLayers != null && PC.oLayers.Count > 0)
            {
                foreach (LayerContainer LC_ in PC.oLayers)
                {
                    foreach (IDrawItems DI in LC_.oPrimes)
                    {
                        LC.AddPrime(DI);
                    }
                }
            }

            return GetEnclosingPrimes(X, Y, LC, true);
        }

        /// <summary>
        /// Same search without the debug rays and labels in the result.
        /// </summary>
        public static ArrayList GetEnclosingPrimes(float X, float Y, LayerContainer LC, bool NeedSegmentation)
        {
            return GetEnclosingPrimes(X, Y, LC, NeedSegmentation, false);
        }

        /// <summary>
        /// This finds the pieces that enclose (X,Y) by casting rays from the point. Each ray
        /// records the nearest piece it hits and the angular range that piece covers as seen from
        /// the point. The next ray angle is aimed at the middle of the gap between the first two
        /// stored ranges. The search stops when the ranges cover 0 to 360, when a piece is hit a
        /// second time, or when a ray hits no piece.
        /// </summary>
        public static ArrayList GetEnclosingPrimes(float X, float Y, LayerContainer LC, bool NeedSegmentation, bool debug)
        {
            ArrayList returnme = new ArrayList();

            if (NeedSegmentation)
            {
                // Segmentize takes LC by ref and runs before the checks below, so the limits and
                // pieces tested are the ones it leaves; 0.004 is passed for both of its
                // tolerances.
                PrimeHelper.Segmentize(ref LC, 0.004f, 0.004f);
            }

            // NaN fails every comparison in the bounds test below and would pass it, so NaN and
            // infinite coordinates are rejected here first.
            if (float.IsNaN(X) || float.IsNaN(Y) || float.IsInfinity(X) || float.IsInfinity(Y))
            {
                return new ArrayList();
            }

            // The X,Y point given on input is beyond the bounds of the Layer Container
            if (X < LC.Limits.X || X > LC.Limits.X + LC.Limits.Width ||
                Y < LC.Limits.Y || Y > LC.Limits.Y + LC.Limits.Height)
            {
                return new ArrayList();
            }

            // If the primes count is less than 2 or if the Height and Width are too small to cut out
            // Then just return the arcs and lines as they are
            if (LC.oPrimes.Count < 2 || LC.Limits.Height < 0.001 || LC.Limits.Width < 0.001)
            {
                for (int i = 0; i < LC.oPrimes.Count; i++)
                {
                    // The full type name is compared, so only exact DrawArc and DrawLine instances
                    // are returned, not subclasses.
                    string TypeName = LC.oPrimes[i].GetType().ToString();
                    if (TypeName == "ZALDETIA.Controls.RenderControl.Primes.DrawArc" || TypeName == "ZALDETIA.Controls.RenderControl.Primes.DrawLine")
                    {
                        returnme.Add(LC.oPrimes[i]);
                    }

                }
                return returnme;
            }

            // TestingData holds rays and labels for debug output, and indecies holds hit piece
            // indices in hit order. boundingAngles holds float[2] ranges {from, to}, in degrees as
            // seen from the point, that hit pieces already cover.
            ArrayList TestingData = new ArrayList();
            ArrayList indecies = new ArrayList();

            ArrayList boundingAngles = new ArrayList();

            float StartPointX = LC.Limits.X;
            float EndPointX = LC.Limits.X + LC.Limits.Width;
            float StartPointY = LC.Limits.Y;
            float EndPointY = LC.Limits.Y + LC.Limits.Height;

            // theta is the ray direction in degrees; the first ray points along +X.
            float theta = 0.0f;
            bool isEnclosed = false;
            Color testLineColor = Color.Blue;
            int count = 0;

            while (!isEnclosed)
            {
                count++;
                DrawLine oLineToTest = null;

                // NaN marks values not yet set for this ray.
                float StartPointX_sq = float.NaN;
                float StartPointY_sq = float.NaN;
                float tP_X2 = float.NaN;
                float tP_Y2 = float.NaN;

                float shortestLineToIntersect = float.NaN;
                float longestLineToIntersect = float.NaN;
                float closestIntersect = float.NaN;
                int whichIndexwasSmallest = -1;

                PointF out_Pt_Runner1 = PointF.Empty;
                PointF out_Pt_Runner2 = PointF.Empty;
                float outAngle_runner = float.NaN;

                IntersectPoint genIngredient = IntersectPoint.None;

                // Project a test line from the point out to the limits at the angle theta
                if (theta >= 315 || theta < 45)
                {
                    // From theta 315 to 45, the ray ends on the X = EndPointX edge, at the height
                    // given by the tangent; 0.0174532925 converts degrees to radians. From (2,1)
                    // with EndPointX 10 and theta 30, the end is about (10, 5.62). The end may lie
                    // beyond the Y limits, which only makes the ray longer.
                    tP_X2 = EndPointX;      // Cosine for Projections
                    tP_Y2 = (float)(Y + (tP_X2 - X) * Math.Tan(theta * 0.0174532925));
                }
                else if (theta >= 45 && theta < 135)
                {
                    // From 45 to 135, the ray ends on the Y = EndPointY edge, with X found by
                    // dividing by the tangent; at theta 90 the tangent is huge, so X stays at the
                    // point's X.
                    tP_Y2 = EndPointY;      // Sine for Projections
                    tP_X2 = (float)(X + (tP_Y2 - Y) / Math.Tan(theta * 0.0174532925));
                }
                else if (theta >= 135 && theta < 225)
                {
                    // From 135 to 225, the ray ends on the StartPointX edge; since tP_X2 - X is
                    // negative, theta 180 gives a level ray toward smaller X.
                    tP_X2 = StartPointX;    // Cosine for Projections
                    tP_Y2 = (float)(Y + (tP_X2 - X) * Math.Tan(theta * 0.0174532925));
                }
                else if (theta >= 225 && theta < 315)
                {
                    // From 225 to 315, the ray ends on the StartPointY edge.
                    tP_Y2 = StartPointY;    // Sine for Projections
                    tP_X2 = (float)(X + (tP_Y2 - Y) / Math.Tan(theta * 0.0174532925));
                }

                if (!float.IsNaN(tP_X2) && !float.IsNaN(tP_Y2))
                {
                    oLineToTest = new DrawLine(X, Y, tP_X2, tP_Y2, 0, testLineColor, 0);
                }

                // This finds the basic shapes that are nearly enclosing the test point...
                if (oLineToTest != null)
                {
                    for (int i = 0; i < LC.oPrimes.Count; i++)
                    {
                        if (LC.oPrimes[i] is DrawLine)
                        {
                            // Each line or arc is tested against the ray with tolerance 0.04.
                            // out_Pt_Runner1 and out_Pt_Runner2 are reused for every piece and are
                            // read only for the result just returned.
                            genIngredient = PrimeHelper.DoTheyIntersect(oLineToTest, (DrawLine)LC.oPrimes[i], ref out_Pt_Runner1, ref out_Pt_Runner2, 0.04f);
                        }
                        else if (LC.oPrimes[i] is DrawArc)
                        {
                            genIngredient = PrimeHelper.DoTheyIntersect(oLineToTest, (DrawArc)LC.oPrimes[i], ref out_Pt_Runner1, ref out_Pt_Runner2, ref outAngle_runner, 0.04f);
                        }

                        // OnOne and OnTwo fill one distance and set the other to Single.MaxValue
                        // so it never wins. OnBoth measures both crossings, and any other result
                        // skips the piece.
                        if (genIngredient == IntersectPoint.OnOne)
                        {
                            shortestLineToIntersect = (float)Math.Sqrt(Math.Pow((out_Pt_Runner1.Y - Y), 2) + Math.Pow((out_Pt_Runner1.X - X), 2));
                            longestLineToIntersect = Single.MaxValue;
                        }
                        else if (genIngredient == IntersectPoint.OnTwo)
                        {
                            shortestLineToIntersect = Single.MaxValue;
                            longestLineToIntersect = (float)Math.Sqrt(Math.Pow((out_Pt_Runner2.Y - Y), 2) + Math.Pow((out_Pt_Runner2.X - X), 2));
                        }
                        else if (genIngredient == IntersectPoint.OnBoth)
                        {
                            shortestLineToIntersect = (float)Math.Sqrt(Math.Pow((out_Pt_Runner1.Y - Y), 2) + Math.Pow((out_Pt_Runner1.X - X), 2));
                            longestLineToIntersect = (float)Math.Sqrt(Math.Pow((out_Pt_Runner2.Y - Y), 2) + Math.Pow((out_Pt_Runner2.X - X), 2));
                        }
                        else
                        {
                            continue;
                        }

                        // Keep the prime with the closest intersection to the test point
                        if (float.IsNaN(closestIntersect))
                        {
                            // The first hit seeds closestIntersect with its nearer crossing.
                            closestIntersect = shortestLineToIntersect < longestLineToIntersect ? shortestLineToIntersect : longestLineToIntersect;
                            whichIndexwasSmallest = i;
                        }
                        else
                        {
                            // Later pieces replace it only when strictly nearer, so on equal
                            // distance the lower index wins.
                            if (shortestLineToIntersect < closestIntersect)
                            {
                                closestIntersect = shortestLineToIntersect;
                                whichIndexwasSmallest = i;
                            }
                            if (longestLineToIntersect < closestIntersect)
                            {
                                closestIntersect = longestLineToIntersect;
                                whichIndexwasSmallest = i;
                            }
                        }
                    }

                    if (whichIndexwasSmallest >= 0)
                    {
                        if (debug)
                        {
                            TestingData.Add(oLineToTest);
                            TestingData.Add(new DrawText(oLineToTest.X2, oLineToTest.Y2, 0.2f, testLineColor, theta.ToString() + " [" + whichIndexwasSmallest.ToString() + "] - " + count.ToString(), "", 0, 0));
                        }
                        // Stop once a prime is hit a second time
                        if (indecies.Contains(whichIndexwasSmallest))
                        {
                            break;
                        }
                        // Hits are recorded in order, and the returned list follows this order.
                        indecies.Add(whichIndexwasSmallest);

                        float EndPointX_sq = tP_X2;
                        float EndPointY_sq = tP_Y2;
                        if (LC.oPrimes[whichIndexwasSmallest] is DrawLine)
                        {
                            DrawLine D = (DrawLine)LC.oPrimes[whichIndexwasSmallest];
                            // End points are rounded to three decimals, so 1.23456 becomes 1.235.
                            StartPointX_sq = (float)Math.Round(D.X1, 3);
                            EndPointX_sq = (float)Math.Round(D.X2, 3);
                            StartPointY_sq = (float)Math.Round(D.Y1, 3);
                            EndPointY_sq = (float)Math.Round(D.Y2, 3);
                        }
                        else if (LC.oPrimes[whichIndexwasSmallest] is DrawArc)
                        {
                            DrawArc D = (DrawArc)LC.oPrimes[whichIndexwasSmallest];
                            StartPointX_sq = (float)Math.Round(D.X1, 3);
                            EndPointX_sq = (float)Math.Round(D.X2, 3);
                            StartPointY_sq = (float)Math.Round(D.Y1, 3);
                            EndPointY_sq = (float)Math.Round(D.Y2, 3);
                        }

                        // fixBounds holds the directions of the hit piece's two ends as seen from
                        // the point, in degrees; the piece covers the angle range between them.
                        float[] fixBounds = new float[2];

                        // -(180/PI) Math.Atan2 (y,x) == top, left of Semi-Circle  -(180/PI) Math.Atan2(y,x) == top, right of Semi-circle
                        // .. Math.Atan2(y,x) == Bottom Left, of Semi-Circle  .. Math.Atan2(y,x) == Bottom Right of Semi-Circle
                        fixBounds[0] = Convert.ToSingle(GetAbsoluteAngleInDegrees(ConvertRadiansToDegrees(Math.Atan2((StartPointY_sq - Y), (StartPointX_sq - X)))));
                        fixBounds[1] = Convert.ToSingle(GetAbsoluteAngleInDegrees(ConvertRadiansToDegrees(Math.Atan2((EndPointY_sq - Y), (EndPointX_sq - X)))));

                        // The ends are put in increasing order with an add-and-subtract swap:
                        // {300, 20} becomes 320, then 300, then {20, 300}. In float arithmetic the
                        // sum can round, so the swapped values may differ slightly from the
                        // originals.
                        if (fixBounds[0] > fixBounds[1])
                        {
                            fixBounds[0] += fixBounds[1];
                            fixBounds[1] = fixBounds[0] - fixBounds[1];
                            fixBounds[0] = fixBounds[0] - fixBounds[1];
                        }

                        if (theta == 0.0f)
                        {
                            // The first ray splits the covered range at zero. A piece whose ends
                            // lie at 350 and 10 degrees, ordered to {10, 350}, is stored as {0,
                            // 10} and {350, 360}, the two halves around the ray's direction.
                            boundingAngles.Add(new float[] { 0, fixBounds[0] });
                            boundingAngles.Add(new float[] { fixBounds[1], 360 });
                        }
                        else
                        {
                            bool ToccoPlease = false;

                            // A later piece extends the first range that touches it within 0.1
                            // degree. A range whose start meets the new end takes the new start,
                            // or a range whose end meets the new start takes the new end; only one
                            // range is extended.
                            for (int index = 0; index < boundingAngles.Count; index++)
                            {
                                float[] a = (float[])boundingAngles[index];
                                if (Math.Abs(a[0] - fixBounds[1]) <= 0.1)
                                {
                                    a[0] = fixBounds[0];
                                    ToccoPlease = true;
                                    break;
                                }
                                else if (Math.Abs(a[1] - fixBounds[0]) <= 0.1)
                                {
                                    a[1] = fixBounds[1];
                                    ToccoPlease = true;
                                    break;
                                }
                            }

                            if (ToccoPlease)
                            {
                                ToccoPlease = false;
                                // After an extension, two stored ranges may now meet; one meeting
                                // pair is merged per hit, and the second range is removed. Starts
                                // at 0 and ends at 360 are never joined this way, which keeps the
                                // {0, x} and {y, 360} halves apart.
                                for (int index = 0; index < boundingAngles.Count; index++)
                                {
                                    for (int index0 = 0; index0 < boundingAngles.Count; index0++)
                                    {
                                        if (index != index0)
                                        {
                                            float[] a = (float[])boundingAngles[index];
                                            float[] b = (float[])boundingAngles[index0];
                                            if (a[0] != 0 && Math.Abs(a[0] - b[1]) <= 0.1)
                                            {
                                                a[0] = b[0];
                                                boundingAngles.RemoveAt(index0--);
                                                ToccoPlease = true;
                                                break;
                                            }
                                            else if (a[1] != 360 && Math.Abs(a[1] - b[0]) <= 0.1)
                                            {
                                                a[1] = b[1];
                                                boundingAngles.RemoveAt(index0--);
                                                ToccoPlease = true;
                                                break;
                                            }
                                        }
                                    }

                                    if (ToccoPlease)
                                        break;
                                }
                            }
                            else
                            {
                                // A piece that touches no range becomes a new range at the front,
                                // so the next angle is aimed at a gap beside it.
                                boundingAngles.Insert(0, fixBounds);
                            }
                        }

                        if (boundingAngles.Count == 1)
                        {
                            float[] fAngles = (float[])boundingAngles[0];
                            // Enclosure needs a single range spanning exactly 0 to 360. With one
                            // range that is not full, theta stays the same, so the next ray
                            // repeats and its repeat hit ends the search.
                            if (fAngles[0] == 0 && fAngles[1] == 360)
                                isEnclosed = true;
                        }
                        else if (boundingAngles.Count >= 2)
                        {
                            // The next ray is aimed at the middle of the narrower gap between the
                            // first two ranges. After the first ray, {0, 10} and {350, 360} give a
                            // 360 gap and a 340 gap, so theta becomes 180. If that ray hits a
                            // piece covering 170 to 190, it goes first, and {170, 190} with {0,
                            // 10} gives gaps 160 and 190, so theta becomes 90.
                            float[] FirstRun = (float[])boundingAngles[0];
                            float[] SecondRun = (float[])boundingAngles[1];
                            float MinimumDifference = float.MaxValue;

                            for (int i = 0; i < 2; i++)
                            {
                                float calc = System.Math.Abs(FirstRun[i] - SecondRun[System.Math.Abs(1 - i)]);
                                // A gap of exactly 360 runs from 0 to 360, which is the same
                                // direction, so it is not taken.
                                if (calc < MinimumDifference && (calc != 360))
                                {
                                    MinimumDifference = calc;
                                    theta = (FirstRun[i] + SecondRun[System.Math.Abs(1 - i)]) / 2;
                                }
                            }
                        }
                    }
                    else
                    {
                        // A ray that meets no piece leaves theta unchanged, so every later ray
                        // would be this same one.
                        break;
                    }
                } // oLine != null
            }

            // Returned pieces come in hit order; in debug mode the rays and their labels follow
            // them.
            foreach (int index in indecies)
            {
                returnme.Add(LC.oPrimes[index]);
            }
            if (debug)
            {
                foreach (object TestItem in TestingData)
                {
                    returnme.Add(TestItem);
                }
            }
            return returnme; 
        }
        #endregion GetEnclosingPrimes

        #region GetNormalDistance

        /// <summary>
        /// Returns the distance from AtPoint to a line, measured at the foot of the perpendicular,
        /// or to an arc, measured where the segment from AtPoint to the arc's center crosses it.
        /// Returns -1 when neither case applies.
        /// </summary>
        public static float GetNormalDistance(object DrawPrime, PointF AtPoint)
        {
            bool IsVertical = false;
            bool IsHorizontal = false;

            float ActualSlope = 0;
            float PerpendicularSlope = 0;
            float PerpendicularYIntercept = 0;

            float PerpendX2 = 0;
            float PerpendY2 = 0;

            PointF OutIntersectPt_AB = new PointF(0, 0);
            PointF OutIntersectPt_A2B2 = new PointF(0, 0);

            IntersectPoint It;
            DrawLine DL2 = null;

            if (DrawPrime is DrawLine)
            {
                DrawLine DL = (DrawLine)DrawPrime;

                float dx = DL.X2 - DL.X1;
                // ActualSlope holds only the Y difference here; it is used just to detect a
                // horizontal line.
                ActualSlope = DL.Y2 - DL.Y1;

                if (dx == 0) //It's vertical
                    IsVertical = true;
                else if (ActualSlope == 0) //It's horizontal
                    IsHorizontal = true;

                // A horizontal line gets float.MinValue as a marker. Its perpendicular is built
                // directly as a vertical segment below, so that value only feeds an intercept that
                // is then unused.
                if (IsHorizontal)
                    PerpendicularSlope = float.MinValue; //vertical
                else if (IsVertical)
                    PerpendicularSlope = 0; //horizontal
                else
                    PerpendicularSlope = -1 / ((DL.Y2 - DL.Y1) / (DL.X2 - DL.X1));

                // For a vertical line, the perpendicular has slope 0 and this intercept is simply
                // AtPoint.Y.
                PerpendicularYIntercept = AtPoint.Y - PerpendicularSlope * AtPoint.X;

                // The perpendicular is a short line through AtPoint (vertical when the line is
                // horizontal); DoTheyIntersect gives the crossing of the two lines extended, so the
                // result It is not checked and the foot point is used as given.
                float PerpendX1 = IsHorizontal ? AtPoint.X : AtPoint.X - 1;
                float PerpendY1 = IsHorizontal ? AtPoint.Y - 1 : PerpendicularSlope * PerpendX1 + PerpendicularYIntercept;
                PerpendX2 = IsHorizontal ? AtPoint.X : AtPoint.X + 1;
                PerpendY2 = IsHorizontal ? AtPoint.Y + 1 : PerpendicularSlope * PerpendX2 + PerpendicularYIntercept;

                // Example: line (0,0)-(4,4) and AtPoint (0,2) give slope 1, perpendicular slope
                // -1, intercept 2 and a segment (-1,3)-(1,1); the crossing is (1,1) and the
                // distance is about 1.414.
                DL2 = new DrawLine(PerpendX1, PerpendY1, PerpendX2, PerpendY2, DL.LineWidth, DL.LineColor, DL.LineStyle);
                It = PrimeHelper.DoTheyIntersect(DL, DL2, ref OutIntersectPt_AB, ref OutIntersectPt_A2B2);

                return (float)Math.Sqrt(Math.Pow((AtPoint.X - OutIntersectPt_AB.X), 2) + Math.Pow((AtPoint.Y - OutIntersectPt_AB.Y), 2));
            }
            else if (DrawPrime is DrawArc)
            {
                DrawArc Arc = (DrawArc)DrawPrime;
                float PerpendicularAnglesOnCircle = 0;

                // The segment runs from AtPoint to the arc's center, so it lies along a radius and
                // meets the circle at right angles.
                DL2 = new DrawLine(AtPoint.X, AtPoint.Y, Arc.CenterX, Arc.CenterY, Arc.LineWidth, Arc.LineColor, Arc.LineStyle);
                It = PrimeHelper.DoTheyIntersect(DL2, Arc, ref OutIntersectPt_AB, ref OutIntersectPt_A2B2, ref PerpendicularAnglesOnCircle);

                // Only OnOne and OnTwo give a distance; OnBoth or no crossing falls through to -1.
                if (It == IntersectPoint.OnOne)
                {
                    return (float)Math.Sqrt(Math.Pow((AtPoint.X - OutIntersectPt_AB.X), 2) + Math.Pow((AtPoint.Y - OutIntersectPt_AB.Y), 2));
                }
                else if (It == IntersectPoint.OnTwo)
                {
                    return (float)Math.Sqrt(Math.Pow((AtPoint.X - OutIntersectPt_A2B2.X), 2) + Math.Pow((AtPoint.Y - OutIntersectPt_A2B2.Y), 2));
                }
            }

            // -1 also comes back for objects that are neither DrawLine nor DrawArc.
            return -1;
        }

        /// <summary>
        /// Compares the end points of the two primes pairwise and returns the shortest of the four
        /// distances. WhichEnd tells which end of DrawPrime1 is in that pair: 1 for its start, 2
        /// for its end. An object that is neither line nor arc counts as having both ends at (0,0).
        /// </summary>
        public static float GetClosestDistance(object DrawPrime1, object DrawPrime2, out int WhichEnd)
        {
            WhichEnd = -1;

            PointF prime1_StartPt = new PointF(0, 0);
            PointF prime1_EndPt = new PointF(0, 0);
            PointF prime2_StartPt = new PointF(0, 0);
            PointF prime2_EndPt = new PointF(0, 0);

            if (DrawPrime1 is DrawLine)
            {
                DrawLine line1 = (DrawLine)DrawPrime1;
                prime1_StartPt = new PointF(line1.X1, line1.Y1);
                prime1_EndPt = new PointF(line1.X2, line1.Y2);
            }
            else if (DrawPrime1 is DrawArc)
            {
                DrawArc arc1 = (DrawArc)DrawPrime1;
                prime1_StartPt = new PointF(arc1.X1, arc1.Y1);
                prime1_EndPt = new PointF(arc1.X2, arc1.Y2);
            }

            if (DrawPrime2 is DrawLine)
            {
                DrawLine arc2 = (DrawLine)DrawPrime2;
                prime2_StartPt = new PointF(arc2.X1, arc2.Y1);
                prime2_EndPt = new PointF(arc2.X2, arc2.Y2);
            }
            else if (DrawPrime2 is DrawArc)
            {
                DrawArc arc2 = (DrawArc)DrawPrime2;
                prime2_StartPt = new PointF(arc2.X1, arc2.Y1);
                prime2_EndPt = new PointF(arc2.X2, arc2.Y2);
            }

            ArrayList Prime1_Points = new ArrayList(new PointF[] { prime1_StartPt, prime1_EndPt });
            ArrayList Prime2_Points = new ArrayList(new PointF[] { prime2_StartPt, prime2_EndPt });

            double CumulativeDistance = 0;

            for (int i = 0; i < Prime1_Points.Count; i++)
            {
                PointF prime_1 = (PointF)Prime1_Points[i];
                double prime_1_distance = 0;

                for (int j = 0; j < Prime2_Points.Count; j++)
                {
                    PointF prime_2 = (PointF)Prime2_Points[j];
                    prime_1_distance = Math.Sqrt(Math.Pow((prime_1.X - prime_2.X), 2) + Math.Pow((prime_1.Y - prime_2.Y), 2));

                    // The first pair seeds the minimum, so WhichEnd is always set, and strict <
                    // keeps the earlier pair on ties. Example: (0,0)-(5,0) and (6,0)-(9,0) give
                    // distances 6, 9, 1 and 4, so the result is 1 with WhichEnd 2.
                    if (prime_1_distance < CumulativeDistance || (i == 0 && j == 0))
                    {
                        CumulativeDistance = prime_1_distance;
                        WhichEnd = i+1;
                    }
                }
            }

            return Convert.ToSingle(CumulativeDistance);
        }
        #endregion GetNormalDistance
    }
}
