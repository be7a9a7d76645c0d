' Works out how many lites a prairie-style grille divides a glass into, writes the totals back to
' the glass's questions, and fills in default standard properties for the Prairie pattern family.
' CalcNumLites walks the glass's component segments as a ring, pairing each segment with the next
' one. It uses the ladder counts from GetLadderCount and the joinery settings to split each
' segment's share between two running totals, archbars and radiusbars. Adjustments for shape,
' spokes, split sill and Frank patterns follow, and then the sum and both parts are stored in the
' lite-count questions. AfterGetStandardPatternProperties relies on the properties object made by
' GetStandardsPropertiesClassForPattern, because it converts that object to
' StandardsPropertiesPrairie.
Imports WeltaRia
Imports WeltaRia.Utils
Imports ZALDETIA.Utils.Debug.DBGlobal
Imports ZALDETIA.Utils.CoreLanguage
Imports ZALDETIA.Utils.Database.ArrayLocations
Imports WeltaRia.DrawSurroundRoutines
Imports WeltaRia.Utils.ParsingRoutines

Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary

#Region " Overrides "

    ''' <summary>
    ''' Results end up in three questions: archbars goes to "Number of Radius Lites", radiusbars
    ''' goes to "Number of Rectangle Lites", and their sum goes to "Number of Lites". Nothing is
    ''' returned.
    ''' </summary>
    Public Overrides Sub CalcNumLites(ByVal Glass As Glass)

        '*---------------------------------*
        '* Figure out the number of lites  *
        '*---------------------------------*

        'Description:  This routine calculates the number of lites based on the glass 
        '              segments and pattern type

        Dim numWide, archbars, radiusbars As Integer
        Dim objCompSettings As CompSettings
        Dim vert, head, numrightbars, numleftbars As Integer
        Dim blnCountPattern, blnStartPatternSeg, blnEndPatternSeg As Boolean
        ' The joinery decides the pattern type, sill support, split sill bar, Frank settings and
        ' support bar purpose used throughout the count.
        Dim objJoinery As JoineryInfoPrairie = Me.GetJoineryTypeForPatternPrairie(Glass)
        Dim startLadders, endLadders As Integer
        Dim ent As LadderSegs
        Dim numHigh, totallites, numofspokes As Integer
        Dim compSegs() As CompSegment
        Dim objQuestion As Question
        Dim objSegmentListAfterJoining As WeltaRia.SegmentList
        Dim interruptCount As Integer
        Dim penSegment As CompSegment
        ' GetLadderCount fills ent with a ladder count for each side (Head, Sill, LeftSide,
        ' RightSide), so ent must exist before that call.
        ent = New LadderSegs
        Dim startsegment, endsegment As CompSegment

        'DIFFERENTIATE SUPPORTBARS SELECTION  WITH SUPPORTBAR PURPOSE
        Dim TradBars As SupportBarsValid = GetSupportBarType(Glass, objJoinery)
        Dim adder As Integer

        'GET GLASS SHAPE
        Dim windowtype As WindowTypes = Glass.GlassShape

        'CHECK LADDER COUNT
        GetLadderCount(Glass, ent)
        '**********************************************

        objSegmentListAfterJoining = Glass.GlassSegments
        ' The segments come back as an array that is treated as a closed ring; a Nothing result
        ' makes the loop below run zero times.
        compSegs = GetCompSegments(objSegmentListAfterJoining, Glass.GlassShape, Glass.GlassFacing)
        If compSegs IsNot Nothing Then compSegs = CalcCompLengths(compSegs, objCompSettings) 'calculate the lengths of all the segments for use by other routines.

        Dim objLineSegment As LineSegment
        Dim sizeofarch As Integer

        ' When compSegs is Nothing the upper bound is -1, so "0 To -1" skips the loop and only the
        ' after-loop adjustments apply.
        For x As Integer = 0 To If(compSegs Is Nothing, -1, UBound(compSegs))
            blnEndPatternSeg = False
            blnStartPatternSeg = False
            startsegment = compSegs(x)
            ' The last segment pairs with the first, so every corner of the closed shape is
            ' visited exactly once.
            If x < UBound(compSegs) Then
                endsegment = compSegs(x + 1)
            Else
                endsegment = compSegs(0)
            End If
            ' penSegment is the previous iteration's start segment. It is Nothing on the first
            ' pass, so the first segment never gets the start flag.
            If Not IsNothing(penSegment) Then
                If Not IsNothing(penSegment.Seg) Then
                    If penSegment.Seg.SegmentType = SegmentTypes.Frame Then
                        blnStartPatternSeg = True
                    End If
                End If
            End If
            ' The end flag marks a pair touching a frame segment. Its adder is later booked to
            ' archbars instead of radiusbars.
            If Not IsNothing(startsegment) And Not IsNothing(endsegment) Then
                If Not IsNothing(startsegment.Seg) And Not IsNothing(endsegment.Seg) Then
                    If startsegment.Seg.SegmentType = SegmentTypes.Frame Or endsegment.Seg.SegmentType = SegmentTypes.Frame Then
                        blnEndPatternSeg = True
                    End If
                End If
            End If
            ' Arch shapes clear the flags at the corner where the straight side meets the arch
            ' piece, so that corner's count falls to radiusbars.
            Select Case windowtype
                Case WindowTypes.Arch1, WindowTypes.Arch2
                    blnStartPatternSeg = False 'need to reset flag because arch lites dont add a bar
                    Select Case startsegment.Orientation
                        Case Orientation.Left
                            Select Case endsegment.Orientation
                                Case Orientation.Bottom
                                    blnEndPatternSeg = False 'next seg is arch piece
                            End Select
                    End Select
                Case WindowTypes.Arch3
                    ' Arch3 reads the facing from Me.window, not from Glass.GlassFacing.
                    Select Case Me.window.Facing
                        Case FacingTypes.FacingUp
                            Select Case startsegment.Orientation
                                Case Orientation.Left
                                    Select Case endsegment.Orientation
                                        Case Orientation.Bottom
                                            blnStartPatternSeg = False
                                            blnEndPatternSeg = False
                                    End Select
                            End Select
                        Case FacingTypes.FacingDown
                            Select Case startsegment.Orientation
                                Case Orientation.Right
                                    blnStartPatternSeg = False
                                    blnEndPatternSeg = False
                            End Select
                    End Select
            End Select
            ' Segment orientation picks the ladder count: Bottom and the angled orientations use
            ' Head, Top uses Sill, Left and Right use their sides, and anything else counts as 1.
            Select Case startsegment.Orientation
                Case Orientation.Bottom, Orientation.Angled45, Orientation.Angled90, Orientation.Angled135
                    startLadders = ent.Head
                Case Orientation.Right : startLadders = ent.RightSide
                Case Orientation.Left : startLadders = ent.LeftSide
                Case Orientation.Top : startLadders = ent.Sill
                Case Else
                    startLadders = 1
            End Select
            Select Case endsegment.Orientation
                Case Orientation.Bottom, Orientation.Angled45, Orientation.Angled90, Orientation.Angled135
                    endLadders = ent.Head
                Case Orientation.Right : endLadders = ent.RightSide
                Case Orientation.Left : endLadders = ent.LeftSide
                Case Orientation.Top : endLadders = ent.Sill
                Case Else
                    endLadders = 1
            End Select
            ' Keyhole and ShapeDraw contribute no per-segment ladders; they get a single fixed
            ' lite after the loop.
            Select Case Glass.GlassShape
                Case WindowTypes.Keyhole, WindowTypes.ShapeDraw
                    startLadders = 0 : endLadders = 0
            End Select
            ' Each segment starts with its own ladder count, and a counted corner adds the product
            ' of both ladder counts. For example, Right with RightSide=2 followed by Bottom with
            ' Head=2 gives 2 + 2*2 = 6.
            adder = startLadders
            blnCountPattern = True
            Select Case windowtype
                Case WindowTypes.Arch1, WindowTypes.Arch2
                    Select Case startsegment.Orientation
                        Case Orientation.Left, Orientation.Right
                            If endsegment.Orientation = Orientation.Bottom Then blnCountPattern = False
                        Case Orientation.Bottom
                            Select Case endsegment.Orientation
                                Case Orientation.Left, Orientation.Right
                                    blnCountPattern = False
                            End Select
                    End Select
                Case WindowTypes.Arch3
                    Select Case Me.window.Facing
                        Case FacingTypes.FacingUp
                            Select Case startsegment.Orientation
                                Case Orientation.Left
                                    If endsegment.Orientation = Orientation.Bottom Then blnCountPattern = False
                            End Select
                        Case FacingTypes.FacingDown
                            Select Case startsegment.Orientation
                                Case Orientation.Right
                                    If endsegment.Orientation = Orientation.Bottom Then blnCountPattern = False
                                Case Orientation.Bottom
                                    If endsegment.Orientation = Orientation.Right Then blnCountPattern = False
                            End Select
                    End Select
                Case WindowTypes.Keyhole, WindowTypes.ShapeDraw
                    blnCountPattern = False
                Case WindowTypes.Octagon
                    ' For octagons the pattern answer can suppress the corner product. "Vertical
                    ' and Horizontal Bars Only" also drops the segment's own ladders unless the
                    ' segment is level or plumb within 1/64 inch (0.015625).
                    objQuestion = Glass.Questions("Octagon Pattern Type")
                    If Not objQuestion Is Nothing AndAlso Not objQuestion.CurrentAnswer Is Nothing Then
                        Select Case objQuestion.CurrentAnswer.BackendName
                            Case "Vertical and Horizontal Bars Only"
                                blnCountPattern = False
                                objLineSegment = startsegment.Seg
                                If Math.Abs(objLineSegment.StartX - objLineSegment.EndX) <= 0.015625 Or Math.Abs(objLineSegment.StartY - objLineSegment.EndY) <= 0.015625 Then
                                Else : adder = 0
                                End If
                            Case "Angled Bars Cut Down"
                                blnCountPattern = False
                        End Select
                    End If
            End Select
            If blnCountPattern = True Then adder = adder + startLadders * endLadders
            ' When the previous segment was a frame, this segment's own ladder count is moved out
            ' of adder and into archbars.
            If blnStartPatternSeg Then
                'subtract the counts of the segments which interrupt the peripheral bars.
                interruptCount = startLadders
                adder = adder - interruptCount
                archbars = archbars + interruptCount
            End If
            ' The support-bar totals vert, head, numrightbars and numleftbars are declared outside
            ' the loop and never reset. A later segment with the same orientation therefore adds
            ' the running total again.
            Select Case startsegment.Orientation
                Case Orientation.Top
                    'ALGORITHM FOR SILL BAR  - Considered
                    objQuestion = Glass.Questions("Number Wide")
                    If Not IsNothing(objQuestion) Then
                        ' With sill support from the joinery, the sill ladder count is used
                        ' directly and the support-bar test is skipped.
                        If objJoinery.SillSupport Then
                            vert = ent.Sill
                        Else
                            If TradBars = SupportBarsValid.StubSupports Or TradBars = SupportBarsValid.MidBarSupport Or TradBars = SupportBarsValid.FullSupports Or TradBars = SupportBarsValid.OptionalSupports Then
                                Select Case objJoinery.SupportBarPurpose
                                    Case SupportBarOrientations.AllComponents, SupportBarOrientations.HorizontalComponentsOnly
                                        ' CInt rounds to the nearest integer, with halves going to
                                        ' even. For example, Number Wide 3 with Sill ladders 1
                                        ' adds 3.
                                        vert = vert + CInt(objQuestion.CurrentFloatValue * ent.Sill)
                                    Case SupportBarOrientations.SillOnly, SupportBarOrientations.SillAndSides
                                        vert = vert + CInt(objQuestion.CurrentFloatValue * ent.Sill)
                                End Select
                            End If
                        End If
                        adder = adder + vert
                    End If
                Case Orientation.Bottom
                    'ALGORITHM FOR HEAD SEGMENT - Considered
                    objQuestion = Glass.Questions("Number Wide")
                    If Not IsNothing(objQuestion) Then
                        If TradBars = SupportBarsValid.StubSupports Or TradBars = SupportBarsValid.MidBarSupport Or TradBars = SupportBarsValid.FullSupports Or TradBars = SupportBarsValid.OptionalSupports Then
                            Select Case objJoinery.SupportBarPurpose
                                Case SupportBarOrientations.AllComponents, SupportBarOrientations.HorizontalComponentsOnly
                                    head = head + CInt(objQuestion.CurrentFloatValue * ent.Head)
                                Case SupportBarOrientations.Headonly
                                    head = head + CInt(objQuestion.CurrentFloatValue * ent.Head)
                            End Select
                        End If
                        adder = adder + head
                    End If
                Case Orientation.Right
                    'ALGORITHM FOR VERTICAL BARS - Considered
                    objQuestion = Glass.Questions("Number High")
                    If Not IsNothing(objQuestion) Then
                        If TradBars = SupportBarsValid.StubSupports Or TradBars = SupportBarsValid.MidBarSupport Or TradBars = SupportBarsValid.FullSupports Or TradBars = SupportBarsValid.OptionalSupports Then
                            Select Case objJoinery.SupportBarPurpose
                                Case SupportBarOrientations.AllComponents, SupportBarOrientations.VerticalComponentsOnly, SupportBarOrientations.SillAndSides
                                    numrightbars = numrightbars + CInt(objQuestion.CurrentFloatValue * ent.RightSide)
                            End Select
                        End If
                        adder = adder + numrightbars
                    End If
                Case Orientation.Left
                    'ALGORITHM FOR VERTICAL BARS - Considered
                    objQuestion = Glass.Questions("Number High")
                    If Not IsNothing(objQuestion) Then
                        If TradBars = SupportBarsValid.StubSupports Or TradBars = SupportBarsValid.MidBarSupport Or TradBars = SupportBarsValid.FullSupports Or TradBars = SupportBarsValid.OptionalSupports Then
                            Select Case objJoinery.SupportBarPurpose
                                Case SupportBarOrientations.AllComponents, SupportBarOrientations.VerticalComponentsOnly, SupportBarOrientations.SillAndSides
                                    numleftbars = numleftbars + CInt(objQuestion.CurrentFloatValue * ent.LeftSide)
                            End Select
                        End If
                        adder = adder + numleftbars
                    End If
            End Select
            ' The frame-adjacency flag chooses which total receives this segment's count.
            If blnEndPatternSeg Then
                archbars = archbars + adder
            Else
                radiusbars = radiusbars + adder
            End If
            penSegment = startsegment
        Next
        ' Any archbars from the loop means frame-adjacent lites exist. Those get extra centre
        ' lites based on the parity of Number Wide and Number High.
        If archbars > 0 Then
            Select Case TradBars
                Case SupportBarsValid.FullSupports, SupportBarsValid.OptionalSupports, SupportBarsValid.MidBarSupport
                    If True Then
                        numWide = CInt(Glass.Questions("Number Wide").CurrentFloatValue)
                        numHigh = CInt(Glass.Questions("Number High").CurrentFloatValue)
                        ' Parity is reduced to a factor: odd becomes 2 and even becomes 1. Both
                        ' odd gives size 4, so archbars and radiusbars each get +2. Only Number
                        ' Wide odd gives size 2, so archbars gets +1 twice. Both even adds a
                        ' single archbar.
                        If numWide Mod 2 = 1 Then numWide = 2 Else numWide = 0
                        If numHigh Mod 2 = 1 Then numHigh = 2 Else numHigh = 0
                        If numWide = 0 Then numWide = 1
                        If numHigh = 0 Then numHigh = 1
                        If numWide > 1 Or numHigh > 1 Then
                            sizeofarch = numWide * numHigh
                            archbars = archbars + CInt(sizeofarch / 2)
                            If numHigh > 1 Then radiusbars = radiusbars + CInt(sizeofarch / 2) Else archbars = archbars + CInt(sizeofarch / 2)
                        Else
                            archbars = archbars + 1
                        End If
                    End If
                Case Else
                    archbars = archbars + 1
            End Select
        Else
            ' With no frame-adjacent lites, full supports count a full grid of rectangle lites,
            ' (High+1)*(Wide+1). For example, High 2 and Wide 3 gives 12. Otherwise the open
            ' centre counts as one lite.
            Select Case Glass.GlassShape
                Case WindowTypes.Keyhole, WindowTypes.ShapeDraw
                Case Else
                    If TradBars = SupportBarsValid.FullSupports OrElse ((TradBars = SupportBarsValid.OptionalSupports) AndAlso (Glass.Questions("Support Bars").CurrentAnswer.BackendName = "Full Support")) Then
                        radiusbars = radiusbars + CInt((Glass.Questions("Number High").CurrentFloatValue + 1) * (Glass.Questions("Number Wide").CurrentFloatValue + 1))
                    Else
                        radiusbars = radiusbars + 1
                    End If
            End Select
        End If

        objQuestion = Glass.Questions("Number of Spokes")
        ' numWide and numHigh are re-read only when their questions are visible. Otherwise they
        ' keep the values set earlier in this method, which may be the parity factors above or 0.
        If Glass.Questions("Number Wide").Visible Then numWide = CInt(Glass.Questions("Number Wide").CurrentFloatValue)
        If Glass.Questions("Number High").Visible Then numHigh = CInt((Glass.Questions("Number High").CurrentFloatValue))
        If Not IsNothing(objQuestion) Then
            numofspokes = CInt(objQuestion.CurrentFloatValue)
            ' Each spoke adds one radius lite per head ladder.
            archbars = archbars + numofspokes * ent.Head
            Select Case Glass.GlassShape
                Case WindowTypes.Fan
                    If TradBars = SupportBarsValid.MidBarSupport Then
                        ' This loop adds exactly one lite when the spoke count is odd, at the
                        ' middle spoke. For example, with 5 spokes, Truncate(2.5)=2 matches x=3.
                        ' An even count adds nothing.
                        For x As Integer = 1 To numofspokes
                            If x - 1 = Math.Truncate((numofspokes / 2)) And (numofspokes Mod 2) <> 0 Then
                                archbars = archbars + 1
                            End If
                        Next
                    End If
                Case WindowTypes.Pentagon, WindowTypes.Arch1, WindowTypes.Hexagon, WindowTypes.GoticHead
                    Select Case objJoinery.SupportBarPurpose
                        Case SupportBarOrientations.AllComponents, SupportBarOrientations.Headonly, SupportBarOrientations.HorizontalComponentsOnly
                            ' This subtracts one lite once, only when both the spoke count and
                            ' Number Wide are odd, because the middle spoke then meets a vertical
                            ' bar.
                            For x As Integer = 1 To numofspokes
                                If (x - 1 = Math.Truncate((numofspokes / 2)) And (numofspokes Mod 2) <> 0) And numWide Mod 2 = 1 Then
                                    archbars = archbars - 1
                                End If
                            Next
                    End Select
            End Select
        End If
        ' Keyhole and ShapeDraw, which were zeroed per segment, end with a single radius lite.
        Select Case Glass.GlassShape
            Case WindowTypes.Keyhole, WindowTypes.ShapeDraw
                archbars = archbars + 1
        End Select
        ' A split sill bar merges two radius lites into one.
        If objJoinery.SplitSillBar Then archbars = archbars - 1
        ' Frank patterns add fixed lite counts. Whether any radius lites exist decides whether the
        ' extra centre lite goes to archbars or is folded into radiusbars.
        If objJoinery.PatternType = PatternTypes.Frank Then
            Select Case objJoinery.FrankSettings.FrankType
                Case FLWType.LitePattern12
                    If archbars > 0 Then
                        archbars = archbars + 1
                        radiusbars = radiusbars + 2
                    Else : radiusbars = radiusbars + 3
                    End If
                    If Glass.Questions("Full Horizontal Bar").CurrentStringValue = "Yes" Then radiusbars = radiusbars + 2
                Case FLWType.LitePattern14
                    If archbars > 0 Then
                        archbars = archbars + 1
                        radiusbars = radiusbars + 4
                    Else : radiusbars = radiusbars + 5
                    End If
                ' For a custom Frank pattern the counts scale with Number Wide + 1. For example,
                ' Wide 2 with radius lites gives +3 archbars and +3 radiusbars; without radius
                ' lites it gives +6 radiusbars.
                Case FLWType.Custom
                    numWide = CInt(Glass.Questions("Number Wide").CurrentFloatValue)
                    If archbars > 0 Then
                        archbars = archbars + (numWide + 1)
                        radiusbars = radiusbars + (numWide + 1)
                    Else : radiusbars = radiusbars + ((numWide + 1) * 2)
                    End If
                    If Glass.Questions("Full Horizontal Bar").CurrentStringValue = "Yes" Then radiusbars = radiusbars + 2
                    If Glass.Questions("Full Vertical Bar").CurrentStringValue = "Yes" Then
                        radiusbars = radiusbars + (numWide + 1)
                        ' Without sill ladders, the full vertical bar creates one fewer rectangle
                        ' lite.
                        If ent.Sill = 0 Then radiusbars = radiusbars - 1
                    End If
            End Select
        End If
        ' A division type of "None" zeroes both parts, so the sum below is also 0.
        objQuestion = Glass.Questions("Grille Division Type")
        If Not objQuestion Is Nothing AndAlso Not objQuestion.CurrentAnswer Is Nothing Then
            If objQuestion.CurrentAnswer.BackendName = "None" Then
                totallites = 0 : radiusbars = 0 : archbars = 0
            End If
        End If
        totallites = archbars + radiusbars
        ' Any exception in this block is swallowed. A failed write leaves the remaining writes and
        ' visibility changes undone, and no error is raised.
        Try
            ' Marking the answers as set by the pattern records where the values came from. The
            ' three questions are then hidden from the user.
            Glass.Questions("Number of Lites").SetCurrentFloatValueAndAnsweredBy(totallites, AnsweredBy.Pattern)
            Glass.Questions("Number of Rectangle Lites").SetCurrentFloatValueAndAnsweredBy(radiusbars, AnsweredBy.Pattern)
            Glass.Questions("Number of Radius Lites").SetCurrentFloatValueAndAnsweredBy(archbars, AnsweredBy.Pattern)
            Glass.Questions("Number of Rectangle Lites").Visible = False
            Glass.Questions("Number of Radius Lites").Visible = False
            Glass.Questions("Number of Lites").Visible = False
            ' In debug mode the three count questions are shown but locked, so they can be
            ' inspected without being edited.
            If DebugMode Then
                Glass.Questions("Number of Rectangle Lites").Visible = DebugMode
                Glass.Questions("Number of Rectangle Lites").Locked = DebugMode
                Glass.Questions("Number of Radius Lites").Visible = DebugMode
                Glass.Questions("Number of Radius Lites").Locked = DebugMode
                Glass.Questions("Number of Lites").Visible = DebugMode
                Glass.Questions("Number of Lites").Locked = DebugMode
            End If
        Catch
        End Try

    End Sub

#End Region

#Region "StandardsProperties Class"
    '*--------------------------------------------------------------------------------*
    '* Used for the object model and the Patterns page when Standards are selected *
    '*--------------------------------------------------------------------------------*

    Public Overrides Sub AfterGetStandardPatternProperties(ByVal SourceGlass As WeltaRia.Glass, _
                                                           ByRef oStandardProperties As _
                                                               BasePatternLibrary.StandardsProperties)

        ' The base class fills the common properties first, and this method then adjusts the
        ' prairie-specific ones.
        MyBase.AfterGetStandardPatternProperties(SourceGlass, oStandardProperties)
        Dim props As StandardsPropertiesPrairie
        ' This conversion succeeds only for the StandardsPropertiesPrairie instance made by
        ' GetStandardsPropertiesClassForPattern.
        props = oStandardProperties

        Dim objJoinery As JoineryInfoPrairie
        objJoinery = GetJoineryTypeForPatternPrairie(SourceGlass)

        Dim objQuestion As Question
        objQuestion = Nothing
        objQuestion = SourceGlass.Questions("Grille Division Type")
        ' A Prairie standard on a glass whose division type is "Typical Perimeter" is switched to
        ' Perimeter, so the perimeter bar setup below applies to it.
        If (Not objQuestion Is Nothing AndAlso Not objQuestion.CurrentAnswer Is Nothing AndAlso _
            objQuestion.CurrentAnswer.BackendName = "Typical Perimeter") AndAlso props.StandardType = StandardOptions.Prairie Then
            props.StandardType = StandardOptions.Perimeter
        End If


        Select Case props.StandardType
            Case StandardOptions.Perimeter, StandardOptions.PerimeterAroundUnits
                GetPerimeterBarConfig(Me.window, SourceGlass, props)
        End Select

        '***************************************************
        'Set the Pattern Properties fields if these were never set before..
        If props.standardLadders.LadderCount <= 0 Then
            ' Only unset ladder counts of zero or less get a default: Prairie gets 1 and
            ' DblPrairie gets 2. Other pattern types leave intLadderCount at 0.
            Dim intLadderCount As Integer
            Select Case objJoinery.PatternType
                Case PatternTypes.Prairie : intLadderCount = 1
                Case PatternTypes.DblPrairie : intLadderCount = 2
            End Select

            props.standardLadders.LadderCount = intLadderCount
        End If


        ' A bar-to-bar spacing of zero or less is replaced with 2.
        If props.StandardBarToBarSpacing <= 0 Then props.StandardBarToBarSpacing = 2

        ' Frank patterns never use spokes. Unless extra vertical bars are allowed, they are
        ' limited to one lite wide.
        Select Case objJoinery.PatternType
            Case PatternTypes.Frank '"FRANK LLOYD WRIGHT"
                props.StandardNumberOfSpokes = 0
                If objJoinery.FrankSettings.AllowExtraVerticalBars = False Then
                    props.StandardFrankNumWide = 1
                End If
        End Select

        '*******************************************************

    End Sub

    'This is the function that allows you to return the literal class which inherits from the 
    'Standards properties class
    Public Overrides Function GetStandardsPropertiesClassForPattern(ByVal SourceGlass As WeltaRia.Glass) As BasePatternLibrary.StandardsProperties

        ' Supplies the prairie-specific properties type that AfterGetStandardPatternProperties
        ' converts back to.
        Return New StandardsPropertiesPrairie(SourceGlass)

    End Function


#End Region

End Class
