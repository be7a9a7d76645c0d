' Two filters drive the screen-mesh questions of a window configuration. Filter_ScreenMeshType
' reads back-end values of other questions and the CC_ product checks, decides whether the Mesh
' Type question is shown, and picks a mesh key. It then keeps visible only the answers for which
' PK_LookupAttribute on table "180" returns "True" for that key. Filter_CustomScreenMeshQuestion
' reads the Mesh Type back-end value and, when it is "Custom", reveals the approval and vendor
' questions, locking them differently for internal and other users. Both methods finish by passing
' every question they were given to ValidateCurrentQuestion.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.Interface

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits WeltaRia.VSAPKLibrary


    Private Sub Filter_ScreenMeshType(ByRef SourceWindow As WeltaRia.AWindow, ByRef MeshType As Question)
        If MeshType Is Nothing Then Exit Sub

        ' Holds the Screen answer's back-end value; an empty string is grouped with the prep and
        ' no-screen values below and means no mesh.
        Dim TempPrevValue As String = ""
        ' Collects answer names handed to ValidateInternalAnswers at the end; the only entry ever
        ' added is "Copper", for classic doors.
        Dim ListOfVinylPreHungSeries As New List(Of String)
        Dim Casing_Jambs_Trim_Sill As String
        Dim Hardware_Operation As String
        Dim Hardware_Hinging As String
        Dim ProductType As String
        Dim Series As String
        Dim Units_Units_Component_Parts_Series As String
        Dim Component_Parts_Model As String

        Dim IsExteriorDoor_Slider As Boolean
        Dim IsClassicDoor As Boolean = False
        Dim IsFoldingDoorOrWindow As Boolean = False
        Dim IsMultiSlide As Boolean = False
        Dim IsCPK As Boolean = False
        Dim IsSpringScreenConversionKit As Boolean = False
        Dim IsStandAloneCPK As Boolean = False
        Dim IsComponentPartsSillOnly As Boolean = False
        Dim widenumofpanel As Single
        Dim IsFSCExteriorDoor As Boolean
        Dim IsFSCSlidingDoor As Boolean
        Dim IsFrenchHinge As Boolean
        Dim IsUltraOrElite As Boolean = False
        Dim IsVentingSidelite As Boolean = False

        Dim CurrentAnswer As Answer
        Dim TempAttributeCount As String
        Dim TempMeshType As String = ""

        TempPrevValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True, "")
        Hardware_Operation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
        ' CType on the parent wrapping throws InvalidCastException if ParentWrapping is not a
        ' VSAWrapping.
        Casing_Jambs_Trim_Sill = GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Door Sill", True, "")
        Units_Units_Component_Parts_Series = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")
        Hardware_Hinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        ProductType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Series = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")
        Component_Parts_Model = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Model", True, "")
        IsExteriorDoor_Slider = CC_IsExteriorDoor(SourceWindow)
        IsFSCExteriorDoor = CC_IsFSCExteriorDoor(SourceWindow)
        IsFSCSlidingDoor = CC_IsFSCSlidingDoor(SourceWindow)
        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsMultiSlide = CC_IsMultiSlide(SourceWindow)
        IsCPK = CC_IsComponentParts(SourceWindow)
        IsSpringScreenConversionKit = CC_IsSpringScreenConversionKit(SourceWindow)
        IsUltraOrElite = CC_IsUltra(SourceWindow)
        IsClassicDoor = CC_IsClassic(SourceWindow)
        IsVentingSidelite = CC_IsVentingSidelite(SourceWindow)

        IsStandAloneCPK = CC_IsStandAloneComponentPartsScreen(SourceWindow)
        IsComponentPartsSillOnly = CC_IsComponentPartsSillOnly(SourceWindow)

        IsFrenchHinge = CC_IsFrenchHinged(SourceWindow)
        ' widenumofpanel stays 0 when there is no parent windowset or no "Number of Panels Wide"
        ' layout question, so the four-panel test at 75 then fails.
        If Not SourceWindow.ParentWindowset Is Nothing AndAlso Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then widenumofpanel = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue

        ' Hiding applies only once a screen is chosen: outswing units are hidden unless folding, a
        ' venting sidelite or Teutonic Series, and component-parts kits are hidden unless a spring
        ' screen conversion or standalone, while sill-only kits are always hidden.
        If (TempPrevValue <> "") Then
            If Hardware_Operation = "Outswing" And IsFoldingDoorOrWindow = False And IsVentingSidelite = False And Not Series = "Teutonic Series" Then
                MeshType.Visible = False
            ElseIf ((IsCPK = True And IsSpringScreenConversionKit = False) And IsStandAloneCPK = False) Or IsComponentPartsSillOnly = True Then
                MeshType.Visible = False
            End If
        End If

        ' Re-shows the question for a four-panel, French-hinged, inswing, screen-only exterior
        ' door hinged SAASL or SAASR, even if a check above hid it.
        If (widenumofpanel = 4) And IsExteriorDoor_Slider And IsFrenchHinge = True And Hardware_Operation = "Inswing" And (Hardware_Hinging = "SAASL" Or Hardware_Hinging = "SAASR") And ProductType = "Screen Only" Then
            MeshType.Visible = True
        End If


        ' Standalone component-parts screens skip this block and get their key from series rules
        ' after the label.
        If IsStandAloneCPK = False Then
            Select Case TempPrevValue
                Case "", "Full Screen Prep Only", "Half Screen Prep Only", "Prep Only", "Retractable Screen Prep", "Swinging Screen Prep", "No Screen", "No Screen - No Prep", "Sliding Screen Prep", "Double Sliding Screen Prep"
                    'These values mean no mesh.
                    MeshType.Visible = False
                    ' Since IsStandAloneCPK is False here, the jump also skips the standalone
                    ' block, so no answers are filtered and Copper is not added before validation.
                    GoTo STANDALONECPK
                Case Else
                    Dim NotContainsVinyl As Boolean = True
                    If IsStandAloneCPK = True Then
                        NotContainsVinyl = True
                    End If
                    ' The first matching branch wins. Example: "Retractable Screen" on a non-vinyl
                    ' window that is not an Ultra FSC door gives "BetterVue" at 95, while the same
                    ' screen on a vinyl, non-Teutonic window falls to 97 and gives "Fiberglass".
                    If IsUltraOrElite And (IsFSCExteriorDoor Or IsFSCSlidingDoor) Then
                        TempMeshType = "BetterVueOnly"
                    ElseIf TempPrevValue = "Pleated Retractable Sliding Screen" And (IsFoldingDoorOrWindow Or IsMultiSlide) Then
                        TempMeshType = "Polyester"
                    ElseIf TempPrevValue = "Retractable Screen" And (CC_IsVinyl(SourceWindow) = False Or SourceWindow.SeriesName = "Teutonic Series") Then
                        TempMeshType = "BetterVue"
                    ElseIf TempPrevValue = "Retractable Screen" Or (TempPrevValue = "Sliding Screen" And CC_IsExteriorDoor(SourceWindow) = True And CC_IsVinyl(SourceWindow) = True) Then
                        TempMeshType = "Fiberglass"
                    ElseIf (SourceWindow.SeriesName.Contains("Windquest") And CC_IsSlidingDoor(SourceWindow) = True) Then
                        TempMeshType = "Fiberglass"
                    ElseIf CC_IsVinyl(SourceWindow) = True And NotContainsVinyl Then
                        TempMeshType = "Mesh2"
                    ElseIf CC_IsVinyl(SourceWindow) Then
                        TempMeshType = "Mesh3"
                    ElseIf NotContainsVinyl Then
                        TempMeshType = "Mesh4"
                    Else
                        TempMeshType = "Mesh5"
                    End If
            End Select
            If TempMeshType <> "" Then
                ' Hides every answer, then re-shows an answer only when the table "180" lookup for
                ' this key and its back-end name returns exactly "True"; answers with any other
                ' result stay hidden.
                MeshType.HideAllAnswers()
                For Each CurrentAnswer In MeshType.Answers
                    TempAttributeCount = PK_LookupAttribute(SourceWindow, "180", TempMeshType, CurrentAnswer.BackendName, "-")
                    If TempAttributeCount = "True" Then CurrentAnswer.Visible = True
                Next
            End If
            ' Copper is shown for classic doors after the lookup filter, whatever the table
            ' returned for it.
            If IsClassicDoor = True Then
                If MeshType.Answers("Copper") IsNot Nothing Then
                    MeshType.Answers("Copper").Visible = True
                End If
                ListOfVinylPreHungSeries.Add("Copper")
            End If
        End If

' Reached either by falling through or by the GoTo from the no-mesh case.
STANDALONECPK:
        ' Starts from "Mesh4" and each later matching rule overwrites the key, so the last match
        ' wins. Example: a Forgent series with component product "Sliding Door Sliding Screen"
        ' becomes "Mesh2" at 133, then "BetterVue" at 143 if the model is "Complementary Forgent -
        ' Wood". String.Contains is case-sensitive.
        If IsStandAloneCPK = True Then
            TempMeshType = "Mesh4"
            If Series.Contains("Teutonic") And (Units_Units_Component_Parts_Series.Contains("Screen") And Not Units_Units_Component_Parts_Series.Contains("Retractable")) Then
                TempMeshType = "Mesh2"
            End If

            If Series.Contains("Forgent") And (Units_Units_Component_Parts_Series.Contains("Screen") And Not Units_Units_Component_Parts_Series.Contains("Retractable")) Then
                TempMeshType = "Mesh2"
            End If
            If Units_Units_Component_Parts_Series.Contains("Retractable") Then
                TempMeshType = "BetterVue"
            End If

            If Series.Contains("Forgent") And (Units_Units_Component_Parts_Series.Contains("Swinging Door") Or Units_Units_Component_Parts_Series.Contains("Exterior Door")) Then
                TempMeshType = "BetterVue"
            End If
            If Series.Contains("Forgent") And (Units_Units_Component_Parts_Series.Contains("Sliding Door Sliding Screen")) And Component_Parts_Model = "Complementary Forgent - Wood" Then
                TempMeshType = "BetterVue"
            End If

            If TempMeshType <> "" Then
                ' Same table "180" answer filter as in the non-standalone path, driven by the key
                ' chosen above.
                MeshType.HideAllAnswers()
                For Each CurrentAnswer In MeshType.Answers
                    TempAttributeCount = PK_LookupAttribute(SourceWindow, "180", TempMeshType, CurrentAnswer.BackendName, "-")
                    If TempAttributeCount = "True" Then CurrentAnswer.Visible = True
                Next
            End If
        End If

        ' Runs on every path, including the no-mesh jump, so internal answer checks apply even
        ' when the question is hidden.
        ValidateInternalAnswers(SourceWindow, MeshType, ListOfVinylPreHungSeries)

        ValidateCurrentQuestion(MeshType, Nothing)
    End Sub

    ''' <summary>
    ''' Exits unless all nine questions are supplied, so the later steps can set their properties
    ''' without further null checks on them.
    ''' </summary>
    Private Sub Filter_CustomScreenMeshQuestion(ByVal SourceWindow As WeltaRia.AWindow, ByRef CustomScreenMesh As Question, ByRef CustomScreenMeshApproval As Question, ByRef CustomScreenMeshApprovedBy As Question, ByRef CustomScreenMeshApprovedByNotes As Question, ByRef CustomScreenMeshVendor As Question, ByRef CustomScreenMeshVendorQuote As Question, ByRef CustomScreenMeshListAddon As Question, ByRef CustomScreenMeshShipListAddon As Question, ByRef CustomScreenMeshLeadTime As Question)
        If CustomScreenMesh Is Nothing Then Exit Sub
        If CustomScreenMeshApproval Is Nothing Then Exit Sub
        If CustomScreenMeshApprovedBy Is Nothing Then Exit Sub
        If CustomScreenMeshApprovedByNotes Is Nothing Then Exit Sub
        If CustomScreenMeshVendor Is Nothing Then Exit Sub
        If CustomScreenMeshVendorQuote Is Nothing Then Exit Sub
        If CustomScreenMeshListAddon Is Nothing Then Exit Sub
        If CustomScreenMeshShipListAddon Is Nothing Then Exit Sub
        If CustomScreenMeshLeadTime Is Nothing Then Exit Sub

        Dim ScreenMeshTypeValue As String = ""
        Dim CustomScreenMeshApprovalValue As String = ""
        Dim CustomScreenMeshApprovedByValue As String = ""

        ' The custom branch depends only on the Mesh Type back-end value; for any other value no
        ' property is changed, yet every question is still validated below.
        ScreenMeshTypeValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Mesh Type", True, "")
        If ScreenMeshTypeValue = "Custom" Then
            CustomScreenMesh.Visible = True
            ' Internal users see the approval question and answer it; the remaining questions open
            ' only after approval is "Yes".
            If CC_IsInternal(SourceWindow) = True Then
                CustomScreenMeshApproval.Visible = True
                CustomScreenMeshApprovalValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Screen Mesh Approval", True, "")
                If CustomScreenMeshApprovedBy IsNot Nothing Then
                    CustomScreenMeshApprovedByValue = CustomScreenMeshApprovedBy.CurrentStringValue
                    If CustomScreenMeshApprovalValue = "Yes" Then
                        CustomScreenMeshApprovedBy.Visible = True
                        CustomScreenMeshApprovedBy.Locked = True
                        CustomScreenMeshApprovedBy.CommonLocked = CommonLock.cltUserAccess
                        ' The timestamp is written only when ApprovedBy is empty, so later runs
                        ' keep the first stamp; answering "No" clears it so that a new approval
                        ' stamps again.
                        If CustomScreenMeshApprovedByValue = "" Then
                            CustomScreenMeshApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        CustomScreenMeshApprovedByNotes.Visible = True
                        CustomScreenMeshApprovedByNotes.Locked = False
                        ' Notes stay editable for internal users, unlike ApprovedBy, which is
                        ' locked with cltUserAccess.
                        CustomScreenMeshApprovedByNotes.CommonLocked = CommonLock.cltVisualGroup
                        CustomScreenMeshVendor.Visible = True
                        CustomScreenMeshVendorQuote.Visible = True
                        CustomScreenMeshListAddon.Visible = True
                        CustomScreenMeshShipListAddon.Visible = True
                        CustomScreenMeshLeadTime.Visible = True
                    ElseIf CustomScreenMeshApprovalValue = "No" Then
                        CustomScreenMeshApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' For other users the approval is read with False as the fourth argument; on "Yes"
                ' the approver and notes are shown but both locked with cltUserAccess, and the
                ' vendor, quote, add-on and lead-time questions are not changed.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Screen Mesh Approval", False, "") = "Yes" Then
                    CustomScreenMeshApprovedBy.Visible = True
                    CustomScreenMeshApprovedBy.Locked = True
                    CustomScreenMeshApprovedBy.CommonLocked = CommonLock.cltUserAccess
                    CustomScreenMeshApprovedByNotes.Visible = True
                    CustomScreenMeshApprovedByNotes.Locked = True
                    CustomScreenMeshApprovedByNotes.CommonLocked = CommonLock.cltUserAccess
                End If
            End If
        End If

        'Verify that, if Visible, Locked and Common-Locked properties have specific values.
        ValidateCurrentQuestion(CustomScreenMesh, Nothing)
        ' Every question is validated whether or not this run changed its visibility or locks.
        ValidateCurrentQuestion(CustomScreenMeshApproval, Nothing)
        ValidateCurrentQuestion(CustomScreenMeshApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomScreenMeshApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomScreenMeshVendor, Nothing)
        ValidateCurrentQuestion(CustomScreenMeshVendorQuote, Nothing)
        ValidateCurrentQuestion(CustomScreenMeshListAddon, Nothing)
        ValidateCurrentQuestion(CustomScreenMeshShipListAddon, Nothing)
        ValidateCurrentQuestion(CustomScreenMeshLeadTime, Nothing)
    End Sub


End Class
