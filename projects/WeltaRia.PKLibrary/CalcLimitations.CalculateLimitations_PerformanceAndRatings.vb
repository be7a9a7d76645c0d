' Builds the manufacturer notes and hard limitations for the performance and ratings checks of a
' window configuration held in a VSACommon. One procedure first flags invalid sizes and reads the
' series and unit type from the first window. It then runs a series of independent checks over the
' windows, each reading question back-end values through CSSharedFunctions. Most checks set a
' shared flag and add at most one message for the whole configuration, while the job-specification
' PG check adds messages per window. Flags are reused across sections and reset before each one,
' so only the size flag and the first-window values carry from one section to the next.
Imports WeltaRia.CommonUserSharedFunctions
Imports TormeVex
Imports System.Xml.Serialization
Imports WeltaRia.ZALDETIAWindow
Imports ZALDETIA.Services.CORC
Imports ZALDETIA.Services
Imports ZALDETIA.Services.CORC.Integration
Imports System.Linq

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region "Performance And Ratings limitations"
    ''' <summary>
    ''' The add window limitations method
    ''' </summary>
    Private Sub CalculateLimitations_PerformanceAndRatings(ByVal common As VSACommon, ByRef strOverrideSize As String)
        'Check to see if the window size is zero


        Dim HasInvalidDimensions As Boolean = False

        ' Shared result flags, reused by every section below and reset to False before each one.
        Dim boolIsTrue As Boolean = False
        Dim boolIsGreaterThan As Boolean = False
        Dim boolIsLessThan As Boolean = False

        ' Guards the sash-only, high-performance and on-site testing sections so each adds its
        ' message once, even when several windows match.
        Dim boolCheckLimits As Boolean = False

        Dim intWinIndex As Integer = 0

        Dim strUnitSeries As String = ""
        Dim strUnitType As String = ""

        Dim strPerformance As String = ""
        Dim strSpecies As String = ""

        Dim strUnitModel As String = ""
        Dim strUnitPackage As String = ""

        Dim currentClientGroup As ClientGrouping

        Dim intWindowIndex As Integer = 0
        Dim strGrilleAppStyleBackendValue As String = ""

        Dim currentQuestionGroup As WeltaRia.QuestionGroup

        Dim strRNDTestNumber As String = ""

        Dim intIndex As Integer
        Dim strTestReportNumber As String = ""
        Dim strPerformanceNumber As String

        Dim frame4500Fixed As Boolean = False


        Dim strDesiredPGRating As String = ""
        Dim strDisplayCurrentPGInfo As String = ""

        Dim casementUnit As Boolean
        Dim awningUnit As Boolean
        Dim picUnit As Boolean
        Dim transomUnit As Boolean
        Dim is706AvailableHighPerformance As Boolean

        Dim strPerformanceOptions As String = ""

        Dim strFrameType As String = ""

        Dim strKBCDiscountMainExtension As String = ""


        Dim strPerformanceTestingMainExtension As String = ""
        Dim strPerformanceTestingTypeMainExtension As String = ""


        ' Any window with a zero or negative width or height marks the whole configuration
        ' invalid; only the high-performance section reads this flag.
        For i As Integer = 0 To common.Windows.Count - 1
            'Size    
            If common.Windows(i).Width <= 0 Or common.Windows(i).Height <= 0 Then
                HasInvalidDimensions = True
            End If
        Next

        ' Series and unit type come from the first window and are applied to every window in later
        ' checks, so at least one window is required or the index throws.
        strUnitSeries = common.Windows(0).SeriesName.ToString()
        strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Unit Type")


        ' Runs before any other check in this method, so its messages come ahead of the
        ' performance notes.
        MaxTestReportLimitations(common)

        'Ultra Series Max dual unit product and Electro view product color compatibility
        boolIsTrue = False
        ' Stops at the first matching window, so the frame-material note appears once no matter
        ' how many windows match.
        For intWinIndex = 0 To common.Windows.Count - 1
            strUnitModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWinIndex), "Unit", "Model")
            strUnitPackage = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWinIndex), "Unit", "Unit Package")
            strSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWinIndex), "Species-Finish-Color", "Change Species")
            strPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWinIndex), "Performance", "Performance")
            ' And binds tighter than Or, so the last group means: model contains EP, or model
            ' contains XL with Standard Performance, or either named package.
            If strUnitSeries = "Ultra Series" And CSSharedFunctions.CC_IsCasementProduct(common.Windows(intWinIndex)) And (strSpecies = "Specify" Or strSpecies = "Visible and Non Visible") And (strUnitModel.Contains("EP") Or strUnitModel.Contains("XL") And strPerformance = "Standard Performance" Or strUnitPackage = "Mountain Air Package" Or strUnitPackage = "Improved Energy Package") Then
                boolIsTrue = True
                Exit For
            End If
        Next
        If boolIsTrue = True Then
            AddWindowLimitation_ManufacturerNote("The frame will be made out of Pine or Hemlock or Fir because of the Model/Unit Package option taken.", common)
        End If

        'Confirm PG's less or equal to Job Specification PG's 
        For i As Integer = 0 To common.Windows.Count - 1
            boolIsTrue = False
            boolIsGreaterThan = False
            boolIsLessThan = False
            ' Each of the three keywords is tested separately on the returned text, so one window
            ' can get up to three notes, each naming its visual indicator.
            strTestReportNumber = CSSharedFunctions.CustomString("ReturnJobSpecificationPGRatingOverage", common, common.Windows(i))

            If strTestReportNumber.Contains("Overall") Then
                boolIsTrue = True
            End If
            If strTestReportNumber.Contains("Positive") Then
                boolIsGreaterThan = True
            End If
            If strTestReportNumber.Contains("Negative") Then
                boolIsLessThan = True
            End If
            If boolIsTrue = True Then
                AddWindowLimitation_ManufacturerNote("Selected Job Specification Overall PG Rating is greater than actual for unit " & common.Windows(i).VisualIndicator & ".", common)
            End If
            If boolIsGreaterThan = True Then
                AddWindowLimitation_ManufacturerNote("Selected Job Specification Positive PG Rating is greater than actual for unit " & common.Windows(i).VisualIndicator & ".", common)
            End If
            If boolIsLessThan = True Then
                AddWindowLimitation_ManufacturerNote("Selected Job Specification Negative PG Rating is greater than actual for unit " & common.Windows(i).VisualIndicator & ".", common)
            End If
        Next

        'Check for HallMark Groupings
        boolIsTrue = False
        ' Skipped entirely when no client info or groupings are loaded.
        If clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing Then
            For Each currentClientGroup In clientInfo.Groupings
                If currentClientGroup.IntegrationID = "HMRK" Then
                    ' Exit For leaves only this window loop, and the grouping loop keeps going;
                    ' the flag stays set, so the note is still added once after all groupings.
                    For intWindowIndex = 0 To common.Windows.Count - 1
                        strGrilleAppStyleBackendValue = CSSharedFunctions.GetGrilleAppBackEndValue(common.Windows(intWindowIndex).Grilleapp)
                        ' Matches a complete unit that is not a sash kit and has no
                        ' true-divided-lite grille style.
                        If CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWindowIndex), "Unit", "Unit Type") = "Complete Unit" And Not CSSharedFunctions.CC_IsSashKit(common.Windows(intWindowIndex)) = True And strGrilleAppStyleBackendValue <> "True Divided Lites" Then
                            boolIsTrue = True
                            Exit For
                        End If
                    Next
                End If
            Next
            If boolIsTrue Then
                AddWindowLimitation_ManufacturerNote("Hallmark Labels required for all approved product.", common)
            End If
        End If


        boolIsTrue = False
        For i As Integer = 0 To common.Windows.Count - 1
            ' Reset per window so a window with no Performance group or no R&D test question keeps
            ' "N/A" and is never flagged.
            strRNDTestNumber = "N/A"
            strPerformanceNumber = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Performance", "Performance")
            currentQuestionGroup = common.Windows(i).QuestionGroups("Performance")
            If Not currentQuestionGroup Is Nothing Then
                Dim AvailableTestReport As Question = currentQuestionGroup.Questions("R&D Test No.")
                If AvailableTestReport IsNot Nothing Then
                    strRNDTestNumber = AvailableTestReport.CurrentStringValue

                    ' Only performance options other than the standard, non-impact, commercial or
                    ' empty values need a test report; for example a non-standard option with an
                    ' empty test number raises the note and stops the loop.
                    If strPerformanceNumber <> "Standard Performance" And strPerformanceNumber <> "Non-Impact" And strPerformanceNumber <> "Commercial Performance" And strPerformanceNumber <> "" Then
                        If strRNDTestNumber = "N/A" Or strRNDTestNumber = "" Then
                            boolIsTrue = True
                            Exit For
                        End If
                    End If

                End If
            End If
        Next
        If boolIsTrue = True Then
            AddWindowLimitation_ManufacturerNote("A matching test report for selected performance option and unit could not be found.  Please confirm availability and pricing with Milenix.", common)
        End If


        'Teutonic Series Performance and Ratings - Fixed Frame
        boolIsTrue = False
        For i As Integer = 0 To common.Windows.Count - 1
            strPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Performance", "Performance")

            frame4500Fixed = CSSharedFunctions.CC_Is4500Fixed(common.Windows(i))

            ' Series comes from the first window, but the fixed-frame and "Blast" performance
            ' checks are made per window.
            If strUnitSeries = "Teutonic Series" And frame4500Fixed = True And strPerformance.Contains("Blast") Then
                boolIsTrue = True
                Exit For
            End If
        Next
        If boolIsTrue = True Then
            AddWindowLimitation_ManufacturerNote("Fixed frame is installed with the frame nosing and laminate glass pane to the interior.", common)
        End If

        'Display Design Pressure Values for Individual Units
        boolIsTrue = False
        For i As Integer = 0 To common.Windows.Count - 1
            strDesiredPGRating = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Performance", "Specify Desired PG Rating")
            strDisplayCurrentPGInfo = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Performance", "Display Current PG Rating Info.")


            ' Triggers when a desired PG rating is given (anything but "No" or empty) or current
            ' PG info display is "Yes"; one such window is enough.
            If (strDesiredPGRating <> "No" And strDesiredPGRating <> "") Or strDisplayCurrentPGInfo = "Yes" Then
                boolIsTrue = True
                Exit For
            End If

        Next
        If boolIsTrue = True Then
            AddWindowLimitation_ManufacturerNote("Calculated Design Pressure values of individual units will be verified upon order to Milenix.  Overall Performance Grade of mulls/assemblies may/will be less than computed values of individual units and will also be determined upon order to Milenix.", common)
        End If


        'NFRC - Constuction Vent/Sash and NFRC Labeled
        boolCheckLimits = False
        boolIsTrue = False
        ' Runs only when the first window's unit type is sash only.
        If strUnitType = "Sash Only" Then
            For i As Integer = 0 To common.Windows.Count - 1
                ' Cleared per window so only this window's CPD value decides whether it matches.
                strKBCDiscountMainExtension = ""

                For IndexDef As Integer = 0 To common.Windows(i).PerformanceRatingValues.Count - 1

                    Dim perfRatingValue As PerformanceRatingValue = common.Windows(i).PerformanceRatingValues(IndexDef)

                    If perfRatingValue IsNot Nothing Then
                        If perfRatingValue.DefinitionBackendName = "CPD" Then

                            ' A CPD rating counts as present when its display text is neither
                            ' empty nor "-"; for example "0.30" matches, "-" does not.
                            If perfRatingValue.DisplayTextValue <> "" And perfRatingValue.DisplayTextValue <> "-" Then
                                'Construction Vent/Sash and NFRC Labeled
                                strKBCDiscountMainExtension = "Construction Sash cannot be NFRC Labeled, Label valid only if going into the configured Milenix Frame"
                            End If

                        End If
                    End If
                Next

                If strKBCDiscountMainExtension <> "" Then
                    boolIsTrue = True
                End If
                ' Once any window matches, boolIsTrue stays True, and boolCheckLimits makes sure
                ' the note is added only at the first matching window.
                If boolIsTrue And boolCheckLimits = False Then
                    boolCheckLimits = True
                    AddWindowLimitation_ManufacturerNote(strKBCDiscountMainExtension, common)
                End If
            Next
        End If

        'High Performence if not available due to size, then dont show High Performence

        boolCheckLimits = False
        boolIsTrue = False
        For intIndex = 0 To common.Windows.Count - 1

            strPerformanceTestingTypeMainExtension = ""

            casementUnit = CSSharedFunctions.CC_IsCasement(common.Windows(intIndex))
            awningUnit = CSSharedFunctions.CC_IsAwning(common.Windows(intIndex))
            picUnit = CSSharedFunctions.CC_IsCasementAwningPicture(common.Windows(intIndex))
            transomUnit = CSSharedFunctions.CC_IsCasementAwningTransom(common.Windows(intIndex))
            is706AvailableHighPerformance = CSSharedFunctions.CC_Is706AvailableHP(common.Windows(intIndex))

            strPerformanceOptions = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intIndex), "Performance", "Performance")
            strUnitModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intIndex), "Unit", "Model")
            strFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intIndex), "Unit", "Frame Type")

            ' Only casement, awning, picture or transom units in the series named here are
            ' checked, and only when every window has valid dimensions.
            If (casementUnit Or awningUnit Or picUnit Or transomUnit) And common.Windows(intIndex).SeriesName.ToString = "Ultra Series" And Not HasInvalidDimensions Then
                ' Limited to crank-out model variants whose frame type is not direct set.
                If (strUnitModel = "Crank Out" Or strUnitModel = "Match Crank Out Profile" Or strUnitModel.Contains("EP Crank Out")) And Not strFrameType.Contains("Direct Set") Then
                    ' Flags a window where High Performance is chosen but CC_Is706AvailableHP
                    ' returns False for that window.
                    If is706AvailableHighPerformance = False And strPerformanceOptions.Contains("High Performance") Then
                        strPerformanceTestingTypeMainExtension = "High Performance option is not available - Selected size already meets maximum performance"
                        boolIsTrue = True
                    End If

                    ' Sent through AddWindowLimitation_Hard instead of the manufacturer-note
                    ' method used above, and added once at the first flagged window.
                    If boolIsTrue And boolCheckLimits = False Then
                        boolCheckLimits = True

                        AddWindowLimitation_Hard(strPerformanceTestingTypeMainExtension, common)
                    End If

                End If
            End If
        Next

        'Not to show Performance Testing Null 'Project Requires On-Site Performance Testing'
        boolCheckLimits = False
        boolIsTrue = False
        For intIndex = 0 To common.Windows.Count - 1

            strPerformanceTestingMainExtension = ""

            ' The extension variable is reused here to hold the on-site testing answer rather than
            ' a message.
            strPerformanceTestingTypeMainExtension = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intIndex), "Performance", "Project Requires On-Site Performance Testing")

            ' "Select Option" is the answer left unchosen, so the first such window adds one hard
            ' limitation asking for a choice.
            If strPerformanceTestingTypeMainExtension = "Select Option" Then
                strPerformanceTestingMainExtension = "Please indicate if Project Requires On-Site Performance Testing."
                boolIsTrue = True
            End If
            If boolIsTrue And boolCheckLimits = False Then
                boolCheckLimits = True
                AddWindowLimitation_Hard(strPerformanceTestingMainExtension, common)
            End If
        Next

    End Sub

#End Region

End Class
