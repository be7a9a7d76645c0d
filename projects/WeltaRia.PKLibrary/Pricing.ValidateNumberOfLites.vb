' Recomputes, for every glass unit of every window, how that glass's lites split into the A to F,
' diamond polygon and diamond radius count questions, and writes the results back onto those
' questions. ValidateNumberOfLites walks each window's glass sub-units and climbs to the top-level
' window to get the grille pattern number (GPI). It then reads the glass's answers for lite
' totals, bar placement, hub type, spokes and sidelite counts. The rectangle lites are first split
' into A and B through a PK library call, after which a branch chosen by GPI and glass shape
' derives the remaining counts. All working values are method locals reset for each glass, so one
' glass never carries counts into the next, and negative results are clamped to zero before they
' are stored.
Imports System.Math
Imports WeltaRia

Partial Public Class Pricing
    Inherits GeneratedScript_Pricing

    ''' <summary>
    ''' Takes no parameters and returns nothing; its results reach the caller only through the
    ''' CurrentFloatValue assignments on each glass's count questions, alongside whatever
    ''' AddGlassLiteCountQuestion and the PK library call do.
    ''' </summary>
    Sub ValidateNumberOfLites()
        '************************************************************************************************
        ' Task/Rally #: DE1913 - Number of lites are incorrect
        ' Date:         10/04/2024
        ' Purpose:      This function will validate if the number of A lites, number of B lites and number of C lites are
        '               correct for radius, gothic, arch..etc. If not will correct the number of A lites, number of B lites and number of C lites.
        ' Timing:       OnChange
        '************************************************************************************************
        Dim ParentWindow As Window
        ' Handles to the eight output count questions of the current glass, plus the overall lite
        ' count question; any of them may be Nothing when the glass has no question of that name,
        ' so every use is guarded.
        Dim AQ As Question
        Dim BQ As Question
        Dim CQ As Question
        Dim DQ As Question
        Dim EQ As Question
        Dim FQ As Question
        Dim PDQ As Question
        Dim RDQ As Question
        Dim NumLitesQ As Question

        ' Output counts, one per question handle above. They are set back to zero for each glass
        ' before any pattern branch runs, so the "x = x + (...)" updates below only accumulate
        ' within a single glass.
        Dim intANum As Integer = 0
        Dim intBNum As Integer = 0
        Dim intCNum As Integer = 0
        Dim intDNum As Integer = 0
        Dim intENum As Integer = 0
        Dim intFNum As Integer = 0
        Dim intPDNum As Integer = 0
        Dim intRDNum As Integer = 0

        ' Number of lites a shape and bar layout reserves for one group before the rest of the
        ' radius lites go to another group; each branch that uses it rebuilds it from zero.
        Dim intTempValue As Integer = 0
        Dim intRL As Integer = 0
        ' Total lites on the glass, first read from the "Number of Lites" question and then
        ' possibly replaced by the total returned from the library call.
        Dim intNumLites As Integer
        Dim intNumRectangleLites As Integer = 0
        Dim intNumRadiusLites As Integer = 0
        Dim intNumGothicLites As Integer = 0
        Dim intNumSpiderLites As Integer = 0
        Dim intNumCurvedLites As Integer = 0

        ' Rectangle lites split into A and B. They start as all A with no B, and the pattern
        ' branches move lites from A to B (or into C) before both are added to the A and B totals.
        Dim intNumARectangleLites As Integer = 0
        Dim intNumBRectangleLites As Integer = 0

        Dim intNumRBs As Integer = 0
        Dim intNumSpokes As Integer = 0
        Dim strRBKind As String = ""
        Dim strHubKind As String = ""
        Dim strVertBarType As String = ""
        Dim strHorzBars As String = ""
        Dim strVertBars As String = ""
        Dim intNumWide As Integer = 0
        Dim intNumHigh As Integer = 0
        ' Filled only when "Number High" is hidden; the arch branch adds intNumWideSelected to the
        ' lites reserved along a top bar.
        Dim intNumWideSelected As Integer = 0
        Dim intNumHighSelected As Integer = 0
        Dim ACurrentGrilleDivisionTypeAnswer As String = ""
        ' Glass shape; besides direct comparisons, its enum name text is searched for substrings
        ' to decide whether the shape is curved or a quarter shape.
        Dim GType As WindowTypes
        Dim strGTypeNameString As String = ""

        Dim blnValidate As Boolean
        Dim blnIsQuarter As Boolean
        Dim blnIsCurved As Boolean
        Dim blnAdjustCounts As Boolean
        Dim objArgs() As Object

        ' Each flag is set in its pattern branch by comparing the radius lite count with the sum
        ' of the curved counts that branch produced.
        Dim blnIsValidQuilt As Boolean
        Dim blnIsValidAbsorbedQuilt As Boolean
        Dim blnIsValidWestminster As Boolean
        Dim blnIsValidAbsorbedWestminster As Boolean
        Dim blnIsValidFanlite As Boolean

        ' Pattern numbers compared against the top-level window's GPI; each branch below also
        ' accepts a four-digit GPI alongside the named constant, and several four-digit values are
        ' listed directly in the conditions.
        Const GP_RADIAL = 1, GP_ARCH = 2, GP_ARROW = 3, GP_SIDELITES = 5, GP_QUILT = 10, GP_ABSORBED_QUILT = 11, _
         GP_WESTMINSTER = 12, GP_ABSORBED_WESTMINSTER = 13, GP_FANLITE = 15, GP_DIAMOND = 25

        ' A "Grille Division Type" answer with this display name turns validation off for the
        ' glass, the same as having no answer at all.
        Const M_CODENAME_NONE = "None"
        '********************************************
        '*   Cycle through all Windows and Loop        *
        '********************************************
        For Each objWindow As WeltaRia.Window In m_Common.Windows
            ' FindSubUnits is asked for the "Glass" sub-units of the window; each unit found is
            ' used both as an AWindow, for its glass list, and as a Window, to walk up its
            ' parents.
            For Each unitObject As AWindow In CommonConstants.FindSubUnits(CType(objWindow, AWindow), "Glass")
                ParentWindow = CType(unitObject, Window)
                ' Climbs to the outermost window because the grille pattern is read from that
                ' window, not from the sub-unit; a unit with no parent is its own top-level
                ' window.
                While ParentWindow.ParentWindow IsNot Nothing
                    ParentWindow = CType(ParentWindow.ParentWindow, Window)
                End While
                ' Every piece of glass in the unit is handled on its own, with its own question
                ' lookups and its own fresh counts.
                For Each gl As Glass In unitObject.glass
                    ' For any pattern except GPI 0, AddGlassLiteCountQuestion is called once for
                    ' each of the eight count names, ahead of the lookups that follow.
                    If ParentWindow IsNot Nothing AndAlso
                       ParentWindow.Grillepattern IsNot Nothing AndAlso
                       ParentWindow.Grillepattern.GPI <> 0 Then
                        AddGlassLiteCountQuestion(gl, "Number of A Lites")
                        AddGlassLiteCountQuestion(gl, "Number of B Lites")
                        AddGlassLiteCountQuestion(gl, "Number of C Lites")
                        AddGlassLiteCountQuestion(gl, "Number of D Lites")
                        AddGlassLiteCountQuestion(gl, "Number of E Lites")
                        AddGlassLiteCountQuestion(gl, "Number of F Lites")
                        AddGlassLiteCountQuestion(gl, "Number of Diamond Polygon Lites")
                        AddGlassLiteCountQuestion(gl, "Number of Diamond Radius Lites")
                    End If
                    ' Question lookups by display name; a name the glass does not have yields
                    ' Nothing, which the store step checks before writing.
                    AQ = gl.Questions("Number of A Lites")
                    BQ = gl.Questions("Number of B Lites")
                    CQ = gl.Questions("Number of C Lites")
                    DQ = gl.Questions("Number of D Lites")
                    EQ = gl.Questions("Number of E Lites")
                    FQ = gl.Questions("Number of F Lites")
                    PDQ = gl.Questions("Number of Diamond Polygon Lites")
                    RDQ = gl.Questions("Number of Diamond Radius Lites")
                    ' Resetting the outputs here, before the pattern test, means a glass whose
                    ' pattern is GPI 0 still reaches the store step with all zeros and has any
                    ' existing count questions written to 0.
                    intANum = 0
                    intBNum = 0
                    intCNum = 0
                    intDNum = 0
                    intENum = 0
                    intFNum = 0
                    intPDNum = 0
                    intRDNum = 0
                    ' GPI 0 and GPI 20 skip all calculation. GPI 0 still stores the zeros set
                    ' above, while GPI 20 is also excluded from the store step, so its count
                    ' questions are left untouched.
                    If ParentWindow IsNot Nothing AndAlso
                       ParentWindow.Grillepattern IsNot Nothing AndAlso
                       Not (ParentWindow.Grillepattern.GPI = 0 Or
                           ParentWindow.Grillepattern.GPI = 20) Then

                        ' Every input gathered below is reset first, so a question that is missing
                        ' or hidden on this glass falls back to 0 or "" instead of keeping the
                        ' previous glass's value.
                        intNumLites = 0
                        intNumRectangleLites = 0
                        intNumRadiusLites = 0
                        intNumGothicLites = 0
                        intNumSpiderLites = 0
                        intNumRBs = 0
                        intNumSpokes = 0
                        strRBKind = ""
                        strHubKind = ""
                        strVertBarType = ""
                        intNumWide = 0
                        intNumHigh = 0
                        intNumWideSelected = 0
                        intNumHighSelected = 0
                        strHorzBars = "" 'Horizontal Bars
                        strVertBars = "" 'Vertical Bars
                        ACurrentGrilleDivisionTypeAnswer = ""
                        intNumARectangleLites = 0
                        intNumBRectangleLites = 0

                        'Assign Glass Shape
                        GType = gl.GlassShape
                        strGTypeNameString = GType.ToString()
                        ' The Or operators evaluate every Contains call. For example,
                        ' QuarterCircleLeft contains "Circle" and "Quarter", so it is both curved
                        ' and quarter, and HalfRound is curved through "Round". Rectangle,
                        ' Octagon, Trapezoid, TrapezoidReversed and Triangle match none of the
                        ' substrings and take the non-curved paths.
                        blnIsCurved = strGTypeNameString.Contains("Ellipse") Or strGTypeNameString.Contains("Eyebrow") Or
                                      strGTypeNameString.Contains("Circle") Or strGTypeNameString.Contains("Oval") Or
                                      strGTypeNameString.Contains("Gothic") Or strGTypeNameString.Contains("Round")
                        blnIsQuarter = strGTypeNameString.Contains("Quarter")

                        'Figure out the Grille Division Type
                        If Not gl.Questions("Grille Division Type") Is Nothing AndAlso
                           gl.Questions("Grille Division Type").Visible = True AndAlso
                           Not gl.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                            ' Read only when the question exists, is visible and has an answer;
                            ' otherwise the value stays "" and validation is switched off further
                            ' down.
                            ACurrentGrilleDivisionTypeAnswer = gl.Questions("Grille Division Type").CurrentAnswer.DisplayName
                        End If

                        'Figure out the number of lites
                        If Not gl.Questions("Number of Lites") Is Nothing Then
                            ' CInt rounds the float answer to the nearest integer, with halves
                            ' going to the even neighbour, so 2.5 becomes 2 and 3.5 becomes 4.
                            intNumLites = CInt(gl.Questions("Number of Lites").CurrentFloatValue)
                        End If

                        ' Radius, gothic and spider counts are taken as answered. The quilt,
                        ' Westminster and fanlite branches use them directly, while the arch and
                        ' arrow branches overwrite the radius count with the total minus the
                        ' rectangle lites.
                        If Not gl.Questions("Number of Radius Lites") Is Nothing Then
                            intNumRadiusLites = CInt(gl.Questions("Number of Radius Lites").CurrentFloatValue)
                        End If

                        If Not gl.Questions("Number of Gothic Lites") Is Nothing Then
                            intNumGothicLites = CInt(gl.Questions("Number of Gothic Lites").CurrentFloatValue)
                        End If

                        If Not gl.Questions("Number of Spider Lites") Is Nothing Then
                            intNumSpiderLites = CInt(gl.Questions("Number of Spider Lites").CurrentFloatValue)
                        End If

                        'Figure out the rectangle lites
                        If Not gl.Questions("Number of Rectangle Lites") Is Nothing Then
                            ' All rectangle lites begin as A lites; the library call and the
                            ' pattern branches decide how many become B.
                            intNumRectangleLites = CInt(gl.Questions("Number of Rectangle Lites").CurrentFloatValue)
                            intNumARectangleLites = intNumRectangleLites
                            ' AndAlso binds tighter than OrElse, so the library is consulted
                            ' whenever there is at least one rectangle lite, and also for GPI 2,
                            ' 3, 25, 1302, 1303 and 1325 even when the rectangle count is zero.
                            If intNumRectangleLites > 0 OrElse
                               ParentWindow.Grillepattern IsNot Nothing AndAlso
                               (ParentWindow.Grillepattern.GPI = GP_ARCH Or ParentWindow.Grillepattern.GPI = GP_ARROW Or
                                ParentWindow.Grillepattern.GPI = GP_DIAMOND Or ParentWindow.Grillepattern.GPI = 1302 Or
                                ParentWindow.Grillepattern.GPI = 1303 Or ParentWindow.Grillepattern.GPI = 1325) Then
                                If ParentWindow IsNot Nothing AndAlso ParentWindow.Grillepattern IsNot Nothing Then
                                    ' Four-slot argument array: slot 0 holds the glass unit, and
                                    ' slots 1 to 3 carry the lite total and the A and B rectangle
                                    ' counts into the call; whatever is left in those slots
                                    ' afterwards is read back as the new counts.
                                    objArgs = New Object(3) {}
                                    objArgs(0) = unitObject
                                    objArgs(1) = intNumLites
                                    objArgs(2) = intNumARectangleLites
                                    objArgs(3) = intNumBRectangleLites
                                    LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetABLiteCountInformation", objArgs)
                                    intNumLites = CInt(objArgs(1))
                                    intNumARectangleLites = CInt(objArgs(2))
                                    intNumBRectangleLites = CInt(objArgs(3))

                                    ' An empty Case is how the listed GPIs leave blnAdjustCounts
                                    ' False; these patterns keep the question's own totals, while
                                    ' every other GPI, including Westminster, has its counts
                                    ' adjusted below.
                                    blnAdjustCounts = False
                                    If ParentWindow.Grillepattern IsNot Nothing Then
                                        Select Case ParentWindow.Grillepattern.GPI
                                            Case GP_QUILT, GP_ABSORBED_QUILT, GP_ABSORBED_WESTMINSTER, GP_FANLITE, 20, 1310, 1311, 1313, 1315
                                            Case Else
                                                blnAdjustCounts = True
                                        End Select
                                    End If

                                    If Not blnAdjustCounts Then
                                        ' If the library returned zero for the total and both
                                        ' rectangle groups, the rectangle count from the question
                                        ' is restored as A so the glass does not lose its
                                        ' rectangle lites.
                                        If intNumLites = 0 And intNumARectangleLites = 0 And intNumBRectangleLites = 0 Then
                                            intNumARectangleLites = CInt(gl.Questions("Number of Rectangle Lites").CurrentFloatValue)
                                        End If
                                        ' For the non-adjusted patterns the total always comes
                                        ' back from the question, discarding whatever total the
                                        ' library returned.
                                        If Not gl.Questions("Number of Lites") Is Nothing Then
                                            intNumLites = CInt(gl.Questions("Number of Lites").CurrentFloatValue)
                                        End If
                                    End If

                                    If blnAdjustCounts Then
                                        NumLitesQ = gl.Questions("Number of Lites")
                                        ' The inner AndAlso keeps NumLitesQ from being
                                        ' dereferenced when it is Nothing; the question's total is
                                        ' used only when the library reported zero for everything.
                                        If (NumLitesQ IsNot Nothing AndAlso NumLitesQ.CurrentFloatValue > 0) And
                                           intNumLites = 0 And intNumARectangleLites = 0 And intNumBRectangleLites = 0 Then
                                            intNumLites = CInt(NumLitesQ.CurrentFloatValue)
                                        End If
                                        ' Curved lites are radius plus gothic lites; any lites
                                        ' beyond A, B and these curved lites are treated as extra
                                        ' B rectangle lites.
                                        intNumCurvedLites = intNumRadiusLites + intNumGothicLites
                                        ' Example: total 10, A 4, B 0, radius 3, gothic 0. Then 10
                                        ' - 4 - 0 = 6 exceeds 3, so B grows by 10 - 4 - 0 - 3 = 3,
                                        ' and 4 + 3 + 3 again makes 10. Diamond GPIs 25 and 1325
                                        ' skip this, since their B count feeds the diamond polygon
                                        ' count directly.
                                        If Not (ParentWindow.Grillepattern.GPI = GP_DIAMOND) And Not (ParentWindow.Grillepattern.GPI = 1325) And
                                           (intNumLites - intNumARectangleLites - intNumBRectangleLites) > intNumCurvedLites Then
                                            intNumBRectangleLites = intNumBRectangleLites + (intNumLites - intNumARectangleLites - intNumBRectangleLites - intNumCurvedLites)
                                        End If
                                    End If
                                Else
                                    ' Without a usable window pattern every rectangle lite stays A
                                    ' and none are B.
                                    intNumARectangleLites = intNumRectangleLites
                                    intNumBRectangleLites = 0
                                End If
                            End If
                        End If

                        'Figure out radius bars
                        If Not gl.Questions("Number of Radius Bars") Is Nothing AndAlso
                           gl.Questions("Number of Radius Bars").Visible = True Then
                            ' Each read from here on takes a value only from a question that
                            ' exists and is visible; otherwise the reset default of 0 or "" stays
                            ' in place.
                            intNumRBs = CInt(gl.Questions("Number of Radius Bars").CurrentFloatValue)
                        End If

                        'Figure out spokes
                        If Not gl.Questions("Number of Spokes") Is Nothing AndAlso
                           gl.Questions("Number of Spokes").Visible = True Then
                            intNumSpokes = CInt(gl.Questions("Number of Spokes").CurrentFloatValue)
                        End If

                        'Figure out RB bar type
                        If Not gl.Questions("Radius Bar Type") Is Nothing AndAlso
                           gl.Questions("Radius Bar Type").Visible = True Then
                            strRBKind = gl.Questions("Radius Bar Type").CurrentAnswer.DisplayName
                        End If

                        'Figure out hub
                        If Not gl.Questions("Hub Type") Is Nothing AndAlso
                           gl.Questions("Hub Type").Visible = True Then
                            strHubKind = gl.Questions("Hub Type").CurrentAnswer.DisplayName
                        End If

                        'Figure out pattern
                        If Not gl.Questions("Pattern Configuration") Is Nothing AndAlso
                           gl.Questions("Pattern Configuration").Visible = True Then
                            ' The "Pattern Configuration" answer only matters to the Westminster
                            ' branch, which checks it for "Standard".
                            strVertBarType = gl.Questions("Pattern Configuration").CurrentAnswer.DisplayName
                        End If

                        'Figure out Horizontal Bars
                        If Not gl.Questions("Horizontal Bars") Is Nothing AndAlso
                           gl.Questions("Horizontal Bars").Visible = True Then
                            ' Bar answers are tested by substring ("Top", "Bottom", "Left",
                            ' "Right"), except in the half-round adjustment, which needs the exact
                            ' texts "Top & Bottom" and "Left & Right".
                            strHorzBars = gl.Questions("Horizontal Bars").CurrentAnswer.DisplayName
                        End If

                        'Figure out Vertical Bars
                        If Not gl.Questions("Vertical Bars") Is Nothing AndAlso
                           gl.Questions("Vertical Bars").Visible = True Then
                            strVertBars = gl.Questions("Vertical Bars").CurrentAnswer.DisplayName
                        End If

                        'Figure out Sidelite locations
                        If Not gl.Questions("Number Wide") Is Nothing AndAlso
                            gl.Questions("Number Wide").Visible = True Then
                            intNumWide = CInt(gl.Questions("Number Wide").CurrentFloatValue)
                        End If

                        'Figure out Sidelite locations
                        If Not gl.Questions("Number High") Is Nothing AndAlso
                            gl.Questions("Number High").Visible = True Then
                            intNumHigh = CInt(gl.Questions("Number High").CurrentFloatValue)
                        End If

                        'Figure out Sidelite locations if it is invisible for one way sidelites
                        If Not gl.Questions("Number Wide") Is Nothing AndAlso
                            Not gl.Questions("Number High") Is Nothing AndAlso
                            gl.Questions("Number High").Visible = False Then
                            ' When "Number High" is hidden, the "Number Wide" value is taken even
                            ' if that question is also hidden; the arch branch uses it to add one
                            ' lite per position along a top bar.
                            intNumWideSelected = CInt(gl.Questions("Number Wide").CurrentFloatValue)
                        End If

                        'Figure out Sidelite locations if it is invisible for one way sidelites
                        If Not gl.Questions("Number High") Is Nothing AndAlso
                            gl.Questions("Number High").Visible = False Then
                            ' Filled the same way from the hidden "Number High" question.
                            intNumHighSelected = CInt(gl.Questions("Number High").CurrentFloatValue)
                        End If

                        ' Validation runs by default and is only switched off by the two
                        ' conditions below.
                        blnValidate = True

                        'if the Grille Division Type is None then Validation is not needed
                        If ACurrentGrilleDivisionTypeAnswer = "" Or ACurrentGrilleDivisionTypeAnswer = M_CODENAME_NONE Then
                            ' With no grille division chosen, the glass keeps the zero counts set
                            ' earlier, and those zeros are stored.
                            blnValidate = False
                        ElseIf intNumLites = 0 And
                               (ParentWindow.Grillepattern IsNot Nothing AndAlso
                                Not (ParentWindow.Grillepattern.GPI = GP_DIAMOND Or ParentWindow.Grillepattern.GPI = 1325)) Then
                            ' A zero total also stops validation, except for diamond GPIs 25 and
                            ' 1325, whose counts are worked out from the B rectangle split.
                            blnValidate = False
                        End If

                        'Do all Grille Pattern Calculations
                        If blnValidate And ParentWindow.Grillepattern IsNot Nothing Then

                            ' Radial pattern: only the rectangle A/B split changes here; no C to F
                            ' lites are produced.
                            If ParentWindow.Grillepattern.GPI = GP_RADIAL Or ParentWindow.Grillepattern.GPI = 1301 Then
                                If Not (GType = WindowTypes.Rectangle) And Not (GType = WindowTypes.Octagon) _
                                    And intNumBRectangleLites = 0 And intNumARectangleLites > 0 Then
                                    ' On shapes other than rectangles and octagons, one A lite
                                    ' becomes the single B lite; for example A 5, B 0 becomes A 4,
                                    ' B 1.
                                    intNumBRectangleLites = 1
                                    intNumARectangleLites = intNumARectangleLites - 1
                                ElseIf GType = WindowTypes.Octagon Then
                                    ' Octagons with more than one position both wide and high need
                                    ' four B lites, and those with more than one in just one
                                    ' direction need two. The shortfall is taken from A only if A
                                    ' can cover it: with A 9 and B 1, A drops by 3 to 6 and B
                                    ' becomes 4; with A 2 and B 1, nothing changes.
                                    If intNumWide > 1 And intNumHigh > 1 Then
                                        If intNumBRectangleLites < 4 And intNumARectangleLites >= (4 - intNumBRectangleLites) Then
                                            intNumARectangleLites = intNumARectangleLites - (4 - intNumBRectangleLites)
                                            intNumBRectangleLites = 4
                                        End If
                                    ElseIf (intNumWide > 1 Or intNumHigh > 1) Then
                                        If (intNumBRectangleLites < 2 And intNumARectangleLites >= (2 - intNumBRectangleLites)) Then
                                            intNumARectangleLites = intNumARectangleLites - (2 - intNumBRectangleLites)
                                            intNumBRectangleLites = 2
                                        End If
                                    End If
                                End If
                                ' The rectangle split is added to the per-glass totals; in the
                                ' curved branches this comes after any curved lites have already
                                ' been put into B.
                                intANum = intANum + intNumARectangleLites
                                intBNum = intBNum + intNumBRectangleLites

                            ElseIf ParentWindow.Grillepattern.GPI = GP_ARCH Or ParentWindow.Grillepattern.GPI = 1302 Then
                                ' Arch and arrow derive their radius lites from the total minus
                                ' both rectangle groups, replacing the answered radius count.
                                intNumRadiusLites = intNumLites - intNumARectangleLites - intNumBRectangleLites
                                If blnIsCurved Then

                                    ' The shape branches are checked in order, so quarter circles,
                                    ' quarter rounds, half rounds, ovals/ellipses and eyebrows
                                    ' each get their own rule, and every other curved shape
                                    ' (circle, gothic, quarter ellipse and so on) falls through to
                                    ' the final Else.
                                    If GType = WindowTypes.QuarterCircleLeft Or GType = WindowTypes.QuarterCircleRight Then

                                        If intNumRadiusLites > 0 Then

                                            intTempValue = 0
                                            intRL = 0

                                            'To incorporate the base lites(1 Base Lite + lites in the click including the base )
                                            intTempValue = intTempValue + 1

                                            'Additional lites are added only when Horizontal Bars are Top & Bottom
                                            If strHorzBars.Contains("Top") Then
                                                ' Quarter circle: D starts at zero for the glass, so
                                                ' D ends up as the reserve, 1 or 4 with a top bar.
                                                ' Example: radius 10 with "Top & Bottom" gives D 4
                                                ' and C 10 - 4 = 6.
                                                intTempValue = intTempValue + (3)
                                            End If

                                            If intDNum < intTempValue Then
                                                intDNum = intTempValue
                                            End If

                                            ' The remaining radius lites go to C; C is still zero
                                            ' here, so this amounts to C = radius - D.
                                            intCNum = intCNum + (intNumRadiusLites - intDNum - intCNum - intRL)
                                        End If

                                    ElseIf GType = WindowTypes.QuarterRoundLeft Or GType = WindowTypes.QuarterRoundRight Then

                                        ' Quarter round: with a top bar C reserves 1, plus one per
                                        ' selected wide position, plus one each for a left and a
                                        ' right vertical bar. Example: "Top", 2 wide selected,
                                        ' "Left & Right" gives 1 + 2 + 1 + 1 = 5, so with 12
                                        ' radius lites C is 5 and B is 7.
                                        If intNumRadiusLites > 0 Then

                                            intTempValue = 0
                                            'Add +1 if horizontal bars are top
                                            If strHorzBars.Contains("Top") Then
                                                intTempValue = intTempValue + 1
                                                'Additional rectangle lites only count when Horizontalbars are top
                                                If intNumWideSelected > 0 Then
                                                    intTempValue = intTempValue + intNumWideSelected
                                                End If
                                                If strVertBars.Contains("Left") Then
                                                    intTempValue = intTempValue + 1
                                                End If
                                                If strVertBars.Contains("Right") Then
                                                    intTempValue = intTempValue + 1
                                                End If

                                            End If

                                            'Adjust the Count of Additional Lites based on the current Configuration
                                            If intCNum < intTempValue Then
                                                intCNum = intTempValue
                                            End If

                                            ' B starts at zero, so this sets B to the radius lites
                                            ' not reserved for C; a reserve larger than the radius
                                            ' lites makes B negative, and the store step clamps it
                                            ' to 0.
                                            intBNum = intBNum + (intNumRadiusLites - intCNum - intBNum)

                                        End If

                                    ElseIf GType = WindowTypes.HalfRound Then

                                        ' Half round: like the quarter round, except both a left
                                        ' and a right bar are needed for their single extra lite.
                                        ' Example: "Top & Bottom", 1 wide selected, "Left & Right"
                                        ' gives C 3, so 8 radius lites leave B 5.
                                        If intNumRadiusLites > 0 Then

                                            intTempValue = 0

                                            'Add +1 if horizontal bars are top
                                            If strHorzBars.Contains("Top") Then

                                                intTempValue = intTempValue + 1

                                                'Additional rectangle lites only count when Horizontalbars are top
                                                If intNumWideSelected > 0 Then
                                                    intTempValue = intTempValue + intNumWideSelected
                                                End If

                                                'Additional Lites for both the Left and Right Vertical bars
                                                If strVertBars.Contains("Right") And strVertBars.Contains("Left") Then
                                                    intTempValue = intTempValue + (1)
                                                End If

                                            End If

                                            'Compare the calculated count with the current count
                                            If intCNum < intTempValue Then
                                                intCNum = intTempValue
                                            End If

                                            intBNum = intBNum + (intNumRadiusLites - intCNum - intBNum)

                                        End If

                                        'When the Base Lites become 1 after the above calculations the counts are moved
                                        'to avoid negative values
                                        If strHorzBars = "Top & Bottom" And strVertBars = "Left & Right" And intNumARectangleLites <= 1 Then
                                            ' With both bar answers at their full "Top & Bottom" /
                                            ' "Left & Right" values and at most one A rectangle
                                            ' lite left, one B rectangle lite is moved into C, as
                                            ' the original comment notes; this runs even when
                                            ' there are no radius lites.
                                            If intNumBRectangleLites >= 1 Then
                                                intCNum = intCNum + 1
                                                intNumBRectangleLites = intNumBRectangleLites - 1
                                            End If
                                        End If

                                    ElseIf GType = WindowTypes.Oval Or GType = WindowTypes.Ellipse Then

                                        ' Oval or ellipse: with a top bar C reserves 1, plus the
                                        ' selected wide count, plus 1 for a bottom bar, plus 1 if
                                        ' either vertical bar is present. Example: "Top & Bottom",
                                        ' 0 wide selected, "Left" gives 3, so 9 radius lites give
                                        ' C 3 and B 6.
                                        If intNumRadiusLites > 0 Then
                                            intTempValue = 0
                                            If strHorzBars.Contains("Top") Then
                                                intTempValue = intTempValue + 1

                                                'Additional rectangle lites only count when Horizontalbars are top
                                                If intNumWideSelected > 0 Then
                                                    intTempValue = intTempValue + intNumWideSelected
                                                End If

                                                If strHorzBars.Contains("Bottom") Then
                                                    intTempValue = intTempValue + (1)
                                                End If

                                                If strVertBars.Contains("Right") Or strVertBars.Contains("Left") Then
                                                    intTempValue = intTempValue + (1)
                                                End If

                                            End If

                                            If intCNum < intTempValue Then
                                                intCNum = intTempValue
                                            End If
                                            intBNum = intBNum + (intNumRadiusLites - intCNum - intBNum)

                                        End If

                                    ElseIf GType = WindowTypes.Eyebrow Then

                                        ' Eyebrow: exactly one radius lite is B and the rest are
                                        ' C; for example 7 radius lites give B 1 and C 6.
                                        intBNum = intBNum + 1
                                        If intNumRadiusLites > 0 Then
                                            intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum)
                                        End If
                                        If strHorzBars.Contains("Bottom") And intNumARectangleLites = 0 Then
                                            ' With a bottom bar and no A rectangle lites, the B
                                            ' rectangle lites are counted as C instead and
                                            ' cleared, so they are not added to B again below.
                                            intCNum = intCNum + intNumBRectangleLites
                                            intNumBRectangleLites = 0
                                        End If

                                    Else

                                        ' Any other curved shape gets one B lite and the rest of
                                        ' the radius lites as C; with zero radius lites B is still
                                        ' 1 and C stays 0.
                                        intBNum = intBNum + 1
                                        If intNumRadiusLites > 0 Then
                                            intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum)
                                        End If

                                    End If

                                ElseIf GType <> WindowTypes.Rectangle Then

                                    ' Non-curved, non-rectangle shapes with no B yet keep
                                    ' intTempValue lites as A and move the rest to B. Example: a
                                    ' trapezoid with "Bottom" and "Left & Right" reserves 3, so A
                                    ' 8 becomes A 3 and B 5; shapes other than trapezoids and
                                    ' triangles reserve 0, so every rectangle lite becomes B.
                                    If intNumBRectangleLites = 0 And intNumARectangleLites > 0 Then
                                        intTempValue = 0
                                        If GType = WindowTypes.TrapezoidReversed Or GType = WindowTypes.Trapezoid Then
                                            If strHorzBars.Contains("Bottom") Then
                                                intTempValue = intTempValue + 1
                                                If strVertBars.Contains("Left") Then
                                                    intTempValue = intTempValue + 1
                                                End If
                                                If strVertBars.Contains("Right") Then
                                                    intTempValue = intTempValue + 1
                                                End If
                                            End If
                                        ElseIf GType = WindowTypes.Triangle Then
                                            If strHorzBars.Contains("Bottom") And (strVertBars.Contains("Right") Or strVertBars.Contains("Left")) Then
                                                intTempValue = intTempValue + 1
                                            End If
                                        Else
                                            intTempValue = intTempValue + 0
                                        End If

                                        ' If there are fewer A lites than the reserve, the split
                                        ' is left as it was instead of producing a negative B.
                                        If intNumARectangleLites >= intTempValue Then
                                            intNumBRectangleLites = intNumARectangleLites - intTempValue
                                            intNumARectangleLites = intTempValue
                                        End If
                                    End If

                                End If
                                ' Rectangles, and every curved shape, add their rectangle split
                                ' unchanged apart from the eyebrow and half-round moves above.
                                intANum = intANum + intNumARectangleLites
                                intBNum = intBNum + intNumBRectangleLites

                            ElseIf ParentWindow.Grillepattern.GPI = GP_ARROW Or ParentWindow.Grillepattern.GPI = 1303 Then
                                ' Arrow follows the arch structure with larger reserves, and it
                                ' has no separate eyebrow rule, so eyebrows take the generic
                                ' curved rule.
                                intNumRadiusLites = intNumLites - intNumARectangleLites - intNumBRectangleLites
                                If blnIsCurved Then

                                    If GType = WindowTypes.QuarterCircleLeft Or GType = WindowTypes.QuarterCircleRight Then

                                        If intNumRadiusLites > 0 Then

                                            intTempValue = 0

                                            'To incorporate the base lites(1 Base Lite + lites in the click including the base )
                                            intTempValue = intTempValue + 1

                                            'Additional lites are added only when Horizontal Bars are Top & Bottom
                                            If strHorzBars.Contains("Top") Then
                                                ' Quarter circle with a top bar reserves 1 + 8 = 9
                                                ' as D; for example 15 radius lites give D 9 and C
                                                ' 6, and without a top bar D is 1 and C is 14.
                                                intTempValue = intTempValue + (8)
                                            End If

                                            If intDNum < intTempValue Then
                                                intDNum = intTempValue
                                            End If

                                            intCNum = intCNum + (intNumRadiusLites - intDNum - intCNum)
                                        End If

                                    ElseIf GType = WindowTypes.QuarterRoundLeft Or GType = WindowTypes.QuarterRoundRight Then

                                        If intNumRadiusLites > 0 Then

                                            intTempValue = 0
                                            If strHorzBars.Contains("Top") Then

                                                ' Quarter round: a top bar reserves 2, and each of a
                                                ' left and a right vertical bar adds 4. Example:
                                                ' "Top" with "Left & Right" gives C 10, so 16 radius
                                                ' lites leave B 6.
                                                intTempValue = intTempValue + (2)

                                                If strVertBars.Contains("Left") Then
                                                    intTempValue = intTempValue + (4)
                                                End If
                                                If strVertBars.Contains("Right") Then
                                                    intTempValue = intTempValue + (4)
                                                End If

                                            End If

                                            'Adjust the Count of Additional Lites based on the current Configuration
                                            If intCNum < intTempValue Then
                                                intCNum = intTempValue
                                            End If

                                            intBNum = intBNum + (intNumRadiusLites - intCNum - intBNum)

                                        End If

                                    ElseIf GType = WindowTypes.HalfRound Then

                                        If intNumRadiusLites > 0 Then

                                            intTempValue = 0
                                            If strHorzBars.Contains("Top") Then

                                                ' Half round: a top bar reserves 2, plus 4 only when
                                                ' both a left and a right bar are present.
                                                intTempValue = intTempValue + (2)

                                                If strVertBars.Contains("Right") And strVertBars.Contains("Left") Then
                                                    intTempValue = intTempValue + (4)
                                                End If

                                            End If

                                            'Adjust the Count of Additional Lites based on the current Configuration
                                            If intCNum < intTempValue Then
                                                intCNum = intTempValue
                                            End If

                                            intBNum = intBNum + (intNumRadiusLites - intCNum - intBNum)

                                        End If

                                    ElseIf GType = WindowTypes.Oval Or GType = WindowTypes.Ellipse Then

                                        If intNumRadiusLites > 0 Then

                                            intTempValue = 0
                                            If strHorzBars.Contains("Top") Then

                                                ' Oval or ellipse: a top bar reserves 2, a bottom
                                                ' bar adds 4, and either vertical bar adds 4, so
                                                ' "Top & Bottom" with "Right" reserves 10 C lites.
                                                intTempValue = intTempValue + (2)

                                                If strHorzBars.Contains("Bottom") Then
                                                    intTempValue = intTempValue + (4)
                                                End If

                                                If strVertBars.Contains("Right") Or strVertBars.Contains("Left") Then
                                                    intTempValue = intTempValue + (4)
                                                End If

                                            End If

                                            'Adjust the Count of Additional Lites based on the current Configuration
                                            If intCNum < intTempValue Then
                                                intCNum = intTempValue
                                            End If

                                            intBNum = intBNum + (intNumRadiusLites - intCNum - intBNum)

                                        End If

                                    Else

                                        ' Other curved shapes, eyebrows included here, get one B
                                        ' lite and the rest as C.
                                        intBNum = intBNum + 1
                                        If intNumRadiusLites > 0 Then
                                            intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum)
                                        End If

                                    End If

                                ElseIf GType <> WindowTypes.Rectangle Then

                                    ' Same A/B rectangle split as the arch, with bigger reserves:
                                    ' trapezoids with a bottom bar keep 2 plus 4 per side bar as
                                    ' A, and triangles with a bottom bar and a side bar keep 4.
                                    If intNumBRectangleLites = 0 And intNumARectangleLites > 0 Then
                                        intTempValue = 0
                                        If GType = WindowTypes.TrapezoidReversed Or GType = WindowTypes.Trapezoid Then
                                            If strHorzBars.Contains("Bottom") Then
                                                intTempValue = intTempValue + 2
                                                If strVertBars.Contains("Left") Then
                                                    intTempValue = intTempValue + 4
                                                End If
                                                If strVertBars.Contains("Right") Then
                                                    intTempValue = intTempValue + 4
                                                End If
                                            End If
                                        ElseIf GType = WindowTypes.Triangle Then
                                            If strHorzBars.Contains("Bottom") And (strVertBars.Contains("Right") Or strVertBars.Contains("Left")) Then
                                                intTempValue = intTempValue + 4
                                            End If
                                        Else
                                            intTempValue = intTempValue + 0
                                        End If

                                        If intNumARectangleLites >= intTempValue Then
                                            intNumBRectangleLites = intNumARectangleLites - intTempValue
                                            intNumARectangleLites = intTempValue
                                        End If
                                    End If

                                End If
                                intANum = intANum + intNumARectangleLites
                                intBNum = intBNum + intNumBRectangleLites

                            ElseIf ParentWindow.Grillepattern.GPI = GP_SIDELITES Or ParentWindow.Grillepattern.GPI = 1305 Then

                                ' Sidelites: on a non-rectangular glass with no B yet, every
                                ' rectangle lite becomes B; for example A 6, B 0 becomes A 0, B 6.
                                ' Rectangles keep their split.
                                If Not (GType = WindowTypes.Rectangle) And intNumBRectangleLites = 0 And intNumARectangleLites > 0 Then
                                    intNumBRectangleLites = intNumARectangleLites
                                    intNumARectangleLites = 0
                                End If
                                intANum = intANum + intNumARectangleLites
                                intBNum = intBNum + intNumBRectangleLites

                            ElseIf ParentWindow.Grillepattern.GPI = GP_QUILT Or ParentWindow.Grillepattern.GPI = 1310 Then

                                ' Quilt uses the answered radius count directly. An open hub puts
                                ' one lite in F for a circle, in C for a gothic or quarter
                                ' ellipse, or in B for other curved shapes, and the remaining
                                ' radius lites then go to F for a circle or to C for every other
                                ' shape.
                                If blnIsCurved Then
                                    If strHubKind = "Open Hub" And GType = WindowTypes.Circle Then
                                        intFNum = intFNum + 1
                                    ElseIf strHubKind = "Open Hub" And GType = WindowTypes.Gothic Then
                                        intCNum = intCNum + 1
                                    ElseIf strHubKind = "Open Hub" And (GType = WindowTypes.QuarterEllipseLeft Or GType = WindowTypes.QuarterEllipseRight) Then
                                        intCNum = intCNum + 1
                                    ElseIf strHubKind = "Open Hub" Then
                                        intBNum = intBNum + 1
                                    End If

                                    If GType = WindowTypes.Circle Then
                                        ' Example: circle, open hub, 8 radius lites. F is 1 after
                                        ' the hub step, then F = 1 + (8 - 0 - 0 - 0 - 0 - 1) = 8,
                                        ' so all eight end up in F.
                                        intFNum = intFNum + (intNumRadiusLites - intBNum - intCNum - intDNum - intENum - intFNum)
                                    ElseIf GType = WindowTypes.Gothic Then
                                        intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum - intDNum - intENum - intFNum)
                                    ElseIf GType = WindowTypes.QuarterEllipseLeft Or GType = WindowTypes.QuarterEllipseRight Then
                                        intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum - intDNum - intENum - intFNum)
                                    Else
                                        ' Example: half round with an open hub and 8 radius lites
                                        ' gives B 1 and C 0 + (8 - 1) = 7.
                                        intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum - intDNum - intENum - intFNum)
                                    End If
                                End If

                                ' Checks the curved split against the radius count; the rectangle
                                ' lites are added to A and B only afterwards.
                                blnIsValidQuilt = (intNumRadiusLites = intBNum + intCNum + intDNum + intENum + intFNum)
                                intANum = intANum + intNumARectangleLites
                                intBNum = intBNum + intNumBRectangleLites

                            ElseIf ParentWindow.Grillepattern.GPI = GP_ABSORBED_QUILT Or ParentWindow.Grillepattern.GPI = 1311 Then

                                If blnIsCurved Then
                                    ' When the radius lites equal spokes + 1, or exactly the
                                    ' spokes for circles and gothics, every radius lite goes to
                                    ' one group: F for a circle, C for a quarter ellipse, and B
                                    ' for gothics and other curved shapes.
                                    If (Not (GType = WindowTypes.Circle) And Not (GType = WindowTypes.Gothic) And intNumRadiusLites = intNumSpokes + 1) Or
                                       ((GType = WindowTypes.Circle Or GType = WindowTypes.Gothic) And intNumRadiusLites = intNumSpokes) Then
                                        If GType = WindowTypes.Circle Then
                                            intFNum = intFNum + intNumRadiusLites
                                        ElseIf GType = WindowTypes.QuarterEllipseLeft Or GType = WindowTypes.QuarterEllipseRight Then
                                            intCNum = intCNum + intNumRadiusLites
                                        Else
                                            intBNum = intBNum + intNumRadiusLites
                                        End If
                                    Else
                                        ' Otherwise the hub decides a first group: a split hub
                                        ' gives 4 for circles and gothics and 2 for other shapes,
                                        ' while no hub (or an empty answer) gives the spoke count
                                        ' for circles and gothics and spokes + 1 for others. Any
                                        ' other hub text adds nothing here.
                                        If strHubKind = "Split Hub" And GType = WindowTypes.Circle Then
                                            intFNum = intFNum + 4
                                        ElseIf (strHubKind = "No Hub" Or strHubKind = "") And GType = WindowTypes.Circle Then
                                            intFNum = intFNum + intNumSpokes
                                        ElseIf strHubKind = "Split Hub" And GType = WindowTypes.Gothic Then
                                            intBNum = intBNum + 4
                                        ElseIf (strHubKind = "No Hub" Or strHubKind = "") And GType = WindowTypes.Gothic Then
                                            intBNum = intBNum + intNumSpokes
                                        ElseIf strHubKind = "Split Hub" And (GType = WindowTypes.QuarterEllipseLeft Or GType = WindowTypes.QuarterEllipseRight) Then
                                            intCNum = intCNum + 2
                                        ElseIf (strHubKind = "No Hub" Or strHubKind = "") And (GType = WindowTypes.QuarterEllipseLeft Or GType = WindowTypes.QuarterEllipseRight) Then
                                            intCNum = intCNum + (intNumSpokes + 1)
                                        ElseIf strHubKind = "Split Hub" Then
                                            intBNum = intBNum + 2
                                        ElseIf strHubKind = "No Hub" Or strHubKind = "" Then
                                            intBNum = intBNum + (intNumSpokes + 1)
                                        End If

                                        ' The remainder goes to F for a circle and to C otherwise.
                                        ' Example: gothic, split hub, 5 spokes, 9 radius lites: 9
                                        ' is not 5, so B 4 and C 9 - 4 = 5.
                                        If GType = WindowTypes.Circle Then
                                            intFNum = intFNum + (intNumRadiusLites - intBNum - intCNum - intDNum - intENum - intFNum)
                                        ElseIf GType = WindowTypes.Gothic Then
                                            intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum - intDNum - intENum - intFNum)
                                        ElseIf GType = WindowTypes.QuarterEllipseLeft Or GType = WindowTypes.QuarterEllipseRight Then
                                            intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum - intDNum - intENum - intFNum)
                                        Else
                                            intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum - intDNum - intENum - intFNum)
                                        End If
                                    End If
                                End If

                                blnIsValidAbsorbedQuilt = (intNumRadiusLites = intBNum + intCNum + intDNum + intENum + intFNum)
                                intANum = intANum + intNumARectangleLites
                                intBNum = intBNum + intNumBRectangleLites

                            ElseIf ParentWindow.Grillepattern.GPI = GP_WESTMINSTER Or ParentWindow.Grillepattern.GPI = 1312 Then

                                If blnIsCurved Then
                                    ' Westminster curved: a "Standard" pattern configuration gives
                                    ' B one lite per spoke on quarter shapes and one fewer
                                    ' elsewhere, and any other configuration gives B 1.
                                    If strVertBarType = "Standard" Then
                                        If blnIsQuarter Then
                                            intBNum = intBNum + intNumSpokes
                                        Else
                                            intBNum = intBNum + (intNumSpokes - 1)
                                        End If
                                    Else
                                        intBNum = intBNum + 1
                                    End If
                                    ' C takes the radius lites left after B and the B rectangle
                                    ' lites. Example: half round, "Standard", 4 spokes, 10 radius
                                    ' lites, 2 B rectangle lites gives B 3 and C 5, and B then
                                    ' becomes 3 + 2 = 5.
                                    intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum - intNumBRectangleLites)
                                End If

                                blnIsValidWestminster = (intNumRadiusLites = intBNum + intCNum + intDNum + intENum + intFNum + intNumBRectangleLites)
                                intANum = intANum + intNumARectangleLites
                                intBNum = intBNum + intNumBRectangleLites

                            ElseIf ParentWindow.Grillepattern.GPI = GP_ABSORBED_WESTMINSTER Or ParentWindow.Grillepattern.GPI = 1313 Then

                                If blnIsCurved Then
                                    ' Absorbed Westminster puts the answered gothic lite count
                                    ' into D and derives no other curved counts.
                                    intDNum = intDNum + intNumGothicLites
                                End If

                                blnIsValidAbsorbedWestminster = (intNumRadiusLites = intBNum + intCNum + intDNum + intENum + intFNum)
                                intANum = intANum + intNumARectangleLites
                                intBNum = intBNum + intNumBRectangleLites

                            ElseIf ParentWindow.Grillepattern.GPI = GP_FANLITE Or ParentWindow.Grillepattern.GPI = 1315 Then

                                If blnIsCurved Then
                                    ' Fanlite hub rules: a split hub gives 4 for circles and
                                    ' gothics and 2 otherwise; an open hub gives F 1 for circles,
                                    ' C per spoke for gothics and B 1 otherwise; a closed hub
                                    ' gives one lite per spoke for circles and gothics and spokes
                                    ' + 1 for other shapes.
                                    If strHubKind = "Split Hub" And GType = WindowTypes.Circle Then
                                        intFNum = intFNum + 4
                                    ElseIf strHubKind = "Open Hub" And GType = WindowTypes.Circle Then
                                        intFNum = intFNum + 1
                                    ElseIf strHubKind = "Closed Hub" And GType = WindowTypes.Circle Then
                                        intFNum = intFNum + intNumSpokes
                                    ElseIf strHubKind = "Split Hub" And GType = WindowTypes.Gothic Then
                                        intBNum = intBNum + 4
                                    ElseIf strHubKind = "Open Hub" And GType = WindowTypes.Gothic Then
                                        intCNum = intCNum + intNumSpokes
                                    ElseIf strHubKind = "Closed Hub" And GType = WindowTypes.Gothic Then
                                        intBNum = intBNum + intNumSpokes
                                    ElseIf strHubKind = "Split Hub" Then
                                        intBNum = intBNum + 2
                                    ElseIf strHubKind = "Open Hub" Then
                                        intBNum = intBNum + 1
                                    ElseIf strHubKind = "Closed Hub" Then
                                        intBNum = intBNum + (intNumSpokes + 1)
                                    End If

                                    ' Each spider lite adds two E lites before the remainder is
                                    ' worked out, so they reduce the C or F remainder.
                                    intENum = intENum + (intNumSpiderLites * 2)
                                    If GType = WindowTypes.Circle Then
                                        ' Example: half round, closed hub, 3 spokes, 1 spider
                                        ' lite, 10 radius lites: B 4, E 2, then C = 10 - 4 - 0 - 0
                                        ' - 2 - 0 = 4.
                                        intFNum = intFNum + (intNumRadiusLites - intBNum - intCNum - intDNum - intENum - intFNum)
                                    ElseIf GType = WindowTypes.Gothic Then
                                        intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum - intDNum - intENum - intFNum)
                                    Else
                                        intCNum = intCNum + (intNumRadiusLites - intBNum - intCNum - intDNum - intENum - intFNum)
                                    End If
                                End If

                                blnIsValidFanlite = (intNumRadiusLites = intBNum + intCNum + intDNum + intENum + intFNum)
                                intANum = intANum + intNumARectangleLites
                                intBNum = intBNum + intNumBRectangleLites

                            ElseIf ParentWindow.Grillepattern.GPI <> 20 Then

                                ' Diamond patterns turn the rectangle B count into polygon lites
                                ' and everything else into radius lites; for example total 12 with
                                ' B 4 gives PD 4 and RD 8. Other GPIs without a branch leave every
                                ' count at zero.
                                If ParentWindow.Grillepattern.GPI = GP_DIAMOND Or ParentWindow.Grillepattern.GPI = 1325 Then
                                    intPDNum = intNumBRectangleLites
                                    intRDNum = intNumLites - intNumBRectangleLites
                                End If

                            End If

                        End If
                    End If

                    ' ***** STORE THE ANSWERS
                    If ParentWindow IsNot Nothing AndAlso
                       ParentWindow.Grillepattern IsNot Nothing AndAlso
                       ParentWindow.Grillepattern.GPI <> 20 Then
                        ' Subtractions above can go below zero when a reserve exceeds the lites
                        ' available, so every count is raised to at least 0 before storing.
                        If intANum < 0 Then
                            intANum = 0
                        End If

                        If intBNum < 0 Then
                            intBNum = 0
                        End If

                        If intCNum < 0 Then
                            intCNum = 0
                        End If

                        If intDNum < 0 Then
                            intDNum = 0
                        End If

                        If intENum < 0 Then
                            intENum = 0
                        End If

                        If intFNum < 0 Then
                            intFNum = 0
                        End If

                        If intPDNum < 0 Then
                            intPDNum = 0
                        End If

                        If intRDNum < 0 Then
                            intRDNum = 0
                        End If

                        ' Each count is written only to a question the glass has; a missing
                        ' question simply leaves that count unstored.
                        If AQ IsNot Nothing Then
                            AQ.CurrentFloatValue = intANum
                        End If

                        If BQ IsNot Nothing Then
                            BQ.CurrentFloatValue = intBNum
                        End If

                        If CQ IsNot Nothing Then
                            CQ.CurrentFloatValue = intCNum
                        End If

                        If DQ IsNot Nothing Then
                            DQ.CurrentFloatValue = intDNum
                        End If

                        If EQ IsNot Nothing Then
                            EQ.CurrentFloatValue = intENum
                        End If

                        If FQ IsNot Nothing Then
                            FQ.CurrentFloatValue = intFNum
                        End If

                        If PDQ IsNot Nothing Then
                            PDQ.CurrentFloatValue = intPDNum
                        End If

                        If RDQ IsNot Nothing Then
                            RDQ.CurrentFloatValue = intRDNum
                        End If
                    End If
                Next
            Next
        Next
    End Sub
End Class
