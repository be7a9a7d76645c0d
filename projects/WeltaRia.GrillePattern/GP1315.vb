' Configures a sunburst grille pattern on top of SunburstBasePattern by filling in question
' answers, standard pattern counts and joinery settings for each glass. InitializeForPattern
' presets answers on every glass. GetStandardPatternProperties picks spoke, radius-bar and grid
' counts from the raw glass shape. SetJoineryTypeForPattern starts from the base joinery data,
' sets flags and a spoke angle type, then calls SetSpringlineBarSettings, SetRadiusSpokeSettings
' and StandardSpokeAngles in that order, so the last can swap the spoke angle type for a static
' angle array. GetFENMEROGlassShape gives the effective shape that most selections key on; it
' folds rectangle variants into plain shapes when the lower rectangle is turned off.
Option Strict Off
Option Explicit On

Imports System.Math
Imports WeltaRia
Imports BasePatternLibrary

''' <summary>
''' Overrides base pattern hooks and reads the inherited members window, glass, Grilleapp and GPI;
''' none of them is assigned in this class, so they must be ready before any override here is
''' called.
''' </summary>
Public Class GP1315
    Inherits SunburstBasePattern


    ''' <summary>
    ''' Runs the base initialization first and then, for every glass in Me.glass, forces two
    ''' answers; because these assignments come after the base call, they win over anything the base
    ''' set for the same two questions.
    ''' </summary>
    Public Overrides Sub InitializeForPattern()
        MyBase.InitializeForPattern()

        Dim oGlass As Glass
        For Each oGlass In Me.glass
            'Set up Lower Rect Yes for All Circle Sunbursts as an attempt to Save Time and Effort
            oGlass.Questions.Item("Lower Rectangle Pattern").CurrentAnswer = oGlass.Questions.Item("Lower Rectangle Pattern").Answers("Yes")
            ' Number Wide gets the answer keyed "3" for every glass regardless of its shape; the
            ' per-shape NumberWide values come separately from GetStandardPatternProperties.
            oGlass.Questions.Item("Number Wide").CurrentAnswer = oGlass.Questions.Item("Number Wide").Answers("3")
        Next

    End Sub

    ''' <summary>
    ''' Builds the sunburst joinery description for one glass: the base call fills JoineryI first,
    ''' then sunburst fields are set through TempJI, and the three helper calls at the end refine
    ''' springline, spoke-point and radius offsets and the spoke angles.
    ''' </summary>
    Public Overrides Sub SetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As BasePatternLibrary.JoineryInfo)
        MyBase.SetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)

        ' TempJI is JoineryI narrowed to JoineryInfoSunburst; with Option Strict Off this
        ' conversion compiles and is checked at run time, so JoineryI must hold a sunburst joinery
        ' object or the cast fails here.
        Dim TempJI As JoineryInfoSunburst = JoineryI
        ' The window's own type, not the glass shape, drives the spoke angle type and the minimum
        ' eyebrow rise below, while the elliptical bar check uses the glass-based effective shape
        ' from GetFENMEROGlassShape.
        Dim oWindowType As ParadigmPlus.WindowTypes = Me.window.WindowType
        Dim sKeyword As String

        Dim SunburstRadius As Single
        TempJI.CustomSpecifyValid = True  'Code so Custom specifyable
        TempJI.LowerRectangleYes_NoValid = True 'Code for Lower Rectangle Yes/No Specification
        TempJI.PatternTypeInfo = PatternType.Sunburst 'Set to Sunburst Pattern

        'Changed Logic to Window May not be there soon when I get design
        'Will code based on glass for now.
        Dim oSBWindowType As WindowTypes = GetFENMEROGlassShape(SourceGlass, Me.window)

        ' The bar size back-end value is tested by substring, so any value that contains one of
        ' the size texts below, with or without extra words around it, is matched.
        sKeyword = PatternLibrary.GetQuestionCurrentBackEndValue(Me.Grilleapp.Questions.Item("Bar Size"), True, "")

        'Indicate to the Joinery Layer whether a sine curve bar will be used as the radius bar.
        ' Returns True if an elliptical bar is valid
        ' Returns False for the elliptical bar for the profiled and flat bar sizes
        Select Case oSBWindowType
            ' Only these five elliptical 90-degree effective shapes enable the elliptical bar; for
            ' every other shape EllipticalBarValid is left as the base call set it.
            Case WindowTypes.RFC_Box_Ellipse_90_Deg, WindowTypes.RFC_Box_Ellipse_90_Deg_4_Square, WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius, _
                WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius_4_Square, WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius_Reverse
                TempJI.EllipticalBarValid = True
                ' Profiled 1 inch and 3/4 inch bars and the 5/8 inch flat bar switch the
                ' elliptical bar back off, so an RFC_Box_Ellipse_90_Deg glass with a bar size
                ' containing 3/4" Profile ends with EllipticalBarValid False.
                If sKeyword.Contains("1"" Profile") Or sKeyword.Contains("3/4"" Profile") Then
                    TempJI.EllipticalBarValid = False
                ElseIf sKeyword.Contains("5/8"" Flat") Then
                    TempJI.EllipticalBarValid = False
                End If
        End Select

        ' SunburstRadius holds the bar thickness and is only used to size the minimum eyebrow
        ' rise; with a 0.625 bar the rise becomes 1.25.
        SunburstRadius = Me.Grilleapp.BarThickness

        'The Grillepattern code is based on the Spokejoinery not being horizontal being alle but 0 degrees 
        ' But we do not always sent a spoke at 0 degrees since we have moved to hubs are are 100% custom spec.
        ' This code is in place until we get something better

        ' We can only create angles of 0, 30, 45, 60, 90 Needs to handle all
        TempJI.SpokeJoinery = SpokeJoinery.NONE


        ' Six 90-degree window types get the VertHorz_Ellipse angle type and all others
        ' VertHorz_45; SetRadiusSpokeSettings reads this value in its GAI 10 closed hub rectangle
        ' branch, so it must be set before that call, and StandardSpokeAngles may later replace it
        ' with StaticArray.
        Select Case oWindowType
            Case WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius_4_Square
                TempJI.SpokeAngleType = SpokeAngleType.VertHorz_Ellipse
            Case WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius
                TempJI.SpokeAngleType = SpokeAngleType.VertHorz_Ellipse
            Case WindowTypes.RFC_Box_Ellipse_90_Deg
                'Only Radius to Radius Ellipse is used for 90 degrees Elliptical Sunbursts
                TempJI.SpokeAngleType = SpokeAngleType.VertHorz_Ellipse
            Case WindowTypes.RFC_Box_Ellipse_90_Deg_4_Square
                TempJI.SpokeAngleType = SpokeAngleType.VertHorz_Ellipse
            Case WindowTypes.RFC_Box_2_Spoke_90_Deg
                'Only OAStartStop Ellipse is used for the 90 degree Circles
                TempJI.SpokeAngleType = SpokeAngleType.VertHorz_Ellipse
            Case WindowTypes.RFC_Box_2_Spoke_90_Deg_4_Square
                TempJI.SpokeAngleType = SpokeAngleType.VertHorz_Ellipse
            Case Else
                TempJI.SpokeAngleType = SpokeAngleType.VertHorz_45
        End Select

        ' We want to select the tmp where the min radius rise is smaller than 4 bar thicknesses from the springline to be at
        ' For the one 2.5 inch radius value we have, it needs to be Rad - springline-BarThickness+0.586/2 to make the min vertical leg be 0.25

        Select Case oWindowType
            ' Only these four window types get a minimum eyebrow rise of two bar thicknesses, for
            ' example 1.5 with a 0.75 bar; every other type keeps the base value.
            Case WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius_4_Square, WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius, WindowTypes.RFC_Box_Ellipse_90_Deg, WindowTypes.RFC_Box_Ellipse_90_Deg_4_Square
                TempJI.MinEyebrowRadiusRise = 2 * SunburstRadius
        End Select
        ' For Whole Radius Bars
        TempJI.EyebrowMultiplier = 1
        'The 2 bar thickness between eyebrows is handled by a constraint in the Joinery Layer. The Eyebrows will shorten to fit or be deleted if the bar thickness can't fit in the corner.

        TempJI.CustomSpecifyValid = True
        ' Springline settings come first; they only touch the springline offset and the lower
        ' rectangle leg height, which the later helpers do not change.
        SetSpringlineBarSettings(TempJI, SourceGlass, Me.window)

        ' Sets SPO, SPOx and the radius center offsets; for closed hubs under GAI 10 it can also
        ' replace the SpokeJoinery NONE set above with Custom_45_APO, so the earlier assignment is
        ' only a default.
        SetRadiusSpokeSettings(TempJI, SourceGlass, Me.window)
        ' Runs last because a non-empty standard angle list changes SpokeAngleType to StaticArray,
        ' and that must not happen before SetRadiusSpokeSettings has read the VertHorz_45 value.
        StandardSpokeAngles(SourceGlass, Me.window, TempJI)
    End Sub

    ''' <summary>
    ''' Fills the standard pattern counts from the raw SourceGlass.GlassShape, not the effective
    ''' shape, so the Lower Rectangle Pattern answer has no effect on these counts.
    ''' </summary>
    Public Overrides Sub GetStandardPatternProperties(ByVal SourceGlass As ParadigmPlus.Glass, ByRef oStandardProperties As BasePatternLibrary.StandardsProperties)
        MyBase.GetStandardPatternProperties(SourceGlass, oStandardProperties)

        Dim oProperties As StandardsPropertiesSunburst

        ' Narrows the ByRef base properties to the sunburst type at run time, which Option Strict
        ' Off permits; the fields set below go onto that object.
        oProperties = oStandardProperties

        oProperties.UseStandardPattern = True


        ' The radius bar count is reset to 0 for every shape, and only the three 4-square shapes
        ' below raise it to 1; counts not named in a shape's case keep whatever the base call gave
        ' them.
        oProperties.NumberOfRadiusBars = 0
        Select Case SourceGlass.GlassShape
            ' A plain circle sets only the grid to 2 wide by 2 high and leaves the spoke count as
            ' the base set it.
            Case ParadigmPlus.WindowTypes.RFC_Box_Circle
                oProperties.NumberWide = 2
                oProperties.NumberHigh = 2

            Case ParadigmPlus.WindowTypes.RFC_Box_2_Spoke, ParadigmPlus.WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius, ParadigmPlus.WindowTypes.RFC_Box_Ellipse_90_Deg, ParadigmPlus.WindowTypes.RFC_Box_2_Spoke_90_Deg
                oProperties.NumberOfSpokes = 3
            ' A 2-spoke-and-rectangle glass gets 3 spokes over a lower grid 3 wide by 2 high.
            Case ParadigmPlus.WindowTypes.RFC_Box_2_Spoke_and_Rect
                oProperties.NumberOfSpokes = 3
                oProperties.NumberWide = 3
                oProperties.NumberHigh = 2

            ' The 4-square shapes combine 3 spokes and 1 radius bar with a lower grid 4 wide by 2
            ' high.
            Case ParadigmPlus.WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius_4_Square, _
                    ParadigmPlus.WindowTypes.RFC_Box_Ellipse_90_Deg_4_Square, _
                    ParadigmPlus.WindowTypes.RFC_Box_2_Spoke_90_Deg_4_Square
                oProperties.NumberOfRadiusBars = 1
                oProperties.NumberOfSpokes = 3
                oProperties.NumberWide = 4
                oProperties.NumberHigh = 2
            Case ParadigmPlus.WindowTypes.RFC_Box_Circle_Big_Top, ParadigmPlus.WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius_Reverse
                oProperties.NumberOfSpokes = 4
            Case ParadigmPlus.WindowTypes.RFC_Box_1_Spoke, ParadigmPlus.WindowTypes.RFC_Box_1_Spoke_90_Deg, ParadigmPlus.WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius
                oProperties.NumberOfSpokes = 1
            ' The half circle is grouped with the single-spoke 4-square shapes: 1 spoke and a 2 by
            ' 2 lower grid.
            Case ParadigmPlus.WindowTypes.RFC_Box_Half_Circle, _
                    ParadigmPlus.WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square, _
                    ParadigmPlus.WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius_4_Square
                oProperties.NumberOfSpokes = 1
                oProperties.NumberWide = 2
                oProperties.NumberHigh = 2
        End Select
    End Sub


    ''' <summary>
    ''' Returns the effective shape used by the joinery code: it starts from window.Shape and, when
    ''' a glass is given, replaces it with the glass shape and applies two adjustments; with oGlass
    ''' Nothing the window shape is returned unchanged, and window itself must not be Nothing
    ''' because its Shape is read first.
    ''' </summary>
    Private Function GetFENMEROGlassShape(ByVal oGlass As Glass, ByVal window As AWindow) As WindowTypes
        Dim oQ As ParadigmPlus.Question

        GetFENMEROGlassShape = window.Shape
        If Not oGlass Is Nothing Then
            GetFENMEROGlassShape = oGlass.GlassShape
            oQ = oGlass.Questions.Item("Lower Rectangle Pattern")
            If Not oQ Is Nothing Then
                ' The exact text "No" maps each rectangle or 4-square variant to its plain
                ' counterpart, for example RFC_Box_2_Spoke_90_Deg_4_Square to
                ' RFC_Box_2_Spoke_90_Deg and RFC_Box_Half_Circle to RFC_Box_1_Spoke; shapes not
                ' listed pass through, and any other answer keeps the glass shape.
                If oQ.CurrentStringValue = "No" Then
                    'we would convert to the same spokes but do not have the rectangle code yet
                    Select Case GetFENMEROGlassShape
                        Case WindowTypes.RFC_Box_Ellipse_90_Deg_4_Square
                            GetFENMEROGlassShape = WindowTypes.RFC_Box_Ellipse_90_Deg
                        Case WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius_4_Square
                            GetFENMEROGlassShape = WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius
                        Case WindowTypes.RFC_Box_2_Spoke_90_Deg_4_Square
                            GetFENMEROGlassShape = WindowTypes.RFC_Box_2_Spoke_90_Deg
                        Case WindowTypes.RFC_Box_2_Spoke_and_Rect
                            GetFENMEROGlassShape = WindowTypes.RFC_Box_2_Spoke
                        Case WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius_4_Square
                            GetFENMEROGlassShape = WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius
                        Case WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square
                            GetFENMEROGlassShape = WindowTypes.RFC_Box_1_Spoke_90_Deg
                        Case WindowTypes.RFC_Box_Half_Circle
                            GetFENMEROGlassShape = WindowTypes.RFC_Box_1_Spoke
                    End Select
                End If
            End If

            ' This second adjustment is keyed on the window shape and runs after the lower
            ' rectangle mapping, so when it applies it overrides that mapping's result.
            Select Case window.Shape
                Case WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius
                    'If window width is twice the height... Then under window are squares and treat like circle
                    Dim dDifference As Single = 0.25
                    ' A window about twice as wide as it is tall is treated as a plain 2-spoke:
                    ' width 48 and height 24.2 give a difference of 0.2, within 0.25, so the
                    ' result becomes RFC_Box_2_Spoke, while height 25 gives 1 and leaves it as it
                    ' was.
                    If System.Math.Abs(window.Width / 2 - window.Height) <= dDifference Then
                        GetFENMEROGlassShape = WindowTypes.RFC_Box_2_Spoke
                    End If
                Case WindowTypes.RFC_Box_Half_Circle
                    ' Only when GPI is 1311 does a half circle window with a Frame Short Side of 2
                    ' or less, for example 1.75, become a 1-spoke shape; without that dimension
                    ' the shape is left alone.
                    Select Case GPI
                        Case 1311
                            Dim dW As Single = 2
                            If Not window.Dimensions("Frame Short Side") Is Nothing Then
                                If window.Dimensions("Frame Short Side").Value <= dW Then
                                    GetFENMEROGlassShape = WindowTypes.RFC_Box_1_Spoke
                                End If
                            End If
                    End Select
            End Select

        End If

    End Function
    ''' <summary>
    ''' Moves the springline bar by half a bar thickness, for example -0.3125 with a 0.625 bar, for
    ''' every glass shape except RFC_Box_1_Spoke_90_Deg_4_Square, which keeps the base offset; it
    ''' reads the bar thickness through the passed window's Grilleapp.
    ''' </summary>
    Private Sub SetSpringlineBarSettings(ByRef TempJI As JoineryInfoSunburst, ByVal oGlass As Glass, ByVal window As AWindow)
        Dim oGlassShape As WindowTypes

        oGlassShape = oGlass.GlassShape


        If oGlassShape <> WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square Then
            ' Normally springline bars are centered on the radius of the eyebrow.
            ' This moves them out to @down path
            TempJI.SpringlineBarOffset = (-window.Grilleapp.BarThickness / 2)
        End If

        ' The lower rectangle minimum leg height is set to 6 for every glass, whatever its shape.
        TempJI.LowerRectangleMinimumDLOLegHeight = 6

    End Sub
    ''' <summary>
    ''' Computes SPO, SPOx and the radius center point offsets, choosing a formula by GAI (5, 10, 15
    ''' or 20), by effective shape family, by hub type and, for GAI 10 and 15, by internal spacers;
    ''' round and ellipse shapes use distances measured from the window start, rectangle and
    ''' 4-square shapes use half the bar thickness; any other GAI leaves these fields as they were,
    ''' but the LightSpeedWidthOffset step at the end still runs.
    ''' </summary>
    Private Sub SetRadiusSpokeSettings(ByRef TempJI As JoineryInfoSunburst, ByVal oGlass As Glass, ByVal oWindow As AWindow)
        Dim oSBWindowType As WindowTypes
        Dim sHubType As String
        Dim HubType As HubTypes
        Dim oQ As ParadigmPlus.Question
        Dim NumberOfSpokes As Integer
        Dim BarThickness As Single = Me.Grilleapp.BarThickness
        Dim GlassFacing As FacingTypes
        Dim dDividedHeight As Single = 0.0, dDividedHeightL As Single = 0.0, dRPO_Height As Single
        Dim dDividedWidth As Single = 0.0, dDividedWidthR As Single = 0.0
        Dim bIntlSpacers As Boolean
        Dim sIntSpacer As String

        ' The RPO height is subtracted from the divided height in every height-based formula
        ' below.
        dRPO_Height = GetRPO()

        ' The four divided values start at 0.0 and are passed to these helpers; if they stay at
        ' 0.0, the height formula reduces to -StartY - RPO and the width formulas to Width and
        ' -StartX.
        Me.GetDOHeight(oGlass, oWindow, dDividedHeight, dDividedHeightL, TempJI)
        Me.GetDOWidth(oGlass, oWindow, dDividedWidth, dDividedWidthR, TempJI)
        GetGlassShape(oGlass, oSBWindowType, GlassFacing)
        ' The effective shape assigned here is what chooses the shape family in each GAI branch
        ' below; the raw oGlass.GlassShape is still checked separately for the 1-spoke 4-square
        ' special case.
        oSBWindowType = GetFENMEROGlassShape(oGlass, oWindow)

        ' The Hub Type text is mapped exactly; unrecognised text gives HubTypes.None, and if the
        ' question is missing HubType is not assigned at all.
        oQ = oGlass.Questions.Item("Hub Type")
        If Not oQ Is Nothing Then
            sHubType = oQ.CurrentStringValue
            Select Case sHubType
                Case "Open Hub"
                    HubType = HubTypes.OpenHub
                Case "Split Hub"
                    HubType = HubTypes.SplitHub
                Case "Closed Hub"
                    HubType = HubTypes.ClosedHub
                Case "Solid Split Hub"
                    HubType = HubTypes.SolidHub
                Case "Small Open Hub"
                    HubType = HubTypes.SmallOpenHub
                Case Else
                    HubType = HubTypes.None
            End Select
        End If
        ' The float answer is converted to Integer implicitly under Option Strict Off, which
        ' rounds to the nearest whole number; with no question or no answer NumberOfSpokes stays 0
        ' and no spoke-count case below matches.
        oQ = oGlass.Questions.Item("Number of Spokes")
        If Not oQ Is Nothing Then
            If Not oQ.CurrentAnswer Is Nothing Then
                NumberOfSpokes = oQ.CurrentAnswer.FloatValue
            End If
        End If

        ' Need to get more Questions to see if the spacer option was entered on the TL to BR window. (BOTH visible if coppper)
        ' We need to get values for when there is no spacer bar. We also want to get the copper border aligned correctly. In some cases
        '  it is better to miter on the copper because for 1.812 mondeo, the splice in the copper would be hidden by the eyebrow on all 4 corners
        '  but the bar splice would always be exposed.
        '  This lookup table may be different for different export profiles and will change with bar thicknesses.

        Select Case Me.Grilleapp.GAI
            ' GAI 5 has no internal spacer check; its SPO values for round shapes come straight
            ' from the measured distances.
            Case 5
                ' Suggested Grids in White or Beige, then 1/2" is recommended, 
                ' Suggested Grids in Doggery, then 3/4" is recommeded

                ' Each Window Size will have a specific lookup table for all 6 Vert/Horz options.
                Select Case oSBWindowType
                    Case WindowTypes.RFC_Box_2_Spoke, WindowTypes.RFC_Box_1_Spoke, WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius, _
                                WindowTypes.RFC_Box_1_Spoke_90_Deg, WindowTypes.RFC_Box_Ellipse_90_Deg, _
                                WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius, WindowTypes.RFC_Box_2_Spoke_90_Deg

                        Select Case HubType
                            ' Closed, open and no hub get the measured SPO; split, solid split and
                            ' small open hubs leave SPO and SPOx as they were. The height form,
                            ' for example divided height 30, StartY 2 and RPO 8, gives 20.
                            Case HubTypes.ClosedHub, HubTypes.OpenHub, HubTypes.None  ' Very Special 2 Spoke TL to BR limit to Eyebrow code with a singleSPO

                                'Hub Width is 1" inc spacer except on 12" window
                                TempJI.SPO = dDividedHeight - Me.window.StartY - dRPO_Height
                                TempJI.SPOx = TempJI.SPO
                                ' Left and Right facing glass replace the height-based value with
                                ' a width-based one; for example Width 48 with divided widths 20
                                ' and 4 gives 24 on the left, and divided width 20 with StartX 2
                                ' gives 18 on the right; other facings keep the height value.
                                Select Case oGlass.GlassFacing
                                    Case FacingTypes.Left
                                        TempJI.SPO = Me.window.Width - (dDividedWidth + dDividedWidthR)
                                        TempJI.SPOx = TempJI.SPO
                                    Case FacingTypes.Right
                                        TempJI.SPO = dDividedWidth - Me.window.StartX
                                        TempJI.SPOx = TempJI.SPO
                                End Select

                                ' This tests the raw glass shape, which can reach the round family
                                ' only when the lower rectangle mapping turned
                                ' RFC_Box_1_Spoke_90_Deg_4_Square into RFC_Box_1_Spoke_90_Deg; SPO
                                ' is then zero whatever the facing.
                                Select Case oGlass.GlassShape
                                    Case WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square
                                        TempJI.SPO = 0
                                        TempJI.SPOx = TempJI.SPO
                                End Select

                        End Select  'Hubtype

                        ' The radius center offsets use the same measured formula for every hub
                        ' type, and both X and Y follow the facing override.
                        TempJI.Radius_Center_Point_Offset = dDividedHeight - Me.window.StartY - dRPO_Height
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = Me.window.Width - (dDividedWidth + dDividedWidthR)
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = dDividedWidth - Me.window.StartX
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        End Select

                    ' The rectangle and 4-square family bases SPO on half the bar thickness
                    ' instead of measured distances.
                    Case WindowTypes.RFC_Box_2_Spoke_and_Rect, WindowTypes.RFC_Box_Half_Circle, WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius_4_Square, _
                                WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square, WindowTypes.RFC_Box_Ellipse_90_Deg_4_Square, _
                                WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius_4_Square, WindowTypes.RFC_Box_2_Spoke_90_Deg_4_Square

                        Select Case HubType

                            ' A closed hub gives half the bar thickness less 1/4, so 0.0625 with a
                            ' 0.625 bar.
                            Case HubTypes.ClosedHub
                                'Can Be changed, but 1/2 the bar thickness should be fine'
                                'There either should be no internal spacers or they should be accounted for.
                                TempJI.SPO = BarThickness / 2 - (1 / 4)
                            ' An open hub gives half the bar thickness, 0.3125 with a 0.625 bar;
                            ' other hub types leave SPO untouched in this family.
                            Case HubTypes.OpenHub
                                ' Spaced '  holes are 3/8"on diameter, 1/2 Bar thickness plus 3/8
                                TempJI.SPO = BarThickness / 2 'After the corner fix of the circular saw for rectangles, this change back to just half the BT - (1 / 4)
                        End Select
                        ' SPOx is written only for Left and Right facing glass, with the same
                        ' width formulas as the round family; any other facing keeps the SPOx that
                        ' was already there.
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.SPOx = Me.window.Width - (dDividedWidth + dDividedWidthR)
                            Case FacingTypes.Right
                                TempJI.SPOx = dDividedWidth - Me.window.StartX
                        End Select
                        ' Both center offsets start at half the bar thickness less 1/4, and Left
                        ' and Right facing replace only the X offset, so the Y offset always stays
                        ' at that value here.
                        TempJI.Radius_Center_Point_Offset = BarThickness / 2 - (1 / 4)
                        TempJI.Radius_Center_Point_Offset_Y = BarThickness / 2 - (1 / 4)
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = Me.window.Width - (dDividedWidth + dDividedWidthR)
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = dDividedWidth - Me.window.StartX
                        End Select

                End Select
            ' Internal spacers count as present unless the Grilleapp question's answer has the
            ' back-end name "None", so a missing question or answer is treated as having spacers.
            Case 10
                'Sunburst Circle, Rectangle Sunbursts were removed for the BA10 so the catch all rectangles sunbursts case was added
                'Grilleapp Export Pattern that considers interior spacer
                bIntlSpacers = True
                'Get Question to Verify which Internal Spacers
                oQ = Me.Grilleapp.Questions.Item("Internal Spacers")
                If Not oQ Is Nothing Then
                    If Not oQ.CurrentAnswer Is Nothing Then
                        sIntSpacer = oQ.CurrentAnswer.BackendName
                        Select Case sIntSpacer
                            Case "None"
                                bIntlSpacers = False
                        End Select
                    End If
                End If


                ' Each Window Size will have a specific lookup table for all 6 Vert/Horz options.
                ' Include both small and Large window. They may work different.

                Select Case oSBWindowType
                    ' Round and ellipse shapes without a lower rectangle under GAI 10.
                    Case WindowTypes.RFC_Box_2_Spoke, WindowTypes.RFC_Box_1_Spoke, WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius, _
                                WindowTypes.RFC_Box_1_Spoke_90_Deg, WindowTypes.RFC_Box_Ellipse_90_Deg, _
                                WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius, WindowTypes.RFC_Box_2_Spoke_90_Deg

                        Select Case HubType
                            ' With no hub and internal spacers present, 1/4 is taken off each
                            ' measured form: 20 becomes 19.75, and the raw 1-spoke 4-square glass
                            ' gets -0.25 instead of zero.
                            Case HubTypes.None
                                If bIntlSpacers Then

                                    TempJI.SPO = dDividedHeight - Me.window.StartY - dRPO_Height - (1 / 4)
                                    TempJI.SPOx = TempJI.SPO
                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.Left
                                            TempJI.SPO = Me.window.Width - (dDividedWidth + dDividedWidthR) - (1 / 4)
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.Right
                                            TempJI.SPO = dDividedWidth - Me.window.StartX - (1 / 4)
                                            TempJI.SPOx = TempJI.SPO
                                    End Select

                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square
                                            TempJI.SPO = -(1 / 4)
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                Else

                                    ' Without spacers the no-hub value is the plain measured
                                    ' distance, the same as under GAI 5, and the 1-spoke 4-square
                                    ' glass is zeroed.
                                    TempJI.SPO = dDividedHeight - Me.window.StartY - dRPO_Height
                                    TempJI.SPOx = TempJI.SPO
                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.Left
                                            TempJI.SPO = Me.window.Width - (dDividedWidth + dDividedWidthR)
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.Right
                                            TempJI.SPO = dDividedWidth - Me.window.StartX
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    'Add Lighspeed offset
                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square
                                            TempJI.SPO = 0
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                End If

                            ' A closed hub switches to 45-degree joinery with an APO of 3/16 times
                            ' 3/4, which is 0.140625 on both axes; SPO is set only in the 3-spoke
                            ' thick bar case further down and otherwise keeps its earlier value.
                            Case HubTypes.ClosedHub
                                TempJI.SpokeJoinery = SpokeJoinery.Custom_45_APO
                                TempJI.APO = (3 / 16) * (3 / 4)  'Bar half of 3/32 BarThickness'
                                TempJI.APOx = (3 / 16) * (3 / 4)
                                ' The hub cut-back and thick bar rules apply only when the
                                ' effective shape is RFC_Box_2_Spoke.
                                Select Case oSBWindowType
                                    Case WindowTypes.RFC_Box_2_Spoke
                                        Select Case NumberOfSpokes
                                            Case 3, 5
                                                ' BarThickness is a Single, and 0.625 converts to
                                                ' Single exactly, so a 5/8 bar matches this case.
                                                Select Case BarThickness
                                                    Case 0.625
                                                        Dim sSpokeBarColor As String = ""
                                                        ' The bar colour is looked up in the window's
                                                        ' question groups; if the question or answer is
                                                        ' missing the colour stays empty and no colour case
                                                        ' matches, so ClosedHubType is left alone.
                                                        oQ = Me.window.QuestionGroups.FindQuestion("Grids in Airspace Bar Color")
                                                        If Not oQ Is Nothing Then
                                                            If Not oQ.CurrentAnswer Is Nothing Then
                                                                sSpokeBarColor = oQ.CurrentAnswer.BackendName
                                                            End If
                                                        End If
                                                        Select Case sSpokeBarColor
                                                            Case "White", "Beige", "Sand", "Rustic"
                                                                TempJI.ClosedHubType = ClosedHubTypes.OpenHubCutBackTwoSpokes

                                                        End Select
                                                End Select
                                        End Select
                                        ' A 3-spoke closed hub with a 0.709 or 0.984 bar drops
                                        ' back to no spoke joinery and the measured SPO; the
                                        ' Single literals match a Single bar thickness exactly,
                                        ' and no facing override is applied in this case.
                                        Select Case NumberOfSpokes
                                            Case 3
                                                Select Case BarThickness
                                                    Case 0.709!, 0.984!
                                                        TempJI.SpokeJoinery = SpokeJoinery.NONE

                                                        TempJI.SPO = dDividedHeight - Me.window.StartY - dRPO_Height
                                                        TempJI.SPOx = TempJI.SPO

                                                End Select
                                        End Select
                                End Select

                            ' Split, solid split, small open and open hubs get the measured SPO
                            ' without any spacer deduction.
                            Case Else
                                TempJI.SPO = dDividedHeight - Me.window.StartY - dRPO_Height
                                ' The 1-spoke 4-square glass is zeroed both before and after the
                                ' facing override, so its SPO and SPOx end as 0 whatever the
                                ' facing.
                                If oGlass.GlassShape = WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square Then
                                    TempJI.SPO = 0.0!
                                End If
                                TempJI.SPOx = TempJI.SPO
                                Select Case oGlass.GlassFacing
                                    Case FacingTypes.Left
                                        TempJI.SPO = Me.window.Width - (dDividedWidth + dDividedWidthR)
                                        TempJI.SPOx = TempJI.SPO
                                    Case FacingTypes.Right
                                        TempJI.SPO = dDividedWidth - Me.window.StartX
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                                'Add Lighspeed offset
                                Select Case oGlass.GlassShape
                                    Case WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square
                                        TempJI.SPO = 0
                                        TempJI.SPOx = TempJI.SPO
                                End Select

                        End Select
                        ' Need for whatever is not an eyebrow also.  Check for Eyebrow and return


                        TempJI.Radius_Center_Point_Offset = dDividedHeight - Me.window.StartY - dRPO_Height
                        ' The Y offset copies the height-based value before the facing check, and
                        ' Left or Right facing then replaces both X and Y with the width-based
                        ' value.
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = Me.window.Width - (dDividedWidth + dDividedWidthR)
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = dDividedWidth - Me.window.StartX
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        End Select

                    ' The rectangle and 4-square family under GAI 10 uses half-bar-thickness
                    ' offsets, and apart from the thick bar closed hub case it does not write
                    ' SPOx.
                    Case WindowTypes.RFC_Box_2_Spoke_and_Rect, WindowTypes.RFC_Box_Half_Circle, WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius_4_Square, _
                                WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square, WindowTypes.RFC_Box_Ellipse_90_Deg_4_Square, _
                                WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius_4_Square, WindowTypes.RFC_Box_2_Spoke_90_Deg_4_Square

                        Select Case HubType


                            ' With internal spacers the no-hub SPO is half the bar thickness less
                            ' 1/4, for example 0.0625 with a 0.625 bar; without spacers it is
                            ' 0.3125.
                            Case HubTypes.None
                                If bIntlSpacers Then
                                    TempJI.SPO = BarThickness / 2 - (1 / 4) 'Changed to be diameter of spacer bar divided by'
                                Else
                                    TempJI.SPO = BarThickness / 2
                                End If
                            Case HubTypes.ClosedHub
                                TempJI.SpokeJoinery = SpokeJoinery.Custom_45_APO
                                TempJI.APO = (3 / 16) * (3 / 4)  'Bar half of 3/32 BarThickness'
                                TempJI.APOx = (3 / 16) * (3 / 4)
                                ' The same white, beige, sand or rustic cut-back rule as in the
                                ' round family, here without limiting the effective shape to
                                ' RFC_Box_2_Spoke.
                                Select Case NumberOfSpokes
                                    Case 3, 5
                                        Select Case BarThickness
                                            Case 0.625
                                                Dim sSpokeBarColor As String = ""
                                                oQ = Me.window.QuestionGroups.FindQuestion("Grids in Airspace Bar Color")
                                                If Not oQ Is Nothing Then
                                                    If Not oQ.CurrentAnswer Is Nothing Then
                                                        sSpokeBarColor = oQ.CurrentAnswer.BackendName
                                                    End If
                                                End If
                                                Select Case sSpokeBarColor
                                                    Case "White", "Beige", "Sand", "Rustic"
                                                        TempJI.ClosedHubType = ClosedHubTypes.OpenHubCutBackTwoSpokes

                                                End Select
                                        End Select
                                End Select
                                Select Case NumberOfSpokes
                                    Case 3
                                        Select Case BarThickness
                                            Case 0.709!, 0.984!
                                                ' The cut-back is measured only when
                                                ' SetJoineryTypeForPattern chose VertHorz_45, which
                                                ' happens for window types outside its six ellipse
                                                ' cases; then a 0.709 bar gives SPO and SPOx of
                                                ' 0.3545 with no spoke joinery, and otherwise the
                                                ' 45-degree APO joinery stays and SPO is not set.
                                                Dim bMeasureCutback As Boolean = False
                                                Select Case TempJI.SpokeAngleType
                                                    Case SpokeAngleType.VertHorz_45
                                                        bMeasureCutback = True
                                                End Select

                                                If bMeasureCutback Then
                                                    TempJI.SpokeJoinery = SpokeJoinery.NONE

                                                    TempJI.SPO = BarThickness / 2

                                                    TempJI.SPOx = TempJI.SPO
                                                End If
                                        End Select
                                End Select

                            ' Every other hub type gets half the bar thickness as SPO.
                            Case Else

                                TempJI.SPO = BarThickness / 2

                        End Select

                        ' Both center offsets start at half the bar thickness, and Left or Right
                        ' facing replaces only the X offset with the width-based value.
                        TempJI.Radius_Center_Point_Offset = BarThickness / 2
                        TempJI.Radius_Center_Point_Offset_Y = BarThickness / 2
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = Me.window.Width - (dDividedWidth + dDividedWidthR)
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = dDividedWidth - Me.window.StartX
                        End Select
                End Select

            ' GAI 15 reads internal spacers the same way as GAI 10, with a missing answer counting
            ' as spacers present.
            Case 15
                'Grilleapp Export Pattern that considers interior spacer
                bIntlSpacers = True
                'Get Question to Verify which Internal Spacers
                oQ = Me.Grilleapp.Questions.Item("Internal Spacers")
                If Not oQ Is Nothing Then
                    If Not oQ.CurrentAnswer Is Nothing Then
                        sIntSpacer = oQ.CurrentAnswer.BackendName
                        Select Case sIntSpacer
                            Case "None"
                                bIntlSpacers = False
                        End Select
                    End If
                End If

                Select Case oSBWindowType
                    Case WindowTypes.RFC_Box_2_Spoke, WindowTypes.RFC_Box_1_Spoke, WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius, _
                                WindowTypes.RFC_Box_1_Spoke_90_Deg, WindowTypes.RFC_Box_Ellipse_90_Deg, _
                                WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius, WindowTypes.RFC_Box_2_Spoke_90_Deg

                        ' No hub follows the GAI 10 rules exactly: 1/4 off with spacers, plain
                        ' measured distances without them, and the raw 1-spoke 4-square glass set
                        ' to -0.25 or 0.
                        Select Case HubType
                            Case HubTypes.None
                                If bIntlSpacers Then

                                    TempJI.SPO = dDividedHeight - Me.window.StartY - dRPO_Height - (1 / 4)
                                    TempJI.SPOx = TempJI.SPO
                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.Left
                                            TempJI.SPO = Me.window.Width - (dDividedWidth + dDividedWidthR) - (1 / 4)
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.Right
                                            TempJI.SPO = dDividedWidth - Me.window.StartX - (1 / 4)
                                            TempJI.SPOx = TempJI.SPO
                                    End Select

                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square
                                            TempJI.SPO = -(1 / 4)
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                Else

                                    TempJI.SPO = dDividedHeight - Me.window.StartY - dRPO_Height
                                    TempJI.SPOx = TempJI.SPO
                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.Left
                                            TempJI.SPO = Me.window.Width - (dDividedWidth + dDividedWidthR)
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.Right
                                            TempJI.SPO = dDividedWidth - Me.window.StartX
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    'Add Lighspeed offset
                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square
                                            TempJI.SPO = 0
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                End If

                            ' A closed hub is measured like no hub rather than given APO joinery;
                            ' without spacers only the height-based value is used and Left or
                            ' Right facing does not change it.
                            Case HubTypes.ClosedHub  ' Very Special 2 Spoke TL to BR limit to Eyebrow code with a singleSPO
                                If bIntlSpacers Then

                                    TempJI.SPO = dDividedHeight - Me.window.StartY - dRPO_Height - (1 / 4)
                                    TempJI.SPOx = TempJI.SPO
                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.Left
                                            TempJI.SPO = Me.window.Width - (dDividedWidth + dDividedWidthR) - (1 / 4)
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.Right
                                            TempJI.SPO = dDividedWidth - Me.window.StartX - (1 / 4)
                                            TempJI.SPOx = TempJI.SPO
                                    End Select

                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square
                                            TempJI.SPO = -(1 / 4)
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                Else

                                    TempJI.SPO = dDividedHeight - Me.window.StartY - dRPO_Height
                                    TempJI.SPOx = TempJI.SPO
                                    'Add Lighspeed offset
                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square
                                            TempJI.SPO = 0
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                End If


                            ' All remaining hub types get the measured distances with the facing
                            ' override and no spacer deduction.
                            Case Else  ' Hub Type was removed for the BA10 Code
                                TempJI.SPO = dDividedHeight - Me.window.StartY - dRPO_Height
                                TempJI.SPOx = TempJI.SPO
                                Select Case oGlass.GlassFacing
                                    Case FacingTypes.Left
                                        TempJI.SPO = Me.window.Width - (dDividedWidth + dDividedWidthR)
                                        TempJI.SPOx = TempJI.SPO
                                    Case FacingTypes.Right
                                        TempJI.SPO = dDividedWidth - Me.window.StartX
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                                'Add Lighspeed offset
                                Select Case oGlass.GlassShape
                                    Case WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square
                                        TempJI.SPO = 0
                                        TempJI.SPOx = TempJI.SPO
                                End Select

                        End Select
                        ' Need for whatever is not an eyebrow also.  Check for Eyebrow and return


                        TempJI.Radius_Center_Point_Offset = dDividedHeight - Me.window.StartY - dRPO_Height
                        ' The Y offset copies the height-based value first, and Left or Right
                        ' facing then replaces both offsets.
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = Me.window.Width - (dDividedWidth + dDividedWidthR)
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = dDividedWidth - Me.window.StartX
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        End Select

                    ' In the rectangle family under GAI 15, no hub and closed hub both take 1/4
                    ' off half the bar thickness when spacers are present; SPOx is not written in
                    ' this family.
                    Case WindowTypes.RFC_Box_2_Spoke_and_Rect, WindowTypes.RFC_Box_Half_Circle, WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius_4_Square, _
                                WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square, WindowTypes.RFC_Box_Ellipse_90_Deg_4_Square, _
                                WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius_4_Square, WindowTypes.RFC_Box_2_Spoke_90_Deg_4_Square

                        Select Case HubType
                            Case HubTypes.None
                                If bIntlSpacers Then
                                    TempJI.SPO = BarThickness / 2 - (1 / 4) 'Changed to be diameter of spacer bar divided by'
                                Else
                                    TempJI.SPO = BarThickness / 2
                                End If
                            Case HubTypes.ClosedHub
                                If bIntlSpacers Then
                                    TempJI.SPO = BarThickness / 2 - (1 / 4)
                                Else
                                    TempJI.SPO = BarThickness / 2
                                End If
                            ' Any other hub type uses plain half bar thickness, 0.3125 with a
                            ' 0.625 bar.
                            Case Else

                                TempJI.SPO = BarThickness / 2

                        End Select

                        ' Center offsets start at half the bar thickness, and only the X offset
                        ' follows Left or Right facing.
                        TempJI.Radius_Center_Point_Offset = BarThickness / 2
                        TempJI.Radius_Center_Point_Offset_Y = BarThickness / 2
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = Me.window.Width - (dDividedWidth + dDividedWidthR)
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = dDividedWidth - Me.window.StartX
                        End Select
                End Select


            ' GAI 20 has no spacer or hub distinction: every hub type falls into the single Case
            ' Else.
            Case 20
                Select Case oSBWindowType
                    Case WindowTypes.RFC_Box_2_Spoke, WindowTypes.RFC_Box_1_Spoke, WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius, _
                                WindowTypes.RFC_Box_1_Spoke_90_Deg, WindowTypes.RFC_Box_Ellipse_90_Deg, _
                                WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius, WindowTypes.RFC_Box_2_Spoke_90_Deg

                        Select Case HubType
                            Case Else

                                ' Grilleapp Export Pattern that considers interior spacer
                                TempJI.SPO = dDividedHeight - Me.window.StartY - dRPO_Height
                                TempJI.SPOx = TempJI.SPO
                                Select Case oGlass.GlassFacing
                                    Case FacingTypes.Left
                                        TempJI.SPO = Me.window.Width - (dDividedWidth + dDividedWidthR)
                                        TempJI.SPOx = TempJI.SPO
                                    Case FacingTypes.Right
                                        TempJI.SPO = dDividedWidth - Me.window.StartX
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                                'Add Lighspeed offset
                                Select Case oGlass.GlassShape
                                    Case WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square
                                        TempJI.SPO = 0
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                        End Select
                        ' Unlike the other GAI branches, Left or Right facing here replaces only
                        ' the X offset, so the Y offset keeps the height-based value.
                        TempJI.Radius_Center_Point_Offset = dDividedHeight - Me.window.StartY - dRPO_Height
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = Me.window.Width - (dDividedWidth + dDividedWidthR)
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = dDividedWidth - Me.window.StartX
                        End Select
                    'Code that applies to all sunbursts
                    Case WindowTypes.RFC_Box_2_Spoke_and_Rect, WindowTypes.RFC_Box_Half_Circle, WindowTypes.RFC_Box_2_Spoke_90_Deg_Small_Radius_4_Square, _
                                WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square, WindowTypes.RFC_Box_Ellipse_90_Deg_4_Square, _
                                WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius_4_Square, WindowTypes.RFC_Box_2_Spoke_90_Deg_4_Square
                        'Whether hub or not, the bar should not extend beyond the top of the spokes
                        TempJI.Radius_Center_Point_Offset = BarThickness / 2
                        ' Under GAI 20 the rectangle family sets only the center offsets, so SPO
                        ' and SPOx keep the values they already had.
                        TempJI.Radius_Center_Point_Offset_Y = BarThickness / 2
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = Me.window.Width - (dDividedWidth + dDividedWidthR)
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = dDividedWidth - Me.window.StartX
                        End Select
                End Select
        End Select

        ' Add the eyebrow offset for this linear splice
        Select Case oSBWindowType

            ' The final step subtracts LightSpeedWidthOffset from SPOx for every GAI, for example
            ' 0.3125 less 0.125 gives 0.1875; these three effective shapes remain only when the
            ' lower rectangle answer is not No, and the half circle also only when the GPI 1311
            ' short-side rule did not turn it into a 1-spoke.
            Case WindowTypes.RFC_Box_Half_Circle, WindowTypes.RFC_Box_1_Spoke_90_Deg_4_Square, WindowTypes.RFC_Box_Ellipse_90_Deg_Small_Radius_4_Square
                TempJI.SPOx -= TempJI.LightSpeedWidthOffset
        End Select

    End Sub
    ''' <summary>
    ''' Loads the standard spoke angles for the glass's spoke count and shape, parses them and, if
    ''' any parse, stores them as a static angle array and switches SpokeAngleType to StaticArray;
    ''' otherwise SpokeAngleType keeps the value set earlier.
    ''' </summary>
    Private Sub StandardSpokeAngles(ByVal oGlass As Glass, ByVal window As AWindow, ByRef TempJI As JoineryInfoSunburst)
        Dim iSpokeCount As Integer, oQ As ParadigmPlus.Question

        Dim oSBWindowType As WindowTypes = GetFENMEROGlassShape(oGlass, window)

        Dim sSpokeAngles As String
        Dim dAngle As Single
        Dim sAngle As String

        Dim dSpokeAngleList As New List(Of Double)

        ' With no spoke count question or answer, iSpokeCount stays 0 and the lookup title becomes
        ' "0 Spokes".
        oQ = oGlass.Questions.Item("Number of Spokes")
        If Not oQ Is Nothing Then
            If Not oQ.CurrentAnswer Is Nothing Then
                iSpokeCount = oQ.CurrentAnswer.FloatValue
            End If
        End If

        ' We can only assume that all spokes will be in one aisle for now
        If oGlass.GlassShape = WindowTypes.RFC_Box_2_Spoke_and_Rect Then
            oSBWindowType = oGlass.GlassShape
        End If

        sSpokeAngles = LookupStandardSpokeAngles(iSpokeCount, window, oGlass, oSBWindowType)
        If Len(sSpokeAngles) > 0 Then
            Dim sSplit() As String, i As Integer
            ' The lookup result is a "::" separated list such as "30::90::150"; empty or
            ' non-numeric pieces are skipped rather than failing the parse.
            sSplit = Split(sSpokeAngles, "::")
            For i = 0 To UBound(sSplit)
                sAngle = sSplit(i)
                If Len(sAngle) > 0 Then
                    If IsNumeric(sAngle) Then
                        ' The numeric text converts to Single implicitly under Option Strict Off.
                        dAngle = sAngle
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                ' Left facing glass mirrors each angle about the vertical, so 30,
                                ' 90 and 150 become 150, 90 and 30 in the same order.
                                dAngle = 180 - dAngle
                        End Select
                        dSpokeAngleList.Add(dAngle)
                    End If
                End If
            Next i
        End If
        ' StaticSpokeAngles ends up holding exactly the parsed angles, so with an empty lookup it
        ' is an empty array and the StaticArray switch below is skipped.
        ReDim TempJI.StaticSpokeAngles(iSpokeCount)
        TempJI.StaticSpokeAngles = dSpokeAngleList.ToArray

        If TempJI.StaticSpokeAngles.Length > 0 Then
            TempJI.SpokeAngleType = SpokeAngleType.StaticArray
        End If
    End Sub
    ''' <summary>
    ''' Looks up the angle string in the StandardSpokeAngles table with a title such as "3 Spokes",
    ''' the shape's enum name, for example RFC_Box_2_Spoke, as the title keyword and the fixed
    ''' design ID "251"; it returns "" when Currentwindow is Nothing.
    ''' </summary>
    Private Function LookupStandardSpokeAngles(ByVal NumSpokes As Integer, ByVal Currentwindow As AWindow, ByVal CurrentGlass As Glass, ByVal oGlassShape As WindowTypes) As String
        ' This code is probably the same used for linear sunbursts!
        Const iDesignID As String = "251"
        Dim sTableKeyword As String, sTableTitle As String, sTitleKeyword As String
        sTableKeyword = "StandardSpokeAngles"
        sTableTitle = CStr(NumSpokes) + " Spokes"
        sTitleKeyword = oGlassShape.ToString()
        LookupStandardSpokeAngles = ""
        If Not Currentwindow Is Nothing Then
            'Protect against empty DB results
            LookupStandardSpokeAngles = Me.window.DataAccess.LookupAttribute(sTableKeyword, sTableTitle, sTitleKeyword, iDesignID)

        End If

        'Remove 40::90::140 and add Center for Fi 45::90::135

        If Currentwindow.Shape = WindowTypes.RFC_Box_2_Spoke And CurrentGlass.Width >= 44.3125 And LookupStandardSpokeAngles = "40::90::140" Then
            ' For a 2-spoke window whose glass is at least 44.3125 wide, a looked-up 40::90::140
            ' is replaced by 45::90::135; VB's And evaluates all three conditions.
            LookupStandardSpokeAngles = "45::90::135"
        End If
        ' A non-empty result is returned as it is; a lookup that gave Nothing comes out as ""
        ' because Len of Nothing is 0.
        If Len(LookupStandardSpokeAngles) > 0 Then Exit Function

        LookupStandardSpokeAngles = ""
        Exit Function

    End Function
    ''' <summary>
    ''' Returns the RPO height used in the SPO formulas: the help rectangle Y dimension if present,
    ''' otherwise the offset height dimension for 1-spoke and 2-spoke windows, otherwise 0.
    ''' </summary>
    Private Function GetRPO() As Single
        ' Checked if 1313. 1339 Not yet known
        ' Radius Tick to Tick Plus Radius Tick to Radius Point Offset from LayoutWorks
        ' was 2 diameter radial + 1/4  This is new definiation as of BA10
        If Not Me.window.Dimensions.FindByType(MeasurementTypes.dimSunburstHelpRectangleY) Is Nothing Then
            ' This is R + RPO plus OBH+ OBW
            GetRPO = Me.window.Dimensions.FindByType(MeasurementTypes.dimSunburstHelpRectangleY).Value
        ElseIf Me.window.WindowType = WindowTypes.RFC_Box_2_Spoke Or Me.window.WindowType = WindowTypes.RFC_Box_1_Spoke Then
            ' For a 1-spoke window without either dimension the result stays 0.
            If Not Me.window.Dimensions.FindByType(MeasurementTypes.dimSunburstOffsetHeight) Is Nothing Then
                GetRPO = Me.window.Dimensions.FindByType(MeasurementTypes.dimSunburstOffsetHeight).Value
            End If
        End If

        ' For every 2-spoke window the result is then replaced by height minus half the width,
        ' whatever was found above; a 30 high by 48 wide window gives 6.
        If Me.window.WindowType = WindowTypes.RFC_Box_2_Spoke Then
            GetRPO = Me.window.Height - (Me.window.Width / 2)
        End If
    End Function
End Class
