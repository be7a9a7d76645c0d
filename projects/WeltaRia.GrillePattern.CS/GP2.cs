/*
 * Builds the grille bars for every pane of a window from each pane's answered questions and the
 * joinery settings, and stores them in GrilleBars. ApplyLayout first checks its inputs and
 * prepares the questions. For each pane it then resolves where divisions start and end, draws any
 * surrounds, and lays head and sill bars in one pass and side bars in a second. After that it adds
 * support bars, Frank bars and spokes, trims octagon angled bars, and decides whether the pattern
 * counts as standard. JoineryI is fetched again for each pane, and the panes are reordered before
 * the loop and restored after it.
 */
using TormeVex;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;

namespace WeltaRia.GrillePattern
{
	public partial class GP2 : clsGrillePattern
	{
		/// <summary>
		/// Several locals declared here, such as doGlass, regionGlass, matchSizing, numberWide and
		/// the connection points, are set once and read on later panes, so they carry values from
		/// one pane to the next. Bars drawn for earlier panes are also already in GrilleBars when a
		/// later pane is processed.
		/// </summary>
		public override void ApplyLayout()
		{
			bool hasCustomDivision = false;
			Glass regionGlass = null;
			Glass doGlass = null;
			double[] extraOffsets = null;
			double spokeAngle = 0.0;
			float doStartX = 0f;
			float doStartY = 0f;
			float doWidth = 0f;
			float doHeight = 0f;
			SegmentList divisionSegments = null;
			LadderSegs ladderCounts = default(LadderSegs);
			bool matchSizing = false;
			Offsets offsets = default(Offsets);
			RadiusSegment spokeSegment = null;
			GrilleBar spokeBar = null;
			GrilleBar parentSpoke = null;
			float arcLength = 0f;
			GrilleBarList exteriorSurround = null;
			GrilleBarList internalSurround = null;
			float horizontalDO = 0f;
			float verticalDO = 0f;
			CompSettings radiusSettings = default(CompSettings);
			float halfSweep = 0f;
			Point leftConnection = default(Point);
			Point leftConnectionEnd = default(Point);
			Point rightConnection = default(Point);
			Point rightConnectionEnd = default(Point);
			Point halfRoundConnection = default(Point);
			Point halfRoundConnectionEnd = default(Point);
			string facingName = null;
			GrilleBar lastSillBar = null;
			float frankCenterY = 0f;
			float frankSpan = 0f;
			float frankLiteSize = 0f;
			bool fullHorizontal = false;
			bool fullVertical = false;
			GrilleBar lastLeftBar = null;
			GrilleBar lastRightBar = null;
			GrilleBar lastHeadBar = null;
			int numberWide = 0;
			LadderSegs standardLadderCounts = default(LadderSegs);
			float thickness;
			Question question;
			GrilleBarList glassBars;
			GrilleBarList previousHorizontalBars = new GrilleBarList();
			GrilleBarList previousVerticalBars = new GrilleBarList();
			GrilleBarList leftBars = new GrilleBarList();
			GrilleBarList rightBars = new GrilleBarList();
			GrilleBarList headBars = new GrilleBarList();
			GrilleBarList sillBars = new GrilleBarList();
			// Nothing is drawn when there is no glass, no grille engine, no grille application, or
			// the application is named "None". GrilleBars is not cleared on this path, so bars
			// from an earlier call stay in place.
			if (glass.Count == 0 || grilleEngine == null || Grilleapp == null || Operators.CompareString(Grilleapp.DisplayName, "None", false) == 0)
			{
				return;
			}
			// If any single pane fails ValidGlass, the whole layout stops before GrilleBars is
			// cleared, so no pane gets new bars.
			foreach (Glass pane in glass)
			{
				if (!ValidGlass(pane))
				{
					return;
				}
			}
			// The first pane's question set decides between building questions from scratch and
			// checking existing ones. It is taken to speak for all panes.
			if (glass[0].Questions.Count == 0)
			{
				Initialize();
			}
			else
			{
				Validate_Questions();
			}
			GrilleBars.Clear();
			// hasCustomDivision becomes true when any pane's division type contains "Custom". The
			// check is case-sensitive because it uses a binary compare.
			foreach (Glass pane in glass)
			{
				if (Strings.InStr(pane.Questions["Grille Division Type"].CurrentStringValue, "Custom", CompareMethod.Binary) > 0)
				{
					hasCustomDivision = true;
				}
			}
			// The pattern joinery is read from the first pane so that ReorderGlass can be decided.
			// It is read again for each pane inside the main loop.
			if (glass.Count > 0)
			{
				JoineryI = GetPatternJoineryType(glass[0]);
			}
			// The list is saved before reordering, so OrigWindowGlassList keeps the order the
			// panes had on entry.
			OrigWindowGlassList = glass;
			if (JoineryI.ReorderGlass)
			{
				ReorderGlass(false);
			}
			// The loop only runs SetStandardPrairieNum once, and only when no pane uses a custom
			// division. The break stops it after the first pane, and when a pane is custom the
			// body does nothing.
			foreach (Glass pane in glass)
			{
				if (!hasCustomDivision)
				{
					SetStandardPrairieNum();
					break;
				}
			}
			ValidateGAIandGlass();
			if (Grilleapp != null)
			{
				foreach (Glass pane in glass)
				{
					// thickness is the application's bar thickness. Most of the offset, leg and
					// springline maths below moves by half of this value.
					thickness = Grilleapp.BarThickness;
					// A pane with no facing takes the window's facing, unless the window has both
					// a right and a left facing. In that case the pane's facing stays unset.
					if (Information.IsNothing(pane.GlassFacing) && window.Facing != FacingTypes.HasRightAndLeftFacing)
					{
						pane.GlassFacing = window.Facing;
					}
					// Any limitation text left from an earlier layout is cleared, so
					// AddPatternLimitation calls below start from an empty message.
					if (pane.Questions["Pattern Limitations"] != null)
					{
						pane.Questions["Pattern Limitations"].CurrentStringValue = null;
					}
					glassBars = new GrilleBarList();
					SetVisibility(pane);
					// The joinery is fetched again for this pane. Its surround and coping fields
					// are changed below, and those changes apply to this pane's fetch only.
					JoineryI = GetPatternJoineryType(pane);
					// A pane whose division type is "None" skips all bar building. It still gets
					// CalcNumLites at the end of the loop.
					if (Operators.CompareString(pane.Questions["Grille Division Type"].CurrentStringValue, "None", false) != 0)
					{
						DivisionStartPointEnum startPoint = JoineryI.DivisionStartPoint;
						DivisionType endPoint = JoineryI.DivisionEndPoint;
						float midX = 0f;
						float midY = 0f;
						double barAngle = 0.0;
						// When "Custom Specify Type" is visible, its answer replaces the joinery's
						// start and end points. The OS Unit choice sets the start to OS_Frame, and
						// the two "CL" choices set the end to the centre line.
						if (pane.Questions["Custom Specify Type"].Visible)
						{
							string specifyType = pane.Questions["Custom Specify Type"].CurrentStringValue;
							if (Operators.CompareString(specifyType, "CL Coordinates from Glass", false) == 0)
							{
								startPoint = DivisionStartPointEnum.Based_From_Glass;
								endPoint = DivisionType.CenterLine;
							}
							else if (Operators.CompareString(specifyType, "CL Coordinates from OS Unit", false) == 0)
							{
								startPoint = DivisionStartPointEnum.Based_From_OS_Frame;
								endPoint = DivisionType.CenterLine;
							}
							else if (Operators.CompareString(specifyType, "Daylight Opening", false) == 0)
							{
								startPoint = DivisionStartPointEnum.Based_From_DaylightOpening;
								endPoint = DivisionType.DaylightOpening;
							}
							else if (Operators.CompareString(specifyType, "CL Coordinates from Daylight Opening", false) == 0)
							{
								startPoint = DivisionStartPointEnum.Based_From_DaylightOpening;
								endPoint = DivisionType.CenterLine;
							}
						}
						// The support-bar type and the DO start and size are fetched before
						// anything is drawn. doStartX, doStartY, doWidth and doHeight define the
						// box that legs and supports below are clipped to.
						SupportBarsValid supportBarType = GetsupportBarType(pane, ref JoineryI);
						GetDOWidth(pane, window, ref doStartX, ref doWidth, ref JoineryI);
						GetDOHeight(pane, window, ref doStartY, ref doHeight, ref JoineryI);
						// An OS_Frame start has no segment list of its own. It borrows the glass
						// segments when the joinery itself starts from glass, and the DO segments
						// otherwise.
						if (startPoint == DivisionStartPointEnum.Based_From_DaylightOpening)
						{
							divisionSegments = pane.DOSegments;
						}
						else if (startPoint == DivisionStartPointEnum.Based_From_Glass)
						{
							divisionSegments = pane.GlassSegments;
						}
						else if (startPoint == DivisionStartPointEnum.Based_From_OS_Frame)
						{
							if (JoineryI.DivisionStartPoint == DivisionStartPointEnum.Based_From_Glass)
							{
								divisionSegments = pane.GlassSegments;
							}
							else
							{
								divisionSegments = pane.DOSegments;
							}
						}
						GrilleBarList interiorSurround = new GrilleBarList();
						SegmentList surroundSegments = new SegmentList();
						// With a surround, each of the exterior, internal and interior grilles
						// moves its coping offsets into its surround offsets and then zeroes them.
						// This stops the coping from being applied twice. surroundSegments is
						// passed by ref to every DrawSurround call and collects the segments they
						// add.
						bool hasSurround = UnitHasSurround(ref JoineryI);
						if (hasSurround)
						{
							surroundSegments = new SegmentList();
							exteriorSurround = null;
							internalSurround = null;
							if (JoineryI.ExteriorGrilles.SurroundSettings.HasSurround)
							{
								// For exterior and internal grilles the surround offsets are
								// replaced by the coping offsets. The interior grilles below add
								// the coping to their existing offsets instead.
								JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.ExteriorGrilles.CopingOffsetHead;
								JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.ExteriorGrilles.CopingOffsetSide;
								JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.ExteriorGrilles.CopingOffsetSill;
								JoineryI.ExteriorGrilles.CopingOffsetSill = 0f;
								JoineryI.ExteriorGrilles.CopingOffsetSide = 0f;
								JoineryI.ExteriorGrilles.CopingOffsetHead = 0f;
								switch (JoineryI.ExteriorGrilles.CopingStartPoint)
								{
								// When coping is measured from the glass, the surround width is
								// added to each offset so the offset reaches the inner edge of the
								// surround. For example, a head coping of 1 and a surround width
								// of 0.5 give a head offset of 1.5.
								case DivisionStartPointEnum.Based_From_Glass:
									JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO + JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadWidth;
									JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO + JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideWidth;
									JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO + JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillWidth;
									break;
								}
								exteriorSurround = DrawSurround(pane, JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO, JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO, JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO, JoineryI.ExteriorGrilles.SurroundSettings.SurroundSillWidth, JoineryI.ExteriorGrilles.SurroundSettings.SurroundSideWidth, JoineryI.ExteriorGrilles.SurroundSettings.SurroundHeadWidth, ref surroundSegments, JoineryI.ExteriorGrilles.CopingStartPoint);
							}
							if (JoineryI.InternalGrilles.SurroundSettings.HasSurround)
							{
								JoineryI.InternalGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.InternalGrilles.CopingOffsetHead;
								JoineryI.InternalGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.InternalGrilles.CopingOffsetSide;
								JoineryI.InternalGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.InternalGrilles.CopingOffsetSill;
								JoineryI.InternalGrilles.CopingOffsetSill = 0f;
								JoineryI.InternalGrilles.CopingOffsetSide = 0f;
								JoineryI.InternalGrilles.CopingOffsetHead = 0f;
								switch (JoineryI.InternalGrilles.CopingStartPoint)
								{
								case DivisionStartPointEnum.Based_From_Glass:
									JoineryI.InternalGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.InternalGrilles.SurroundSettings.SurroundHeadOffsetfromDLO + JoineryI.InternalGrilles.SurroundSettings.SurroundHeadWidth;
									JoineryI.InternalGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.InternalGrilles.SurroundSettings.SurroundSideOffsetfromDLO + JoineryI.InternalGrilles.SurroundSettings.SurroundSideWidth;
									JoineryI.InternalGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.InternalGrilles.SurroundSettings.SurroundSillOffsetfromDLO + JoineryI.InternalGrilles.SurroundSettings.SurroundSillWidth;
									break;
								}
								internalSurround = DrawSurround(pane, JoineryI.InternalGrilles.SurroundSettings.SurroundSillOffsetfromDLO, JoineryI.InternalGrilles.SurroundSettings.SurroundSideOffsetfromDLO, JoineryI.InternalGrilles.SurroundSettings.SurroundHeadOffsetfromDLO, JoineryI.InternalGrilles.SurroundSettings.SurroundSillWidth, JoineryI.InternalGrilles.SurroundSettings.SurroundSideWidth, JoineryI.InternalGrilles.SurroundSettings.SurroundHeadWidth, ref surroundSegments, JoineryI.InternalGrilles.CopingStartPoint);
							}
							JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO + JoineryI.InteriorGrilles.CopingOffsetHead;
							JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO + JoineryI.InteriorGrilles.CopingOffsetSide;
							JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO + JoineryI.InteriorGrilles.CopingOffsetSill;
							JoineryI.InteriorGrilles.CopingOffsetSill = 0f;
							JoineryI.InteriorGrilles.CopingOffsetSide = 0f;
							JoineryI.InteriorGrilles.CopingOffsetHead = 0f;
							switch (JoineryI.InteriorGrilles.CopingStartPoint)
							{
							case DivisionStartPointEnum.Based_From_Glass:
								JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO + JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadWidth;
								JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO + JoineryI.InteriorGrilles.SurroundSettings.SurroundSideWidth;
								JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO = JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO + JoineryI.InteriorGrilles.SurroundSettings.SurroundSillWidth;
								break;
							}
							// The interior surround is always drawn once from the DO. When the
							// interior grilles draw bars to cut length, it is drawn again from the
							// interior coping start point and that result replaces the first.
							interiorSurround = DrawSurround(pane, JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO, JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO, JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO, JoineryI.InteriorGrilles.SurroundSettings.SurroundSillWidth, JoineryI.InteriorGrilles.SurroundSettings.SurroundSideWidth, JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadWidth, ref surroundSegments, DivisionStartPointEnum.Based_From_DaylightOpening);
							if (JoineryI.InteriorGrilles.DrawGrilleBars & JoineryI.InteriorGrilles.DrawToCutLength)
							{
								interiorSurround = DrawSurround(pane, JoineryI.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO, JoineryI.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO, JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadOffsetfromDLO, JoineryI.InteriorGrilles.SurroundSettings.SurroundSillWidth, JoineryI.InteriorGrilles.SurroundSettings.SurroundSideWidth, JoineryI.InteriorGrilles.SurroundSettings.SurroundHeadWidth, ref surroundSegments, JoineryI.InteriorGrilles.CopingStartPoint);
							}
							// When the interior grilles have no surround of their own, their
							// surround bars keep their geometry but lose their segments. This only
							// happens in the branch where some grille layer has a surround.
							if (!JoineryI.InteriorGrilles.SurroundSettings.HasSurround)
							{
								foreach (GrilleBar surroundBar in interiorSurround)
								{
									surroundBar.GrilleBarSegments.Clear();
								}
							}
							if (interiorSurround != null)
							{
								// The exterior and internal surround segments are copied onto the
								// matching interior bars, pair by pair by index. This only happens
								// when the two lists have the same number of bars, so an uneven
								// pair copies nothing.
								if (exteriorSurround != null && exteriorSurround.Count == interiorSurround.Count)
								{
									for (int index = 0; index <= exteriorSurround.Count - 1; index++)
									{
										GrilleBar interiorBar = interiorSurround[index];
										GrilleBar exteriorBar = exteriorSurround[index];
										if (interiorBar != null && exteriorBar != null)
										{
											interiorBar.GrilleBarSegmentsAirSpace.AddRange(exteriorBar.GrilleBarSegments);
										}
									}
								}
								if (internalSurround != null && internalSurround.Count == interiorSurround.Count)
								{
									for (int index = 0; index <= internalSurround.Count - 1; index++)
									{
										GrilleBar interiorBar = interiorSurround[index];
										GrilleBar internalBar = internalSurround[index];
										if (interiorBar != null && internalBar != null)
										{
											interiorBar.GrilleBarSegmentsInternal.AddRange(internalBar.GrilleBarSegments);
										}
									}
								}
							}
							if (surroundSegments.Count > 0)
							{
								doGlass = new Glass();
								float surroundStartX = doGlass.DOStartX;
								float surroundStartY = doGlass.DOStartY;
								float surroundWidth = doGlass.DOWidth;
								float surroundHeight = doGlass.DOHeight;
								GetOAValues(surroundSegments, ref surroundStartX, ref surroundStartY, ref surroundWidth, ref surroundHeight);
								doGlass.DOHeight = surroundHeight;
								doGlass.DOWidth = surroundWidth;
								doGlass.DOStartY = surroundStartY;
								doGlass.DOStartX = surroundStartX;
								doGlass.GlassFacing = pane.GlassFacing;
								doGlass.GlassSegments = pane.GlassSegments;
								doGlass.GlassShape = pane.GlassShape;
								doGlass.Height = pane.Height;
								doGlass.StartX = pane.StartX;
								doGlass.StartY = pane.StartY;
								doGlass.Width = pane.Width;
								doGlass.DOSegments = surroundSegments;
							}
						}
						else if (JoineryI.InteriorGrilles.DrawToCutLength)
						{
							GetCutLengthGlass(pane, ref JoineryI.InteriorGrilles);
							doGlass = JoineryI.InteriorGrilles.Glass;
						}
						// The internal layer needs both a positive bar thickness and cut-length
						// drawing before regionGlass is replaced. The exterior cut-length glass is
						// always computed.
						if (JoineryI.InternalGrilles.BarThickness > 0f & JoineryI.InternalGrilles.DrawToCutLength)
						{
							GetCutLengthGlass(pane, ref JoineryI.InternalGrilles);
							regionGlass = JoineryI.InternalGrilles.Glass;
						}
						GetCutLengthGlass(pane, ref JoineryI.ExteriorGrilles);
						string verticalBars = pane.Questions["Vertical Bars"].CurrentStringValue;
						string horizontalBars = pane.Questions["Horizontal Bars"].CurrentStringValue;
						// The ladder counts decide how many offsets GetOffsets returns for each
						// side. Each offset array must hold at least as many entries as its count,
						// because the ladder loop indexes them directly.
						GetLadderCount(pane, ref ladderCounts);
						GetOffsets(pane, divisionSegments, ladderCounts, startPoint, endPoint, ref offsets, ref extraOffsets);
						float[] headOffsets = offsets.HeadOffsets;
						float[] sillOffsets = offsets.SillOffsets;
						float[] leftOffsets = offsets.LeftOffsets;
						float[] rightOffsets = offsets.RightOffsets;
						bool bringHorizontal = false;
						// Horizontal bars are brought through when this pane answers "Yes" and the
						// question is visible on the first pane. When all DOs are the same, every
						// pane after the first brings them through regardless.
						if (pane.Questions["Bring Horizontal Bars Through"] != null && Operators.CompareString(pane.Questions["Bring Horizontal Bars Through"].CurrentStringValue, "Yes", false) == 0 & glass[0].Questions["Bring Horizontal Bars Through"].Visible)
						{
							bringHorizontal = true;
						}
						if (JoineryI.AllDOsSame && pane != glass[0])
						{
							bringHorizontal = true;
						}
						if (bringHorizontal)
						{
							previousHorizontalBars = GetPreviousHorizontalGrilleBars(pane);
						}
						bool bringVertical = false;
						// Vertical bars are brought through on "Yes" or "Custom Aligned" when the
						// question is visible on this pane. "Custom Aligned" takes the earlier
						// panes' points through GetPreviousPoints instead of their vertical bars.
						if (pane.Questions["Bring Vertical Bars Through"] != null && (Operators.CompareString(pane.Questions["Bring Vertical Bars Through"].CurrentStringValue, "Yes", false) == 0 | Operators.CompareString(pane.Questions["Bring Vertical Bars Through"].CurrentStringValue, "Custom Aligned", false) == 0) & pane.Questions["Bring Vertical Bars Through"].Visible)
						{
							bringVertical = true;
						}
						if (JoineryI.AllDOsSame && pane != glass[0])
						{
							bringVertical = true;
						}
						if (bringVertical)
						{
							if (pane.Questions["Bring Vertical Bars Through"] != null && Operators.CompareString(pane.Questions["Bring Vertical Bars Through"].CurrentStringValue, "Custom Aligned", false) == 0)
							{
								previousVerticalBars = GetPreviousPoints(pane);
							}
							else
							{
								previousVerticalBars = GetPreviousVerticalGrilleBars(pane);
							}
						}
						// matchSizing only turns on for rectangular panes with DO sizing. It is
						// never reset inside the loop, so once one pane sets it, it stays true for
						// the panes after it.
						if (JoineryI.BringThroughOption == BringThroughOptions.MustMatchAnyGDT)
						{
							if (pane.GlassShape == WindowTypes.Rectangle && JoineryI.DOSizing)
							{
								matchSizing = true;
							}
						}
						if (Strings.InStr(pane.Questions["Grille Division Type"].CurrentStringValue, "Typical", CompareMethod.Binary) > 0 && JoineryI.BringThroughOption == BringThroughOptions.MustMatch)
						{
							if (pane.GlassShape == WindowTypes.Rectangle && JoineryI.DOSizing)
							{
								matchSizing = true;
							}
						}
						// This runs when horizontal bars are brought through, or when vertical
						// bars are brought through with matched sizing, and in both cases only
						// when the DOs are not all the same. The first sill offset is used, or the
						// first head offset when there are no sill offsets.
						if (bringHorizontal | bringVertical & matchSizing && !JoineryI.AllDOsSame)
						{
							if (sillOffsets != null && sillOffsets.Length > 0)
							{
								horizontalDO = sillOffsets[0];
							}
							else if (headOffsets != null && headOffsets.Length > 0)
							{
								horizontalDO = headOffsets[0];
							}
							question = pane.Questions["Horizontal Bar Daylight Opening"];
							if (question != null)
							{
								// The offset is adjusted for the start and end points and then
								// stored negated and locked. For example, a sill offset of -4 with
								// a LightSpeedWidthOffset of 0.25 and a DaylightOpening end with
								// thickness 0.75 gives -3.375, and 3.375 is stored.
								switch (startPoint)
								{
								case DivisionStartPointEnum.Based_From_DaylightOpening:
								case DivisionStartPointEnum.Based_From_Glass:
									horizontalDO += JoineryI.LightSpeedWidthOffset;
									break;
								}
								if (endPoint == DivisionType.DaylightOpening)
								{
									horizontalDO += thickness / 2f;
								}
								question.CurrentFloatValue = -horizontalDO;
								question.Locked = true;
							}
						}
						// This mirrors the horizontal block for the vertical daylight-opening
						// question. It uses the first left offset, or the first right offset when
						// there are none.
						if (bringVertical | bringHorizontal & matchSizing && !JoineryI.AllDOsSame)
						{
							if (leftOffsets != null && leftOffsets.Length > 0)
							{
								verticalDO = leftOffsets[0];
							}
							else if (rightOffsets != null && rightOffsets.Length > 0)
							{
								verticalDO = rightOffsets[0];
							}
							question = pane.Questions["Vertical Bar Daylight Opening"];
							if (question != null)
							{
								switch (startPoint)
								{
								case DivisionStartPointEnum.Based_From_DaylightOpening:
								case DivisionStartPointEnum.Based_From_Glass:
									verticalDO += JoineryI.LightSpeedWidthOffset;
									break;
								}
								if (endPoint == DivisionType.DaylightOpening)
								{
									verticalDO += thickness / 2f;
								}
								question.CurrentFloatValue = -verticalDO;
								question.Locked = true;
							}
						}
						// The locked daylight-opening answers can change both visibility and
						// offsets. So the offsets are fetched again and all four arrays are
						// reloaded before any bar is placed.
						if (bringHorizontal | bringVertical)
						{
							SetVisibility(pane);
							GetOffsets(pane, divisionSegments, ladderCounts, startPoint, endPoint, ref offsets, ref extraOffsets);
							headOffsets = offsets.HeadOffsets;
							sillOffsets = offsets.SillOffsets;
							leftOffsets = offsets.LeftOffsets;
							rightOffsets = offsets.RightOffsets;
						}
						SegmentList doSegments = new SegmentList();
						// The component segments come from the joinery's own division start point,
						// not from the custom-overridden startPoint. Any start other than DO or
						// OS_Frame uses the glass segments.
						switch (JoineryI.DivisionStartPoint)
						{
						case DivisionStartPointEnum.Based_From_DaylightOpening:
							doSegments = pane.DOSegments;
							break;
						case DivisionStartPointEnum.Based_From_OS_Frame:
							doSegments = pane.DOSegments;
							break;
						default:
							doSegments = pane.GlassSegments;
							break;
						}
						CompSegment[] compSegments = GetCompSegments(doSegments, pane.GlassShape, pane.GlassFacing);
						CompSettings settings = default(CompSettings);
						// The segments are first sized with zeroed settings to give the baseline.
						// Every ladder rung below resizes them from this baseline with its own
						// offsets.
						compSegments = CalcCompLengths(ref compSegments, ref settings);
						GrilleBarList supportBars = new GrilleBarList();
						Dictionary<CompSegment, CompSegment[]> supportSegments = new Dictionary<CompSegment, CompSegment[]>();
						// Two passes run over the segments. Pass 0 handles sill and head-type
						// segments for horizontal bars, and pass 1 handles left and right sides
						// for vertical bars. Head bars from pass 0 therefore exist before a split
						// sill or a Frank layout needs them.
						int pass = 0;
						do
						{
							int lastSegment = Information.UBound(compSegments, 1);
							for (int segIndex = 0; segIndex <= lastSegment; segIndex++)
							{
								bool include = false;
								if (pass == 0)
								{
									// In pass 0 a sill segment is used when the horizontal answer
									// contains "Bottom" or "Center". Any head-type segment is used
									// when it contains "Top", and side segments are skipped.
									switch (compSegments[segIndex].Orientation)
									{
									case CSOrientation.Sill:
										if ((Strings.InStr(horizontalBars, "Bottom", CompareMethod.Binary) > 0) | (Strings.InStr(horizontalBars, "Center", CompareMethod.Binary) > 0))
										{
											include = true;
										}
										break;
									case CSOrientation.LeftSide:
									case CSOrientation.RightSide:
										break;
									default:
										if (Strings.InStr(horizontalBars, "Top", CompareMethod.Binary) > 0)
										{
											include = true;
										}
										break;
									}
								}
								else if (pass == 1)
								{
									// In pass 1 the left side is used for "Left" or "Center" and
									// the right side for "Right". Head and sill segments have no
									// case here, so they are skipped.
									switch (compSegments[segIndex].Orientation)
									{
									case CSOrientation.LeftSide:
										if ((Strings.InStr(verticalBars, "Left", CompareMethod.Binary) > 0) | (Strings.InStr(verticalBars, "Center", CompareMethod.Binary) > 0))
										{
											include = true;
										}
										break;
									case CSOrientation.RightSide:
										if (Strings.InStr(verticalBars, "Right", CompareMethod.Binary) > 0)
										{
											include = true;
										}
										break;
									}
								}
								if (!include)
								{
									continue;
								}
								// All five offsets are zeroed for each segment. Only the offset
								// for this segment's orientation is then set for each rung, so the
								// other sides stay at their baseline.
								settings.HeadO = 0f;
								settings.SideO = 0f;
								settings.LeftSideO = 0f;
								settings.RightSideO = 0f;
								settings.SillO = 0f;
								int ladderCount = 0;
								switch (compSegments[segIndex].Orientation)
								{
								case CSOrientation.Head:
								case CSOrientation.LeftStepHead:
								case CSOrientation.RightStepHead:
									ladderCount = ladderCounts.Head;
									break;
								case CSOrientation.LeftSide:
									ladderCount = ladderCounts.LeftSide;
									break;
								case CSOrientation.RightSide:
									ladderCount = ladderCounts.RightSide;
									break;
								case CSOrientation.Sill:
									ladderCount = ladderCounts.Sill;
									break;
								}
								// ladderCount becomes the last rung index. A count of 3 runs rungs
								// 0, 1 and 2, and a count of 0 gives -1, so no rung runs for that
								// side.
								ladderCount--;
								for (int ladder = 0; ladder <= ladderCount; ladder++)
								{
									switch (compSegments[segIndex].Orientation)
									{
									case CSOrientation.Head:
									case CSOrientation.LeftStepHead:
									case CSOrientation.RightStepHead:
										settings.HeadO = headOffsets[ladder];
										break;
									case CSOrientation.LeftSide:
										settings.LeftSideO = leftOffsets[ladder];
										break;
									case CSOrientation.RightSide:
										settings.RightSideO = rightOffsets[ladder];
										break;
									case CSOrientation.Sill:
										settings.SillO = sillOffsets[ladder];
										break;
									}
									// On a half round with legs, the head offset is copied to all
									// side offsets so the arc and its legs move inward together.
									if (compSegments[segIndex].Orientation == CSOrientation.Head)
									{
										if (pane.GlassShape == WindowTypes.HalfRoundWithLegs)
										{
											settings.SideO = settings.HeadO;
											settings.LeftSideO = settings.SideO;
											settings.RightSideO = settings.SideO;
										}
									}
									// Once any support bar exists, the first negative side offset,
									// checked in the order SideO, LeftSideO, RightSideO, replaces
									// the head offset.
									if (supportBars.Count > 0)
									{
										if (settings.SideO < 0f)
										{
											settings.HeadO = settings.SideO;
										}
										else if (settings.LeftSideO < 0f)
										{
											settings.HeadO = settings.LeftSideO;
										}
										else if (settings.RightSideO < 0f)
										{
											settings.HeadO = settings.RightSideO;
										}
									}
									// sizedSegments is the outline resized for this rung's
									// offsets. Only sized segments with the same orientation as
									// the current segment are turned into bars.
									CompSegment[] sizedSegments = CalcCompLengths(ref compSegments, ref settings);
									int lastSized = Information.UBound(sizedSegments, 1);
									for (int sizedIndex = 0; sizedIndex <= lastSized; sizedIndex++)
									{
										if (sizedSegments[sizedIndex].Orientation != compSegments[segIndex].Orientation)
										{
											continue;
										}
										// An arc matches when both segments have an OS radius and
										// their centres lie within 0.03125 of each other on both
										// axes.
										if (sizedSegments[sizedIndex].OSRadius > 0f & compSegments[segIndex].OSRadius > 0f)
										{
											if (Math.Abs(sizedSegments[sizedIndex].RadSeg.CenterX - compSegments[segIndex].RadSeg.CenterX) < 0.03125 & Math.Abs(sizedSegments[sizedIndex].RadSeg.CenterY - compSegments[segIndex].RadSeg.CenterY) < 0.03125)
											{
												// A fresh, unsized copy of the segments gets the
												// rung's head offset plus the radius difference
												// between the baseline segment and the fresh one.
												// This sizes the arc from the raw outline. The
												// difference is only added when both arrays have the
												// same upper bound and both entries have a radius
												// segment.
												CompSegment[] radiusSegments = GetCompSegments(doSegments, pane.GlassShape, pane.GlassFacing);
												radiusSettings.HeadO = settings.HeadO;
												if (Information.UBound(compSegments, 1) == Information.UBound(radiusSegments, 1))
												{
													if (compSegments[segIndex].RadSeg == null & compSegments[segIndex].Seg != null)
													{
														compSegments[segIndex].RadSeg = (RadiusSegment)compSegments[segIndex].Seg;
													}
													if (radiusSegments[segIndex].RadSeg == null & radiusSegments[segIndex].Seg != null)
													{
														radiusSegments[segIndex].RadSeg = (RadiusSegment)radiusSegments[segIndex].Seg;
													}
													if (compSegments[segIndex].RadSeg != null & radiusSegments[segIndex].RadSeg != null)
													{
														radiusSettings.HeadO += compSegments[segIndex].RadSeg.Radius - radiusSegments[segIndex].RadSeg.Radius;
													}
												}
												if (compSegments[segIndex].Orientation == CSOrientation.Head)
												{
													if (pane.GlassShape == WindowTypes.HalfRoundWithLegs)
													{
														settings.SideO = settings.HeadO;
														settings.LeftSideO = settings.SideO;
														settings.RightSideO = settings.SideO;
													}
												}
												CompSegment[] sizedRadiusSegments = CalcCompLengths(ref radiusSegments, ref radiusSettings);
												try
												{
													CompSegment arcSegment = sizedRadiusSegments[sizedIndex];
													// When the radius sizing returns a different number
													// of segments and has no arc at segIndex, the arc is
													// looked up by matching RadSeg. If several match,
													// the last match wins.
													if (sizedRadiusSegments.Length != sizedSegments.Length && sizedRadiusSegments[segIndex].RadSeg == null)
													{
														int lastRadius = Information.UBound(sizedRadiusSegments, 1);
														for (int radiusIndex = 0; radiusIndex <= lastRadius; radiusIndex++)
														{
															if (sizedRadiusSegments[radiusIndex].RadSeg != null && sizedRadiusSegments[radiusIndex].RadSeg == sizedSegments[segIndex].RadSeg)
															{
																arcSegment = sizedRadiusSegments[radiusIndex];
															}
														}
													}
													// The start and end angles are measured from the arc
													// centre. Half the sweep between them is added to
													// endAngle, and that result is the angle handed to
													// GetRadiusGrilleBar in the quarter-round,
													// half-round-with-legs and default cases.
													float startAngle = (float)GetAngle(arcSegment.RadSeg.CenterX, arcSegment.RadSeg.CenterY, arcSegment.StartPoint.X, arcSegment.StartPoint.Y);
													float endAngle = (float)GetAngle(arcSegment.RadSeg.CenterX, arcSegment.RadSeg.CenterY, arcSegment.EndPoint.X, arcSegment.EndPoint.Y);
													if (startAngle > endAngle)
													{
														halfSweep = (startAngle - endAngle) / 2f;
													}
													else if (endAngle > startAngle)
													{
														halfSweep = (endAngle - startAngle) / 2f;
													}
													endAngle += halfSweep;
													WindowTypes glassShape = pane.GlassShape;
													GrilleBarList arcBars = new GrilleBarList();
													switch (glassShape)
													{
													// A gothic arc is drawn from its start point to the
													// centre when it lies left of the centre. Otherwise
													// it is drawn from its end point to a point mirrored
													// across that end. For example, an end X of 30 and a
													// centre X of 20 give a mirror X of 40.
													case WindowTypes.Gothic:
														if (arcSegment.StartPoint.X < sizedSegments[segIndex].RadSeg.CenterX)
														{
															arcBars.AddRange(GetGothicGrilleBar(arcSegment.StartPoint.X, arcSegment.StartPoint.Y, sizedSegments[segIndex].RadSeg.CenterX, sizedSegments[segIndex].RadSeg.CenterY, Grilleapp.BarThickness, Glass.Direction.Left, Glass.Gothic.Flat, pane, doGlass, regionGlass, ref JoineryI));
														}
														else
														{
															float mirrorX = arcSegment.EndPoint.X + (arcSegment.EndPoint.X - sizedSegments[segIndex].RadSeg.CenterX);
															arcBars.AddRange(GetGothicGrilleBar(arcSegment.EndPoint.X, arcSegment.EndPoint.Y, mirrorX, sizedSegments[segIndex].RadSeg.CenterY, Grilleapp.BarThickness, Glass.Direction.Right, Glass.Gothic.Flat, pane, doGlass, regionGlass, ref JoineryI));
														}
														break;
													case WindowTypes.GothicWithLegs:
													{
														// The leg position comes from the last, innermost
														// left offset, measured from the glass or the DO
														// edge. It moves half a bar inward for centre-line
														// or DO end points.
														float legOffset = leftOffsets[Information.UBound(leftOffsets, 1)];
														float legX;
														if (startPoint == DivisionStartPointEnum.Based_From_Glass)
														{
															legX = pane.StartX - legOffset;
														}
														else
														{
															legX = pane.DOStartX - legOffset;
														}
														switch (endPoint)
														{
														case DivisionType.CenterLine:
														case DivisionType.DaylightOpening:
															legX += thickness / 2f;
															break;
														}
														GrilleBar leftLeg = GetGenericLineGrilleBar(legX - thickness / 2f, doStartY, legX - thickness / 2f, doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
														// The right leg mirrors the left across the window:
														// x becomes 2·window.StartX + window.Width − x. For
														// example, with StartX 0 and width 40, a left leg at
														// 3 gives a right leg at 37.
														GrilleBar rightLeg = GetGenericLineGrilleBar(2f * window.StartX + window.Width - (legX - thickness / 2f), doStartY, 2f * window.StartX + window.Width - (legX - thickness / 2f), doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
														float barShift = -(Grilleapp.BarThickness / 2f);
														GrilleBar springBar;
														// The first springline bar goes into supportBars so
														// that later bars can stop against it. With full
														// supports it spans the pane. Otherwise it runs only
														// from the DO edge to the arc on that side, shifted
														// half a bar above the springline.
														if (supportBarType == SupportBarsValid.FullSupports)
														{
															springBar = GetLineGrilleBar((pane.DOStartX + pane.DOWidth) / 2f, sizedRadiusSegments[0].EndPoint.Y, 0f, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI);
														}
														else if (arcSegment.StartPoint.X < sizedSegments[segIndex].RadSeg.CenterX)
														{
															springBar = GetGenericLineGrilleBar(pane.DOStartX, sizedRadiusSegments[0].EndPoint.Y - barShift, (float)(arcSegment.StartPoint.X + Grilleapp.BarThickness / 2f), sizedRadiusSegments[0].EndPoint.Y - barShift, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI);
															springBar.GrilleBarType = GrilleBarTypes.HorizontalLine;
															springBar.StartTouch = true;
															springBar.EndTouch = false;
														}
														else
														{
															springBar = GetGenericLineGrilleBar((float)(arcSegment.EndPoint.X - Grilleapp.BarThickness / 2f), sizedRadiusSegments[0].EndPoint.Y - barShift, pane.DOStartX + pane.DOWidth, sizedRadiusSegments[0].EndPoint.Y - barShift, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI);
															springBar.GrilleBarType = GrilleBarTypes.HorizontalLine;
															springBar.StartTouch = false;
															springBar.EndTouch = true;
														}
														supportBars.Add(springBar);
														barShift = Grilleapp.BarThickness / 2f;
														springBar = null;
														// A second springline bar is only built when the
														// radius sizing does not have exactly three
														// segments. It stops at the leg on its side, or
														// spans the pane with full supports.
														if (Information.UBound(sizedRadiusSegments, 1) != 2)
														{
															if (supportBarType == SupportBarsValid.FullSupports)
															{
																springBar = GetLineGrilleBar((pane.DOStartX + pane.DOWidth) / 2f, sizedRadiusSegments[0].EndPoint.Y, 0f, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI);
															}
															else if (arcSegment.StartPoint.X < sizedSegments[segIndex].RadSeg.CenterX)
															{
																springBar = GetLineGrilleBar(doStartX, sizedRadiusSegments[0].EndPoint.Y - barShift, 0f, Grilleapp.BarThickness, true, leftLeg, pane, doGlass, regionGlass, ref JoineryI);
															}
															else
															{
																springBar = GetLineGrilleBar((float)(arcSegment.EndPoint.X + Grilleapp.BarThickness / 2f), sizedRadiusSegments[0].EndPoint.Y - barShift, 0f, Grilleapp.BarThickness, false, rightLeg, pane, doGlass, regionGlass, ref JoineryI);
															}
														}
														LineSegment springLine;
														// The arc is clipped at the springline when the
														// outline has five segments and the springline is
														// above the DO start. Otherwise it is clipped at the
														// DO start.
														if (Information.UBound(sizedSegments, 1) == 4 && sizedRadiusSegments[0].EndPoint.Y > pane.DOStartY)
														{
															springLine = new LineSegment(pane.DOStartX + pane.DOWidth, sizedRadiusSegments[0].EndPoint.Y, pane.DOStartX, sizedRadiusSegments[0].EndPoint.Y);
														}
														else
														{
															springLine = new LineSegment(pane.DOStartX + pane.DOWidth, pane.DOStartY, pane.DOStartX, pane.DOStartY);
														}
														if (springBar != null)
														{
															// The second springline bar is kept only on the last
															// rung, and only when its gap above the DO start is
															// more than MinDistance. When bottom bars are
															// chosen, the horizontal daylight-opening value is
															// also taken off that gap.
															bool clearWithBottom = Strings.InStr(pane.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) > 0 && springBar.DrawStartY - Grilleapp.BarThickness - doStartY - pane.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue > Grilleapp.MinDistance;
															bool clearWithoutBottom = Strings.InStr(pane.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) == 0 && springBar.DrawStartY - Grilleapp.BarThickness - doStartY > Grilleapp.MinDistance;
															if ((clearWithBottom | clearWithoutBottom) && ladder == ladderCount)
															{
																glassBars.Add(springBar);
															}
														}
														if (arcSegment.StartPoint.X < sizedSegments[segIndex].RadSeg.CenterX)
														{
															arcBars.AddRange(GetGothicGrilleBar(arcSegment.StartPoint.X, arcSegment.StartPoint.Y, sizedSegments[segIndex].RadSeg.CenterX, sizedSegments[segIndex].RadSeg.CenterY, Grilleapp.BarThickness, Glass.Direction.Left, Glass.Gothic.Flat, springLine, pane, doGlass, regionGlass, ref JoineryI));
														}
														else
														{
															float mirrorX = arcSegment.EndPoint.X + (arcSegment.EndPoint.X - sizedSegments[segIndex].RadSeg.CenterX);
															arcBars.AddRange(GetGothicGrilleBar(arcSegment.EndPoint.X, arcSegment.EndPoint.Y, mirrorX, sizedSegments[segIndex].RadSeg.CenterY, Grilleapp.BarThickness, Glass.Direction.Right, Glass.Gothic.Flat, springLine, pane, doGlass, regionGlass, ref JoineryI));
														}
														break;
													}
													case WindowTypes.QuarterRound:
													case WindowTypes.QuarterRoundWithLegs:
													{
														// The quarter-round arc needs supports when it has
														// bar problems, when the shape is a plain
														// QuarterRound, or when, with legs, the arc does not
														// reach the DO edge on its facing side.
														bool drawSupports = false;
														GrilleBar radiusBar = GetRadiusGrilleBar(arcSegment.RadSeg.CenterX, arcSegment.RadSeg.CenterY, arcSegment.OSRadius, endAngle, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI);
														if (CheckBarProblems(pane, radiusBar))
														{
															drawSupports = true;
														}
														if (glassShape == WindowTypes.QuarterRound)
														{
															drawSupports = true;
														}
														if (pane.GlassFacing == FacingTypes.Left | pane.GlassFacing == FacingTypes.HasRightAndLeftFacing & window.Facing == FacingTypes.Left)
														{
															if (arcSegment.RadSeg.CenterX - window.StartX - (sizedSegments[sizedIndex].OSRadius - thickness / 2f) > doStartX - window.StartX)
															{
																drawSupports = true;
															}
														}
														else if (pane.GlassFacing == FacingTypes.Right | pane.GlassFacing == FacingTypes.HasRightAndLeftFacing & window.Facing == FacingTypes.Right && arcSegment.RadSeg.CenterX + sizedSegments[sizedIndex].OSRadius - thickness / 2f < doStartX + doWidth)
														{
															drawSupports = true;
														}
														if (drawSupports)
														{
															float radius;
															if (endPoint == DivisionType.DaylightOpening)
															{
																radius = sizedSegments[sizedIndex].OSRadius - thickness / 2f;
															}
															else
															{
																radius = sizedSegments[sizedIndex].OSRadius;
															}
															float centerY = sizedSegments[sizedIndex].RadSeg.CenterY;
															float leftOffset = leftOffsets[Information.UBound(leftOffsets, 1)];
															float rightOffset = rightOffsets[Information.UBound(rightOffsets, 1)];
															// The radius, and later the horizontal distance, are
															// rounded to 5 and then 4 decimals. This keeps float
															// noise from breaking the leg-to-circle intersection
															// test.
															radius = (float)Math.Round(Math.Round((double)radius, 5), 4);
															float legX;
															float horizontalDistance;
															float springY;
															GrilleBar supportBar;
															if (pane.GlassFacing == FacingTypes.Left | pane.GlassFacing == FacingTypes.HasRightAndLeftFacing & window.Facing == FacingTypes.Left)
															{
																if (startPoint == DivisionStartPointEnum.Based_From_Glass)
																{
																	legX = pane.StartX - leftOffset;
																}
																else
																{
																	legX = pane.DOStartX - leftOffset;
																}
																switch (endPoint)
																{
																case DivisionType.CenterLine:
																case DivisionType.DaylightOpening:
																	legX += thickness / 2f;
																	break;
																}
																horizontalDistance = sizedSegments[sizedIndex].RadSeg.CenterX - legX;
																horizontalDistance = (float)Math.Round(Math.Round((double)horizontalDistance, 5), 4);
																LineSegment legLine = new LineSegment(legX, doStartY, legX, doStartY + doHeight);
																// The springline is where the leg line meets a full
																// circle of radius minus half a bar. 6.2831855 is
																// 2π. When there is no intersection, it falls back
																// to Pythagoras: a radius of 10 and a horizontal
																// distance of 6 give a rise of 8 above centreY.
																RadiusSegment arcCircle = new RadiusSegment(radius - thickness / 2f, sizedSegments[sizedIndex].RadSeg.CenterX, centerY, 0f, 6.2831855f);
																GetLineRadiusConnectionPoints(legLine, arcCircle, ref leftConnection, ref leftConnectionEnd);
																if (!Information.IsNothing(leftConnection))
																{
																	springY = leftConnection.Y;
																}
																else
																{
																	float rise = (float)Math.Sqrt(Math.Pow((double)radius, 2.0) - Math.Pow((double)horizontalDistance, 2.0));
																	springY = rise + centerY;
																}
																springY -= thickness / 2f;
																GrilleBar legBar = GetGenericLineGrilleBar(legX + thickness / 2f, doStartY, legX + thickness / 2f, doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
																// Two supports are built at each side. The one at
																// springY plus a bar goes only into supportBars as a
																// stop for other bars. The one at springY plus the
																// customization adjust is drawn, and only on the
																// last rung.
																supportBar = GetLineGrilleBar(pane.DOStartX, springY + thickness, 0f, Grilleapp.BarThickness, true, legBar, pane, doGlass, regionGlass, ref JoineryI);
																supportBar.GrilleBarType = GrilleBarTypes.HorizontalLine;
																supportBar.StartTouch = true;
																supportBars.Add(supportBar);
																legBar = GetGenericLineGrilleBar(legX - thickness / 2f, doStartY, legX - thickness / 2f, doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
																supportBar = GetLineGrilleBar(pane.DOStartX, springY + JoineryI.SupportBarCustomization.QuarterRoundAboveSpringline_SupportBarAdjust, 0f, Grilleapp.BarThickness, true, legBar, pane, doGlass, regionGlass, ref JoineryI);
																supportBar.GrilleBarType = GrilleBarTypes.HorizontalLine;
																supportBar.StartTouch = true;
																if (ladder == ladderCount)
																{
																	glassBars.Add(supportBar);
																}
																// For ExtQuarterCircleTallSide, a second drawn
																// support is stopped by a leg mirrored across the
																// DO's vertical centre line: mirrorX = c + (c −
																// legX).
																if (JoineryI.VerticalSupportBarDivision == SupportBarDivision.ExtQuarterCircleTallSide & ladder == ladderCount)
																{
																	float mirrorX = pane.DOStartX + pane.DOWidth / 2f + (pane.DOStartX + pane.DOWidth / 2f - legBar.DrawStartX);
																	GrilleBar mirrorLeg = GetGenericLineGrilleBar(mirrorX, doStartY, mirrorX, doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
																	supportBar = GetLineGrilleBar(pane.DOStartX, springY + JoineryI.SupportBarCustomization.QuarterRoundAboveSpringline_SupportBarAdjust, 0f, Grilleapp.BarThickness, false, mirrorLeg, pane, doGlass, regionGlass, ref JoineryI);
																	glassBars.Add(supportBar);
																}
																float guideThickness = 0.01f;
																supportBar = GetLineGrilleBar(sizedRadiusSegments[0].EndPoint.X, springY + Grilleapp.BarThickness / 2f - guideThickness / 2f, 0f, guideThickness, pane, doGlass, regionGlass, ref JoineryI);
																radiusBar = GetRadiusGrilleBar(sizedSegments[sizedIndex].RadSeg.CenterX, sizedSegments[sizedIndex].RadSeg.CenterY, sizedSegments[sizedIndex].OSRadius, 2.3561945f, Grilleapp.BarThickness, true, supportBar, pane, doGlass, regionGlass, ref JoineryI);
															}
															else if (pane.GlassFacing == FacingTypes.Right | pane.GlassFacing == FacingTypes.HasRightAndLeftFacing & window.Facing == FacingTypes.Right)
															{
																if (startPoint == DivisionStartPointEnum.Based_From_Glass)
																{
																	legX = pane.StartX + pane.Width + rightOffset;
																}
																else
																{
																	legX = doStartX + doWidth + rightOffset;
																}
																switch (endPoint)
																{
																case DivisionType.CenterLine:
																case DivisionType.DaylightOpening:
																	legX -= thickness / 2f;
																	break;
																}
																// On the right facing the leg X is rounded except
																// for QuarterRoundWithLegs. When the rounded leg
																// misses the circle, the unrounded leg is tried
																// before falling back to Pythagoras.
																float unroundedLegX = legX;
																if (glassShape != WindowTypes.QuarterRoundWithLegs)
																{
																	legX = (float)Math.Round(Math.Round((double)legX, 5), 4);
																}
																horizontalDistance = legX - sizedSegments[sizedIndex].RadSeg.CenterX;
																horizontalDistance = (float)Math.Round(Math.Round((double)horizontalDistance, 5), 4);
																LineSegment legLine = new LineSegment(legX, doStartY, legX, doStartY + doHeight);
																RadiusSegment arcCircle = new RadiusSegment(radius - thickness / 2f, sizedSegments[sizedIndex].RadSeg.CenterX, centerY, 0f, 6.2831855f);
																GetLineRadiusConnectionPoints(legLine, arcCircle, ref rightConnection, ref rightConnectionEnd);
																if (!Information.IsNothing(rightConnection))
																{
																	springY = rightConnection.Y;
																}
																else
																{
																	legLine = new LineSegment(unroundedLegX, doStartY, unroundedLegX, doStartY + doHeight);
																	arcCircle = new RadiusSegment(radius - thickness / 2f, sizedSegments[sizedIndex].RadSeg.CenterX, centerY, 0f, 6.2831855f);
																	GetLineRadiusConnectionPoints(legLine, arcCircle, ref rightConnection, ref rightConnectionEnd);
																	if (!Information.IsNothing(rightConnection))
																	{
																		springY = rightConnection.Y;
																	}
																	else
																	{
																		float rise = (float)Math.Sqrt(Math.Pow((double)radius, 2.0) - Math.Pow((double)horizontalDistance, 2.0));
																		springY = rise + centerY;
																	}
																}
																springY -= thickness / 2f;
																GrilleBar legBar = GetGenericLineGrilleBar(legX - thickness / 2f, doStartY, legX - thickness / 2f, doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
																GrilleBar endSupportBar = GetLineGrilleBar(pane.DOStartX + pane.DOWidth, springY + thickness, 0f, Grilleapp.BarThickness, false, legBar, pane, doGlass, regionGlass, ref JoineryI);
																endSupportBar.StartTouch = false;
																endSupportBar.EndTouch = true;
																supportBars.Add(endSupportBar);
																legBar = GetGenericLineGrilleBar(legX + thickness / 2f, doStartY, legX + thickness / 2f, doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
																endSupportBar = GetLineGrilleBar(pane.DOStartX + pane.DOWidth, springY + JoineryI.SupportBarCustomization.QuarterRoundAboveSpringline_SupportBarAdjust, 0f, Grilleapp.BarThickness, false, legBar, pane, doGlass, regionGlass, ref JoineryI);
																endSupportBar.EndTouch = true;
																if (ladder == ladderCount)
																{
																	glassBars.Add(endSupportBar);
																}
																if (JoineryI.VerticalSupportBarDivision == SupportBarDivision.ExtQuarterCircleTallSide & ladder == ladderCount)
																{
																	float mirrorX = pane.DOStartX + pane.DOWidth / 2f + (pane.DOStartX + pane.DOWidth / 2f - legBar.DrawStartX);
																	GrilleBar mirrorLeg = GetGenericLineGrilleBar(mirrorX, doStartY, mirrorX, doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
																	supportBar = GetLineGrilleBar(pane.DOStartX, springY + JoineryI.SupportBarCustomization.QuarterRoundAboveSpringline_SupportBarAdjust, 0f, Grilleapp.BarThickness, true, mirrorLeg, pane, doGlass, regionGlass, ref JoineryI);
																	glassBars.Add(supportBar);
																}
																float guideThickness = 0.01f;
																supportBar = GetLineGrilleBar(sizedRadiusSegments[0].EndPoint.X, springY + Grilleapp.BarThickness / 2f - guideThickness / 2f, 0f, guideThickness, pane, doGlass, regionGlass, ref JoineryI);
																radiusBar = GetRadiusGrilleBar(sizedSegments[sizedIndex].RadSeg.CenterX, sizedSegments[sizedIndex].RadSeg.CenterY, sizedSegments[sizedIndex].OSRadius, 0.7853982f, Grilleapp.BarThickness, false, supportBar, pane, doGlass, regionGlass, ref JoineryI);
															}
														}
														arcBars.Add(radiusBar);
														break;
													}
													case WindowTypes.HalfRoundWithLegs:
													case WindowTypes.EyebrowWithLegs:
													{
														bool drawSupports = false;
														GrilleBar radiusBar = GetRadiusGrilleBar(arcSegment.RadSeg.CenterX, arcSegment.RadSeg.CenterY, arcSegment.OSRadius, endAngle, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI);
														if (CheckBarProblems(pane, radiusBar))
														{
															drawSupports = true;
														}
														if (glassShape == WindowTypes.HalfRoundWithLegs)
														{
															drawSupports = true;
														}
														// A half round with legs always gets supports, and
														// an eyebrow with legs only gets them when its arc
														// has bar problems. The springline comes from the
														// left leg, and the right leg mirrors it across the
														// window.
														if (drawSupports)
														{
															float radius = sizedSegments[sizedIndex].OSRadius;
															float centerY = sizedSegments[sizedIndex].RadSeg.CenterY;
															float leftOffset = leftOffsets[Information.UBound(leftOffsets, 1)];
															float legX;
															if (startPoint == DivisionStartPointEnum.Based_From_Glass)
															{
																legX = pane.StartX - leftOffset;
															}
															else
															{
																legX = pane.DOStartX - leftOffset;
															}
															switch (endPoint)
															{
															case DivisionType.CenterLine:
															case DivisionType.DaylightOpening:
																legX += thickness / 2f;
																break;
															}
															float horizontalDistance = sizedSegments[sizedIndex].RadSeg.CenterX - legX;
															LineSegment legLine = new LineSegment(legX, doStartY, legX, doStartY + doHeight);
															RadiusSegment arcCircle = new RadiusSegment(radius - thickness / 2f, sizedSegments[sizedIndex].RadSeg.CenterX, centerY, 0f, 6.2831855f);
															GetLineRadiusConnectionPoints(legLine, arcCircle, ref halfRoundConnection, ref halfRoundConnectionEnd);
															float springY;
															if (!Information.IsNothing(halfRoundConnection))
															{
																springY = halfRoundConnection.Y;
															}
															else
															{
																float rise = (float)Math.Sqrt(Math.Pow((double)radius, 2.0) - Math.Pow((double)horizontalDistance, 2.0));
																springY = rise + centerY;
															}
															springY -= thickness / 2f;
															GrilleBar leftLeg = GetGenericLineGrilleBar(legX + thickness / 2f, doStartY, legX + thickness / 2f, doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
															GrilleBar rightLeg = GetGenericLineGrilleBar(2f * window.StartX + window.Width - legX - thickness / 2f, doStartY, 2f * window.StartX + window.Width - legX - thickness / 2f, doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
															GrilleBar leftSupport = GetLineGrilleBar(pane.DOStartX, springY + thickness, 0f, Grilleapp.BarThickness, true, leftLeg, pane, doGlass, regionGlass, ref JoineryI);
															leftSupport.GrilleBarType = GrilleBarTypes.HorizontalLine;
															leftSupport.StartTouch = true;
															GrilleBar rightSupport = GetLineGrilleBar(pane.DOStartX + pane.DOWidth - thickness, springY + thickness, 0f, Grilleapp.BarThickness, false, rightLeg, pane, doGlass, regionGlass, ref JoineryI);
															rightSupport.GrilleBarType = GrilleBarTypes.HorizontalLine;
															rightSupport.EndTouch = true;
															// A stopping support that came back with no segments
															// is left out of supportBars, so it cannot act as a
															// stop.
															if (leftSupport.GrilleBarSegments.Count > 0)
															{
																supportBars.Add(leftSupport);
															}
															if (rightSupport.GrilleBarSegments.Count > 0)
															{
																supportBars.Add(rightSupport);
															}
															leftLeg = GetGenericLineGrilleBar(legX - thickness / 2f, doStartY, legX - thickness / 2f, doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
															rightLeg = GetGenericLineGrilleBar(2f * window.StartX + window.Width - (legX - thickness / 2f), doStartY, 2f * window.StartX + window.Width - (legX - thickness / 2f), doStartY + doHeight, thickness, pane, doGlass, regionGlass, ref JoineryI);
															// The drawn supports above the springline follow the
															// same MinDistance clearance rule as the gothic
															// springline bar. They are added to the pane only on
															// the last rung.
															bool clearWithBottom = Strings.InStr(pane.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) > 0 && springY - doStartY - pane.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue > Grilleapp.MinDistance;
															bool clearWithoutBottom = Strings.InStr(pane.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) == 0 && springY - doStartY > Grilleapp.MinDistance;
															if (clearWithBottom | clearWithoutBottom)
															{
																leftSupport = GetLineGrilleBar(pane.DOStartX, springY + JoineryI.SupportBarCustomization.HalfRoundAboveSpringline_SpringlineBarOffset, 0f, Grilleapp.BarThickness, true, leftLeg, pane, doGlass, regionGlass, ref JoineryI);
																leftSupport.GrilleBarType = GrilleBarTypes.HorizontalLine;
																leftSupport.StartTouch = true;
																rightSupport = GetLineGrilleBar(pane.DOStartX + pane.DOWidth - Grilleapp.BarThickness, springY + JoineryI.SupportBarCustomization.HalfRoundAboveSpringline_SpringlineBarOffset, 0f, Grilleapp.BarThickness, false, rightLeg, pane, doGlass, regionGlass, ref JoineryI);
																rightSupport.GrilleBarType = GrilleBarTypes.HorizontalLine;
																rightSupport.EndTouch = true;
																if (ladder == ladderCount)
																{
																	glassBars.Add(leftSupport);
																	glassBars.Add(rightSupport);
																}
															}
															// When the springline sits above the DO start, the
															// arc is redrawn from π/2 and clipped by the
															// springline on both ends. Otherwise it is drawn
															// from π/2 without clipping.
															if (springY + thickness / 2f > doStartY)
															{
																LineSegment springLine = new LineSegment(doStartX, springY + thickness / 2f, doStartX + doWidth, springY + thickness / 2f);
																radiusBar = GetRadiusGrilleBar(sizedSegments[sizedIndex].RadSeg.CenterX, sizedSegments[sizedIndex].RadSeg.CenterY, sizedSegments[sizedIndex].OSRadius, 1.5707964f, Grilleapp.BarThickness, springLine, springLine, pane, doGlass, regionGlass, ref JoineryI);
															}
															else
															{
																radiusBar = GetRadiusGrilleBar(sizedSegments[sizedIndex].RadSeg.CenterX, sizedSegments[sizedIndex].RadSeg.CenterY, sizedSegments[sizedIndex].OSRadius, 1.5707964f, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI);
															}
														}
														arcBars.Add(radiusBar);
														if (drawSupports)
														{
															// When supports are drawn, a limitation is recorded
															// unless both "Left" and "Right" appear in the
															// vertical-bar answer.
															if ((Strings.InStr(verticalBars, "Left", CompareMethod.Binary) == 0) | (Strings.InStr(verticalBars, "Right", CompareMethod.Binary) == 0))
															{
																AddPatternLimitation(pane, "Left and Right bars need to be selected");
															}
														}
														break;
													}
													case WindowTypes.Circle:
														// A full circle bar gets its centre stored in window
														// coordinates, by adding window.StartX and StartY,
														// along with the sized OS radius. Neither end
														// touches another bar.
														arcBars.Add(GetFullCircleGrilleBar(sizedRadiusSegments[segIndex].RadSeg.CenterX, sizedRadiusSegments[segIndex].RadSeg.CenterY, sizedRadiusSegments[segIndex].OSRadius, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI));
														arcBars[arcBars.Count - 1].CenterX = (float)(sizedRadiusSegments[segIndex].RadSeg.CenterX + window.StartX);
														arcBars[arcBars.Count - 1].CenterY = (float)(sizedRadiusSegments[segIndex].RadSeg.CenterY + window.StartY);
														arcBars[arcBars.Count - 1].StartTouch = false;
														arcBars[arcBars.Count - 1].EndTouch = false;
														arcBars[arcBars.Count - 1].Radius = (float)sizedRadiusSegments[segIndex].OSRadius;
														break;
													default:
														arcBars.Add(GetRadiusGrilleBar(arcSegment.RadSeg.CenterX, arcSegment.RadSeg.CenterY, arcSegment.OSRadius, endAngle, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI));
														break;
													}
													// Except on a half round, and only while no support
													// bars exist, the last arc bar's draw points come
													// from the sized radius segment, running from its
													// end point to its start point.
													if (glassShape != WindowTypes.HalfRound && supportBars.Count == 0)
													{
														arcBars[arcBars.Count - 1].DrawStartX = sizedRadiusSegments[segIndex].EndPoint.X;
														arcBars[arcBars.Count - 1].DrawStartY = sizedRadiusSegments[segIndex].EndPoint.Y;
														arcBars[arcBars.Count - 1].DrawEndX = sizedRadiusSegments[segIndex].StartPoint.X;
														arcBars[arcBars.Count - 1].DrawEndY = sizedRadiusSegments[segIndex].StartPoint.Y;
													}
													bool anyProblem = false;
													bool hasProblem = false;
													// Every arc bar is checked on its own. Bars with
													// problems are dropped, and one limitation is added
													// when any bar failed.
													foreach (GrilleBar arcBar in arcBars)
													{
														hasProblem = false;
														hasProblem = CheckBarProblems(pane, arcBar);
														if (hasProblem)
														{
															anyProblem = true;
														}
														if (!hasProblem)
														{
															glassBars.Add(arcBar);
														}
													}
													if (anyProblem)
													{
														AddPatternLimitation(pane, "Selected prairie bar could not be drawn.");
													}
												}
												catch (Exception)
												{
													AddPatternLimitation(pane, "Selected prairie bar could not be drawn.");
												}
											}
											// The last bar in glassBars is filed under this
											// segment's orientation. headBars, leftBars, rightBars
											// and sillBars later supply the split-sill stop and
											// the Frank bars' end bars.
											if (glassBars.Count > 0)
											{
												GrilleBar lastArcBar = glassBars[glassBars.Count - 1];
												switch (sizedSegments[sizedIndex].Orientation)
												{
												case CSOrientation.Head:
												case CSOrientation.LeftStepHead:
												case CSOrientation.RightStepHead:
													headBars.Add(lastArcBar);
													break;
												case CSOrientation.LeftSide:
													leftBars.Add(lastArcBar);
													break;
												case CSOrientation.RightSide:
													rightBars.Add(lastArcBar);
													break;
												case CSOrientation.Sill:
													sillBars.Add(lastArcBar);
													break;
												}
											}
											// On the last rung, each sized segment is stored with
											// its whole sized outline for AddSupportGrilleBars
											// after both passes. The ContainsKey check keeps
											// Dictionary.Add from throwing on a repeated segment.
											if (ladder == ladderCount)
											{
												if (!supportSegments.ContainsKey(sizedSegments[sizedIndex]))
												{
													supportSegments.Add(sizedSegments[sizedIndex], sizedSegments);
												}
											}
										}
										else if (sizedSegments[sizedIndex].LineSeg != null & compSegments[segIndex].LineSeg != null)
										{
											barAngle = GetAngle(sizedSegments[sizedIndex].LineSeg);
											double segmentAngle = GetAngle(compSegments[segIndex].LineSeg);
											// A straight segment matches when the sized and
											// baseline line angles differ by less than 0.03125.
											// The bar is then centred on the sized segment's
											// midpoint.
											if (Math.Abs(barAngle - segmentAngle) < 0.03125)
											{
												barAngle = GetAngle(sizedSegments[sizedIndex].StartPoint.X, sizedSegments[sizedIndex].StartPoint.Y, sizedSegments[sizedIndex].EndPoint.X, sizedSegments[sizedIndex].EndPoint.Y);
												midX = sizedSegments[sizedIndex].StartPoint.X + (sizedSegments[sizedIndex].EndPoint.X - sizedSegments[sizedIndex].StartPoint.X) / 2f;
												midY = sizedSegments[sizedIndex].StartPoint.Y + (sizedSegments[sizedIndex].EndPoint.Y - sizedSegments[sizedIndex].StartPoint.Y) / 2f;
												// Ends within 0.0625 of each other on X make the bar
												// exactly vertical, at π/2. Ends within 0.0625 on Y
												// make it exactly horizontal, at 0.
												if (Math.Abs(sizedSegments[sizedIndex].StartPoint.X - sizedSegments[sizedIndex].EndPoint.X) < 0.0625)
												{
													barAngle = Math.PI / 2.0;
												}
												else if (Math.Abs(sizedSegments[sizedIndex].StartPoint.Y - sizedSegments[sizedIndex].EndPoint.Y) < 0.0625)
												{
													barAngle = 0.0;
												}
												switch (window.Facing)
												{
												case FacingTypes.Left:
													facingName = "Left";
													break;
												case FacingTypes.Right:
													facingName = "Right";
													break;
												case FacingTypes.HasRightAndLeftFacing:
													facingName = "";
													break;
												}
												// 0.017453292519943295 is one degree in radians, so
												// this branch handles bars within a degree of
												// vertical once support bars exist.
												if (barAngle - 0.017453292519943295 < Math.PI / 2.0 & barAngle + 0.017453292519943295 > Math.PI / 2.0 & supportBars.Count > 0)
												{
													GrilleBar verticalBar = null;
													// Each support is tried in turn until one gives a
													// vertical bar with segments. That bar stops at the
													// support, except with full supports on a window
													// without legs when the segment's orientation name
													// does not contain the facing name, where it is
													// unbounded. If no support works, an unbounded bar
													// is added.
													foreach (GrilleBar support in supportBars)
													{
														if (supportBarType == SupportBarsValid.FullSupports & Strings.InStr(sizedSegments[sizedIndex].Orientation.ToString(), facingName, CompareMethod.Binary) == 0 & window.WindowType != WindowTypes.HalfRoundWithLegs & window.WindowType != WindowTypes.GothicWithLegs & window.WindowType != WindowTypes.EyebrowWithLegs)
														{
															verticalBar = GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI);
														}
														else
														{
															verticalBar = GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, true, support, pane, doGlass, regionGlass, ref JoineryI);
														}
														if (verticalBar != null)
														{
															if (verticalBar.GrilleBarSegments.Count > 0)
															{
																glassBars.Add(verticalBar);
																break;
															}
															verticalBar = null;
														}
													}
													if (verticalBar == null)
													{
														glassBars.Add(GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI));
													}
												}
												else
												{
													// Splitting only applies to sill segments when the
													// joinery asks for it and at least one head bar
													// exists.
													bool splitSill = false;
													if (JoineryI.SplitSillBar && sizedSegments[sizedIndex].Orientation == CSOrientation.Sill && headBars.Count > 0)
													{
														splitSill = true;
													}
													if (!splitSill)
													{
														glassBars.Add(GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI));
													}
													else
													{
														// A split sill bar is cut in two at the last head
														// bar. This needs a head bar from pass 0; with none,
														// the sill bar is drawn whole.
														GrilleBar lastHead = headBars[headBars.Count - 1];
														// The first half is filed here. The second half,
														// added next, is filed by the block after this
														// branch, so both halves end up in sillBars.
														glassBars.Add(GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, true, lastHead, pane, doGlass, regionGlass, ref JoineryI));
														if (glassBars.Count > 0)
														{
															GrilleBar firstHalf = glassBars[glassBars.Count - 1];
															switch (sizedSegments[sizedIndex].Orientation)
															{
															case CSOrientation.Head:
															case CSOrientation.LeftStepHead:
															case CSOrientation.RightStepHead:
																headBars.Add(firstHalf);
																break;
															case CSOrientation.LeftSide:
																leftBars.Add(firstHalf);
																break;
															case CSOrientation.RightSide:
																rightBars.Add(firstHalf);
																break;
															case CSOrientation.Sill:
																sillBars.Add(firstHalf);
																break;
															}
														}
														glassBars.Add(GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, false, lastHead, pane, doGlass, regionGlass, ref JoineryI));
													}
												}
												if (glassBars.Count > 0)
												{
													GrilleBar lastLineBar = glassBars[glassBars.Count - 1];
													switch (sizedSegments[sizedIndex].Orientation)
													{
													case CSOrientation.Head:
													case CSOrientation.LeftStepHead:
													case CSOrientation.RightStepHead:
														headBars.Add(lastLineBar);
														break;
													case CSOrientation.LeftSide:
														leftBars.Add(lastLineBar);
														break;
													case CSOrientation.RightSide:
														rightBars.Add(lastLineBar);
														break;
													case CSOrientation.Sill:
														sillBars.Add(lastLineBar);
														break;
													}
												}
												if (ladder == ladderCount && !supportSegments.ContainsKey(sizedSegments[sizedIndex]))
												{
													supportSegments.Add(sizedSegments[sizedIndex], sizedSegments);
												}
											}
										}
									}
								}
							}
							pass++;
						}
						while (pass <= 1);
						// Support bars are built after both passes so every side's final rung
						// exists. A support is only added when ValidateDuplicateBar finds no
						// matching bar already in the pane.
						if (supportSegments != null && supportSegments.Count > 0)
						{
							GrilleBarList addedSupports = new GrilleBarList();
							foreach (CompSegment key in supportSegments.Keys)
							{
								addedSupports.AddRange(AddSupportGrilleBars(pane, key, supportSegments[key], ref glassBars, ref offsets, ref JoineryI, bringVertical, bringHorizontal));
							}
							foreach (GrilleBar addedSupport in addedSupports)
							{
								if (!ValidateDuplicateBar(glassBars, addedSupport))
								{
									glassBars.Add(addedSupport);
								}
							}
						}
						// A Frank pattern places one horizontal bar at a lite size measured from
						// the window's bottom. An optional second bar sits halfway to the top bar,
						// and "Number Wide" vertical bars are spread between the last left and
						// right bars.
						if (JoineryI.PatternType == PatternTypes.Frank)
						{
							FLWType standardFrankType = JoineryI.FrankSettings.StandardFrankType;
							fullHorizontal = false;
							fullVertical = false;
							question = pane.Questions["Full Horizontal Bar"];
							if (question != null && Operators.CompareString(question.CurrentStringValue, "Yes", false) == 0)
							{
								fullHorizontal = true;
							}
							question = pane.Questions["Full Vertical Bar"];
							if (question != null && Operators.CompareString(question.CurrentStringValue, "Yes", false) == 0)
							{
								fullVertical = true;
							}
							float windowHeight = window.Height;
							frankLiteSize = 0f;
							question = pane.Questions["Frank Lite Size"];
							if (question != null)
							{
								frankLiteSize = question.CurrentFloatValue;
							}
							// With no positive lite size, half the window height is used. The size
							// is then adjusted for the start point, and by half a bar for a DLO
							// end. For example, with height 60, window StartY 0, a DO from 2 to
							// 58, and thickness 1, the size becomes 30 + 2 + 0.5 = 32.5, so
							// frankBarY = 27.5.
							if (frankLiteSize <= 0f)
							{
								frankLiteSize = window.Height / 2f;
							}
							switch (JoineryI.FrankSettings.FrankDivStartPoint)
							{
							case FrankDivisionStartPoint.Based_From_DaylightOpening:
								frankLiteSize += window.StartY + windowHeight - (doHeight + doStartY);
								break;
							case FrankDivisionStartPoint.Based_From_Glass:
								frankLiteSize += window.StartY + windowHeight - (pane.Height + pane.StartY);
								break;
							case FrankDivisionStartPoint.Based_From_True_DLO:
								frankLiteSize += window.StartY + windowHeight - (pane.DOHeight + pane.DOStartY);
								break;
							}
							if (JoineryI.FrankSettings.FrankDivEndPoint == FrankDivisionEndPoint.DLO)
							{
								frankLiteSize += Grilleapp.BarThickness / 2f;
							}
							// frankBarY is measured from window.StartY. When it falls outside the
							// pane's DO it moves to the pane's centre for the chosen start point.
							float frankBarY = windowHeight - frankLiteSize;
							switch (JoineryI.FrankSettings.FrankDivStartPoint)
							{
							case FrankDivisionStartPoint.Based_From_DaylightOpening:
								frankCenterY = doStartY + doHeight / 2f - window.StartY;
								break;
							case FrankDivisionStartPoint.Based_From_Glass:
								frankCenterY = pane.StartY + pane.Height / 2f - window.StartY;
								break;
							case FrankDivisionStartPoint.Based_From_OS_Frame:
								frankCenterY = pane.DOStartY + pane.DOHeight / 2f - window.StartY;
								break;
							case FrankDivisionStartPoint.Based_From_True_DLO:
								frankCenterY = pane.DOStartY + pane.DOHeight / 2f - window.StartY;
								break;
							}
							if (frankBarY < pane.DOStartY - window.StartY)
							{
								frankBarY = frankCenterY;
							}
							else if (frankBarY > pane.DOStartY + pane.DOHeight - window.StartY)
							{
								frankBarY = frankCenterY;
							}
							// For LitePattern12 the bar must also stay more than a third of the
							// pane height from both DO edges, or it moves to the centre.
							if (standardFrankType == FLWType.LitePattern12)
							{
								if (frankBarY < pane.DOStartY + pane.Height / 3f - window.StartY)
								{
									frankBarY = frankCenterY;
								}
								else if (frankBarY > pane.DOStartY + pane.DOHeight - pane.Height / 3f - window.StartY)
								{
									frankBarY = frankCenterY;
								}
							}
							if (leftBars != null && leftBars.Count > 0)
							{
								lastLeftBar = leftBars[leftBars.Count - 1];
							}
							if (rightBars != null && rightBars.Count > 0)
							{
								lastRightBar = rightBars[rightBars.Count - 1];
							}
							if (headBars != null && headBars.Count > 0)
							{
								lastHeadBar = headBars[headBars.Count - 1];
							}
							if (sillBars != null && sillBars.Count > 0)
							{
								lastSillBar = sillBars[sillBars.Count - 1];
							}
							// frankSpan is the rise from the Frank bar to the top of the last head
							// bar. A horizontal bar uses its start Y, and the legged or eyebrow
							// arcs use centre plus radius. Other arcs use the higher of their two
							// draw ends.
							if (lastHeadBar != null)
							{
								if (lastHeadBar.GrilleBarType == GrilleBarTypes.HorizontalLine)
								{
									frankSpan = lastHeadBar.DrawStartY - frankBarY - window.StartY;
								}
								else
								{
									switch (pane.GlassShape)
									{
									case WindowTypes.HalfRoundWithLegs:
									case WindowTypes.EyebrowWithLegs:
									case WindowTypes.Eyebrow:
									case WindowTypes.GothicWithLegs:
										frankSpan = lastHeadBar.CenterY + lastHeadBar.Radius - frankBarY - window.StartY;
										break;
									default:
										if (lastHeadBar.DrawStartY > lastHeadBar.DrawEndY)
										{
											frankSpan = lastHeadBar.DrawStartY - frankBarY - window.StartY;
										}
										else
										{
											frankSpan = lastHeadBar.DrawEndY - frankBarY - window.StartY;
										}
										break;
									}
								}
							}
							midX = pane.DOStartX + pane.DOWidth / 2f;
							// A DLO division type centres the bar in the pane's DO. Any other type
							// puts it at frankBarY, which is then used as an absolute Y.
							switch (JoineryI.FrankDivType)
							{
							case FrankHorBarDivisionType.DLO:
								midY = pane.DOStartY + pane.DOHeight / 2f;
								break;
							default:
								midY = frankBarY;
								break;
							}
							barAngle = 0.0;
							GrilleBar frankBar;
							// The bar runs between the last left and right bars unless a full
							// horizontal bar is asked for or either side bar is missing. In those
							// cases it is unbounded.
							if (!fullHorizontal && lastLeftBar != null && lastRightBar != null)
							{
								frankBar = GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, lastLeftBar, lastRightBar, pane, doGlass, regionGlass, ref JoineryI);
							}
							else
							{
								frankBar = GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI);
							}
							if (frankBar != null)
							{
								glassBars.Add(frankBar);
							}
							GrilleBar extraBar;
							// Every Frank type except LitePattern12 gets a second horizontal bar
							// halfway between the Frank bar and the head bar, converted back to
							// absolute Y.
							if (standardFrankType != FLWType.LitePattern12 && frankBar != null)
							{
								midY = frankBarY + frankSpan / 2f;
								midY += window.StartY;
								barAngle = 0.0;
								extraBar = GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, lastLeftBar, lastRightBar, pane, doGlass, regionGlass, ref JoineryI);
								if (extraBar != null)
								{
									glassBars.Add(extraBar);
								}
							}
							if (lastLeftBar != null && lastRightBar != null)
							{
								// frankSpan is reused here as the width between the last left and
								// right bars. With a DaylightOpening division, the start moves in
								// by half a bar and the span shrinks by a whole bar before
								// GetEqualDivisions splits it into Number Wide + 1 parts.
								frankSpan = lastRightBar.DrawStartX - lastLeftBar.DrawStartX;
								int extraBarCount = (int)Math.Round((double)pane.Questions["Number Wide"].CurrentFloatValue);
								float extraBarStart = lastLeftBar.DrawStartX;
								if (JoineryI.FrankSettings.ExtraBarDivisionType == DivisionType.DaylightOpening)
								{
									extraBarStart += Grilleapp.BarThickness / 2f;
									frankSpan -= Grilleapp.BarThickness;
								}
								midY = pane.DOStartY + pane.DOHeight / 2f;
								barAngle = Math.PI / 2.0;
								List<float> divisions = GetEqualDivisions(JoineryI.FrankSettings.ExtraBarDivisionType, extraBarCount + 1, frankSpan, extraBarStart);
								foreach (float division in divisions)
								{
									midX = division;
									// Without a full vertical bar, each extra vertical bar stops
									// at the Frank bar instead of the sill, so it only spans the
									// upper part.
									if (!fullVertical)
									{
										lastSillBar = frankBar;
									}
									if (lastHeadBar != null && lastSillBar != null)
									{
										extraBar = GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, lastSillBar, lastHeadBar, pane, doGlass, regionGlass, ref JoineryI);
									}
									else if (lastHeadBar != null)
									{
										extraBar = GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, true, lastHeadBar, pane, doGlass, regionGlass, ref JoineryI);
									}
									else
									{
										extraBar = GetLineGrilleBar(midX, midY, (float)barAngle, Grilleapp.BarThickness, pane, doGlass, regionGlass, ref JoineryI);
									}
									if (extraBar != null)
									{
										glassBars.Add(extraBar);
									}
								}
							}
						}
						GrilleBarList spokeBars = new GrilleBarList();
						SegmentList arcSegments = new SegmentList();
						parentSpoke = null;
						// Spokes use the DO's radius segments. arcLength comes from the last
						// radius segment found, as |EndAngle × Radius|.
						if (pane.Questions["Number of Spokes"] != null)
						{
							foreach (ISegment segment in pane.DOSegments)
							{
								if (segment.SegmentType == SegmentTypes.Radius)
								{
									arcSegments.Add(segment);
									spokeSegment = (RadiusSegment)segment;
									arcLength = (float)Math.Abs(spokeSegment.EndAngle * spokeSegment.Radius);
								}
							}
							if (arcLength > 0f & pane.Questions["Number of Spokes"].CurrentFloatValue > 0f)
							{
								float spokeSpacing;
								// A closed circle or ellipse divides the arc by the spoke count,
								// and other shapes by count + 1, so no spoke lands on an end. For
								// example, an arc of 30 with 2 spokes on a half round places
								// spokes at 10 and 20.
								switch (pane.GlassShape)
								{
								case WindowTypes.Circle:
								case WindowTypes.Ellipse:
									spokeSpacing = arcLength / pane.Questions["Number of Spokes"].CurrentFloatValue;
									break;
								default:
									spokeSpacing = arcLength / (pane.Questions["Number of Spokes"].CurrentFloatValue + 1f);
									break;
								}
								float spokeLength = 0f;
								if (pane.Questions["Number Wide"].Visible)
								{
									numberWide = (int)Math.Round((double)pane.Questions["Number Wide"].CurrentFloatValue);
								}
								int spokeCount = (int)Math.Round((double)pane.Questions["Number of Spokes"].CurrentFloatValue);
								for (int spokeIndex = 1; spokeIndex <= spokeCount; spokeIndex++)
								{
									spokeLength += spokeSpacing;
									bool isMiddleSpoke = false;
									bool spokeDrawn = false;
									bool skipSpoke = false;
									// The middle spoke only exists for an odd count. With 5
									// spokes, Truncate(2.5) = 2, so spoke 3 is the middle one.
									if (spokeIndex - 1 == Math.Truncate(spokeCount / 2.0) & spokeCount % 2 != 0)
									{
										isMiddleSpoke = true;
									}
									SupportBarsValid spokeSupportType = supportBarType;
									if (isMiddleSpoke & spokeSupportType == SupportBarsValid.MidBarSupport)
									{
										if (pane.GlassShape == WindowTypes.Triangle)
										{
											spokeSupportType = SupportBarsValid.FullSupports;
										}
									}
									// On a half round, with or without legs, with an odd Number
									// Wide, the middle spoke is skipped for the listed support
									// purposes. numberWide keeps its earlier value when the
									// question is not visible.
									if (isMiddleSpoke & numberWide % 2 == 1)
									{
										if (pane.GlassShape == WindowTypes.HalfRound || pane.GlassShape == WindowTypes.HalfRoundWithLegs)
										{
											switch (JoineryI.SupportBarPurpose)
											{
											case SupportBarOrientations.AllComponents:
											case SupportBarOrientations.Headonly:
											case SupportBarOrientations.HorizontalComponentsOnly:
												skipSpoke = true;
												break;
											}
										}
									}
									if (skipSpoke)
									{
										continue;
									}
									foreach (ISegment segment in arcSegments)
									{
										spokeSegment = (RadiusSegment)segment;
										// The angle comes from each arc segment long enough to
										// reach spokeLength, compared at 3 decimals, and later
										// segments overwrite earlier ones. EqualAngle uses π −
										// π/(n+1)·i: with 3 spokes, spoke 1 sits at 3π/4.
										if (Math.Round((double)spokeLength, 3) <= Math.Round((double)(spokeSegment.EndAngle * spokeSegment.Radius), 3))
										{
											switch (JoineryI.SpokeAngleType)
											{
											case SpokeAngleTypes.EqualArchLenghts:
												spokeAngle = spokeSegment.StartAngle + spokeSegment.EndAngle - spokeLength / spokeSegment.Radius;
												break;
											case SpokeAngleTypes.EqualAngle:
												spokeAngle = Math.PI - Math.PI / (spokeCount + 1) * spokeIndex;
												break;
											}
											foreach (GrilleBar existingBar in glassBars)
											{
												// A spoke hub is an existing spoke bar centred near
												// this arc's centre, within 1/32 unit either way.
												if (existingBar.GrilleBarType == GrilleBarTypes.Spoke && Math.Abs(existingBar.CenterX - spokeSegment.CenterX) <= 0.03125 && Math.Abs(existingBar.CenterY - spokeSegment.CenterY) <= 0.03125)
												{
													parentSpoke = existingBar;
												}
											}
										}
									}
									// A spoke is only drawn when a hub spoke was found. With full
									// supports it first tries to stop at an existing vertical or
									// horizontal bar, and otherwise it stops at the hub.
									if (parentSpoke != null)
									{
										if (spokeSupportType == SupportBarsValid.FullSupports)
										{
											foreach (GrilleBar existingBar in glassBars)
											{
												if (existingBar.GrilleBarType == GrilleBarTypes.VerticalLine || existingBar.GrilleBarType == GrilleBarTypes.HorizontalLine)
												{
													GrilleBar straightSpoke = GetLineGrilleBar(spokeSegment.CenterX, spokeSegment.CenterY, (float)spokeAngle, Grilleapp.BarThickness, false, existingBar, pane, doGlass, regionGlass, ref JoineryI);
													// A spoke counts as drawn when its start X is not
													// zero or it has segments. A spoke that failed still
													// adds a limitation.
													if (straightSpoke.DrawStartX != 0f || straightSpoke.GrilleBarSegments.Count != 0)
													{
														spokeBar = straightSpoke;
														spokeDrawn = true;
														break;
													}
												}
												if (!spokeDrawn)
												{
													spokeBar = GetLineGrilleBar(spokeSegment.CenterX, spokeSegment.CenterY, (float)spokeAngle, Grilleapp.BarThickness, false, parentSpoke, pane, doGlass, regionGlass, ref JoineryI);
													if (spokeBar.DrawStartX != 0f || spokeBar.GrilleBarSegments.Count != 0)
													{
														spokeDrawn = true;
													}
												}
											}
										}
										else
										{
											spokeBar = GetLineGrilleBar(spokeSegment.CenterX, spokeSegment.CenterY, (float)spokeAngle, Grilleapp.BarThickness, false, parentSpoke, pane, doGlass, regionGlass, ref JoineryI);
											if (spokeBar.DrawStartX != 0f || spokeBar.GrilleBarSegments.Count != 0)
											{
												spokeDrawn = true;
											}
										}
									}
									if (spokeDrawn && spokeBar != null)
									{
										if (!ValidateDuplicateBar(glassBars, spokeBar))
										{
											spokeBars.Add(spokeBar);
										}
									}
									else
									{
										AddPatternLimitation(pane, "Spoke did not draw");
									}
								}
								// The spokes are placed ahead of the pane's other bars in
								// glassBars.
								glassBars.InsertRange(0, spokeBars);
							}
						}
						if (glassBars != null)
						{
							if (pane.GlassShape == WindowTypes.Octagon)
							{
								question = pane.Questions["Octagon Pattern Type"];
								if (question != null && question.CurrentAnswer != null)
								{
									string octagonPattern = question.CurrentAnswer.BackendName;
									if (Operators.CompareString(octagonPattern, "Vertical and Horizontal Bars Only", false) == 0)
									{
										// Angled bars are removed from the back of the list
										// forward, so RemoveAt does not shift the bars still to be
										// checked.
										for (int barIndex = glassBars.Count - 1; barIndex >= 0; barIndex--)
										{
											if (glassBars[barIndex].GrilleBarType == GrilleBarTypes.AngledLine)
											{
												glassBars.RemoveAt(barIndex);
											}
										}
									}
									else if (Operators.CompareString(octagonPattern, "Angled Bars Cut Down", false) == 0)
									{
										GrilleBarList angledBars = new GrilleBarList();
										GrilleBarList straightBars = new GrilleBarList();
										foreach (GrilleBar existingBar in glassBars)
										{
											switch (existingBar.GrilleBarType)
											{
											case GrilleBarTypes.AngledLine:
												angledBars.Add(existingBar);
												break;
											case GrilleBarTypes.VerticalLine:
											case GrilleBarTypes.HorizontalLine:
												straightBars.Add(existingBar);
												break;
											}
										}
										if (angledBars != null && angledBars.Count > 0 && straightBars != null && straightBars.Count > 0)
										{
											foreach (GrilleBar angledBar in angledBars)
											{
												// Each angled bar is rebuilt between the two
												// straight bars nearest to the centre of its
												// bounding box. The distance is measured
												// perpendicular to each straight bar's line, and
												// zero distances are ignored. If neither build order
												// gives segments, the angled bar stays as it was.
												float minX = Math.Min(angledBar.DrawStartX, angledBar.DrawEndX);
												float maxX = Math.Max(angledBar.DrawStartX, angledBar.DrawEndX);
												float minY = Math.Min(angledBar.DrawStartY, angledBar.DrawEndY);
												float maxY = Math.Max(angledBar.DrawStartY, angledBar.DrawEndY);
												Point center = new Point(minX + Math.Abs(maxX - minX) / 2f, minY + Math.Abs(maxY - minY) / 2f);
												float angledAngle = (float)GetAngle(angledBar);
												List<float> distances = new List<float>();
												List<KeyValuePair<GrilleBar, float>> barDistances = new List<KeyValuePair<GrilleBar, float>>();
												foreach (GrilleBar straightBar in straightBars)
												{
													float distance = 0f;
													distance = (float)Calculate_Perpendicular_Distance(straightBar.DrawStartX, straightBar.DrawStartY, straightBar.DrawEndX, straightBar.DrawEndY, center.X, center.Y);
													if (distance > 0f)
													{
														barDistances.Add(new KeyValuePair<GrilleBar, float>(straightBar, distance));
														distances.Add(distance);
													}
												}
												distances.Sort();
												if (barDistances.Count > 1)
												{
													KeyValuePair<GrilleBar, float> nearest = default(KeyValuePair<GrilleBar, float>);
													KeyValuePair<GrilleBar, float> secondNearest = default(KeyValuePair<GrilleBar, float>);
													foreach (float distance in distances)
													{
														foreach (KeyValuePair<GrilleBar, float> pair in barDistances)
														{
															// Distances are walked in ascending order, and each
															// one is matched back to its bar. This fills nearest
															// and then secondNearest with two different bars,
															// and a bar already chosen is skipped when two bars
															// share a distance.
															if (pair.Value == distance && pair.Key != nearest.Key && pair.Key != secondNearest.Key)
															{
																if (nearest.Key == null)
																{
																	nearest = pair;
																	break;
																}
																if (secondNearest.Key == null)
																{
																	secondNearest = pair;
																	break;
																}
																if (nearest.Value < distance && secondNearest.Value < distance)
																{
																	break;
																}
															}
														}
													}
													if (nearest.Key != null && secondNearest.Key != null)
													{
														GrilleBar cutBar = null;
														cutBar = GetLineGrilleBar(center.X, center.Y, angledAngle, thickness, nearest.Key, secondNearest.Key, pane, doGlass, regionGlass, ref JoineryI);
														if (cutBar != null && cutBar.GrilleBarSegments.Count == 0)
														{
															cutBar = GetLineGrilleBar(center.X, center.Y, angledAngle, thickness, secondNearest.Key, nearest.Key, pane, doGlass, regionGlass, ref JoineryI);
														}
														if (cutBar != null && cutBar.GrilleBarSegments.Count > 0)
														{
															glassBars.Add(cutBar);
															glassBars.Remove(angledBar);
														}
													}
												}
											}
										}
									}
								}
							}
						}
						if (glassBars != null)
						{
							GrilleBars.AddRange(glassBars);
						}
						// GrilleBars is copied to a local so it can be passed by ref to
						// RemoveInvalidGrilleBars, and the result is stored back.
						GrilleBarList allBars = GrilleBars;
						RemoveInvalidGrilleBars(ref allBars);
						GrilleBars = allBars;
						hasSurround = UnitHasSurround(ref JoineryI);
						// The interior surround is added once when any bar in GrilleBars has its
						// midpoint inside this pane's DO box, with Y compared at 3 decimals. The
						// break stops it from being added twice. GrilleBars also holds earlier
						// panes' bars at this point.
						if (hasSurround)
						{
							foreach (GrilleBar existingBar in GrilleBars)
							{
								midX = existingBar.DrawStartX + (existingBar.DrawEndX - existingBar.DrawStartX) / 2f;
								midY = existingBar.DrawStartY + (existingBar.DrawEndY - existingBar.DrawStartY) / 2f;
								if (midX >= pane.DOStartX & midX <= pane.DOStartX + pane.DOWidth && Math.Round((double)midY, 3) >= Math.Round((double)pane.DOStartY, 3) & Math.Round((double)midY, 3) <= Math.Round((double)(pane.DOStartY + pane.DOHeight), 3))
								{
									GrilleBars.AddRange(interiorSurround);
									break;
								}
							}
						}
						bool isStandard = false;
						// The pane is marked non-standard first, and then the standard options are
						// refreshed. The bar answers are re-read afterwards because
						// SetStandardOptions can change them.
						pane.Questions["Standard"].CurrentAnswer = pane.Questions["Standard"].Answers["No"];
						SetStandardOptions(pane, ref JoineryI.StandardHorzBars, ref JoineryI.StandardVertBars, false);
						verticalBars = pane.Questions["Vertical Bars"].CurrentStringValue;
						horizontalBars = pane.Questions["Horizontal Bars"].CurrentStringValue;
						// The answers are turned into enum-style names to compare with the
						// standard settings. For example, "Left & Right" becomes "Left_And_Right".
						string left = Strings.Replace(verticalBars, " & ", "_And_", 1, -1, CompareMethod.Binary);
						left = Strings.Replace(left, " ", "_", 1, -1, CompareMethod.Binary);
						string left2 = Strings.Replace(horizontalBars, " & ", "_And_", 1, -1, CompareMethod.Binary);
						left2 = Strings.Replace(left2, " ", "_", 1, -1, CompareMethod.Binary);
						isStandard = false;
						if (Operators.CompareString(left, JoineryI.StandardVertBars.ToString(), false) == 0 && Operators.CompareString(left2, JoineryI.StandardHorzBars.ToString(), false) == 0)
						{
							// The spoke count must also equal the standard count. A pane without a
							// "Number of Spokes" question can never count as standard.
							question = pane.Questions["Number of Spokes"];
							if (question != null && question.CurrentFloatValue == JoineryI.StandardNumberOfSpokes)
							{
								isStandard = true;
							}
						}
						// For a Prairie pattern with DO sizing, a first-pane daylight-opening
						// value more than 0.25 away from the standard value makes the pane
						// non-standard.
						if (isStandard & JoineryI.PatternType == PatternTypes.Prairie && JoineryI.DOSizing && JoineryI.StandardDOSize > 0f & (Math.Abs(JoineryI.StandardHorzDOSize - glass[0].Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue) > 0.25 | Math.Abs(JoineryI.StandardVertDOSize - glass[0].Questions["Vertical Bar Daylight Opening"].CurrentFloatValue) > 0.25))
						{
							isStandard = false;
						}
						if (isStandard)
						{
							switch (JoineryI.PatternType)
							{
							case PatternTypes.Frank:
								if (JoineryI.StandardDOSize > 0f & (Math.Abs(JoineryI.StandardHorzDOSize - glass[0].Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue) > 0.25 | Math.Abs(JoineryI.StandardVertDOSize - glass[0].Questions["Vertical Bar Daylight Opening"].CurrentFloatValue) > 0.25))
								{
									isStandard = false;
								}
								// For LitePattern14 and LitePattern12, a "No" full vertical bar is
								// non-standard. Other Frank types must match the standard full-bar
								// flags, and only an explicit "Yes" or "No" is checked.
								switch (JoineryI.FrankSettings.StandardFrankType)
								{
								case FLWType.LitePattern14:
								case FLWType.LitePattern12:
									question = pane.Questions["Full Vertical Bar"];
									if (question != null)
									{
										if (Operators.CompareString(question.CurrentStringValue, "No", false) == 0)
										{
											isStandard = false;
										}
									}
									break;
								default:
									question = pane.Questions["Full Horizontal Bar"];
									if (question != null)
									{
										string fullHorizontalValue = question.CurrentStringValue;
										if (Operators.CompareString(fullHorizontalValue, "Yes", false) == 0)
										{
											if (!JoineryI.FrankSettings.StandardFullHorizontalBar)
											{
												isStandard = false;
											}
										}
										else if (Operators.CompareString(fullHorizontalValue, "No", false) == 0 && JoineryI.FrankSettings.StandardFullHorizontalBar)
										{
											isStandard = false;
										}
									}
									question = pane.Questions["Full Vertical Bar"];
									if (question != null)
									{
										string fullVerticalValue = question.CurrentStringValue;
										if (Operators.CompareString(fullVerticalValue, "Yes", false) == 0)
										{
											if (!JoineryI.FrankSettings.StandardFullVerticalBar)
											{
												isStandard = false;
											}
										}
										else if (Operators.CompareString(fullVerticalValue, "No", false) == 0 && JoineryI.FrankSettings.StandardFullVerticalBar)
										{
											isStandard = false;
										}
									}
									break;
								}
								if (JoineryI.FrankSettings.AllowExtraVerticalBars && JoineryI.FrankSettings.StandardNumWide > 0)
								{
									question = pane.Questions["Number Wide"];
									if (question != null && (int)Math.Round((double)question.CurrentFloatValue) != JoineryI.FrankSettings.StandardNumWide)
									{
										isStandard = false;
									}
								}
								break;
							case PatternTypes.Ladder:
								GetLadderCount(pane, ref standardLadderCounts);
								// When any per-side standard ladder count is set, each side must
								// match its own count. Otherwise all four sides must equal the
								// single standard LadderCount.
								if (JoineryI.standardLadders.Head > 0 | JoineryI.standardLadders.RightSide > 0 | JoineryI.standardLadders.LeftSide > 0 | JoineryI.standardLadders.Sill > 0)
								{
									if (JoineryI.standardLadders.Head != standardLadderCounts.Head)
									{
										isStandard = false;
									}
									if (JoineryI.standardLadders.LeftSide != standardLadderCounts.LeftSide)
									{
										isStandard = false;
									}
									if (JoineryI.standardLadders.RightSide != standardLadderCounts.RightSide)
									{
										isStandard = false;
									}
									if (JoineryI.standardLadders.Sill != standardLadderCounts.Sill)
									{
										isStandard = false;
									}
								}
								else
								{
									if (JoineryI.standardLadders.LadderCount != standardLadderCounts.Head)
									{
										isStandard = false;
									}
									if (JoineryI.standardLadders.LadderCount != standardLadderCounts.LeftSide)
									{
										isStandard = false;
									}
									if (JoineryI.standardLadders.LadderCount != standardLadderCounts.RightSide)
									{
										isStandard = false;
									}
									if (JoineryI.standardLadders.LadderCount != standardLadderCounts.Sill)
									{
										isStandard = false;
									}
								}
								break;
							}
						}
						// When octagon settings apply, isStandard becomes whether the chosen
						// octagon type equals the standard one. An unknown answer is treated as
						// Normal.
						if (isStandard && JoineryI.AllowOctagonSettings | !(JoineryI.StandardOctagonSetting == OctagonPatternTypes.Normal))
						{
							OctagonPatternTypes octagonPatternTypes = OctagonPatternTypes.Normal;
							question = pane.Questions["Octagon Pattern Type"];
							if (question != null && question.CurrentAnswer != null)
							{
								string backendName = question.CurrentAnswer.BackendName;
								if (Operators.CompareString(backendName, "Normal", false) == 0)
								{
									octagonPatternTypes = OctagonPatternTypes.Normal;
								}
								else if (Operators.CompareString(backendName, "Vertical and Horizontal Bars Only", false) == 0)
								{
									octagonPatternTypes = OctagonPatternTypes.VerticalHorizontalBarsOnly;
								}
								else if (Operators.CompareString(backendName, "Angled Bars Cut Down", false) == 0)
								{
									octagonPatternTypes = OctagonPatternTypes.AngledBarsCutDown;
								}
								isStandard = octagonPatternTypes == JoineryI.StandardOctagonSetting;
							}
						}
						if (isStandard)
						{
							pane.Questions["Standard"].CurrentAnswer = pane.Questions["Standard"].Answers["Yes"];
						}
						else
						{
							pane.Questions["Standard"].CurrentAnswer = pane.Questions["Standard"].Answers["No"];
						}
					}
					// The lite count is worked out for every pane, including panes whose division
					// type is "None".
					CalcNumLites(pane, ref JoineryI);
				}
			}
			// The panes are reordered back once all of them are drawn, so the order matches what
			// the caller passed in.
			if (JoineryI.ReorderGlass)
			{
				ReorderGlass(true);
			}
		}
	}
}
