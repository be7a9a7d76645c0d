' Sets whether the door sill color question and its individual answers are visible for a sub-mull
' group, based on the unit kinds in the group and the door sill material already chosen.
' Validate_DoorSillColor first reads the "Door Sill" back-end value and the panel count of the
' first window set. It then scans every WID once to set flags and applies its rules in order, so
' later rules override visibility set by earlier ones. For example, a pivot door with an ADA sill
' in a group that also has a saddle unit is first hidden at the saddle rule, then shown again by
' the pivot rule. Names listed as internal answers go to ValidateInternalAnswers before
' ValidateCurrentQuestion runs. Validate_ReinforcedSill reads the same door sill value.
Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

#Region "Casing-Jambs-Trim \\  Doors Sills"
    ''' <summary>
    ''' Filtering go on in Validate_WindowTrimStyle function
    ''' </summary>
    Private Sub Validate_DoorSillColor(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef DoorSillColor As Question)
        If DoorSillColor Is Nothing Then Exit Sub
        'list of internal answers
        Dim lstInternal As New List(Of String)
        ' The selected sill material drives the first and last rules; the Contains tests there are
        ' case-sensitive substring matches.
        Dim DoorSillMaterialType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Door Sill", False)
        Dim oUnitType As String = ""
        Dim bHasComponentPartsUnit, bHasSaddleUnit, bHasCornerSection, bHasExteriorDoor As Boolean
        Dim bHasFSCDoor, bHasFoldingDoor, bHasExteriorSmlDoor As Boolean
        Dim bHasUltra, bHasForgent, bHasSlidingDoor, bHas4500, bHasPivotDoor As Boolean
        Dim bHasVistaLuxAL As Boolean
        Dim intPanelsWide As Single
        Dim i As Integer

        bHasFSCDoor = False : bHasUltra = False
        bHasComponentPartsUnit = False : bHasSaddleUnit = False : bHasCornerSection = False : bHasExteriorDoor = False
        bHasFoldingDoor = False : bHasExteriorSmlDoor = False
        bHasForgent = False : bHasSlidingDoor = False : bHas4500 = False : bHasPivotDoor = False : bHasVistaLuxAL = False
        ' A zero panel count means the sliding-door rule below cannot fire unless the first window
        ' set reports more than one panel.
        intPanelsWide = 0

        ' Only the first window set is consulted for the panel count, whatever the number of WIDs.
        If SourceWrap.WindowSets(0) IsNot Nothing Then
            If SourceWrap.WindowSets(0).LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                intPanelsWide = SourceWrap.WindowSets(0).LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        ' Each flag becomes True if any WID in the group matches, so flags combined later may come
        ' from different units.
        For i = 0 To oSMG.WIDs.Count - 1
            If CC_IsVinyl(oSMG.WIDs(i)) Then
                bHasExteriorSmlDoor = True
            End If
            If CC_IsExteriorDoor(oSMG.WIDs(i)) Then
                bHasExteriorDoor = True
            End If
            If CC_IsFSCExteriorDoor(oSMG.WIDs(i)) Then
                bHasFSCDoor = True
            End If
            If CC_IsFoldingDoorOrWindow(oSMG.WIDs(i)) Then    '1125 addeded in for Folding Doors
                bHasFoldingDoor = True
            End If
            If CC_IsComponentPartsOtherComponent(oSMG.WIDs(i)) Then
                bHasComponentPartsUnit = True
            End If
            If CC_IsComponentPartsSaddle(oSMG.WIDs(i)) Then
                bHasSaddleUnit = True
            End If
            If CC_IsCornerSection(oSMG.WIDs(i)) Then
                bHasCornerSection = True
            End If
            If CC_IsUltra(oSMG.WIDs(i)) Then
                bHasUltra = True
            End If
            If CC_Is4500(oSMG.WIDs(i)) Then
                bHas4500 = True
            End If
            If CC_IsForgent(oSMG.WIDs(i)) Then
                bHasForgent = True
            End If
            If CC_IsSlidingDoor(oSMG.WIDs(i)) Then
                bHasSlidingDoor = True
            End If
            If CC_IsPivotDoor(oSMG.WIDs(i)) Then
                bHasPivotDoor = True
            End If
            If CC_IsVistaLuxeAL(oSMG.WIDs(i)) Then
                bHasVistaLuxAL = True
            End If
            ' This is overwritten on every pass, so the "Sash Only" test below sees only the last
            ' WID's unit type.
            oUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Unit Type", True)
        Next

        ' And and AndAlso share one precedence level and are evaluated left to right, so the unit
        ' test is grouped first and the material list is only checked when that test is True.
        If Not bHasExteriorSmlDoor And (bHasExteriorDoor Or bHasFoldingDoor) _
                         AndAlso (DoorSillMaterialType = "Aluminum" _
                        Or DoorSillMaterialType = "Aluminum Low Profile" _
                        Or DoorSillMaterialType.Contains("ADA") _
                        Or DoorSillMaterialType.Contains("Adjustable") _
                        Or DoorSillMaterialType = "Weep Sill" _
                        Or DoorSillMaterialType = "Bumper (Fire Rated Unit)") Then
            DoorSillColor.Visible = True
            DoorSillColor.Answers.SetVisible(False, "Brushed Aluminum")
            DoorSillColor.Answers.SetVisible(False, "Champagne")
            ' Both flags are group-wide, so an FSC door and an Ultra unit anywhere in the group
            ' are enough.
            If bHasFSCDoor And bHasUltra Then
                DoorSillColor.Answers.SetVisible(False, "Clear Anodized")
            End If
        End If

        '//20160615 - Modified logic to account for Window Elements
        '//from within Window Layout code
        If (bHas4500 Or bHasForgent) And bHasSlidingDoor And intPanelsWide > 1 Then
            DoorSillColor.Visible = True

            ' Brushed Aluminum and Champagne are not hidden here; they are instead collected below
            ' as internal answers.
            DoorSillColor.Answers.SetVisible(False, "Clear Anodized")

            ' Only answers that exist on the question are added, so lstInternal stays empty unless
            ' this rule fires.
            If DoorSillColor.Answers("Brushed Aluminum") IsNot Nothing Then
                lstInternal.Add("Brushed Aluminum")
            End If
            If DoorSillColor.Answers("Champagne") IsNot Nothing Then
                lstInternal.Add("Champagne")
            End If
        End If
        ' This rule can hide the question even after the two rules above made it visible.
        If bHasComponentPartsUnit Or bHasSaddleUnit Or (bHasExteriorDoor And bHasCornerSection And oUnitType = "Sash Only") Then
            If DoorSillColor IsNot Nothing Then
                DoorSillColor.Visible = False
            End If
        End If

        ' This runs last, so it can re-show a question hidden by the component-parts or saddle
        ' rule.
        If bHasPivotDoor And Not bHasVistaLuxAL Then
            If DoorSillMaterialType.Contains("ADA") Then
                DoorSillColor.Visible = True
                DoorSillColor.Answers.SetVisible(False, "Brushed Aluminum")
                DoorSillColor.Answers.SetVisible(False, "Champagne")
            End If
        End If
        'add internal answers
        CSSharedFunctions.ValidateInternalAnswers(oSMG.WIDs(0), DoorSillColor, lstInternal)

        'This should obey rename functionality within the WDB remembering that none of these answers are translated
        ValidateCurrentQuestion(DoorSillColor, SourceWrap, oSMG)
    End Sub

    ''' <summary>
    ''' Filtering go on in Validate_WindowTrimStyle function
    ''' </summary>
    Private Sub Validate_ReinforcedSill(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef ReinforcedSill As Question)
        ' If no reinforced sill question is passed in, the method returns before reading the door
        ' sill value.
        If ReinforcedSill Is Nothing Then Exit Sub


        Dim sDoorSillMTLType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Door Sill", False)
    End Sub

#End Region

End Class
