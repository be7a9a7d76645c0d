' Answers named queries about window configurations for rule evaluation. The CustomCondition_*
' functions adapt a grille app, a wrapping or a common to the per-window CustomCondition.
' CustomString maps a function name to a helper that builds a text value from question answers,
' usually through GetQuestionCurrentBackEndValue. It returns an empty string when the name is
' unknown or a required window is missing. Option Strict Off lets the PG rating code assign answer
' strings straight to Single variables; non-numeric text would raise a conversion error there.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System

Imports ZALDETIA.Interface
Imports ZALDETIA.WindowLibrary
Imports ZALDETIA.ImportExportParadigm

Imports ZALDETIA.DataServices
Imports TormeVex
Imports System.Linq
Imports ZALDETIA.UserLibrary
Imports WeltaRia

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' A grille app is judged by the single window it belongs to, so the condition is evaluated
    ''' once against oGA.Window.
    ''' </summary>
    Public Shared Function CustomCondition_GrilleApp(ByVal FunctionName As String, ByVal oGA As AGrilleApp) As Boolean

        CustomCondition_GrilleApp = CustomCondition(FunctionName, oGA.Window)


    End Function


    ''' <summary>
    ''' Stops at the first window for which the condition holds, so a True result means at least one
    ''' window matches. With no windows the loop never runs and the function keeps its default value
    ''' of False.
    ''' </summary>
    Public Shared Function CustomCondition_Wrapping(ByVal FunctionName As String, ByVal oWrap As AVSAWrapping) As Boolean

        For Each oWindow As Window In oWrap.Windows
            CustomCondition_Wrapping = CustomCondition(FunctionName, oWindow)

            If CustomCondition_Wrapping = True Then Exit For
        Next

    End Function

    ''' <summary>
    ''' Same any-window rule as the wrapping version: the first True ends the loop, and an empty
    ''' Windows collection yields False.
    ''' </summary>
    Public Shared Function CustomCondition_Common(ByVal FunctionName As String, ByVal oCommon As VSACommon) As Boolean

        For Each oWindow As Window In oCommon.Windows
            CustomCondition_Common = CustomCondition(FunctionName, oWindow)
            If CustomCondition_Common = True Then Exit For
        Next

    End Function

    ''' <summary>
    ''' Returns False when the value already equals a visible standard answer, so True means the
    ''' size is non-standard. Hidden answers are ignored, and an empty answer list gives True. The
    ''' Single comparison is exact, so 36.0 matches an answer of 36 but 35.99 does not.
    ''' </summary>
    Private Shared Function ValidateCustomSize(ByVal oStandardDim As Dimension, ByVal sValue As Single) As Boolean
        For Each oAns As Answer In oStandardDim.Answers
            If oAns.Visible = True And oAns.FloatValue = sValue Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Most cases need oWindow; when it is Nothing they fall through the Select and reach the final
    ''' empty-string return. Cases without that guard pass oWindow on unchanged, and their helpers
    ''' must cope with Nothing.
    ''' </summary>
    Public Shared Function CustomString(ByVal FunctionName As String, Optional ByVal oCommon As VSACommon = Nothing, Optional ByVal oWindow As Window = Nothing) As String

        ' Only the floor sill case uses this, because it rewrites the helper's result before
        ' returning it.
        Dim sReturn As String

        Select Case FunctionName
            Case "ReturnSashSize"
                If Not oWindow Is Nothing Then
                    Return DetermineSashSize(oWindow)
                End If

            Case "ReturnSubUnitTypeGroupID"
                If Not oWindow Is Nothing Then
                    Return GetSubUnitTypeGroupID(oWindow)
                End If

            Case "Return15DigitScreenPart"
                If Not oWindow Is Nothing Then
                    Return Get15DigitScreenPartNumber(oCommon, oWindow, "Screen")
                End If
            Case "Return15DigitScreenPart2"
                If Not oWindow Is Nothing Then
                    Return Get15DigitScreenPartNumber(oCommon, oWindow, "Screen2")
                End If
            Case "ReturnScreenProductCode"
                If Not oWindow Is Nothing Then
                    Return GetScreenProductCode(oCommon, oWindow, "Screen")
                End If
            Case "ReturnScreenProductCode2"
                If Not oWindow Is Nothing Then
                    Return GetScreenProductCode(oCommon, oWindow, "Screen2")
                End If
            Case "ReturnScreenColor"
                If Not oWindow Is Nothing Then
                    Return GetScreenColor(oWindow)
                End If
            Case "ReturnProductTreeName"
                If Not oWindow Is Nothing Then
                    Return GetProductTreeName(oWindow)
                End If
            Case "ReturnCreatedProductType"
                If Not oWindow Is Nothing Then
                    Return GetCreatedProductType(oWindow)
                End If
            Case "ReturnWindowProductName"
                If Not oWindow Is Nothing Then
                    Return GetWindowProductName(oWindow)
                End If
            Case "ReturnRadiusSashMaterial"
                If Not oWindow Is Nothing Then
                    Return GetRadiusSashMaterial(oWindow, "SashMaterial")
                End If
            Case "ReturnRadiusFrameMaterial"
                If Not oWindow Is Nothing Then
                    Return GetRadiusSashMaterial(oWindow, "FrameMaterial")
                End If
            ' Hinging is reported only for lift-and-slide or multi-slide units; any other unit
            ' type falls through to the empty result.
            Case "ReturnLSUnitHinging"
                If Not oWindow Is Nothing Then
                    If CC_IsLiftandSlide(oWindow) Or CC_IsMultiSlide(oWindow) Then
                        Return GetLSUnitHinging(oWindow)
                    End If
                End If
            Case "ReturnLSPanelType"
                If Not oWindow Is Nothing Then
                    Return GetLSPanelType(oWindow)
                End If
            Case "ReturnLSPrimaryPanelName_Test"
                If Not oWindow Is Nothing Then
                    Return GetLSPrimaryPanelSubUnitName_Test(oWindow)
                End If
            Case "ReturnComponentLookup"
                If Not oWindow Is Nothing Then
                    Return ComponentLookUpString(oWindow)
                End If
            ' The four ComponentPartsNeeded cases differ only in the part slot tag; each passes
            ' Nothing as the first argument.
            Case "ReturnComponentPartsNeeded1"
                If Not oWindow Is Nothing Then
                    Return ComponentPartsNeeded(Nothing, oWindow, "Part1")
                End If
            Case "ReturnComponentPartsNeeded2"
                If Not oWindow Is Nothing Then
                    Return ComponentPartsNeeded(Nothing, oWindow, "Part2")
                End If
            Case "ReturnComponentPartsNeeded3"
                If Not oWindow Is Nothing Then
                    Return ComponentPartsNeeded(Nothing, oWindow, "Part3")
                End If
            Case "ReturnComponentPartsNeeded4"
                If Not oWindow Is Nothing Then
                    Return ComponentPartsNeeded(Nothing, oWindow, "Part4")
                End If
            ' Although the guard checks oWindow, only oCommon is handed to ExportCode.
            Case "ReturnExportCode"
                If Not oWindow Is Nothing Then

                    Return ExportCode(oCommon)

                End If
            Case "GetDoorSillFromWindowOrWrap"
                ' Wrap-level answer with a per-window mirrored override; see
                ' ReturnMirroredQAFromWindowOrWrap for which value wins.
                Return ReturnMirroredQAFromWindowOrWrap(oWindow, "Casing-Jambs-Trim", "Door Sill", "Unit", "Mirrored Door Sill")

            Case "MirroredDoorSill"
                Return ReturnMirroredQAFromWindow(oWindow, "Unit", "Mirrored Door Sill")

            Case "GetFloorSillFromWindowOrWrap"

                sReturn = ReturnMirroredQAFromWindowOrWrap(oWindow, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", "Unit", "Mirrored Floor Sill on Bottommost Window(s)")

                ' The helper can hand back Nothing when it takes the window value, so the check
                ' comes before Contains. The rewrite changes a 2 1/8" size to 2 1/4" and leaves
                ' the rest of the text untouched.
                If sReturn IsNot Nothing Then
                    If sReturn.Contains("2 1/8""") Then
                        sReturn = Replace(sReturn, "2 1/8""", "2 1/4""")
                    End If
                End If

                Return sReturn
            Case "MirroredFloorSill"
                Return ReturnMirroredQAFromWindow(oWindow, "Unit", "Mirrored Floor Sill on Bottommost Window(s)")


            Case "GetJambDepthFromWindowOrWrap"
                Return ReturnMirroredQAFromWindowOrWrap(oWindow, "Casing-Jambs-Trim", "Jamb Depth", "Unit", "Mirrored Jamb Depth")

            Case "MirroredJambDepth"
                Return ReturnMirroredQAFromWindow(oWindow, "Unit", "Mirrored Jamb Depth")

            Case "GetFlushInteriorLookFromWindowOrWrap"
                Return ReturnMirroredQAFromWindowOrWrap(oWindow, "Casing-Jambs-Trim", "Flush Interior Look", "Unit", "Mirrored Flush Interior Look")

            Case "MirroredFlushInteriorLook"
                Return ReturnMirroredQAFromWindow(oWindow, "Unit", "Mirrored Flush Interior Look")

            Case "ReturnUserTimeStamp"
                If Not oWindow Is Nothing Then

                    Return UserTimeStamp(oWindow.LibraryObject)
                End If

            ' Scans the client's groupings in order and returns the first one whose ID is among
            ' the five listed zones. When client info or groupings are missing, or nothing
            ' matches, the zone defaults to FORGENT-IP30.
            Case "ReturnForgentImpactPriceZone"
                If Not IsNothing(oWindow) Then
                    If oWindow.clientInfo IsNot Nothing AndAlso oWindow.clientInfo.Groupings IsNot Nothing Then
                        For Each oGroup As CommonLibrary.ClientGrouping In oWindow.clientInfo.Groupings
                            Select Case oGroup.IntegrationID
                                Case "FORGENT-IP10", "FORGENT-IP15", "FORGENT-IP20", "FORGENT-IP25", "FORGENT-IP30"
                                    Return oGroup.IntegrationID.ToString
                            End Select
                        Next
                    End If
                    Return "FORGENT-IP30"
                End If

            ' The unsuffixed name uses the older wood routine, while the Frame, Sash and Glass
            ' variants pass a section tag to the newer one. Vinyl units take the same vinyl
            ' routine in all four cases.
            Case "ReturnProductSequenceCode"
                If Not oWindow Is Nothing Then
                    If CC_IsVinyl(oWindow) Then
                        Return ReturnProductSequenceCode_Vinyl(oCommon, oWindow)
                    Else
                        Return ReturnProductSequenceCode_Wood_OLD(oCommon, oWindow)
                    End If
                End If

            Case "ReturnProductSequenceCodeFrame"
                If Not oWindow Is Nothing Then
                    If CC_IsVinyl(oWindow) Then
                        Return ReturnProductSequenceCode_Vinyl(oCommon, oWindow)
                    Else
                        Return ReturnProductSequenceCode_Wood(oCommon, oWindow, "Frame")
                    End If
                End If
            Case "ReturnProductSequenceCodeSash"
                If Not oWindow Is Nothing Then
                    If CC_IsVinyl(oWindow) Then
                        Return ReturnProductSequenceCode_Vinyl(oCommon, oWindow)
                    Else
                        Return ReturnProductSequenceCode_Wood(oCommon, oWindow, "Sash")
                    End If
                End If
            Case "ReturnProductSequenceCodeGlass"
                If Not oWindow Is Nothing Then
                    If CC_IsVinyl(oWindow) Then
                        Return ReturnProductSequenceCode_Vinyl(oCommon, oWindow)
                    Else
                        Return ReturnProductSequenceCode_Wood(oCommon, oWindow, "Glass")
                    End If
                End If
            ' This case skips the vinyl test and always uses the wood routine.
            Case "ReturnProductSequenceCodeStandAloneComponentParts"
                If Not oWindow Is Nothing Then
                    Return ReturnProductSequenceCode_Wood(oCommon, oWindow, "Stand Alone Component Parts")
                End If
            ' The three names share one helper, and FunctionName is passed through so that helper
            ' can choose the format.
            Case "ReturnUnitDesignation", "ReturnUnitDesignation_Short", "ReturnUnitDesignation_CommonFrame"

                Return GetUnitDesignation(oWindow, FunctionName)

            Case "ReturnPleatedRetractableSlidingScreenType"
                If Not oWindow Is Nothing Then

                    ' The screen answer is read from this window, but the door or window type test
                    ' runs on its parent window.
                    Dim oParentWindow As AWindow = GetParentWindow(oWindow)

                    Dim sPRSPartType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)
                    If sPRSPartType.Contains("Pleated Retractable Sliding Screen") Then
                        ' Brio T-Kit is returned only when both conditions hold; otherwise the
                        ' case falls through to the empty result.
                        If CC_IsFoldingDoorOrWindow(oParentWindow) Or CC_IsMultiSlide(oParentWindow) Then
                            Return "Brio T-Kit"
                        End If
                    End If
                End If


            Case "CalculateGlassOverallThickness"
                If Not oWindow Is Nothing Then
                    Return ComputeGlassOverallThickness(oWindow)
                End If
            Case "CalculateGlassBaseThickness"
                If Not oWindow Is Nothing Then
                    Return ComputeGlassBaseThickness(oWindow)
                End If
            Case "CalculateStandardUnitGlassBaseThickness"
                If Not oWindow Is Nothing Then
                    Return ComputeStandardUnitGlassBaseThickness(oWindow)
                End If
            Case "ReturnPDLBarTapeColor"
                Return ReturnPDLBarTapeColor(oWindow)

            Case "ReturnProfileDescription"
                Return ReturnProfileDescription(oCommon, oWindow)

            Case "ReturnJobSpecificationPGRatingOverage"
                Return ReturnJobSpecificationPGRatingOverage(oWindow)

            Case "ReturnCGIInspireVendoStatus"
                If Not oWindow Is Nothing Then
                    Return CGIInspireVendoStatus(oWindow)
                End If
            Case Else

        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Walks up to the top-level window and reports a status string. Inspire units start as
    ''' INCOMPLETE and become CONFIG_COMPLETE once the fenced yard question is answered Yes or No.
    ''' Any answered size, width or height outside the accepted values then overrides this with
    ''' INELIGIBLE. Other units are MEASURE_COMPLETE only when the site verification answer is
    ''' exactly Yes, and MEASURE_INELIGIBLE otherwise.
    ''' </summary>
    Private Shared Function CGIInspireVendoStatus(owindow As AWindow) As String


        Dim oTopwindow As Window = owindow
        ' The loop climbs ParentWindow links until it reaches the root, so every question below is
        ' read from the outermost unit.
        While oTopwindow.ParentWindow IsNot Nothing
            oTopwindow = oTopwindow.ParentWindow
        End While

        Dim sReturn As String = ""

        If CustomCondition("IsInspire", oTopwindow) = True Then
            sReturn = "INCOMPLETE"
            Dim sVinylPetDoorSize As String = GetQuestionCurrentBackEndValue(oTopwindow, "myQ Pet Portal", "What size is your pooch?", True)
            Dim sVinylDoorUnitWidth As String = GetQuestionCurrentBackEndValue(oTopwindow, "myQ Pet Portal", "How wide is the door you are replacing? (round up)", True)
            Dim sVinylDoorUnitHeigh As String = GetQuestionCurrentBackEndValue(oTopwindow, "myQ Pet Portal", "How tall is the door you are replacing?", True)
            Dim sFencedYardReport As String = GetQuestionCurrentBackEndValue(oTopwindow, "myQ Pet Portal", "Do you have an invisible or physical fenced yard?", True)
            If sFencedYardReport = "Yes" Or sFencedYardReport = "No" Then sReturn = "CONFIG_COMPLETE"


            ' The eligibility checks come after the completeness check, so they win. For example,
            ' a width of 32" with the fenced yard answered Yes still returns INELIGIBLE.
            ' Unanswered or blank values never disqualify.
            If sVinylPetDoorSize <> "Between 10 - 90 lbs" And sVinylPetDoorSize <> "Unanswered" And sVinylPetDoorSize <> "" Then
                sReturn = "INELIGIBLE"
            End If

            If sVinylDoorUnitWidth <> "36""" And sVinylDoorUnitWidth <> "Unanswered" And sVinylDoorUnitWidth <> "" Then
                sReturn = "INELIGIBLE"
            End If

            If sVinylDoorUnitHeigh <> "6' 8""" And sVinylDoorUnitHeigh <> "8' 0""" And sVinylDoorUnitHeigh <> "Unanswered" And sVinylDoorUnitHeigh <> "" Then
                sReturn = "INELIGIBLE"
            End If

        Else
            sReturn = "MEASURE_COMPLETE"
            ' Any answer other than exactly Yes, including blank, counts as ineligible.
            Dim sMeasureCheck As String = GetQuestionCurrentBackEndValue(oTopwindow, "myQ Pet Portal Site Verification", "Measurements eligible?", True)
            If sMeasureCheck <> "Yes" Then sReturn = "MEASURE_INELIGIBLE"


        End If

        Return sReturn

    End Function

    ''' <summary>
    ''' Returns a space-separated list naming which job-specified PG ratings exceed the unit's
    ''' calculated ones, such as "Overall Negative ". It returns an empty string unless the entry
    ''' method contains "Specify by".
    ''' </summary>
    Private Shared Function ReturnJobSpecificationPGRatingOverage(oWindow As AWindow) As String

        Dim Result As String = ""


        Dim sPGRatingEntryMethod As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Job Specification PG Rating Entry", True)
        If sPGRatingEntryMethod.Contains("Specify by") Then

            ' -99 marks a calculated rating that was not found; the comparisons below skip any
            ' rating still at that value.
            Dim fLogoPGRating As Single = -99
            Dim fLogoPositivePGRating As Single = -99
            Dim fLogoNegativePGRating As Single = -99
            ' Job-specified ratings default to 0 when their answer is blank.
            Dim fInputPGRating As Single = 0
            Dim fInputPostivePGRating As Single = 0
            Dim fInputNegativePGRating As Single = 0

            If oWindow.QuestionGroups("Performance") IsNot Nothing AndAlso oWindow.QuestionGroups("Performance").Questions("Original Current Calculated PG Rating") IsNot Nothing Then
                fLogoPGRating = oWindow.QuestionGroups("Performance").Questions("Original Current Calculated PG Rating").CurrentFloatValue
            End If

            If oWindow.QuestionGroups("Performance") IsNot Nothing AndAlso oWindow.QuestionGroups("Performance").Questions("Original Current Calculated Overall PG Rating") IsNot Nothing Then
                Dim sLogoPGRating = oWindow.QuestionGroups("Performance").Questions("Original Current Calculated Overall PG Rating").CurrentStringValue

                If sLogoPGRating <> "" And sLogoPGRating <> "N/A" Then

                    ' Signs are stripped before splitting. For example, "+50/-50" becomes "50/50",
                    ' which splits into positive 50 and negative 50.
                    sLogoPGRating = sLogoPGRating.Replace("+", "").Replace("-", "")
                    Dim holdSingleArray As String() = VB.Split(sLogoPGRating, "/")

                    ' Both tests pass only when a slash is present, so a single value such as "50"
                    ' leaves both split ratings at -99.
                    If UBound(holdSingleArray) > 0 Then fLogoPositivePGRating = VB.Trim(holdSingleArray(0))
                    If UBound(holdSingleArray) >= 1 Then fLogoNegativePGRating = VB.Trim(holdSingleArray(1))

                End If

            End If

            Dim sInputPGRating = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Job Specification Overall PG Rating", True)
            ' Option Strict Off turns the answer text into a Single here; non-numeric text would
            ' throw.
            If sInputPGRating <> "" Then fInputPGRating = sInputPGRating

            Dim sInputPostivePGRating = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Job Specification Positive PG Rating", True)
            If sInputPostivePGRating <> "" Then fInputPostivePGRating = sInputPostivePGRating

            Dim sInputNegativePGRating = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Job Specification Negative PG Rating", True)
            If sInputNegativePGRating <> "" Then fInputNegativePGRating = sInputNegativePGRating


            ' Example: a calculated overall rating of 50 and a job value of 60 adds "Overall ". A
            ' calculated rating left at -99 never adds its label, whatever the job value is.
            If fInputPGRating > fLogoPGRating And fLogoPGRating > -99 Then Result = Result & "Overall "
            If fInputPostivePGRating > fLogoPositivePGRating And fLogoPositivePGRating > -99 Then Result = Result & "Positive "
            If fInputNegativePGRating > fLogoNegativePGRating And fLogoNegativePGRating > -99 Then Result = Result & "Negative "

        End If

        Return Result

    End Function

    ''' <summary>
    ''' Uses an explicit Screen Color answer when there is one. When that answer is blank and all
    ''' exterior colors are matched, a non-wood screen takes the exterior color, translated into
    ''' screen color names. A wood screen with matched interior colors takes the interior color
    ''' instead.
    ''' </summary>
    Private Shared Function GetScreenColor(oWindow As AWindow) As String

        Dim sExteriorColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color", True)

        Dim sMatchAllExteriorColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Match All Exterior Colors", True)
        Dim sExteriorDisplayColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)

        Dim sMatchAllInteriorColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Match All Interior Colors", True)
        Dim sInteriorDisplayColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color", True)

        Dim bIsWoodScreen As Boolean = CC_IsWoodScreen(oWindow)

        If sExteriorColor = "" And sMatchAllExteriorColor = "Yes" And sExteriorDisplayColor <> "" And bIsWoodScreen = False Then


            ' Exterior color names are translated into screen color names: Midnight or Onyx
            ' becomes Coal Black, Ultra Pure White or Cloud becomes White, Sahara becomes Sand and
            ' Bronze becomes Truffle. Any other color passes through unchanged.
            If sExteriorDisplayColor = "Midnight" Or sExteriorDisplayColor = "Onyx" Then
                sExteriorColor = "Coal Black"
            ElseIf sExteriorDisplayColor = "Ultra Pure White" Or sExteriorDisplayColor = "Cloud" Then
                sExteriorColor = "White"
            ElseIf sExteriorDisplayColor = "Sahara" Then
                sExteriorColor = "Sand"
            ElseIf sExteriorDisplayColor = "Bronze" Then
                sExteriorColor = "Truffle"
            Else
                sExteriorColor = sExteriorDisplayColor
            End If

        ElseIf sExteriorColor = "" And sMatchAllInteriorColor = "Yes" And sInteriorDisplayColor <> "" And bIsWoodScreen = True Then
            sExteriorColor = sInteriorDisplayColor

        End If

        Return sExteriorColor

    End Function

    ''' <summary>
    ''' Combines a wrapping-level answer with the window's mirrored copy of it. If oWindow is
    ''' Nothing, the result is an empty string.
    ''' </summary>
    Private Shared Function ReturnMirroredQAFromWindowOrWrap(oWindow As AWindow, strWrappingQG As String, strWrappingQ As String, strWindowQG As String, strWindowQ As String) As String


        Dim sReturn As String = ""
        Dim sWindowReturn As String

        If Not oWindow Is Nothing Then

            ' The wrapping question is read from the window's parent wrapping, not from the window
            ' itself.
            sReturn = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, strWrappingQG, strWrappingQ, True)
            sWindowReturn = ReturnMirroredQAFromWindow(oWindow, strWindowQG, strWindowQ)

            ' This reduces to the rule that a non-empty window answer always wins and the wrap
            ' answer is used otherwise. For example, wrap "4 9/16"" with a blank window answer
            ' gives "4 9/16"", while a window answer of "6 9/16"" replaces it. If both are empty,
            ' the window value is returned, which may be Nothing.
            If Len(sReturn) = 0 OrElse (Len(sWindowReturn) > 0 AndAlso sReturn <> sWindowReturn) Then
                sReturn = sWindowReturn
            End If

        End If

        Return sReturn

    End Function
End Class
