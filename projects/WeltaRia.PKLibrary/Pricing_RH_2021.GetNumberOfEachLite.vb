' Splits the lites of one window sub-unit into the priced grille categories: A to F, diamond and
' diamond-radius. Lite counts, bar locations, hub type and pattern configuration come from
' questions on the sub-unit's single glass. The grille pattern comes from the outermost window,
' reached by walking ParentWindow. For some patterns an external library routine first recounts
' the rectangle and munton lites. The pattern's GPI then picks one distribution rule, and the
' results are handed back through ByRef counters that the caller reads after the call.
Imports System.Math
Imports WeltaRia
Imports WeltaRia.LibraryObject

Partial Public Class Pricing_RH_2021
    Inherits WeltaRia.VSAPKLibrary

#Region "Grille Pricing"

    ''' <summary>
    ''' All eight ByRef counters are reset to zero on entry, so incoming values are discarded and
    ''' each call reports this sub-unit alone. When oSubUnit does not hold exactly one glass, every
    ''' count taken from the questions stays zero. The method then either exits early or, for GPI
    ''' 25/1325, computes zero diamonds, so every output stays zero.
    ''' </summary>
    Public Sub GetNumberOfEachLite(oSubUnit As WeltaRia.Window, ByRef iNumberOfALites As Integer, ByRef iNumberOfBLites As Integer, ByRef iNumberOfCLites As Integer, ByRef iNumberOfDLites As Integer, ByRef iNumberOfELites As Integer, ByRef iNumberOfFLites As Integer, ByRef iNumberOfDiamondLites As Integer, ByRef iNumberOfDiamondRadiusLites As Integer)
        Dim bIsRadiusShape As Boolean
        Dim bIsQuarterRadius As Boolean
        Dim iNumberOfGothicLites As Integer
        Dim iNumberOfRectangleLites As Integer
        Dim iNumberOfSpiderLites As Integer
        Dim iNumberOfRadiusLites As Integer
        Dim iNumberOfRadiusBars As Integer
        ' Rectangle lites that take munton plastic, the B category. It starts at zero and changes
        ' only through the library recount or the pattern rules further down.
        Dim iNumberOfRectangleLitesWithMunton As Integer
        ' Total used only in the reconciliation step, so that radius and gothic lites are not
        ' counted as leftover munton lites.
        Dim iNumberOfRadiusAndGothicLites As Integer
        Dim sRadiusBarType As String
        Dim sHubType As String
        Dim sPatternConfig As String
        Dim sHorizontalBarLoc As String
        Dim sVerticalBarLoc As String
        Dim iNumberOfLites As Integer
        Dim iHighNumber As Integer
        Dim iWideNumber As Integer
        Dim oStartWindow As WeltaRia.Window
        Dim iNumberOfSpokes As Integer
        ' Keeps its default zero value when the sub-unit does not have exactly one glass. In that
        ' case the numeric shape comparisons further down all see 0.
        Dim oglassShape As WeltaRia.WindowTypes
        ' Set by several patterns to show whether the split adds back up to the radius lite total.
        ' It is not passed back to the caller.
        Dim bRadiusLitesExist As Boolean
        Dim bDoubleCheck As Boolean
        Dim bDoubleCheckHorVertProfiles As Boolean
        ' Positional argument array for the library routine. Elements 1 to 3 are read back after
        ' the call, so this order must match what that routine expects.
        Dim oLiteCountArguments As Object()

        'initialize counters
        iNumberOfALites = 0
        iNumberOfBLites = 0
        iNumberOfCLites = 0
        iNumberOfDLites = 0
        iNumberOfELites = 0
        iNumberOfFLites = 0
        iNumberOfDiamondLites = 0
        iNumberOfDiamondRadiusLites = 0

        sRadiusBarType = ""
        sHubType = ""
        sPatternConfig = ""
        sHorizontalBarLoc = ""
        sVerticalBarLoc = ""
        iHighNumber = 0
        iWideNumber = 0
        oStartWindow = oSubUnit
        bDoubleCheck = False
        bDoubleCheckHorVertProfiles = False
        'Loop up to Unit Level to get the grille pattern information
        While Not oStartWindow.ParentWindow Is Nothing
            oStartWindow = oStartWindow.ParentWindow
        End While

        'determine if this is the CircleShaped Round Shape
        bIsRadiusShape = False
        bIsQuarterRadius = False
        ' The flags are derived from the text of the enum member's name. Any shape whose name
        ' contains one of these words counts as a radius shape, so renaming enum members changes
        ' the pricing.
        If oSubUnit.glass.Count = 1 Then
            oglassShape = oSubUnit.glass(0).GlassShape
            With oglassShape.ToString
                bIsRadiusShape = .Contains("Ellipse") Or .Contains("Eyebrow") Or .Contains("Circle") Or .Contains("Oval") Or .Contains("Gothic") Or .Contains("Round")
                ' Used only by the Quarter Arc pattern, where it decides whether B gets the full
                ' spoke count or one less.
                bIsQuarterRadius = .Contains("Quarter")
            End With

        End If

        'get the number of rectangle and radius lites
        If oSubUnit.glass.Count = 1 Then

            'get the total number of lites
            If Not oSubUnit.glass(0).Questions("Number of Lites") Is Nothing Then
                ' CInt rounds the float answer to the nearest whole number, with halves going to
                ' the even number. Each question below that is absent leaves its counter at zero.
                iNumberOfLites = CInt(oSubUnit.glass(0).Questions("Number of Lites").CurrentFloatValue)
            End If

            'get the total number of radius lites
            If Not oSubUnit.glass(0).Questions("Number of Radius Lites") Is Nothing Then
                iNumberOfRadiusLites = CInt(oSubUnit.glass(0).Questions("Number of Radius Lites").CurrentFloatValue)
            End If

            'get the total number of gothic lites
            If Not oSubUnit.glass(0).Questions("Number of Gothic Lites") Is Nothing Then
                iNumberOfGothicLites = CInt(oSubUnit.glass(0).Questions("Number of Gothic Lites").CurrentFloatValue)
            End If

            'get the total number of spider lites
            If Not oSubUnit.glass(0).Questions("Number of Spider Lites") Is Nothing Then
                iNumberOfSpiderLites = CInt(oSubUnit.glass(0).Questions("Number of Spider Lites").CurrentFloatValue)
            End If

            'get the total number of rectangle lites
            If Not oSubUnit.glass(0).Questions("Number of Rectangle Lites") Is Nothing Then
                iNumberOfRectangleLites = CInt(oSubUnit.glass(0).Questions("Number of Rectangle Lites").CurrentFloatValue)

                'if number of rectangle lites is > 0 OR the window has horizontal or vertical bars then call GrilleAppQuestionFiltering_Grids
                'to determine "real" numbers of rectangle and munton lites
                If iNumberOfRectangleLites > 0 OrElse ((Not oStartWindow Is Nothing AndAlso Not oStartWindow.Grillepattern Is Nothing) AndAlso ((oStartWindow.Grillepattern.GPI = 2) Or (oStartWindow.Grillepattern.GPI = 3) Or (oStartWindow.Grillepattern.GPI = 1302) Or (oStartWindow.Grillepattern.GPI = 1303))) Then
                    If (Not oStartWindow Is Nothing AndAlso Not oStartWindow.Grillepattern Is Nothing) Then
                        'call GrilleAppQuestionFiltering_Grids to update the number of lites, rectangle lites, and munton lites
                        oLiteCountArguments = New Object() {oSubUnit, iNumberOfLites, iNumberOfRectangleLites, iNumberOfRectangleLitesWithMunton}
                        ' The code relies on the called routine writing its updated lite,
                        ' rectangle and munton counts back into the same array slots.
                        LibraryObject.RunPKLibraryClassFunction(CLng(1008), "GrilleAppQuestionFiltering_Grids", "GetABLiteCountInformation", oLiteCountArguments)
                        iNumberOfLites = CInt(oLiteCountArguments(1))
                        iNumberOfRectangleLites = CInt(oLiteCountArguments(2))
                        iNumberOfRectangleLitesWithMunton = CInt(oLiteCountArguments(3))

                        bDoubleCheckHorVertProfiles = False
                        If Not oStartWindow.Grillepattern Is Nothing Then
                            ' GPIs 10, 11, 13, 15, 20 and their 13xx forms skip the reconciliation
                            ' and fall back to the question values. Every other GPI reaching this
                            ' point is reconciled.
                            Select Case oStartWindow.Grillepattern.GPI
                                Case 10, 11, 13, 15, 20, 1310, 1311, 1313, 1315
                                    bDoubleCheckHorVertProfiles = False

                                Case Else
                                    bDoubleCheckHorVertProfiles = True

                            End Select
                        End If
                        'This is only for horizontal/vertical bars{80,88,89} and spokes they need to be readjusted
                        If Not bDoubleCheckHorVertProfiles Then
                            ' When the library returned all zeros, the rectangle count falls back
                            ' to its question. That question is known to exist here, because the
                            ' enclosing check already found it, so the unguarded lookup cannot
                            ' meet Nothing.
                            If iNumberOfLites = 0 And iNumberOfRectangleLites = 0 And iNumberOfRectangleLitesWithMunton = 0 Then
                                iNumberOfRectangleLites = CInt(oSubUnit.glass(0).Questions("Number of Rectangle Lites").CurrentFloatValue)
                            End If
                            ' Number of Lites is re-read from its question whenever the question
                            ' exists, replacing the library's value. The library's rectangle and
                            ' munton counts are kept.
                            If Not oSubUnit.glass(0).Questions("Number of Lites") Is Nothing Then
                                iNumberOfLites = CInt(oSubUnit.glass(0).Questions("Number of Lites").CurrentFloatValue)
                            End If
                        End If

                        'this is making sure that horizontal and vertical profiles have adjustments made to them correctly so everything is priced
                        'i.e. profiles that do not have munton plastic to be put in
                        If bDoubleCheckHorVertProfiles Then
                            Dim oNumOfLitesQuestion As Question = oSubUnit.glass(0).Questions("Number of Lites")
                            Dim iNumOfLitesQuestionBiggerThanZero As Integer = 0
                            ' The integer flag is later combined with Boolean tests by And, and
                            ' any nonzero value acts as True there.
                            If (Not oNumOfLitesQuestion Is Nothing AndAlso oNumOfLitesQuestion.CurrentFloatValue > 0) Then
                                iNumOfLitesQuestionBiggerThanZero = 1
                            End If

                            ' The question's lite count is used only when the library zeroed all
                            ' three counts and the question holds a positive value.
                            If iNumOfLitesQuestionBiggerThanZero And iNumberOfLites = 0 And iNumberOfRectangleLites = 0 And iNumberOfRectangleLitesWithMunton = 0 Then
                                iNumberOfLites = CInt(oNumOfLitesQuestion.CurrentFloatValue)
                            End If
                            iNumberOfRadiusAndGothicLites = iNumberOfRadiusLites + iNumberOfGothicLites
                            'This is for horizontal/vertical profiles {23,82,83}
                            bDoubleCheck = Not oStartWindow.Grillepattern.GPI = 25 And Not oStartWindow.Grillepattern.GPI = 1325
                            If bDoubleCheck Then
                                ' Lites not explained by rectangles, munton lites or radius and
                                ' gothic lites are added to the munton lites. For example, 10
                                ' lites, 4 rectangles, 2 munton lites and 3 radius or gothic lites
                                ' leave 1 extra, so munton becomes 3.
                                If (iNumberOfLites - iNumberOfRectangleLites - iNumberOfRectangleLitesWithMunton) > iNumberOfRadiusAndGothicLites Then
                                    iNumberOfRectangleLitesWithMunton = iNumberOfRectangleLitesWithMunton + (iNumberOfLites - iNumberOfRectangleLites - iNumberOfRectangleLitesWithMunton - iNumberOfRadiusAndGothicLites)
                                End If
                            End If
                        End If
                    Else
                        ' Without a grille pattern the library is not called and no munton lites
                        ' are counted.
                        iNumberOfRectangleLitesWithMunton = 0
                    End If
                End If
            End If

            'get the total number of radius bars
            If Not oSubUnit.glass(0).Questions("Number of Radius Bars") Is Nothing Then
                ' A hidden question is ignored even when it exists, so its value stays at zero or
                ' an empty string.
                If oSubUnit.glass(0).Questions("Number of Radius Bars").Visible Then
                    iNumberOfRadiusBars = CInt(oSubUnit.glass(0).Questions("Number of Radius Bars").CurrentFloatValue)
                End If
            End If

            If Not oSubUnit.glass(0).Questions("Number of Spokes") Is Nothing Then
                If oSubUnit.glass(0).Questions("Number of Spokes").Visible Then
                    iNumberOfSpokes = CInt(oSubUnit.glass(0).Questions("Number of Spokes").CurrentFloatValue)
                End If
            End If

            'get the radius bar type
            If Not oSubUnit.glass(0).Questions("Radius Bar Type") Is Nothing Then
                If oSubUnit.glass(0).Questions("Radius Bar Type").Visible Then
                    ' These display names are matched later with Contains ("Top", "Bottom",
                    ' "Left", "Right") or exact equality ("Open Hub", "Split Hub", "Closed Hub",
                    ' "No Hub", "Standard"). Changing the answer text therefore changes the
                    ' counts.
                    sRadiusBarType = oSubUnit.glass(0).Questions("Radius Bar Type").CurrentAnswer.DisplayName
                End If
            End If

            'get the hub type
            If Not oSubUnit.glass(0).Questions("Hub Type") Is Nothing Then
                If oSubUnit.glass(0).Questions("Hub Type").Visible Then
                    sHubType = oSubUnit.glass(0).Questions("Hub Type").CurrentAnswer.DisplayName
                End If
            End If

            'get the pattern configuration
            If Not oSubUnit.glass(0).Questions("Pattern Configuration") Is Nothing Then
                If oSubUnit.glass(0).Questions("Pattern Configuration").Visible Then
                    sPatternConfig = oSubUnit.glass(0).Questions("Pattern Configuration").CurrentAnswer.DisplayName
                End If
            End If

            'get the horizontal bar type
            If Not oSubUnit.glass(0).Questions("Horizontal Bars") Is Nothing Then
                If oSubUnit.glass(0).Questions("Horizontal Bars").Visible Then
                    sHorizontalBarLoc = oSubUnit.glass(0).Questions("Horizontal Bars").CurrentAnswer.DisplayName
                End If
            End If

            'get the vertical bar type
            If Not oSubUnit.glass(0).Questions("Vertical Bars") Is Nothing Then
                If oSubUnit.glass(0).Questions("Vertical Bars").Visible Then
                    sVerticalBarLoc = oSubUnit.glass(0).Questions("Vertical Bars").CurrentAnswer.DisplayName
                End If
            End If

            'get the number wide
            If Not oSubUnit.glass(0).Questions("Number Wide") Is Nothing Then
                If oSubUnit.glass(0).Questions("Number Wide").Visible Then
                    iWideNumber = CInt(oSubUnit.glass(0).Questions("Number Wide").CurrentFloatValue)
                End If
            End If

            'get the number high
            If Not oSubUnit.glass(0).Questions("Number High") Is Nothing Then
                If oSubUnit.glass(0).Questions("Number High").Visible Then
                    iHighNumber = CInt(oSubUnit.glass(0).Questions("Number High").CurrentFloatValue)
                End If
            End If

        End If

        'kick out no lites attached to this sub-unit
        If iNumberOfLites = 0 And Not (oStartWindow.Grillepattern Is Nothing OrElse oStartWindow.Grillepattern.GPI = 25 OrElse oStartWindow.Grillepattern.GPI = 1325) Then
            Exit Sub
        End If

        'set the number of lites for the different lite types based on the grille pattern type
        'The grilles are the following:
        'A. Lites = Rectangle Lites
        'B. Munton Lites = Rectangle Lites With Munton Plastic
        'C. Lites = Gothic Lites - No Extra Charge
        'D. Lites = Radius Lites
        'E. Lites = Spider Lites - No Extra Charge
        'F. Lites = Diamond Lites
        If Not oStartWindow.Grillepattern Is Nothing Then
            ' Each rule covers GPI n and 1300 + n. Only one branch runs, and it adds onto the
            ' counters that were zeroed at entry.
            If oStartWindow.Grillepattern.GPI = 1 Or oStartWindow.Grillepattern.GPI = 1301 Then     'All Rectangles
                ' Moves exactly one rectangle lite to munton, for example 6 rectangles giving A 5
                ' and B 1. Shapes 1 and 8 are excluded, and nothing moves when munton lites were
                ' already reported.
                If oglassShape <> 1 AndAlso oglassShape <> 8 AndAlso iNumberOfRectangleLitesWithMunton = 0 AndAlso iNumberOfRectangleLites > 0 Then     'Quarter Circle Lite Cutout and only 1 munton lite
                    iNumberOfRectangleLitesWithMunton = 1
                    iNumberOfRectangleLites = iNumberOfRectangleLites - 1
                ElseIf oglassShape = 8 Then       'Quarter Round shape, the rule is different than above
                    ' The munton count is topped up to 4 by taking rectangle lites. For example, 9
                    ' rectangles and 1 munton lite become 6 and 4. If too few rectangles remain,
                    ' both counts stay unchanged.
                    If iWideNumber > 1 And iHighNumber > 1 Then 'if the number of new Quarter Round shapes and the hub is a plus then use 4 munton lites
                        If iNumberOfRectangleLitesWithMunton < 4 Then
                            If iNumberOfRectangleLites >= 4 - iNumberOfRectangleLitesWithMunton Then
                                iNumberOfRectangleLites = iNumberOfRectangleLites - (4 - iNumberOfRectangleLitesWithMunton)
                                iNumberOfRectangleLitesWithMunton = 4
                            End If
                        End If
                    ElseIf iWideNumber > 1 Or iHighNumber > 1 Then    'if the number of new Quarter Round shapes and the hub is not a plus then use 2 munton lites
                        If iNumberOfRectangleLitesWithMunton < 2 Then
                            If iNumberOfRectangleLites >= 2 - iNumberOfRectangleLitesWithMunton Then
                                iNumberOfRectangleLites = iNumberOfRectangleLites - (2 - iNumberOfRectangleLitesWithMunton)
                                iNumberOfRectangleLitesWithMunton = 2
                            End If
                        End If
                    End If
                End If

                ' This pattern fills only A and B; C to F stay zero.
                iNumberOfALites = iNumberOfALites + iNumberOfRectangleLites                         'A
                iNumberOfBLites = iNumberOfBLites + iNumberOfRectangleLitesWithMunton

            ElseIf oStartWindow.Grillepattern.GPI = 2 Or oStartWindow.Grillepattern.GPI = 1302 Then    'Special Sash with Radius Lites

                If bIsRadiusShape Then
                    ' D starts at zero, so the check below always raises it to 1, or to 4 when the
                    ' horizontal bars include Top.
                    If oglassShape = 26 Or oglassShape = 27 Then
                        If iNumberOfRadiusLites > 0 Then
                            Dim iNumOfRadiusLites As Integer = 0
                            iNumOfRadiusLites = iNumOfRadiusLites + 1
                            If sHorizontalBarLoc.Contains("Top") Then
                                iNumOfRadiusLites = iNumOfRadiusLites + 3
                            End If
                            If iNumberOfDLites < iNumOfRadiusLites Then
                                iNumberOfDLites = iNumOfRadiusLites
                            End If
                            ' C is both added and subtracted, so the result is C = R - D. With R =
                            ' 6 and Top bars, D = 4 and C = 2.
                            iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfDLites - iNumberOfCLites
                        End If
                    ElseIf oglassShape = 16 Or oglassShape = 17 Then
                        ' C takes the bar-derived count: Top gives 1, plus 1 each for Left and
                        ' Right. B, still zero here, takes the rest. With R = 5 and Top, Left and
                        ' Right, C = 3 and B = 2. Without Top, C = 0 and B = R.
                        If iNumberOfRadiusLites > 0 Then
                            Dim iNumOfRadiusLites As Integer = 0
                            If sHorizontalBarLoc.Contains("Top") Then
                                iNumOfRadiusLites = iNumOfRadiusLites + 1
                                If sVerticalBarLoc.Contains("Left") Then
                                    iNumOfRadiusLites = iNumOfRadiusLites + 1
                                End If
                                If sVerticalBarLoc.Contains("Right") Then
                                    iNumOfRadiusLites = iNumOfRadiusLites + 1
                                End If
                            End If
                            If iNumberOfCLites < iNumOfRadiusLites Then
                                iNumberOfCLites = iNumOfRadiusLites
                            End If
                            iNumberOfBLites = iNumberOfBLites + (iNumberOfRadiusLites - iNumberOfCLites - iNumberOfBLites)
                        End If
                    ElseIf oglassShape = 15 Then
                        ' Here a second C lite needs both Left and Right, not either one.
                        If iNumberOfRadiusLites > 0 Then
                            Dim iNumOfRadiusLites As Integer = 0
                            If sHorizontalBarLoc.Contains("Top") Then
                                iNumOfRadiusLites = iNumOfRadiusLites + 1
                                If sVerticalBarLoc.Contains("Right") And sVerticalBarLoc.Contains("Left") Then
                                    iNumOfRadiusLites = iNumOfRadiusLites + 1
                                End If
                            End If
                            If iNumberOfCLites < iNumOfRadiusLites Then
                                iNumberOfCLites = iNumOfRadiusLites
                            End If
                            iNumberOfBLites = iNumberOfBLites + (iNumberOfRadiusLites - iNumberOfCLites - iNumberOfBLites)
                        End If
                    ElseIf oglassShape = 19 Or oglassShape = 13 Then
                        ' Top gives 1, Bottom adds 1 and either side adds 1, all only when Top is
                        ' present. B then gets R minus C.
                        If iNumberOfRadiusLites > 0 Then
                            Dim iNumOfRadiusLites As Integer = 0
                            If sHorizontalBarLoc.Contains("Top") Then
                                iNumOfRadiusLites = iNumOfRadiusLites + 1
                                If sHorizontalBarLoc.Contains("Bottom") Then
                                    iNumOfRadiusLites = iNumOfRadiusLites + 1
                                End If
                                If sVerticalBarLoc.Contains("Right") Or sVerticalBarLoc.Contains("Left") Then
                                    iNumOfRadiusLites = iNumOfRadiusLites + 1
                                End If
                            End If
                            If iNumberOfCLites < iNumOfRadiusLites Then
                                iNumberOfCLites = iNumOfRadiusLites
                            End If
                            iNumberOfBLites = iNumberOfBLites + (iNumberOfRadiusLites - iNumberOfCLites - iNumberOfBLites)
                        End If
                    Else
                        'check if able to subtract from the rectangles
                        iNumberOfBLites = iNumberOfBLites + 1
                        If iNumberOfRadiusLites > 0 Then
                            iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites
                        End If
                    End If

                Else       'Not a radius shape
                    If Not oglassShape = 1 Then
                        ' Runs only when the library reported no munton lites. The bar layout
                        ' decides how many lites stay plain rectangles, and the rest become munton
                        ' lites.
                        If iNumberOfRectangleLitesWithMunton = 0 AndAlso iNumberOfRectangleLites > 0 Then
                            Dim iRectMuntonLiteCount As Integer
                            iRectMuntonLiteCount = 0
                            If oglassShape = 4 Or oglassShape = 3 Then
                                If sHorizontalBarLoc.Contains("Bottom") Then
                                    iRectMuntonLiteCount = iRectMuntonLiteCount + 1
                                    If sVerticalBarLoc.Contains("Left") Then
                                        iRectMuntonLiteCount = iRectMuntonLiteCount + 1
                                    End If
                                    If sVerticalBarLoc.Contains("Right") Then
                                        iRectMuntonLiteCount = iRectMuntonLiteCount + 1
                                    End If
                                End If
                            ElseIf oglassShape = 5 Then
                                If sHorizontalBarLoc.Contains("Bottom") And (sVerticalBarLoc.Contains("Right") Or sVerticalBarLoc.Contains("Left")) Then
                                    iRectMuntonLiteCount = iRectMuntonLiteCount + 1
                                End If
                            Else
                                iRectMuntonLiteCount = iRectMuntonLiteCount + 0
                            End If
                            ' For example, shape 4 with Bottom and Left bars gives a count of 2,
                            ' so 8 rectangles become A 2 and B 6. A count of 0 moves all 8 to B.
                            ' If fewer rectangles exist than the count, all stay A.
                            If iNumberOfRectangleLites >= iRectMuntonLiteCount Then
                                iNumberOfRectangleLitesWithMunton = iNumberOfRectangleLites - iRectMuntonLiteCount
                                iNumberOfRectangleLites = iRectMuntonLiteCount
                            End If
                        End If
                    End If
                End If

                ' In the radius-shape cases B already holds radius lites, so the rectangle results
                ' are added on top.
                iNumberOfALites = iNumberOfALites + iNumberOfRectangleLites
                iNumberOfBLites = iNumberOfBLites + iNumberOfRectangleLitesWithMunton
            ElseIf oStartWindow.Grillepattern.GPI = 3 Or oStartWindow.Grillepattern.GPI = 1303 Then    'Two Tone Special Sash Radius Lites
                If bIsRadiusShape Then
                    ' Same structure as the pattern above, with larger increments. With Top bars D
                    ' = 9, so R = 12 gives C = 3.
                    If oglassShape = 26 Or oglassShape = 27 Then
                        If iNumberOfRadiusLites > 0 Then
                            Dim iNumOfRadiusLites As Integer = 0
                            iNumOfRadiusLites = iNumOfRadiusLites + 1
                            If sHorizontalBarLoc.Contains("Top") Then
                                iNumOfRadiusLites = iNumOfRadiusLites + 8
                            End If
                            If iNumberOfDLites < iNumOfRadiusLites Then
                                iNumberOfDLites = iNumOfRadiusLites
                            End If
                            iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfDLites - iNumberOfCLites
                        End If
                    ElseIf oglassShape = 16 Or oglassShape = 17 Then
                        If iNumberOfRadiusLites > 0 Then
                            Dim iNumOfRadiusLites As Integer = 0
                            ' Top gives 2, and Left and Right add 4 each, so C can reach 10. B
                            ' gets R minus C.
                            If sHorizontalBarLoc.Contains("Top") Then
                                iNumOfRadiusLites = iNumOfRadiusLites + 2
                                If sVerticalBarLoc.Contains("Left") Then
                                    iNumOfRadiusLites = iNumOfRadiusLites + 4
                                End If
                                If sVerticalBarLoc.Contains("Right") Then
                                    iNumOfRadiusLites = iNumOfRadiusLites + 4
                                End If
                            End If
                            If iNumberOfCLites < iNumOfRadiusLites Then
                                iNumberOfCLites = iNumOfRadiusLites
                            End If
                            iNumberOfBLites = iNumberOfBLites + (iNumberOfRadiusLites - iNumberOfCLites - iNumberOfBLites)
                        End If
                    ElseIf oglassShape = 15 Then
                        If iNumberOfRadiusLites > 0 Then
                            Dim iNumOfRadiusLites As Integer = 0
                            ' Top gives 2, plus 4 only when both Right and Left are present.
                            If sHorizontalBarLoc.Contains("Top") Then
                                iNumOfRadiusLites = iNumOfRadiusLites + 2
                                If sVerticalBarLoc.Contains("Right") And sVerticalBarLoc.Contains("Left") Then
                                    iNumOfRadiusLites = iNumOfRadiusLites + 4
                                End If
                            End If
                            If iNumberOfCLites < iNumOfRadiusLites Then
                                iNumberOfCLites = iNumOfRadiusLites
                            End If
                            iNumberOfBLites = iNumberOfBLites + (iNumberOfRadiusLites - iNumberOfCLites - iNumberOfBLites)
                        End If
                    ElseIf oglassShape = 19 Or oglassShape = 13 Then
                        If iNumberOfRadiusLites > 0 Then
                            Dim iNumOfRadiusLites As Integer = 0
                            ' Top gives 2, Bottom adds 4 and either side adds 4, all only when Top
                            ' is present.
                            If sHorizontalBarLoc.Contains("Top") Then
                                iNumOfRadiusLites = iNumOfRadiusLites + 2
                                If sHorizontalBarLoc.Contains("Bottom") Then
                                    iNumOfRadiusLites = iNumOfRadiusLites + 4
                                End If
                                If sVerticalBarLoc.Contains("Right") Or sVerticalBarLoc.Contains("Left") Then
                                    iNumOfRadiusLites = iNumOfRadiusLites + 4
                                End If
                            End If
                            If iNumberOfCLites < iNumOfRadiusLites Then
                                iNumberOfCLites = iNumOfRadiusLites
                            End If
                            iNumberOfBLites = iNumberOfBLites + (iNumberOfRadiusLites - iNumberOfCLites - iNumberOfBLites)
                        End If
                    Else
                        'check if able to subtract from the rectangles
                        iNumberOfBLites = iNumberOfBLites + 1
                        If iNumberOfRadiusLites > 0 Then
                            iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites
                        End If
                    End If

                Else       'Not a radius shape
                    If Not oglassShape = 1 Then
                        If iNumberOfRectangleLitesWithMunton = 0 AndAlso iNumberOfRectangleLites > 0 Then
                            Dim iRectMuntonLiteCount As Integer
                            iRectMuntonLiteCount = 0
                            ' For example, shape 3 with Bottom and Right bars gives 2 + 4 = 6, so
                            ' 12 rectangles become A 6 and B 6.
                            If oglassShape = 4 Or oglassShape = 3 Then
                                If sHorizontalBarLoc.Contains("Bottom") Then
                                    iRectMuntonLiteCount = iRectMuntonLiteCount + 2
                                    If sVerticalBarLoc.Contains("Left") Then
                                        iRectMuntonLiteCount = iRectMuntonLiteCount + 4
                                    End If
                                    If sVerticalBarLoc.Contains("Right") Then
                                        iRectMuntonLiteCount = iRectMuntonLiteCount + 4
                                    End If
                                End If

                            ElseIf oglassShape = 5 Then
                                ' Shape 5 keeps 4 plain rectangles when Bottom and a side bar are
                                ' present; otherwise every rectangle moves to B.
                                If sHorizontalBarLoc.Contains("Bottom") And (sVerticalBarLoc.Contains("Right") Or sVerticalBarLoc.Contains("Left")) Then
                                    iRectMuntonLiteCount = iRectMuntonLiteCount + 4
                                End If
                            Else
                                iRectMuntonLiteCount = iRectMuntonLiteCount + 0
                            End If
                            If iNumberOfRectangleLites >= iRectMuntonLiteCount Then
                                iNumberOfRectangleLitesWithMunton = iNumberOfRectangleLites - iRectMuntonLiteCount
                                iNumberOfRectangleLites = iRectMuntonLiteCount
                            End If
                        End If
                    End If
                End If

                iNumberOfALites = iNumberOfALites + iNumberOfRectangleLites
                iNumberOfBLites = iNumberOfBLites + iNumberOfRectangleLitesWithMunton
            ElseIf oStartWindow.Grillepattern.GPI = 5 Or oStartWindow.Grillepattern.GPI = 1305 Then    'Geo Special or Geo Special Solid Bar
                'No Clear lite needed, everything is in Solid bar
                If Not oglassShape = 1 Then
                    ' For example, 6 rectangles with no munton lites become A 0 and B 6. Shape 1
                    ' keeps its split as reported.
                    If iNumberOfRectangleLitesWithMunton = 0 AndAlso iNumberOfRectangleLites > 0 Then
                        iNumberOfRectangleLitesWithMunton = iNumberOfRectangleLites
                        iNumberOfRectangleLites = 0
                    End If
                End If

                iNumberOfALites = iNumberOfALites + iNumberOfRectangleLites
                iNumberOfBLites = iNumberOfBLites + iNumberOfRectangleLitesWithMunton
            ElseIf oStartWindow.Grillepattern.GPI = 10 Or oStartWindow.Grillepattern.GPI = 1310 Then     'Radial Configuration

                If bIsRadiusShape Then
                    ' With an open hub the hub lite is counted first: F for shape 25, C for shapes
                    ' 20, 21 and 22, and B otherwise. Other hub types add nothing here.
                    If sHubType = "Open Hub" And oglassShape = 25 Then
                        iNumberOfFLites = iNumberOfFLites + 1
                    ElseIf sHubType = "Open Hub" And oglassShape = 20 Then
                        iNumberOfCLites = iNumberOfCLites + 1
                    ElseIf sHubType = "Open Hub" And (oglassShape = 21 Or oglassShape = 22) Then
                        iNumberOfCLites = iNumberOfCLites + 1
                    ElseIf sHubType = "Open Hub" Then
                        iNumberOfBLites = iNumberOfBLites + 1
                    End If

                    If oglassShape = 25 Then
                        ' The counter being assigned cancels itself, so it becomes the radius
                        ' total minus the other categories. For shape 25 with an open hub and R =
                        ' 7, F = 7: the hub lite is part of the total, not added to it.
                        iNumberOfFLites = iNumberOfFLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfDLites - iNumberOfELites - iNumberOfFLites
                    ElseIf oglassShape = 20 Then
                        iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfDLites - iNumberOfELites - iNumberOfFLites
                    ElseIf oglassShape = 21 Or oglassShape = 22 Then
                        iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfDLites - iNumberOfELites - iNumberOfFLites
                    Else
                        ' For the remaining shapes C = R - B. An open hub with R = 7 gives B = 1
                        ' and C = 6, and any other hub gives C = 7.
                        iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfDLites - iNumberOfELites - iNumberOfFLites
                    End If

                End If

                ' Evaluated before the rectangle counts are added to A and B, so it compares
                ' radius lites only.
                bRadiusLitesExist = (iNumberOfRadiusLites = (iNumberOfBLites + iNumberOfCLites + iNumberOfDLites + iNumberOfELites + iNumberOfFLites))

                iNumberOfALites = iNumberOfALites + iNumberOfRectangleLites
                iNumberOfBLites = iNumberOfBLites + iNumberOfRectangleLitesWithMunton

            ElseIf oStartWindow.Grillepattern.GPI = 11 Or oStartWindow.Grillepattern.GPI = 1311 Then  'Bulls Eye and by design one radius lite less on sash, so one if part of hub, all remaining go to inner most ring
                'NOTE-14835 UI Enhancement for Bar placement

                'Not the same number so the hub may not be on top, mimic new configuration
                If bIsRadiusShape Then
                    ' AndAlso binds tighter than OrElse, so this reads as two separate grouped
                    ' tests. For example, a shape other than 25 or 20 with 4 spokes and R = 5 puts
                    ' all 5 lites into one category.
                    If (Not oglassShape = 25 And Not oglassShape = 20) AndAlso iNumberOfRadiusLites = iNumberOfSpokes + 1 OrElse (oglassShape = 25 Or oglassShape = 20) AndAlso iNumberOfRadiusLites = iNumberOfSpokes Then
                        If oglassShape = 25 Then
                            iNumberOfFLites = iNumberOfFLites + iNumberOfRadiusLites
                        ElseIf oglassShape = 21 Or oglassShape = 22 Then
                            iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites
                        Else
                            iNumberOfBLites = iNumberOfBLites + iNumberOfRadiusLites
                        End If
                    Else
                        ' "No Hub" and an empty hub type are handled alike, so a hidden Hub Type
                        ' question counts as no hub. Open and closed hubs add nothing in this
                        ' step.
                        If sHubType = "Split Hub" And oglassShape = 25 Then
                            iNumberOfFLites = iNumberOfFLites + 4
                        ElseIf (sHubType = "No Hub" Or sHubType = "") And oglassShape = 25 Then
                            iNumberOfFLites = iNumberOfFLites + iNumberOfSpokes
                        ElseIf sHubType = "Split Hub" And oglassShape = 20 Then
                            iNumberOfBLites = iNumberOfBLites + 4
                        ElseIf (sHubType = "No Hub" Or sHubType = "") And oglassShape = 20 Then
                            iNumberOfBLites = iNumberOfBLites + iNumberOfSpokes
                        ElseIf sHubType = "Split Hub" And (oglassShape = 21 Or oglassShape = 22) Then
                            iNumberOfCLites = iNumberOfCLites + 2
                        ElseIf (sHubType = "No Hub" Or sHubType = "") And (oglassShape = 21 Or oglassShape = 22) Then
                            iNumberOfCLites = iNumberOfCLites + iNumberOfSpokes + 1
                        ElseIf sHubType = "Split Hub" Then
                            iNumberOfBLites = iNumberOfBLites + 2
                        ElseIf sHubType = "No Hub" Or sHubType = "" Then
                            iNumberOfBLites = iNumberOfBLites + iNumberOfSpokes + 1
                        End If
                        ' Remainder rule as in the Radial case. For shapes 25, 21 and 22 the
                        ' assigned counter cancels, so F or C becomes the whole R. For other
                        ' shapes, a split hub with R = 9 gives B = 2 and C = 7.
                        If oglassShape = 25 Then
                            iNumberOfFLites = iNumberOfFLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfDLites - iNumberOfELites - iNumberOfFLites
                        ElseIf oglassShape = 20 Then
                            iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfDLites - iNumberOfELites - iNumberOfFLites
                        ElseIf oglassShape = 21 Or oglassShape = 22 Then
                            iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfDLites - iNumberOfELites - iNumberOfFLites
                        Else
                            iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfDLites - iNumberOfELites - iNumberOfFLites
                        End If
                    End If

                End If

                bRadiusLitesExist = iNumberOfRadiusLites = (iNumberOfBLites + iNumberOfCLites + iNumberOfDLites + iNumberOfELites + iNumberOfFLites)

                iNumberOfALites = iNumberOfALites + iNumberOfRectangleLites
                iNumberOfBLites = iNumberOfBLites + iNumberOfRectangleLitesWithMunton


            ElseIf oStartWindow.Grillepattern.GPI = 12 Or oStartWindow.Grillepattern.GPI = 1312 Then  'Quarter Arc
                If bIsRadiusShape Then
                    ' With the Standard configuration, B takes the spoke count for a quarter
                    ' radius shape and one less otherwise. Any other configuration gives B = 1.
                    If sPatternConfig = "Standard" Then
                        If bIsQuarterRadius Then
                            iNumberOfBLites = iNumberOfBLites + iNumberOfSpokes
                        Else
                            iNumberOfBLites = iNumberOfBLites + iNumberOfSpokes - 1
                        End If
                    Else
                        iNumberOfBLites = iNumberOfBLites + 1
                    End If
                    ' Munton lites count toward the radius total here, so they are subtracted from
                    ' C. With 4 spokes, a shape that is not a quarter radius, R = 8 and 0 munton
                    ' lites, B = 3 and C = 5.
                    iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfRectangleLitesWithMunton
                End If

                ' Unlike the other patterns, this check includes munton lites, matching the
                ' subtraction above.
                bRadiusLitesExist = iNumberOfRadiusLites = (iNumberOfBLites + iNumberOfCLites + iNumberOfDLites + iNumberOfELites + iNumberOfFLites + iNumberOfRectangleLitesWithMunton)

                iNumberOfALites = iNumberOfALites + iNumberOfRectangleLites
                iNumberOfBLites = iNumberOfBLites + iNumberOfRectangleLitesWithMunton
            ElseIf oStartWindow.Grillepattern.GPI = 13 Or oStartWindow.Grillepattern.GPI = 1313 Then   'Uneven 11/5/2021

                If bIsRadiusShape Then
                    ' Only gothic lites go to D. Radius lites are not distributed by this pattern.
                    iNumberOfDLites = iNumberOfDLites + iNumberOfGothicLites
                End If

                bRadiusLitesExist = iNumberOfRadiusLites = (iNumberOfBLites + iNumberOfCLites + iNumberOfDLites + iNumberOfELites + iNumberOfFLites)

                iNumberOfALites = iNumberOfALites + iNumberOfRectangleLites
                iNumberOfBLites = iNumberOfBLites + iNumberOfRectangleLitesWithMunton

            ElseIf oStartWindow.Grillepattern.GPI = 15 Or oStartWindow.Grillepattern.GPI = 1315 Then '15-Radial Sandwich (Text old ones become F lites new ones E lites)

                If bIsRadiusShape Then
                    ' The hub choice seeds one counter: F for shape 25, B or C for shape 20, and B
                    ' for other shapes. A closed hub adds the spokes plus one, for example B = 7
                    ' with 6 spokes.
                    If sHubType = "Split Hub" And oglassShape = 25 Then
                        iNumberOfFLites = iNumberOfFLites + 4
                    ElseIf sHubType = "Open Hub" And oglassShape = 25 Then
                        iNumberOfFLites = iNumberOfFLites + 1
                    ElseIf sHubType = "Closed Hub" And oglassShape = 25 Then
                        iNumberOfFLites = iNumberOfFLites + iNumberOfSpokes
                    ElseIf sHubType = "Split Hub" And oglassShape = 20 Then
                        iNumberOfBLites = iNumberOfBLites + 4
                    ElseIf sHubType = "Open Hub" And oglassShape = 20 Then
                        iNumberOfCLites = iNumberOfCLites + iNumberOfSpokes
                    ElseIf sHubType = "Closed Hub" And oglassShape = 20 Then
                        iNumberOfBLites = iNumberOfBLites + iNumberOfSpokes
                    ElseIf sHubType = "Split Hub" Then
                        iNumberOfBLites = iNumberOfBLites + 2
                    ElseIf sHubType = "Open Hub" Then
                        iNumberOfBLites = iNumberOfBLites + 1
                    ElseIf sHubType = "Closed Hub" Then
                        iNumberOfBLites = iNumberOfBLites + iNumberOfSpokes + 1
                    End If

                    ' Each spider lite counts twice in E, and E is subtracted below before C or F
                    ' take the remainder.
                    iNumberOfELites = iNumberOfELites + (iNumberOfSpiderLites * 2)

                    ' For example, other shapes with a closed hub, 6 spokes, 3 spider lites and R
                    ' = 20 give B = 7, E = 6 and C = 7. For shape 25, F cancels itself and becomes
                    ' R - E.
                    If oglassShape = 25 Then
                        iNumberOfFLites = iNumberOfFLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfDLites - iNumberOfELites - iNumberOfFLites
                    ElseIf oglassShape = 20 Then
                        iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfDLites - iNumberOfELites - iNumberOfFLites
                    Else
                        iNumberOfCLites = iNumberOfCLites + iNumberOfRadiusLites - iNumberOfBLites - iNumberOfCLites - iNumberOfDLites - iNumberOfELites - iNumberOfFLites
                    End If

                End If

                bRadiusLitesExist = (iNumberOfRadiusLites = (iNumberOfBLites + iNumberOfCLites + iNumberOfDLites + iNumberOfELites + iNumberOfFLites))

                iNumberOfALites = iNumberOfALites + iNumberOfRectangleLites
                iNumberOfBLites = iNumberOfBLites + iNumberOfRectangleLitesWithMunton

            ElseIf oStartWindow.Grillepattern.GPI <> 20 AndAlso (oStartWindow.Grillepattern.GPI = 25 Or oStartWindow.Grillepattern.GPI = 1325) Then     'Diamond Radius
                'diamond plus radius lites
                iNumberOfDiamondLites = (iWideNumber * (iHighNumber + 1)) + (iHighNumber * (iWideNumber + 1))

                'set the number of radius lites in diamond shapes that do not have radius lites on the perimeter
                Dim iNumOfDiamondLitesWithoutRadiusLites As Integer = 0

                'check if the number of diamond radius lites is 0 and if the number of diamond lites is > 0 and the window is a radius shape
                If bIsRadiusShape AndAlso iNumberOfDiamondRadiusLites = 0 AndAlso iNumberOfDiamondLites > 0 Then
                    If oglassShape = 25 OrElse oglassShape = 20 Then          'Radial & ABConfiguration (Top Rect/Bottom Radius) -- [Bug-1378]
                        ' For example, W = 3 and H = 2 give (3 + 2) × 2 = 10 for shapes 25 and 20.
                        ' Other shapes use W × 2 = 6.
                        iNumOfDiamondLitesWithoutRadiusLites = (iWideNumber + iHighNumber) * 2
                    Else
                        iNumOfDiamondLitesWithoutRadiusLites = iWideNumber * 2
                    End If
                End If

                ' The cap keeps the diamond count from going below zero. For example, W = 1 and H
                ' = 0 give 1 diamond, and the perimeter count of 2 is cut to 1.
                If iNumOfDiamondLitesWithoutRadiusLites > iNumberOfDiamondLites Then
                    iNumOfDiamondLitesWithoutRadiusLites = iNumberOfDiamondLites
                End If

                'set the number of radius lites and diamond lites on the perimeter
                If (iNumOfDiamondLitesWithoutRadiusLites > 0 And iNumberOfDiamondLites > 0) Then
                    'we need to subtract out the number of total diamond lites where the radius lites do not exist
                    iNumberOfDiamondLites = iNumberOfDiamondLites - iNumOfDiamondLitesWithoutRadiusLites

                    iNumberOfDiamondRadiusLites = iNumOfDiamondLitesWithoutRadiusLites
                End If
            End If
        End If

    End Sub

#End Region

End Class
