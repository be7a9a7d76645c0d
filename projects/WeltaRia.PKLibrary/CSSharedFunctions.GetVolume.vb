' Estimates a unit's wrapping volume and looks up glass lead times in days. GetVolume scans every
' opening's answers into unit-wide flags and gets the overall bounding width and height from
' GetVolume_GetOverallSizes. It then reads the jamb depth from the first opening's parent wrapping
' and picks exactly one volume formula. GetGlassLeadtimeValue reads glass answers from the window
' and its glass sub-unit, and a positive vendor quote takes priority. Otherwise it picks days from
' a vinyl or a non-vinyl table, adjusts them for LeadTimeType and returns either the rush or the
' standard figure. Option Strict Off allows the implicit conversions used below, such as assigning
' Single or String values to Integer lead times.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Paradigm = WeltaRia
Imports WinLib = ZALDETIA.WindowClassLibrary
Imports ZALDETIA.PKLibrary.CommonLibrary

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "CALCULATIONS"

#Region "Volume"
	'****************************************************************************************************
	'GetVolume - Finds the wrapping dimension of the unit in ratio to a 4x4 wood frame of the same dimension
	'****************************************************************************************************
	Private Shared Function GetVolume(ByVal SourceCommon As Paradigm.AVSACommon) As Single
		' rVal starts at 0, so a unit with no openings, or one that matches no formula below, gets
		' a volume of 0.
		Dim rVal, tWidth, tDepth As Single
		Dim tUnit, tJambDepth As String
		Dim tAmt As Double
		Dim bMulti, bBay, bVinyl, bSliding, bPocket, bDoor As Boolean
		Dim bHasFins, bHasSashKit, btESP, btESU, bSlidingRecord As Boolean

		If SourceCommon.Windows.Count = 0 Then Return rVal

		rVal = 0
		bHasFins = False
		btESP = False
		btESU = False
		bDoor = False
		bMulti = False
		bSliding = False
		bBay = False
		bVinyl = False
		bHasSashKit = False
		bPocket = False
		bSlidingRecord = False

		' Gather initial info	
        
		' Get the total Width and Depth of the unit
		GetVolume_GetOverallSizes(SourceCommon, tWidth, tDepth)
		' Each flag is only ever set to True inside the loop, so one matching opening sets it for
		' the whole unit. Different openings can also set competing flags, such as bHasFins and
		' btESP, at the same time.
		For i As Integer = 0 To SourceCommon.Windows.Count - 1
            tUnit = GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Unit", "Unit Type", True, "")
            ' Field service openings are classified by their Replacement Item answer instead of
            ' Unit Type.
            If CC_IsFieldService(SourceCommon.Windows(i)) Then
                tUnit = GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Unit", "Replacement Item", True, "")
            End If
            
            ' Get wrapper thickness
			If tUnit = "Complete Unit" Or tUnit = "Frame Only" Or tUnit = "" Then
				bHasFins = True
			ElseIf tUnit = "Sash Only" Or tUnit = "Glass Only" Or tUnit = "Combination Only" Or tUnit = "Grille Only" Then
				btESP = True
			Else
				btESU = True
			End If
			
			' Bay or not
			If CC_IsDoubleHungBay(SourceCommon.Windows(i)) Or CC_IsSingleHungBay(SourceCommon.Windows(i)) Or CC_IsCasementBay(SourceCommon.Windows(i)) Or CC_IsCasementBow(SourceCommon.Windows(i)) Then bBay = True
			
			'Wrapping dimensions for entry doors exceptions
			If CC_IsExteriorDoor(SourceCommon.Windows(i)) Then bDoor = True
			
			'Wrapping dimensions for sliding doors exceptions
			If CC_IsSlidingDoor(SourceCommon.Windows(i)) Then
				bSliding = True
				' A Frame Assembly answer containing "Setup" raises bSlidingRecord, which picks
				' the 1.4 factor instead of 1.25 for single sliding or multislide units.
				If GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Unit", "Frame Assembly", True, "").Contains("Setup") Then bSlidingRecord = True
			End If
			
			'Higher volume for Vinyl units
			If CC_IsVinyl(SourceCommon.Windows(i)) Then bVinyl = True
			
			' Sash Kit
			If CC_IsSashKit(SourceCommon.Windows(i)) Then bHasSashKit = True
			
			'Exterior Pocket Windows
			If CC_IsPocketWindow(SourceCommon.Windows(i)) Then bPocket = True
			
			'Welded MultiSlide 
			If CC_IsMultiSlide(SourceCommon.Windows(i)) Then
				bMulti = True
				If GetQuestionCurrentBackEndValue(SourceCommon.Windows(i), "Unit", "Frame Assembly", True, "").Contains("Setup") Then bSlidingRecord = True
			End If
		Next i


		' Since this depends on trim, just look at the first opening
		tJambDepth = ""
		' Non-multislide units read Jamb Depth, and an answer of "Other" is replaced by the
		' free-entry Other Jamb Depth. Multislide units read Finished Jamb Depth through null
		' checks at each level, and if any level is missing, tJambDepth stays blank.
		If Not bMulti Then
			tJambDepth = GetQuestionCurrentBackEndValue(CType(SourceCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")
			If tJambDepth = "Other" Then tJambDepth = GetQuestionCurrentBackEndValue(CType(SourceCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Other Jamb Depth", True, "")
		Else
			If Not SourceCommon Is Nothing Then
				If Not SourceCommon.Windows(0) Is Nothing Then
					If Not SourceCommon.Windows(0).ParentWrapping Is Nothing Then
						If Not SourceCommon.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim") Is Nothing Then
							If Not SourceCommon.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Finished Jamb Depth") Is Nothing Then
								tJambDepth = SourceCommon.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Finished Jamb Depth").CurrentStringValue
							End If
						End If
					End If
				End If
			End If
		End If

		' The jamb-depth formulas run only when a depth was found and some opening is a complete
		' unit or frame. Dividing cubic inches by 1728 (12 cubed) gives cubic feet, and tDepth
		' holds the overall height returned by GetVolume_GetOverallSizes.
		If Not tJambDepth = "" And bHasFins Then
			tAmt = CommonConstants.Frac2Num(tJambDepth)
			If bBay Then
				' Any bay or bow opening gives a flat 200, whatever the size.
				rVal = 200
			ElseIf bDoor And SourceCommon.Windows.Count = 1 And Not bVinyl Then
				' This applies to a single non-vinyl entry door, with no 1.5 added to the depth.
				' Example: 36 x 80 with depth 4.5 gives 36*80*4.5/1728 = 7.5, times 1.6 = 12.
				rVal = tWidth * tDepth * tAmt/1728 * 1.6
			ElseIf (bSliding Or bMulti) And SourceCommon.Windows.Count = 1 And Not bVinyl Then
				' This applies only when the unit is one non-vinyl sliding door or multislide
				' opening. The Setup variant scales by 1.4 and the rest by 1.25.
				If bSlidingRecord Then
					rVal = tWidth * tDepth * tAmt/1728 * 1.4
				Else
					rVal = tWidth * tDepth * tAmt/1728 * 1.25
				End If
			Else
				' Both dimensions must fit a tier. Example: 36 x 60 with depth 4.5 misses the 48
				' tier, fits the 72 tier and gives 36*60*6/1728 = 7.5, times 1.4 = 10.5. A 30 x 80
				' unit falls to the 2.1 factor because its height exceeds 72.
				If tWidth <= 48 And tDepth <= 48 Then
					rVal = tWidth * tDepth * (tAmt + 1.5)/1728 * 1.25
				ElseIf tWidth <= 72 And tDepth <= 72 Then
					rVal = tWidth * tDepth * (tAmt + 1.5)/1728 * 1.4
				Else
					rVal = tWidth * tDepth * (tAmt + 1.5)/1728 * 2.1
				End If
			End If
		ElseIf btESP Or bHasSashKit Or bPocket Then
			' This is reached when no jamb depth was found or no opening has fins, and it assumes
			' a fixed 3-inch depth. Example: 24 x 36 gives 24*36*3/1728 = 1.5.
			rVal = tWidth * tDepth * 3/1728
		ElseIf btESU Then
			' Other unit types get a flat volume of 1. If none of these branches match, the volume
			' stays 0.
			rVal = 1
		End If

		Return rVal
	End Function

	''' <summary>
	''' Computes the bounding box of all openings from their start points and sizes. Example:
	''' openings at (0,0) and (30,0), each 30 wide and 40 high, give a width of 60 and a height of
	''' 40. With no openings, the ByRef outputs are left untouched.
	''' </summary>
	Private Shared Sub GetVolume_GetOverallSizes(ByVal oCommon As VSACommon, ByRef sWidth As Single, ByRef sHeight As Single)
		Dim sMinX As Single, sMinY As Single
		Dim sMaxX As Single, sMaxY As Single
		Dim oWindow As Window

		If oCommon.Windows.Count <= 0 Then Exit Sub

		' The box is seeded from the first opening, so the loop compares every other opening
		' against real values rather than zero.
		sMinX = oCommon.Windows(0).StartX
		sMinY = oCommon.Windows(0).StartY
		sMaxX = oCommon.Windows(0).StartX + oCommon.Windows(0).Width
		sMaxY = oCommon.Windows(0).StartY + oCommon.Windows(0).Height

		For Each oWindow In oCommon.Windows
			If sMinX > oWindow.StartX Then sMinX = oWindow.StartX
			If sMinY > oWindow.StartY Then sMinY = oWindow.StartY
			If sMaxX < oWindow.StartX + oWindow.Width Then sMaxX = oWindow.StartX + oWindow.Width
			If sMaxY < oWindow.StartY + oWindow.Height Then sMaxY = oWindow.StartY + oWindow.Height
		Next oWindow

		sWidth = sMaxX - sMinX
		sHeight = sMaxY - sMinY
    End Sub
#End Region

#Region "Leadtime"
    ''' <summary>
    ''' Returns whole days for one glass sub-unit of oWindow. Window-level answers come from oWindow
    ''' and glass answers from oGlassSU. "RushScheduleLeadtime" and "RushPurchaseLeadtime" return
    ''' the rush figure, and any other LeadTimeType returns the standard figure. The defaults are 3
    ''' standard and 1 rush.
    ''' </summary>
    Public Shared Function GetGlassLeadtimeValue(ByVal oWindow As Paradigm.AWindow, ByVal oGlassSU As Paradigm.AWindow, ByVal LeadTimeType As String) As Integer
        Dim sWidth As Single, sHeight As Single, leadTime As Integer = 3, rushLeadTime As Integer = 1
        Dim sQtyGls As String, sGlsType As String, sSUGlsType As String, sGlsPattern As String, sGlsThickness As String, sTemp As String
        Dim sMinDPRating As String, sGlsTempered As String, sOpaqueGlass As String, sDigits As String, sFrameWidth As String, sGlsCoating As String
        Dim sPerformance As String, bAlreadySet As Boolean = False
        Dim sCustGlsVenQuoteVal As Single, sMilenixGlsVenQuoteVal As Single
        Dim sSubUnit As Paradigm.Window, sCustGlassType As String, sCustLeadTime As String
        Dim oQuestGroup As Paradigm.QuestionGroup, oQuest As Paradigm.Question
        Dim tempStart As Integer

        Dim bOtherShape As Boolean = CC_IsOtherShape(oWindow)
        Dim bVinyl As Boolean = CC_IsVinyl(oWindow)
        Dim bDBL_118 As Boolean = CC_Is118ThickDBL(oWindow)
        Dim sSeriesName As String = oWindow.SeriesName


        sPerformance = GetQuestionCurrentBackEndValue(oWindow, _
            "Performance", "Performance", True, "")


        sGlsCoating = GetQuestionCurrentBackEndValue(oWindow, _
            "Glass", "Glass Preserve / Neat+ Coating", True, "")


        sGlsType = GetQuestionCurrentBackEndValue(oWindow, _
            "Glass", "Glass", True, "")
        ' A Glass answer of "Other" is replaced by the free-entry Other Glass text before the
        ' table lookups below.
        If sGlsType = "Other" Then
            sGlsType = GetQuestionCurrentBackEndValue(oWindow, _
                "Glass", "Other Glass", True, "")
        End If
        sSUGlsType = GetQuestionCurrentBackEndValue(oGlassSU, _
            "Glass", "Glass Type", True, "")

        sGlsTempered = GetQuestionCurrentBackEndValue(oGlassSU, _
            "Glass", "Tempered", True, "")

        sOpaqueGlass = GetQuestionCurrentBackEndValue(oGlassSU, _
            "Glass", "Obscure / Opaque Glass", True, "")

        sGlsPattern = GetQuestionCurrentBackEndValue(oGlassSU, _
            "Glass", "Glass Pattern", True, "")

        sMinDPRating = GetQuestionCurrentBackEndValue(oWindow, _
            "Component Parts", "Minimum DP Rating For Glass", True, "")

        sGlsThickness = GetQuestionCurrentBackEndValue(oWindow, _
            "Glass", "Glass Thickness", True, "")

        sWidth = oGlassSU.Width
        sHeight = oGlassSU.Height

        ' Now look at questions
        bAlreadySet = False 'this is a flag to control if leadtime is set by question or by the 
        '   logic below, which is leadtime matrix based on the price schedule
        tempStart = 0
        ' Only the first visible quote question is consulted, because of the ElseIf. If the
        ' custom-type question is visible but holds 0, the second question is never checked. A
        ' positive quote sets both figures, rounded to whole days, and skips every table and
        ' LeadTimeType adjustment below.
        If Not oGlassSU.QuestionGroups("Glass") Is Nothing AndAlso Not oGlassSU.QuestionGroups("Glass").Questions("Custom Gls Type Milenix Vendor Quote Lead Time(Days)") Is Nothing AndAlso oGlassSU.QuestionGroups("Glass").Questions("Custom Gls Type Milenix Vendor Quote Lead Time(Days)").Visible Then
            sMilenixGlsVenQuoteVal = oGlassSU.QuestionGroups("Glass").Questions("Custom Gls Type Milenix Vendor Quote Lead Time(Days)").CurrentFloatValue

            If sMilenixGlsVenQuoteVal > 0 Then
                leadTime = sMilenixGlsVenQuoteVal
                rushLeadTime = sMilenixGlsVenQuoteVal
                bAlreadySet = True
            End If

        ElseIf Not oGlassSU.QuestionGroups("Glass") Is Nothing AndAlso Not oGlassSU.QuestionGroups("Glass").Questions("Milenix Vendor Quote Lead Time (Days)") Is Nothing AndAlso oGlassSU.QuestionGroups("Glass").Questions("Milenix Vendor Quote Lead Time (Days)").Visible Then
            sCustGlsVenQuoteVal = oGlassSU.QuestionGroups("Glass").Questions("Milenix Vendor Quote Lead Time (Days)").CurrentFloatValue
            
            If sCustGlsVenQuoteVal > 0 Then
                leadTime = sCustGlsVenQuoteVal
                rushLeadTime = sCustGlsVenQuoteVal
                bAlreadySet = True
            End If
        End If

        If Not bAlreadySet Then
            ' In vinyl units the rush figure is always 1, and the branches set only the standard
            ' figure.
            If bVinyl Then
                rushLeadTime = 1
                ' Art and Custom glass start at 15. Each glass sub-unit then looks for a quote
                ' question, whose name depends on that sub-unit's own Glass Type. Exit For leaves
                ' only the question loop, so later groups and later sub-units can overwrite an
                ' earlier match.
                If sSUGlsType = "Art" Or sSUGlsType = "Custom" Then
                    leadTime = 15
                    For Each sSubUnit In oWindow.SubUnits
                        If sSubUnit.SubUnitName.Contains("Glass") Then
                            sCustGlassType = GetQuestionCurrentBackEndValue(sSubUnit, "Glass", _
                                "Glass Type", True, "")
                            sCustLeadTime = ""
                            For Each oQuestGroup In sSubUnit.QuestionGroups
                                For Each oQuest In oQuestGroup.Questions
                                    If sCustGlassType = "Custom" Then
                                        If (oQuest.DisplayName = "Custom Glass Type Quote Lead Time (Days)") Then
                                            sCustLeadTime = oQuest.CurrentFloatValue
                                            Exit For
                                        End If
                                    Else
                                        If (oQuest.DisplayName = "Milenix Quote Lead Time (Days)") Then
                                            sCustLeadTime = oQuest.CurrentFloatValue
                                            Exit For
                                        End If
                                    End If

                                Next oQuest
                            Next oQuestGroup
                            ' A blank, non-numeric or zero quote is ignored, which keeps the
                            ' 15-day default.
                            If IsNumeric(sCustLeadTime) Then
                                If CSng(sCustLeadTime) > 0 Then
                                    leadTime = sCustLeadTime
                                End If
                            End If
                        End If
                    Next sSubUnit
                ElseIf sSUGlsType.Contains("Lami") And sSeriesName = "Windquest Series" Then
                    leadTime = 6
                ElseIf sSUGlsType.Contains("Lami") Then
                    leadTime = 7
                ElseIf sOpaqueGlass = "Spandrel (Opaque)" Then
                    leadTime = 20
                ElseIf sGlsType = "Solar Gain Low-E" And Not CC_IsTripleGlazed(oWindow) And sGlsCoating = "Glass Preserve with Neat+ Coating" Then
                    leadTime = 10
                ElseIf sGlsThickness = "Triple Glazed" Then
                    leadTime = 3
                ElseIf sPerformance.Contains("Energy Performance") Then
                    leadTime = 5
                End If
                ' For schedule lead times, subtracting 1 and then adding 2 in the Else branch
                ' gives a net of +1. Purchase lead times are raised to at least 3, and all other
                ' types get +2. Example: Lami at 7 becomes 8 for schedule, 7 for purchase and 9
                ' for the rest.
                If LeadTimeType = "ScheduleLeadtime" Then leadTime -= 1
                If LeadTimeType = "PurchaseLeadtime" Then
                    If leadTime > 3 Then
                        leadTime = leadTime
                    Else
                        leadTime = 3
                    End If
                Else
                    leadTime += 2
                End If
            Else
                ' Art and Custom glass start at 16 standard and 11 rush, and a positive sub-unit
                ' quote replaces both figures. The vendor check that follows overrides even a
                ' quote.
                If sSUGlsType = "Art" Or sSUGlsType = "Custom" Then
                    leadTime = 16
                    rushLeadTime = 11
                    For Each sSubUnit In oWindow.SubUnits
                        If sSubUnit.SubUnitName.Contains("Glass") Then
                            sCustGlassType = GetQuestionCurrentBackEndValue(sSubUnit, "Glass", _
                                "Glass Type", True, "")
                            sCustLeadTime = ""
                            For Each oQuestGroup In sSubUnit.QuestionGroups
                                For Each oQuest In oQuestGroup.Questions
                                    If sCustGlassType = "Custom" Then
                                        If (oQuest.DisplayName = "Custom Glass Type Quote Lead Time (Days)") Then
                                            sCustLeadTime = oQuest.CurrentFloatValue
                                            Exit For
                                        End If
                                    Else
                                        If (oQuest.DisplayName = "Milenix Quote Lead Time (Days)") Then
                                            sCustLeadTime = oQuest.CurrentFloatValue
                                            Exit For
                                        End If
                                    End If
                                Next oQuest
                            Next oQuestGroup
                            If IsNumeric(sCustLeadTime) Then
                                If CSng(sCustLeadTime) > 0 Then
                                    leadTime = sCustLeadTime
                                    rushLeadTime = sCustLeadTime
                                End If
                            End If
                        End If
                    Next sSubUnit


                    ' A named custom glass vendor on any glass sub-unit sets fixed figures, and
                    ' the last matching sub-unit wins.
                    For Each sSupplyFinder As Paradigm.Window In CommonConstants.FindSubUnits(oWindow, "Glass")
                        Dim sVendor As String = GetQuestionCurrentBackEndValue(sSupplyFinder, "Glass", _
                            "Custom Glass Type Vendor", True, "")
                        Select Case sVendor
                            Case "Kenyon", "Custom Glass Products"
                                leadTime = 26
                                rushLeadTime = 16
                            Case "Precision Glass Bending"
                                leadTime = 41
                                rushLeadTime = 41
                        End Select
                    Next sSupplyFinder

                ElseIf sSUGlsType.Contains("Lami") Then
                    ' Every Lami type gets 11 standard and 6 rush except those containing Lami 67
                    ' or Lami 68, which get 15 and 10.
                    If sSUGlsType.Contains("Lami 11") Or sSUGlsType.Contains("Lami 12") Or sSUGlsType.Contains("Lami 13") Or sSUGlsType.Contains("Lami 19") Or sSUGlsType.Contains("Lami 25") Or sSUGlsType.Contains("Lami 28") Or sSUGlsType.Contains("Lami41") Or sSUGlsType.Contains("Lami 42") Or sSUGlsType.Contains("Lami 43") Or sSUGlsType.Contains("Lami 64") Or sSUGlsType.Contains("Lami 66") Or sSUGlsType.Contains("Lami 69") Or sSUGlsType.Contains("Lami 71") Then
                        leadTime = 11
                        rushLeadTime = 6
                    ElseIf sSUGlsType.Contains("Lami 8") Or sSUGlsType.Contains("Lami 10") Or sSUGlsType.Contains("Lami 14") Or sSUGlsType.Contains("Lami 17") Or sSUGlsType.Contains("Lami 18") Or sSUGlsType.Contains("Lami 21") Or sSUGlsType.Contains("Lami 22") Or sSUGlsType.Contains("Lami 24") Or sSUGlsType.Contains("Lami 27") Or sSUGlsType.Contains("Lami 34") Or sSUGlsType.Contains("Lami 35") Or sSUGlsType.Contains("Lami 36") Or sSUGlsType.Contains("Lami 37") Or sSUGlsType.Contains("Lami 38") Or sSUGlsType.Contains("Lami 40") Or sSUGlsType.Contains("Lami 44") Or sSUGlsType.Contains("Lami 46") Or sSUGlsType.Contains("Lami 60") Or sSUGlsType.Contains("Lami 61") Or sSUGlsType.Contains("Lami 63") Or sSUGlsType.Contains("Lami 65") Or sSUGlsType.Contains("Lami 70") Then
                        leadTime = 11
                        rushLeadTime = 6
                    ElseIf sSUGlsType.Contains("Lami 67") Or sSUGlsType.Contains("Lami 68") Then
                        leadTime = 15
                        rushLeadTime = 10
                    Else
                        leadTime = 11
                        rushLeadTime = 6
                    End If
                ElseIf sGlsType.Contains("Solar Increased Control") Then
                    leadTime = 11
                    rushLeadTime = 6
                ElseIf bDBL_118 Then
                    leadTime = 21
                    rushLeadTime = 21
                ElseIf sOpaqueGlass = "Spandrel (Opaque)" Then
                    leadTime = 26
                    rushLeadTime = 16
                ElseIf sGlsType.Contains("H-K LoE 180 surface #2") AndAlso sGlsCoating = "Glass Preserve with Neat+ Coating" Then
                    leadTime = 15
                    rushLeadTime = 15
                Else
                    ' Glass matching no earlier rule gets 6 standard and 2 rush.
                    leadTime = 6
                    rushLeadTime = 2
                End If
                ' VistaLuxe AL raises short lead times to 11 and 6, which also applies to a small
                ' Art or Custom quote. Values above 10, such as 15, 16, 21 or 26, are left as they
                ' are.
                If leadTime <= 10 Then
                    If CC_IsVistaLuxeAL(oWindow) Or sMinDPRating = "VistaLuxe AL" Then
                        leadTime = 11
                        rushLeadTime = 6
                    End If
                End If
                ' Purchase types take one day off only the figure they return. Example: the 6/2
                ' default gives 5 for PurchaseLeadtime and 1 for RushPurchaseLeadtime, while
                ' schedule types are left unchanged.
                If LeadTimeType = "PurchaseLeadtime" Then
                    leadTime -= 1
                ElseIf LeadTimeType = "RushPurchaseLeadtime" Then
                    rushLeadTime -= 1
                End If

            End If
        End If

        ' Vendor quotes and both tables meet here, and only the rush types return the rush figure.
        If LeadTimeType = "RushScheduleLeadtime" Or LeadTimeType = "RushPurchaseLeadtime" Then
            Return rushLeadTime
        Else
            Return leadTime
        End If


    End Function

#End Region

#End Region

End Class
