Imports ZALDETIA.BuilderObjects
Imports TormeVex
Imports WeltaRia

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary


#Region "Methods"
    ''' <summary>
    ''' Sets the QA display names of questions and some answers for every window in oCommon. Each
    ''' pass looks up one question by segment and question name in each window, and skips the window
    ''' if the question is not found. It starts from the question's BackendName and replaces that
    ''' only when the question is visible and the pass's product rule matches. The call is still
    ''' made when neither holds, with the BackendName itself. Passes are independent, except that
    ''' when two passes target the same question, the later call is the last one made. After the
    ''' per-window passes, the extrusion profile answers are relabeled. Then, if the first window
    ''' belongs to a sub mull group, the wrapping-level mull questions are handled.
    ''' </summary>
    Public Shared Sub ChangeQADisplayNames(ByVal oCommon As VSACommon)
        Dim sTemp As String
        Dim bIsMull As Boolean

        ' An empty collection ends the routine here. This also keeps the mull section at the end
        ' from indexing Windows(0) when there are no windows.
        If oCommon.Windows.Count < 1 Then Exit Sub

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            sVSAQuestionName = "Type of Screw"

            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName

                If (oQuestion.Visible = True) Then
                    ' Type of Part is read from the Lineal-Bulk Parts segment of the same window.
                    ' Only the four exact values listed change the label. Any other part type
                    ' keeps the backend name.
                    sTemp = GetQuestionCurrentBackEndValue(oWindow, "Lineal-Bulk Parts", "Type of Part", True)

                    If sTemp = "Shims" Then '//"Shims - Continuous & Cut In (2011)"
                        sQOriginalBackendName = "Type of Shim"
                    ElseIf sTemp = "Plugs" Then  '//"Plugs (Tubular or Vinyl Surface) (2011)"
                        sQOriginalBackendName = "Type of Plug"
                    ElseIf sTemp = "Extension Jamb Clips" Then
                        sQOriginalBackendName = "Clip Size"
                    ElseIf sTemp = "Sash Block" Then
                        sQOriginalBackendName = "Type of Sash Block"
                    End If
                End If

                ' This call runs whether or not the question is visible and whether or not a rule
                ' matched; in those cases it receives the question's own backend name. Every pass
                ' below follows the same pattern, except Special Cross Bar Location.
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim sAnswerName As String
            Dim bIsBulk As Boolean
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            sVSAQuestionName = "Paint Color"

            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                   
                    ' CC_IsBulkFastenersAdhesives alone decides this rename; no answer value is
                    ' read.
                    bIsBulk = CC_IsBulkFastenersAdhesives(oWindow)
                    If bIsBulk = True Then
                        sQOriginalBackendName = "Adhesive/Sealant Color"

                    End If
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsForgentExtEN As Boolean
            Dim bIsForgentExtKitM As Boolean
            Dim sEJCS As String
            Dim bIsSpecCase As Boolean
            Dim sQAnswerName As String
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            sVSAQuestionName = "Extension Jamb Species"

            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    ' Casing Stops is read from the parent wrapping, not the window, so every
                    ' window under one wrapping sees the same value. CType throws
                    ' InvalidCastException if ParentWrapping is not a VSAWrapping. Any value other
                    ' than exactly None counts as having casing stops.
                    sEJCS = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Casing Stops", True)
                    bIsForgentExtKitM = CC_IsForgent(oWindow)
                    bIsSpecCase = False
                    ' The same CC_IsForgent plus casing stops rule drives the Species, Finish and
                    ' Color passes. The three Extension Jamb labels switch together only while all
                    ' three conditions stay identical.
                    If bIsForgentExtKitM = True And sEJCS <> "None" Then
                        bIsSpecCase = True
                    End If
                    If bIsSpecCase = True Then
                        sQOriginalBackendName = "Extension Jamb/Casing Stops Species"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsForgentExtFT As Boolean
            Dim bIsForgentExtKitCT As Boolean
            Dim sEJCS As String
            Dim bIsSpecCase As Boolean
            Dim sQAnswerName As String
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            sVSAQuestionName = "Extension Jamb Finish"

            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    ' Same wrapping-level Casing Stops read and the same None rule as the
                    ' Extension Jamb Species pass.
                    sEJCS = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Casing Stops", True)
                    bIsForgentExtKitCT = CC_IsForgent(oWindow)
                    bIsSpecCase = False
                    If bIsForgentExtKitCT = True And sEJCS <> "None" Then
                        bIsSpecCase = True
                    End If
                    If bIsSpecCase = True Then
                        sQOriginalBackendName = "Extension Jamb/Casing Stops Finish"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsForgentExtKitC As Boolean
            Dim bIsForgentExtKitJT As Boolean
            Dim sEJCS As String
            Dim bIsSpecCase As Boolean
            Dim sQAnswerName As String
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            sVSAQuestionName = "Extension Jamb Color"

            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    ' Same wrapping-level Casing Stops read and the same None rule as the Species
                    ' and Finish passes.
                    sEJCS = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Casing Stops", True)
                    bIsForgentExtKitJT = CC_IsForgent(oWindow)
                    bIsSpecCase = False
                    If bIsForgentExtKitJT = True And sEJCS <> "None" Then
                        bIsSpecCase = True
                    End If
                    If bIsSpecCase = True Then
                        sQOriginalBackendName = "Extension Jamb/Casing Stops Color"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsForgent As Boolean
            Dim bIsFSCExteriorDoor As Boolean
            Dim bIsFSCSlidingDoor As Boolean
            Dim bIsTeutonic As Boolean
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Exterior Casing-Acc Color  ExtFilmCA C
            sVSAQuestionName = "Exterior Film Casing/Accessories Color"
            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bIsForgent = CC_IsForgent(oWindow)
                    bIsFSCExteriorDoor = CC_IsFSCExteriorDoor(oWindow)
                    bIsFSCSlidingDoor = CC_IsFSCSlidingDoor(oWindow) Or CC_IsFSCSlidingDoorTransom(oWindow)
                    ' String.Contains is ordinal and case-sensitive, so only series names
                    ' containing Teutonic spelled with exactly this capitalisation count.
                    bIsTeutonic = (oWindow.SeriesName.Contains("Teutonic"))

                    ' In VB, And binds tighter than Or, so this reads as bIsForgent Or
                    ' (bIsTeutonic And (...)). Every visible window for which CC_IsForgent holds
                    ' gets the Exterior Casing/Accessories label. A window whose series contains
                    ' the Teutonic literal gets it only when one of the two FSC checks holds. Note
                    ' that bIsFSCExteriorDoor holds the CC_IsFSCExteriorDoor result and
                    ' bIsFSCSlidingDoor holds the CC_IsFSCSlidingDoor or
                    ' CC_IsFSCSlidingDoorTransom result.
                    If bIsForgent Or bIsTeutonic And (bIsFSCExteriorDoor Or bIsFSCSlidingDoor) Then
                        sQOriginalBackendName = "Exterior Casing/Accessories Color"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsStdComponentPart As Boolean
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Specify Part Length 				        LBSpecLen 	C
            sVSAQuestionName = "Specify Part Length"
            oQuestion = FindQuestion(oWindow, "Component Parts", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bIsStdComponentPart = CC_IsStandAloneComponentPartsWstp(oWindow)
                    ' Size is read before the stand-alone check but used only inside it. Only the
                    ' exact values Specify in Inches and Lineal Feet add a unit. A stand-alone
                    ' part with any other size keeps the backend name.
                    Dim sSize As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Size", True)
                    If bIsStdComponentPart Then


                        If sSize = "Specify in Inches" Then
                            sQOriginalBackendName = "Specify Part Length (in Inches)"
                        ElseIf sSize = "Lineal Feet" Then
                            sQOriginalBackendName = "Specify Part Length (in Feet)"
                        End If
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsComponentParts As Boolean

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Left Side OSV - Top Plunger Location

            'Specify CPLOLTopPlung
            sVSAQuestionName = "Left Side OSV - Top Plunger Location"

            oQuestion = FindQuestion(oWindow, "Component Parts", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    ' This pass and the next six screen passes all key off
                    ' CC_IsStandAloneComponentPartsScreen. The text in parentheses tells QA where
                    ' each measurement starts and ends. Any other component part keeps the short
                    ' backend name.
                    bIsComponentParts = CC_IsStandAloneComponentPartsScreen(oWindow)
                    If bIsComponentParts = True Then
                        sQOriginalBackendName = "Left Side OSV-Top Plunger Location(from top of screen to center of plunger)"
                    End If
                 
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsComponentParts As Boolean

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Left Side OSV - Bottom Plunger Location
            'Specify CPHLBtmPlung
            sVSAQuestionName = "Left Side OSV - Bottom Plunger Location"

            oQuestion = FindQuestion(oWindow, "Component Parts", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bIsComponentParts = CC_IsStandAloneComponentPartsScreen(oWindow)
                
                    If bIsComponentParts = True Then
                        sQOriginalBackendName = "Left Side OSV-Bottom Plunger Location(from btm of screen to center of plunger)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsComponentParts As Boolean

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Right Side OSV - Top Plunger Location
            'Specify CPHRTopPlung
            sVSAQuestionName = "Right Side OSV - Top Plunger Location"

            oQuestion = FindQuestion(oWindow, "Component Parts", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    bIsComponentParts = CC_IsStandAloneComponentPartsScreen(oWindow)
                
                    If bIsComponentParts = True Then
                        sQOriginalBackendName = "Right Side OSV-Top Plunger Location(from top of screen to center of plunger)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsComponentParts As Boolean
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Right Side OSV - Bottom Plunger Location
            'Specify CPHRBtmPlung
            sVSAQuestionName = "Right Side OSV - Bottom Plunger Location"

            oQuestion = FindQuestion(oWindow, "Component Parts", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bIsComponentParts = CC_IsStandAloneComponentPartsScreen(oWindow)
                
                    If bIsComponentParts = True Then
                        sQOriginalBackendName = "Right Side OSV-Bottom Plunger Location(from btm of screen to center of plunger)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsComponentParts As Boolean

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Screen Pin Location-Left OSV
            'LeftOSVFromEdge
            sVSAQuestionName = "Screen Pin Location-Left OSV"
            oQuestion = FindQuestion(oWindow, "Component Parts", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bIsComponentParts = CC_IsStandAloneComponentPartsScreen(oWindow)
                
                    If bIsComponentParts = True Then
                        sQOriginalBackendName = "Screen Pin Location-Left OSV(from edge of screen to center of pin)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsComponentParts As Boolean

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Screen Pin Location-Right OSV
            'RightOSVFromEdge
            sVSAQuestionName = "Screen Pin Location-Right OSV"

            oQuestion = FindQuestion(oWindow, "Component Parts", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bIsComponentParts = CC_IsStandAloneComponentPartsScreen(oWindow)
                
                    If bIsComponentParts = True Then
                        sQOriginalBackendName = "Screen Pin Location-Right OSV(from edge of screen to center of pin)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsComponentParts As Boolean
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Special Handle Location
            'CP Handle Loc from BDS
            sVSAQuestionName = "Special Handle Location"

            oQuestion = FindQuestion(oWindow, "Component Parts", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bIsComponentParts = CC_IsStandAloneComponentPartsScreen(oWindow)
                
                    If bIsComponentParts = True Then
                        sQOriginalBackendName = "Special Handle Location(from bottom of screen to center of handle)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsComponentParts As Boolean
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================


            Dim sComponentProduct As String

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Special Cross Bar Location
            'CP Cross Bar Loc from BDS
            sVSAQuestionName = "Special Cross Bar Location"

            oQuestion = FindQuestion(oWindow, "Component Parts", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bIsComponentParts = CC_IsStandAloneComponentPartsScreen(oWindow)
                    sComponentProduct = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
                    If bIsComponentParts = True Then
                        ' Products whose value contains Double Sliding or Double Slider measure
                        ' the cross bar from the left OSV edge. Every other stand-alone screen
                        ' product measures from the bottom. Component Product is read even for
                        ' windows that are not stand-alone screen parts, but it is only used
                        ' inside this check.
                        If Not (sComponentProduct.Contains("Double Sliding") Or sComponentProduct.Contains("Double Slider")) Then
                            sQOriginalBackendName = "Special Cross Bar Location(from bottom of screen to center of cross bar)"
                        Else
                            sQOriginalBackendName = "Special Cross Bar Location(from edge of screen Left Side OSV to center of cross bar)"
                        End If
                    End If

                    ' Unlike every other pass, this call sits inside the Visible check. A hidden
                    ' Special Cross Bar Location question therefore gets no display name from this
                    ' routine at all.
                    ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
                End If
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bUseAdditionalItems1Screws As Boolean
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Left Cross Hardware
            'Scrn2pc_hardware
            sVSAQuestionName = "Additional Item 1"

            oQuestion = FindQuestion(oWindow, "Additional Items", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    ' Each of the five Additional Item passes uses its own CC_UseAdditionalItems
                    ' check, so each item can carry the Screws suffix independently of the others.
                    bUseAdditionalItems1Screws = CC_UseAdditionalItems1Screws(oWindow)
                    If bUseAdditionalItems1Screws = True Then
                        sQOriginalBackendName = "Additional Item 1 (Screws)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bUseAdditionalItems2Screws As Boolean
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Right Cross Hardware
            'Scrn2pc_hardware
            sVSAQuestionName = "Additional Item 2"

            oQuestion = FindQuestion(oWindow, "Additional Items", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bUseAdditionalItems2Screws = CC_UseAdditionalItems2Screws(oWindow)
                    If bUseAdditionalItems2Screws = True Then
                        sQOriginalBackendName = "Additional Item 2 (Screws)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bUseAdditionalItems3Screws As Boolean
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Corner Cross Hardware
            'Scrn4pc_hardware
            sVSAQuestionName = "Additional Item 3"

            oQuestion = FindQuestion(oWindow, "Additional Items", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bUseAdditionalItems3Screws = CC_UseAdditionalItems3Screws(oWindow)
                    If bUseAdditionalItems3Screws = True Then
                        sQOriginalBackendName = "Additional Item 3 (Screws)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bUseAdditionalItems4Screws As Boolean
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Scrn4pc_hardware
            sVSAQuestionName = "Additional Item 4"

            oQuestion = FindQuestion(oWindow, "Additional Items", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bUseAdditionalItems4Screws = CC_UseAdditionalItems4Screws(oWindow)
                    If bUseAdditionalItems4Screws = True Then
                        sQOriginalBackendName = "Additional Item 4 (Screws)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bUseAdditionalItems5Screws As Boolean
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Scrn4pc_hardware
            sVSAQuestionName = "Additional Item 5"

            oQuestion = FindQuestion(oWindow, "Additional Items", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bUseAdditionalItems5Screws = CC_UseAdditionalItems5Screws(oWindow)
                    If bUseAdditionalItems5Screws = True Then
                        sQOriginalBackendName = "Additional Item 5 (Screws)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsComponentParts As Boolean
            Dim sComponentProduct As String
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Panel Hinging
            'WndwPnlChngCOM
            sVSAQuestionName = "Panel Hinging"

            oQuestion = FindQuestion(oWindow, "Component Parts", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                
                    sComponentProduct = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
                    ' This rename does not check for stand-alone component parts. Any visible
                    ' Panel Hinging question with one of these exact Component Product values is
                    ' relabeled. Casement and Awning share the Window Hinging label.
                    If sComponentProduct = "Casement" Or sComponentProduct = "Awning" Then
                        sQOriginalBackendName = "Window Hinging"
                    ElseIf sComponentProduct = "Exterior Swinging Door" Then
                        sQOriginalBackendName = "Panel Hinging (door pulled toward you)"
                    End If
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsFieldService As Boolean


            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            Dim oAnswer As Answer
            Dim sAnswerName As String
            Dim bIsSashKit As Boolean

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Unit Type    unit_type    NO, CO, fs  
            sVSAQuestionName = "Unit Type"

            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    ' Only CC_IsFieldService decides the question label; every other window keeps
                    ' the backend name.
                    bIsFieldService = CC_IsFieldService(oWindow)

                    If bIsFieldService = True Then
                        sQOriginalBackendName = "Original Unit Type"
                    End If

                End If

                '//change "Jambliner Only" answer named for QA
                oAnswer = oQuestion.Answers("Jambliner Only")
                ' The answer is handled outside the question's Visible check. It only needs the
                ' question to exist and the answer to be visible. Sash kit windows get the with
                ' Clips wording and every other window gets the alternative wording. A hidden
                ' answer is passed its own backend name.
                If Not oAnswer Is Nothing Then

                    sAnswerName = oAnswer.BackendName
                    If oAnswer.Visible = True Then
                        bIsSashKit = CC_IsSashKit(oWindow)
                        If bIsSashKit = True Then
                            sAnswerName = "Jambliner Only (with Clips)"
                        Else
                            sAnswerName = "Jambliner Only (for Milenix Unit)"
                        End If
                    End If

                    ChangeAnswerDisplayName(oAnswer, sAnswerName)
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)

            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsFieldService As Boolean
            Dim bIsCP As Boolean


            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            Dim oAnswer As Answer



            sQChangedBackendName = ""
            sQOriginalBackendName = ""


            'Only done for question if answer = field service.
            'Unit Type    ComponentPartType    NO, CO, fs  
            sVSAQuestionName = "Component Part Type"

            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    bIsFieldService = CC_IsFieldService(oWindow)
                    bIsCP = CC_IsComponentParts(oWindow)

                    ' Both checks must hold here. A field service window that is not a component
                    ' part keeps Component Part Type, whereas Unit Type above needs only field
                    ' service.
                    If bIsFieldService = True And bIsCP = True Then
                        sQOriginalBackendName = "Original Component Part Type"
                    End If

                End If


                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)

            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsExtDoor As Boolean
            Dim bIsSldDoor As Boolean
            Dim sStyle As String


            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            Dim oAnswer As Answer
            Dim sAnswerName As String
            Dim bIsSashKit As Boolean

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Number of Pieces of Glass Required   NumGlassLite
            sVSAQuestionName = "Number of Pieces of Glass Required"

            oQuestion = FindQuestion(oWindow, "Item Information", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bIsExtDoor = CC_IsExteriorDoor(oWindow)
                    bIsSldDoor = CC_IsSlidingDoor(oWindow)
                    sStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
                    ' Comparison binds tighter than And, so this reads as ((exterior door Or
                    ' sliding door) = True) And (panel style check). The per-panel wording applies
                    ' only to those two door types, and only when Panel Style is exactly Custom
                    ' Panel Style w/ Glass.
                    If (bIsExtDoor Or bIsSldDoor) = True And sStyle = "Custom Panel Style w/ Glass" Then
                        sQOriginalBackendName = "Number of Pieces of Glass Required (Per Panel)"
                    End If
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            'Hinging   DoorWndwHing    
            Dim bIsExtDoor As Boolean
            Dim bIsSldPivotDoor As Boolean
            Dim bIsSldLiftandSlide As Boolean
            Dim bIsSldMultiSlide As Boolean
            Dim bIsSldTiltSlideDoor As Boolean
            Dim bIsInswingCasement As Boolean
            Dim bIsInswingFrench As Boolean

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Hinging

            sVSAQuestionName = "Hinging"

            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bIsExtDoor = CC_IsExteriorDoor(oWindow)
                    bIsSldPivotDoor = CC_IsPivotDoor(oWindow)
                    bIsSldLiftandSlide = CC_IsLiftandSlide(oWindow)
                    bIsSldMultiSlide = CC_IsMultiSlide(oWindow)
                    bIsSldTiltSlideDoor = CC_IsTiltSlideDoor(oWindow)
                    bIsInswingCasement = CC_IsInswingCasement(oWindow)
                    bIsInswingFrench = CC_IsInswingFrenchCasement(oWindow)
                    ' The first matching branch wins. A window that passes the exterior-door or
                    ' CC_IsPivotDoor check gets the pulls-towards-you label even if a later check
                    ' would also hold. Multi slide shares the outside-view label with the two
                    ' inswing casement types, while lift and slide and tilt slide use the inside
                    ' view. A window matching none of the checks keeps Hinging.
                    If (bIsExtDoor = True Or bIsSldPivotDoor = True) Then
                        sQOriginalBackendName = "Hinging (As Door Pulls Towards You)"
                    ElseIf (bIsSldLiftandSlide = True Or bIsSldTiltSlideDoor = True) Then
                        sQOriginalBackendName = "Hinging (Inside View)"
                    ElseIf (bIsInswingCasement = True Or bIsInswingFrench = True Or bIsSldMultiSlide = True) Then
                        sQOriginalBackendName = "Hinging (Outside View)"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim sSashMaterial As String
            Dim sUnitType As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Sash Material changed to: For Sash Material
            sVSAQuestionName = "Sash Material"

            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)

                    ' Only the exact value Frame Only renames the question; Sash Only and the
                    ' other unit types keep Sash Material.
                    If (sUnitType = "Frame Only") Then
                        sQOriginalBackendName = "For Sash Material"
                    End If


                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim ssCHinges As String
            Dim ssCHingesPrep As String
            Dim ssCHingesPrepApproval As String
            Dim ssCHingesPrepApprovedBy As String
            Dim ssCHingesPrepApprovalComments As String
            Dim ssCHingelistAddOn As String
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Custom Hinges	ssCHinges	C
            sVSAQuestionName = "Custom Hinges"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    ' All five Custom Hinges passes test the same Hinge Type answer, and each
                    ' reads it again. Only the exact value Custom Hinge Prep renames them, so the
                    ' five labels switch together.
                    ssCHinges = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hinge Type", True)
                    If ssCHinges = "Custom Hinge Prep" Then
                        sQOriginalBackendName = "Custom Hinge Prep"
                    End If
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

            'Custom Hinges Approval	ssCHingesPrepApproval	C
            sVSAQuestionName = "Custom Hinges Approval"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    ssCHingesPrepApproval = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hinge Type", True)
                    If ssCHingesPrepApproval = "Custom Hinge Prep" Then
                        sQOriginalBackendName = "Custom Hinge Prep Approval"
                    End If
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

            'Custom Hinges Approved By	ssCHingesPrepApprovedBy	C
            sVSAQuestionName = "Custom Hinges Approved By"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    ssCHingesPrepApprovedBy = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hinge Type", True)
                    If ssCHingesPrepApprovedBy = "Custom Hinge Prep" Then
                        sQOriginalBackendName = "Custom Hinge Prep Approved By"
                    End If
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

            'Custom Hinges Approval Comments	ssCHingesPrepApprovalComments	C
            sVSAQuestionName = "Custom Hinges Approval Comments"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    ssCHingesPrepApprovalComments = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hinge Type", True)
                    If ssCHingesPrepApprovalComments = "Custom Hinge Prep" Then
                        sQOriginalBackendName = "Custom Hinge Prep Approval Comments"
                    End If
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

            'Custom Hinges List Add-on	ssCHingelistAddOn	C
            sVSAQuestionName = "Custom Hinges List Add-on"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    ssCHingelistAddOn = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hinge Type", True)
                    If ssCHingelistAddOn = "Custom Hinge Prep" Then
                        sQOriginalBackendName = "Custom Hinge Prep List Add-on"
                    End If
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsEXSArch As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Custom Exterior Sticking Architectural Detail Approval	ssCustomExteriorStickingArchitecturalDetailApproval	M
            'Custom Exterior Sticking Architectural Detail Approved By	ssCustomExteriorStickingArchitecturalDetailApprovedBy	M
            'Cust Exterior Sticking Architectural Detail Approval Comments	ssCustomExteriorStickingArchitecturalComments	C
            'Custom Exterior Sticking Architectural Detail List Add-on	ssCustomExteriorStickingArchitecturalListAdd	M
            'Cust Exterior Stick Architural Detail Shipping/Setup List Add-on	 ssCustStickArchitectDetailSSAdd 

            'Custom Exterior Sticking Architectural Detail Approval	ssCustomExteriorStickingArchitecturalDetailApproval	M

            sVSAQuestionName = "Custom Ext Sticking Architectural Detail Approval"
            ' This pass and the architectural detail passes after it rename the question whenever
            ' it is visible, with no product condition. A hidden question keeps its abbreviated
            ' backend name. Each pass acts only when FindQuestion finds the question under the
            ' exact abbreviated name given.
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Exterior Sticking Architectural Detail Approval"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            'Custom Exterior Sticking Architectural Detail Approved By	ssCustomExteriorStickingArchitecturalDetailApprovedBy	M
            sVSAQuestionName = "Custom Ext Sticking Architect Detail Approved By"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Exterior Sticking Architectural Detail Approved By"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsEXSArch As String


            'Cust Exterior Sticking Architectural Detail Approval Comments	ssCustomExteriorStickingArchitecturalComments	C
            sVSAQuestionName = "Cust Ext Sticking Architect Detail Appvl Comments"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Cust Exterior Sticking Architectural Detail Approval Comments"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsEXSArch As String

            'Custom Exterior Sticking Architectural Detail List Add-on	ssCustomExteriorStickingArchitecturalListAdd	M
            sVSAQuestionName = "Custom Ext Sticking Architect Detail List Add-on"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Exterior Sticking Architectural Detail List Add-on"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsEXSArch As String


            'Cust Exterior Stick Architural Detail Shipping/Setup List Add-on	 ssCustStickArchitectDetailSSAdd 
            'Change Cust for Software name for Custom
            sVSAQuestionName = "Cust Ext Stick Archit Detail Ship/Set List Add-on"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Cust Exterior Sticking Architural Detail Shipping/Setup List Add-on"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Custom Glazing Bead Architectural Detail Approved By	ssCustomGlazingBeadArchProcessedBy	M
            sVSAQuestionName = "Custom Glazing Bead Architect Detail Approved By"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Glazing Bead Architectural Detail Approved By"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next


        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Cust Glazing Bead Architectural Detail Approval Comments	ssCustomGlazingBeadArchApvlComments	C
            'Name change: From "Cust Glazing Bead Architect Detail Appvl Comments" to "Cust Glazing Bead Architectural Detail Approval Comments"
            sVSAQuestionName = "Cust Glazing Bead Architect Detail Appvl Comments"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Cust Glazing Bead Architectural Detail Approval Comments"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Custom Glazing Bead Architectural Detail List Add-on	ssCustomGlazingBeadArchListAdd	M
            'Name change: From "Custom Glazing Bead Architect Detail List Add-on" to "Custom Glazing Bead Architectural Detail List Add-on"
            sVSAQuestionName = "Custom Glazing Bead Architect Detail List Add-on"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Glazing Bead Architectural Detail List Add-on"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Custom Glazing Bead Architectural Detail Shipping/Setup List Add-on	ssCustGlazBeadArchSSListAdd	M
            'Name change: From "Cust Glaz Bead Archit Detail Ship/Set List Add-on" to "Cust Glazing Bead Architural Detail Shipping/Setup List Add-on"
            sVSAQuestionName = "Cust Glaz Bead Archit Detail Ship/Set List Add-on"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Cust Glazing Bead Architural Detail Shipping/Setup List Add-on"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String


            'Custom Interior Stops Architectural Detail Approval	ssCustomIntStopsArchitecturalDetailApproval	M
            'Name change: From "Custom Int Stops Architectural Detail Approval" to "Custom Interior Stops Architectural Detail Approval"
            sVSAQuestionName = "Custom Int Stops Architectural Detail Approval"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Interior Stops Architectural Detail Approval"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String


            'Custom Interior Stops Architectural Detail Approved By	ssCustomIntStopsArchitecturalDetailApprovedBy	M
            'Name change: From "Custom Int Stops Architectural Detail Approved By" to "Custom Interior Stops Architectural Detail Approved By"
            sVSAQuestionName = "Custom Int Stops Architectural Detail Approved By"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Interior Stops Architectural Detail Approved By"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Custom Interior Stops Architectural Detail Approval Comments	ssCustomIntStopsArchitecturalComments	C
            sVSAQuestionName = "Cust Int Stops Architect Detail Approval Comments"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Interior Stops Architectural Detail Approval Comments"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Custom Interior Stops Architectural Detail List Add-on	ssCustomIntStopArchitecturalListAdd	M
            sVSAQuestionName = "Cust Interior Stops Architect Detail List Add-on"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Cust Interior Stops Architectural Detail List Add-on"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Custom Interior Stops Architectural Detail Shippin/Setup List Add-on	ssCustIntStopArchitectDetailSSAdd	M
            sVSAQuestionName = "Cust Int Stop Architect Detail Ship/Set List Addon"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Interior Stops Architectural Detail Shippin/Setup List Add-on"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String


            'Custom Int Mulls Architectural Detail Approval	ssCustIntMullsArchitecturalDetailApproval	M
            'Change Int for Interior
            sVSAQuestionName = "Custom Int Mulls Architectural Detail Approval"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Interior Mulls Architectural Detail Approval"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            'Custom Int Mull Architectural Detail Approved By	ssCustIntMullArchitecturalDetailApprovedBy	M
            'Interior for Int
            sVSAQuestionName = "Custom Int Mull Architectural Detail Approved By"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Interior Mull Architectural Detail Approved By"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsEXSArch As String


            'Custom Int Mull Architectural Detail Approval Comments	ssCustomIntMullArchitecturalComments	C
            'Change Int for Interior
            sVSAQuestionName = "Cust Int Mull Architect Detail Approval Comments"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Interior Mull Architectural Detail Approval Comments"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsEXSArch As String

            'Custom Interior Mull Architectural Detail List Add-on	ssCustomIntMullArchitecturalListAdd	M
            'Change Int for Interior
            sVSAQuestionName = "Cust Interior Mull Architect Detail List Add-on"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Interior Mull Architectural Detail List Add-on"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsEXSArch As String


            'Custom Int Mull Architectural Detail Shipping/Setup List Add-on	ssCustIntMullArchitectDetailSSAdd	M
            'Change Int for Interior
            sVSAQuestionName = "Cust Int Mull Architect Detail Ship/Set List Addon"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Interior Mull Architectural Detail Shipping/Setup List Add-on"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String


            'Custom Astragal Architectural Detail Approval Comments	ssCustomAstrArchitecturalComments	C
            'Name change: From "Custom Astragal Architect Detail Approval Comments" to "Custom Astragal Architectural Detail Approval Comments"
            sVSAQuestionName = "Custom Astragal Architect Detail Approval Comments"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Astragal Architectural Detail Approval Comments"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Custom Astragal Architectural Detail Shipping/Setup List Add-on	ssCustAstrArchitectDetailSSAdd	M
            'Name change: From "Cust Astragal Architect Detail Ship/Set List Addon" to "Custom Astragal Architectural Detail Shipping/Setup List Add-on"
            sVSAQuestionName = "Cust Astragal Architect Detail Ship/Set List Addon"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Astragal Architectural Detail Shipping/Setup List Add-on"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Custom Exterior Sticking Architectural Detail Shipping/Setup List Add-on	ssCustStickArchitectDetailSSAdd	M
            'Name change: From "Cust Ext Stick Archit Detail Ship/Set List Add-on" to "Custom Exterior Sticking Architectural Detail Shipping/Setup List Add-on"
            sVSAQuestionName = "Cust Ext Stick Archit Detail Ship/Set List Add-on"
            oQuestion = FindQuestion(oWindow, "Unit", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sQOriginalBackendName = "Custom Exterior Sticking Architectural Detail Shipping/Setup List Add-on"
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsHDI As Boolean
            Dim bIsSgSlide As Boolean
            Dim bIsInsideViewSD As Boolean
            Dim bIsSash As Boolean
            Dim sSashStyle As String
            Dim sSashFold As String
            Dim bIsEXS As Boolean
            Dim sUnitType As String
            Dim sSubUnitType As String


            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Door Hardware	EXTHDI	C
            'hardwareChangelist.xls Row 17
            'In hardware module: singledoor_hardware = Door Hardware Prep
            'When = UnitType Frame Only OR CO; AND NOT (a Sliding door)
            'Name change: From "Door Hardware" to "Door Hardware Prep"
            sVSAQuestionName = "Door Hardware"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName


                If (oQuestion.Visible = True) Then

                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    sSubUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True)

                    bIsEXS = CC_IsExteriorDoor(oWindow)
                    bIsHDI = CC_IsSlidingDoor(oWindow)

                    ' bIsHDI holds the CC_IsSlidingDoor result and bIsEXS holds the exterior door
                    ' result. Frame Only qualifies unless the window is a sliding door. Astragal
                    ' Only qualifies only for an exterior door. Other unit types keep Door
                    ' Hardware.
                    If ((sUnitType = "Frame Only" And bIsHDI = False) Or (sUnitType = "Astragal Only" And bIsEXS = True)) Then
                        sQOriginalBackendName = "Door Hardware Prep"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsHDI As Boolean
            Dim bIsSgSlide As Boolean
            Dim bIsInsideViewSD As Boolean
            Dim bIsSash As Boolean
            Dim sSashStyle As String
            Dim sSashFold As String
            Dim bIsEXS As Boolean
            Dim sUnitType As String
            Dim sSashMaterial As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Boring	HDI	C
            'CCRWDB
            sVSAQuestionName = "Boring"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName


                If (oQuestion.Visible = True) Then

                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    sSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)

                    ' Frame Only needs Fiberglass as the Sash Material. Astragal Only is renamed
                    ' for any material. Other unit types keep Boring.
                    If (sUnitType = "Frame Only" And sSashMaterial = "Fiberglass") Then
                        sQOriginalBackendName = "Frame Bore Prep"
                    ElseIf (sUnitType = "Astragal Only") Then
                        'Astragal Boring Prep
                        sQOriginalBackendName = "Boring Prep"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsHDI As Boolean
            Dim bIsSgSlide As Boolean
            Dim bIsInsideViewSD As Boolean
            Dim bIsSash As Boolean
            Dim sSashStyle As String
            Dim sSashFold As String
            Dim bIsEXS As Boolean
            Dim sUnitType As String
            Dim sSubUnitType As String
            Dim sSashMaterial As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Deadlock Bore  HDIDL  C
            'CCRWAPCP
            sVSAQuestionName = "Deadlock Bore"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName


                If (oQuestion.Visible = True) Then

                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    sSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)

                    ' This applies the same Frame Only and Fiberglass rule as Boring, without the
                    ' Astragal Only branch.
                    If ((sUnitType = "Frame Only" And sSashMaterial = "Fiberglass")) Then
                        sQOriginalBackendName = "Frame Deadlock Bore Prep"
                    End If
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsHDI As Boolean
            Dim bIsSgSlide As Boolean
            Dim bIsInsideViewSD As Boolean
            Dim bIsSash As Boolean
            Dim sSashStyle As String
            Dim sSashFold As String
            Dim bIsEXS As Boolean
            Dim sHDC As String
            Dim bIsFF As Boolean

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Hardware Color	HDC	C
            'Change BackendName to "Door Hardware Color" for folding doors or windows
            sVSAQuestionName = "Hardware Color"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName

                If (oQuestion.Visible = True) Then
                    ' Only CC_IsFoldingDoorOrWindow decides this rename, as it does for Pull
                    ' Handle(s) below.
                    bIsFF = CC_IsFoldingDoorOrWindow(oWindow)
                    If (bIsFF = True) Then
                        sQOriginalBackendName = "Door Hardware Color"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            Dim bIsHDI As Boolean
            Dim bIsSgSlide As Boolean
            Dim bIsInsideViewSD As Boolean
            Dim bIsSash As Boolean
            Dim sSashStyle As String
            Dim sSashFold As String
            Dim bIsEXS As Boolean
            Dim sUnitType As String
            Dim sSubUnitType As String
            Dim sHinging As String
            Dim sOperation As String
            'Astragal Lookup Table. This Lookup Table is used to determine whether or not astragal information needs to be output.
            Dim sQValue As String


            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Astragal?  (HCQ_AsTrg)  C
            'Only for: Sash Only; Frame Only
            'CCAstgla
            sVSAQuestionName = "Astragal"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName


                If (oQuestion.Visible = True) Then

                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    sSubUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True)
                    sHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                    sOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
                    'astgrlk
                    sQValue = CommonConstants.PK_LookupAttribute(oWindow, "287", sHinging, sSubUnitType, sOperation)
                    ' And binds tighter than Or, so this reads as Frame Only Or (Sash Only And
                    ' lookup = Active). A visible Frame Only window gets the sizing label whatever
                    ' the lookup returns. For Sash Only, the lookup on hinging, sub unit type and
                    ' operation must return exactly Active.
                    If (sUnitType = "Frame Only" Or sUnitType = "Sash Only" And sQValue = "Active") Then
                        sQOriginalBackendName = "Astragal? - needed for Sizing"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Astragal Margin Cover	AMC_IA	C
            'In hardware module: qhscr_as_hardware
            'When = Operation= Outswing AND Unit Type= Astragal Only OR Sash Only

            'Name change: From "Astragal Margin Cover" to "Include Astragal Margin Cover"
            sVSAQuestionName = "Astragal Margin Cover"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    Dim sUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    Dim sOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)

                    ' Operation must be exactly Outswing for either Astragal Only or Sash Only.
                    ' Frame Only never gets the Include wording.
                    If (sUnitType = "Astragal Only" Or sUnitType = "Sash Only") And sOperation = "Outswing" Then
                        sQOriginalBackendName = "Include Astragal Margin Cover"
                    End If
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        'Hinge Type	hinge_type	C
        'In hardware module: hinge_bore_location.  This sub button mods the word "Type" to ""
        'When = Unit Type NOT = Astragal Only Or Sash Only
        'OR when Type of hinge = X

        'Name change: From "Hinge Type" to "Hinge Type Prep"
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim sUnitType As String
            Dim sKitFieldFolding As String
            Dim bIsIntDoor As Boolean

            Dim bIs4500 As Boolean
            Dim bIsEXS As Boolean

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Hinge Type	hinge_type	C
            'Name change: From "Hinge Type" to "Hinge Type Prep"
            sVSAQuestionName = "Hinge Type"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    'Not Ext sgmt
                    sKitFieldFolding = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Include Folding Hardware Kit", True)
                    'Ext sgmt
                    bIsIntDoor = CC_IsInteriorDoor(oWindow)
                    'Ext sgmt
                    bIs4500 = CC_Is4500(oWindow)
                    'Ext sgmt
                    bIsEXS = CC_IsExteriorDoor(oWindow)
                    ' The grouping is (Sash Only, a folding kit answer that does not start with
                    ' Yes, and neither CC_Is4500 nor an exterior door) Or (Astragal Only and not
                    ' an interior door). Frame Only and every other unit type never get Hinge Type
                    ' Prep. StartsWith is case-sensitive, so any folding kit answer that begins
                    ' with Yes counts as having the kit.
                    If ((sUnitType = "Sash Only" And Not sKitFieldFolding.StartsWith("Yes")) And Not (bIs4500 Or bIsEXS) Or (sUnitType = "Astragal Only" And Not bIsIntDoor)) Then
                        sQOriginalBackendName = "Hinge Type Prep"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)

            End If


        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim sUnitType As String
            Dim sKitFieldFolding As String
            Dim bIsExteriorHG As Boolean
            Dim bIsIntDoor As Boolean

            Dim bIsHDI As Boolean
            Dim bIs4500 As Boolean
            Dim bIsEXS As Boolean

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Hinge Color	HGColor
            'In hardware module: _Gen_Ren_Proc_Hingecolor_hardware
            'When = Unit Type = Frame Only OR Sash Only; AND NOT Include Folding Hardware Kit:  (1 of 2)  = No
            'NOT(InsideView SD, or 4600 Series)
            sVSAQuestionName = "Hinge Color"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    'Ext sgmt
                    sKitFieldFolding = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Include Folding Hardware Kit", True)
                    'Ext sgmt
                    bIsIntDoor = CC_IsInswingCasement(oWindow)
                    bIsExteriorHG = CC_IsInswingFrenchCasement(oWindow)

                    ' Here bIsIntDoor holds the CC_IsInswingCasement result and bIsExteriorHG
                    ' holds the CC_IsInswingFrenchCasement result. Frame Only qualifies whatever
                    ' the folding kit answer is. Sash Only qualifies only when that answer does
                    ' not start with Yes. Either inswing type excludes both unit types.
                    If ((sUnitType = "Frame Only" Or (sUnitType = "Sash Only" And Not sKitFieldFolding.StartsWith("Yes"))) And Not (bIsIntDoor Or bIsExteriorHG)) Then
                        'only UnitType == "Sash Only" or "Frame Only" and NOT (InsideView SD, or 4600 Series)
                        sQOriginalBackendName = "Hinge Color / Prep"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsHDI As Boolean
            Dim bIsSgSlide As Boolean
            Dim bIsInsideViewSD As Boolean
            Dim bIsSash As Boolean
            Dim sSashStyle As String
            Dim sSashFold As String
            Dim bIsEXS As Boolean
            Dim sHPL As String
            Dim bIsFF As Boolean

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'PDL Handle Location	DHSOW_VNG_HNDL_AT	C
            'handles.xls Row 31
            'Handle Locations New PTH PDL Handle Location
            'Name change: From "Pull Handle(s)" to "Pull Handle(s) (for Swinging Panels Non-Hinge Stile)"
            sVSAQuestionName = "Pull Handle(s)"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName

                If (oQuestion.Visible = True) Then
                    bIsFF = CC_IsFoldingDoorOrWindow(oWindow)
                    If (bIsFF = True) Then
                        sQOriginalBackendName = "Pull Handle(s) (for Swinging Panels Non-Hinge Stile)"
                    End If
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim sUnitType As String
            Dim bIsSash As Boolean

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Roller Catch	HRC	    C
            sVSAQuestionName = "Roller Catch"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    'Ext sgmt
                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    'only UnitType == "Sash Only"
                    If (sUnitType = "Sash Only") Then
                        ' Only the exact unit type Sash Only adds Prep; other unit types keep
                        ' Roller Catch.
                        sQOriginalBackendName = "Roller Catch Prep"
                    End If
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim sUnitType As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Jambliner	HJ	C
            sVSAQuestionName = "Jambliner"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    'Ext sgmt
                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    'only UnitType == "Jambliner Only"
                    If (sUnitType = "Jambliner Only") Then
                        ' Only the exact unit type Jambliner Only shows Jambliner Color.
                        sQOriginalBackendName = "Jambliner Color"
                    End If
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim sScrnOp As String
            Dim bIsEXSHardware As Boolean

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Screen Operation	scrn Opn	    C
            'handles.xls Row 62
            'changing from "Screen Operation" to "Screen Operation (As Screen Pulls Towards You)"
            sVSAQuestionName = "Screen Operation"
            oQuestion = FindQuestion(oWindow, "Hardware-Accessories", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName

                If (oQuestion.Visible = True) Then
                    bIsEXSHardware = CC_IsExteriorDoor(oWindow)

                    sScrnOp = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)

                    ' Both values come from the same window. The window must be an exterior door
                    ' and the Screen answer must be exactly Swinging Screen.
                    If ((bIsEXSHardware = True) And (sScrnOp = "Swinging Screen")) Then
                        sQOriginalBackendName = "Screen Operation (As Screen Pulls Towards You)"
                    End If
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsSash As Boolean
            Dim sUnitType As String
            Dim sQAnswer As String
            Dim sSashType As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'SpeciesExt 	SpcExtTCD	C
            sVSAQuestionName = "Species"
            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then


                    ' The Change Species answer alone picks the label. Any answer not listed, or
                    ' none, keeps Species.
                    sQAnswer = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True)
                    If sQAnswer = "Visible Interior" Then
                        sQOriginalBackendName = "Visible Interior Species"
                    ElseIf sQAnswer = "Visible Interior and Exterior" Then
                        sQOriginalBackendName = "Visible Interior/Exterior Species"
                    ElseIf sQAnswer = "Solid (Visible and Non Visible)" Then
                        sQOriginalBackendName = "Solid Species Material"
                    End If
                
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next


        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsSash As Boolean
            Dim sGlazeingBead As String
            Dim sUnitType As String
            Dim sQAnswer As String
            Dim sSashType As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'SashSpeciesInt	SSpcInt_C	C
            sVSAQuestionName = "Sash Species"
            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    'Ext sgmt
                    sGlazeingBead = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True)
                    ' Needs Glass Only plus a Glazing Bead answer that is not empty and is neither
                    ' Included nor Not Included. Any other case keeps Sash Species.
                    If sUnitType = "Glass Only" And (sGlazeingBead <> "Included" And sGlazeingBead <> "Not Included") And sGlazeingBead <> "" Then
                        sQOriginalBackendName = "Glazing Bead Species"
                    End If
                
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsSash As Boolean
            Dim bIsEXS As Boolean
            Dim sUnitType As String
            Dim sSashMaterial As String
            Dim sCPCT As String
            Dim sQAnswer As String
            Dim sChangeFrameSpecies As String
            Dim sEXTCasing As String
            Dim bIsWCorGW As Boolean
            Dim bIsHeritage As Boolean
            Dim bIsClassicPlus As Boolean
            Dim sSeriesName As String
            Dim bIsUltra As Boolean
            Dim sOperator As String


            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Frame Species	FrmInt_C	C
            sVSAQuestionName = "Frame Species"
            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName

                If (oQuestion.Visible = True) Then

                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    ' bIsEXS holds the CC_IsComponentPartsExtCasing result, not an exterior door
                    ' check.
                    bIsEXS = CC_IsComponentPartsExtCasing(oWindow)
                    sSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
                    sChangeFrameSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Frame Species", True)
                    sSeriesName = oWindow.SeriesName
                    bIsHeritage = sSeriesName.Contains("Heritage")
                    bIsClassicPlus = sSeriesName.Contains("Classic")
                    bIsUltra = sSeriesName.Contains("Ultra")
                    ' Branch order matters. An exterior casing component part whose series
                    ' contains the Heritage literal wins over both Change Frame Species branches.
                    ' Visible Interior and Exterior applies to any series. The last branch needs
                    ' Visible Interior, a unit type other than Astragal Only, and a series
                    ' containing Classic or Ultra, or Heritage with Fiberglass sash material.
                    ' Contains is case-sensitive and matches anywhere in the series name.
                    If bIsEXS = True And bIsHeritage = True Then
                        sQOriginalBackendName = "Exterior Casing Species"
                    ElseIf sChangeFrameSpecies = "Visible Interior and Exterior" Then
                        sQOriginalBackendName = "Visible Interior/Exterior Frame Species"
                    ElseIf (bIsClassicPlus Or bIsUltra Or (bIsHeritage And (sSashMaterial = "Fiberglass"))) And (sChangeFrameSpecies = "Visible Interior" And sUnitType <> "Astragal Only") Then
                        sQOriginalBackendName = "Visible Frame Interior Species"
                    End If

                   
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Stop Species 	SpcIntStop_C	C
            'hingegenerraletc.xls Row 14  changed from Operator Cover /Stops Species
            sVSAQuestionName = "Stop Species"
            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    Dim bCPOpCov As Boolean = CC_IsComponentPartsOperatorCover(oWindow)
                    Dim bCPStops As Boolean = CC_IsComponentPartsStops(oWindow)

                    ' Both checks together give the combined label, and an operator cover alone
                    ' gives its own label. Stops without an operator cover keep Stop Species.
                    If bCPOpCov = True And bCPStops = True Then
                        sQOriginalBackendName = "Stops/Operator Cover Species"
                    ElseIf bCPOpCov = True Then
                        sQOriginalBackendName = "Operator Cover Species"

                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            'Interior Bar Species	SpcIntPDL_C	C
            'CPI = CP Interior Muntin
            sVSAQuestionName = "Species"
            ' This pass targets the same Species question in the same segment as the Change
            ' Species pass above, and it runs after it. Its ChangeQuestionDisplayName call is
            ' therefore the last one made on that question. When CC_IsComponentPartsPDLKit fails,
            ' it passes the question's own BackendName.
            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName

                If (oQuestion.Visible = True) Then

                    Dim bIsCPI As Boolean = CC_IsComponentPartsPDLKit(oWindow)
                    If bIsCPI = True Then
                        sQOriginalBackendName = "Interior Bar Species"
                    End If

                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim sQAnswerName As String
            Dim sUnitType As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'UnitColor	int_color_unit	C
            'Changed to Frame Color for frameonly key = fr
            'Changed to Sash Color for sash key = ash
            sVSAQuestionName = "Unit Color"

            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)

            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    'Ext sgmt
                    If sUnitType = "Frame Only" Then
                        ' Complete Unit and Mull Kit are set explicitly; any other unit type keeps
                        ' the backend name. Unit Finish and Unit Finish Sealer below use the same
                        ' mapping.
                        sQOriginalBackendName = "Frame Color"
                    ElseIf sUnitType = "Sash Only" Then
                        sQOriginalBackendName = "Sash Color"
                    ElseIf sUnitType = "Complete Unit" Or sUnitType = "Mull Kit" Then
                        sQOriginalBackendName = "Unit Color"
                    End If

                 
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim sUnitType As String
            Dim sQAnswer As String
            Dim sOperator As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'UnitFin	int_finish_unit	C
            'Name change: From "Unit Finish" to “Frame Finish"
            'when Unit Type is "Frame Only"
            'Name change: From "Unit Finish" to “Sash Finish"
            'when Unit Type is "Sash Only"
            sVSAQuestionName = "Unit Finish"
            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    'Ext sgmt
                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    ' This uses the same unit type mapping as Unit Color.
                    If sUnitType = "Frame Only" Then
                        sQOriginalBackendName = "Frame Finish"
                    ElseIf sUnitType = "Sash Only" Then
                        sQOriginalBackendName = "Sash Finish"
                    ElseIf sUnitType = "Complete Unit" Or sUnitType = "Mull Kit" Then
                        sQOriginalBackendName = "Unit Finish"
                    End If

                  
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim sUnitType As String
            Dim sQAnswer As String
            Dim sOperator As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'UnitFinSeal	IntFinShtSEAL	C
            '**Sealer/Varnish	•	•	Special Order Procedures Template		IntFinShtSEAL
            'Name change: From "Unit Finish Sealer" to “Frame Finish Sealer"
            'when Unit Type is "Frame Only"
            'Name change: From "Unit Finish Sealer" to “Sash Finish Sealer"
            'when Unit Type is "Sash Only"
            sVSAQuestionName = "Unit Finish Sealer"

            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)

            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    'Ext sgmt
                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)

                   
                    ' This uses the same unit type mapping as Unit Color and Unit Finish.
                    If sUnitType = "Frame Only" Then
                        sQOriginalBackendName = "Frame Finish Sealer"
                    ElseIf sUnitType = "Sash Only" Then
                        sQOriginalBackendName = "Sash Finish Sealer"
                    ElseIf sUnitType = "Complete Unit" Or sUnitType = "Mull Kit" Then
                        sQOriginalBackendName = "Unit Finish Sealer"
                    End If

                 
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim sSWW As String
            Dim bIsCP As Boolean
            Dim bIsEXSCasing As Boolean
            Dim bIsEXSJamb As Boolean
            Dim bIsEXSStop As Boolean
            Dim bIsEXSClip As Boolean
            Dim bIsEXSTrim As Boolean
            Dim sUnitType As String
            Dim sQAnswer As String
            Dim sOperator As String
            Dim bIsWindquest As Boolean
            Dim bIsNotVirIntDoor As Boolean

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'ExtColor	SCA_C	C
            sVSAQuestionName = "Exterior Color"
            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    'Ext sgmt
                    bIsWindquest = (oWindow.SeriesName.Contains("Windquest"))
                    bIsCP = CC_IsLinealBulkParts(oWindow)

                    bIsNotVirIntDoor = CC_IsLinealInteriorCasing(oWindow)
                    bIsEXSCasing = CC_IsLinealExteriorCasing(oWindow)
                    bIsEXSStop = CC_IsLinealGlazingBead(oWindow)
                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    sQAnswer = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True)
                    sOperator = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True)
                    ' Interior Casing/Accessories is read from the parent wrapping, so it is
                    ' shared by every window under that wrapping. CType throws
                    ' InvalidCastException if ParentWrapping is not a VSAWrapping.
                    sSWW = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Interior Casing/Accessories", True)

                    ' The first match wins. Lineal bulk parts that are exterior casing or glazing
                    ' bead show Color. Lineal interior casing shows Color only for the listed
                    ' Interior Casing/Accessories answers. A Component Part Kit whose Component
                    ' Part Type is Interior Casing/Accessories shows Interior Color, as does a
                    ' Glass Only window whose series contains Windquest and whose Glazing Bead is
                    ' Included. bIsCP holds the CC_IsLinealBulkParts result, bIsEXSStop the
                    ' glazing bead result and bIsNotVirIntDoor the interior casing result.
                    If (bIsCP = True And (bIsEXSCasing = True Or bIsEXSStop = True)) Then
                        sQOriginalBackendName = "Color"
                    ElseIf ((bIsCP And bIsNotVirIntDoor) And (sSWW = "Drywall Receptor" Or sSWW = "Frame Expander" Or sSWW.Contains("Mull Cover"))) Then
                        sQOriginalBackendName = "Color"
                    ElseIf sUnitType = "Component Part Kit" And sOperator = "Interior Casing/Accessories" Then
                        sQOriginalBackendName = "Interior Color"
                    ElseIf ((sUnitType = "Glass Only") And bIsWindquest = True And (sQAnswer = "Included")) Then
                        sQOriginalBackendName = "Interior Color"
                    End If
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsCP As Boolean
            Dim bIsNotVirIntDoor As Boolean
            Dim sSWW As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'ComponentPartsExteriorCasingFinish
            sVSAQuestionName = "Interior Finish"
            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    bIsCP = CC_IsLinealBulkParts(oWindow)

                    bIsNotVirIntDoor = CC_IsLinealInteriorCasing(oWindow)
                    sSWW = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Interior Casing/Accessories", True)


                    ' This is the same interior casing condition as for Exterior Color, but Frame
                    ' Expander is not among the accepted answers, so a frame expander keeps
                    ' Interior Finish.
                    If (bIsCP = True And bIsNotVirIntDoor = True) And (sSWW = "Drywall Receptor" Or sSWW.Contains("Mull Cover")) Then
                        sQOriginalBackendName = "Finish"
                    End If
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            Dim oAnswer As Answer
            Dim sAnswerName As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            '*****************************************************************************************
            '* for sash component of Tilt Slide Doors, jamb liner & wall thickness are deleted
            '* Here are the renames for lookups to be changed:
            '* CCEJBL3                           IntBLDR_C          Color of jamb liner 3 1/16" wall extension jamb
            '* CCEJBL4 	                        IntBLDR_C	       Color of jamb liner 4 9/16" wall extension jamb
            '* CCEJBL5 	                        IntBLDR_C	       Color of jamb liner 5 9/16" wall extension jamb
            '* CCFTHICK	                        IntWallOSS_C	   Wall Thickness
            '* CCESEESK	                        IntBLDR_C	       Jamb Liner
            '* PDCRVED	                        IntBLDR_C	       Jamb Liner (Curved Opening)

            'Interior Frame Species	IntFinSASH_C	C
            'Interior Frame Species
            'key = "Interior Paint (Forgent Match)" when series <> windquest AND <> wood clad ultra AND <> wood clad classic  *** change if win or Tilt or Wood Clad clas
            sVSAQuestionName = "Interior Frame Finish"

            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)

            If Not oQuestion Is Nothing Then


                ' The answer is looked up by name, and the pass does nothing when the lookup
                ' yields Nothing. The question's own visibility is not checked, only the answer's.
                ' Vinyl windows and the four FSC door and transom types keep the plain label, and
                ' a hidden answer gets its own backend name. The four finish passes below repeat
                ' this rule unchanged.
                oAnswer = oQuestion.Answers("Interior Paint")

                If Not oAnswer Is Nothing Then

                    sAnswerName = oAnswer.BackendName
                    If oAnswer.Visible = True Then
                        If Not (CC_IsVinyl(oWindow) Or CC_IsFSCExteriorDoor(oWindow) Or CC_IsFSCSlidingDoor(oWindow) Or CC_IsFSCSwingingDoorTransom(oWindow) Or CC_IsFSCSlidingDoorTransom(oWindow)) Then
                            sAnswerName = "Interior Paint (Forgent Match)"
                        End If
                    End If

                    ChangeAnswerDisplayName(oAnswer, sAnswerName)
                End If

            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            Dim oAnswer As Answer
            Dim sAnswerName As String

            'Interior Sash Finish	IntFinSASH_C	C
            'Interior Frame Species
            'key = "Interior Paint (Forgent Match)" when series <> windquest AND <> wood clad ultra AND <> wood clad classic  *** change if win or Tilt or Wood Clad clas
            sVSAQuestionName = "Interior Sash Finish"

            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)

            If Not oQuestion Is Nothing Then


                oAnswer = oQuestion.Answers("Interior Paint")

                If Not oAnswer Is Nothing Then

                    sAnswerName = oAnswer.BackendName
                    If oAnswer.Visible = True Then
                        If Not (CC_IsVinyl(oWindow) Or CC_IsFSCExteriorDoor(oWindow) Or CC_IsFSCSlidingDoor(oWindow) Or CC_IsFSCSwingingDoorTransom(oWindow) Or CC_IsFSCSlidingDoorTransom(oWindow)) Then
                            sAnswerName = "Interior Paint (Forgent Match)"
                        End If
                    End If

                    ChangeAnswerDisplayName(oAnswer, sAnswerName)
                End If

            End If

        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            Dim oAnswer As Answer
            Dim sAnswerName As String

            'Interior Divided Lite Bar Finish	IntFinPDL_C	C
            'Interior Frame Species
            'key = "Interior Paint (Forgent Match)" when series <> windquest AND <> wood clad ultra AND <> wood clad classic  *** change if win or Tilt or Wood Clad clas
            sVSAQuestionName = "Interior Divided Lite Bar Finish"

            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)

            If Not oQuestion Is Nothing Then


                oAnswer = oQuestion.Answers("Interior Paint")

                If Not oAnswer Is Nothing Then

                    sAnswerName = oAnswer.BackendName
                    If oAnswer.Visible = True Then
                        If Not (CC_IsVinyl(oWindow) Or CC_IsFSCExteriorDoor(oWindow) Or CC_IsFSCSlidingDoor(oWindow) Or CC_IsFSCSwingingDoorTransom(oWindow) Or CC_IsFSCSlidingDoorTransom(oWindow)) Then
                            sAnswerName = "Interior Paint (Forgent Match)"
                        End If
                    End If

                    ChangeAnswerDisplayName(oAnswer, sAnswerName)
                End If

            End If
        Next
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            Dim oAnswer As Answer
            Dim sAnswerName As String

            'ScreenFin	IntFinSCR_C	C
            'Interior Frame Species
            'key = "Interior Paint (Forgent Match)" when series <> windquest AND <> wood clad ultra AND <> wood clad classic  *** change if win or Tilt or Wood Clad clas
            sVSAQuestionName = "Screen Finish"

            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)

            If Not oQuestion Is Nothing Then


                oAnswer = oQuestion.Answers("Interior Paint")

                If Not oAnswer Is Nothing Then

                    sAnswerName = oAnswer.BackendName
                    If oAnswer.Visible = True Then
                        If Not (CC_IsVinyl(oWindow) Or CC_IsFSCExteriorDoor(oWindow) Or CC_IsFSCSlidingDoor(oWindow) Or CC_IsFSCSwingingDoorTransom(oWindow) Or CC_IsFSCSlidingDoorTransom(oWindow)) Then
                            sAnswerName = "Interior Paint (Forgent Match)"
                        End If
                    End If

                    ChangeAnswerDisplayName(oAnswer, sAnswerName)
                End If

            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            Dim oAnswer As Answer
            Dim sAnswerName As String

            'GrillFin	IntFinGALM>>RTU?	C
            'Interior Frame Species
            'key = "Interior Paint (Forgent Match)" when series <> windquest AND <> wood clad ultra AND <> wood clad classic  *** change if win or Tilt or Wood Clad clas
            sVSAQuestionName = "Grille Finish"

            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)

            If Not oQuestion Is Nothing Then


                oAnswer = oQuestion.Answers("Interior Paint")

                If Not oAnswer Is Nothing Then

                    sAnswerName = oAnswer.BackendName
                    If oAnswer.Visible = True Then
                        If Not (CC_IsVinyl(oWindow) Or CC_IsFSCExteriorDoor(oWindow) Or CC_IsFSCSlidingDoor(oWindow) Or CC_IsFSCSwingingDoorTransom(oWindow) Or CC_IsFSCSlidingDoorTransom(oWindow)) Then
                            sAnswerName = "Interior Paint (Forgent Match)"
                        End If
                    End If

                    ChangeAnswerDisplayName(oAnswer, sAnswerName)
                End If

            End If
        Next

        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsSlidingDoor As Boolean
            Dim sUnitType As String
            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'WSCA_C	C
            'IntWeatherstripSA1 Color change for frame only sliding door
            sVSAQuestionName = "Interlock and Weatherstrip Color"
            oQuestion = FindQuestion(oWindow, "Species-Finish-Color", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then

                    bIsSlidingDoor = CC_IsSlidingDoor(oWindow)
                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
                    ' Both conditions must hold: a sliding door and unit type exactly Frame Only.
                    ' Every other case keeps the interlock wording.
                    If bIsSlidingDoor = True And sUnitType = "Frame Only" Then
                        sQOriginalBackendName = "Weatherstrip Color"
                    End If
                End If
      
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        '//===================================================================================================================================
        '// Below scripts is to change the older Component Profile values to the new Component Profile list backend values
        '// for Extrusion, Aluminum Extrusion, Vinyl Extrusion Component Parts
        '//===================================================================================================================================
        Dim oCurrentAnswer As Answer
        Dim oQChanged As Question
        Dim sQChangedDisplayName As String

        Dim sAnswer As String
        Dim sChangedDisplayName As String
        Dim sSashBackEndName As String
        Dim sSashDisplayName As String
        Dim sProfileEntryType As String
        Dim sComponentProfile As String

        Dim sExtrusionSubSgmtName As String
        Dim bIsExtrusionCP As Boolean
        Dim bIsVinylExtrusionCP As Boolean

        For Each oChangedWindow As AWindow In oCommon.Windows

            ' These values are reset at the start of each window, so one window's segment name and
            ' profile text do not carry into the next window.
            sExtrusionSubSgmtName = ""
            sQChangedDisplayName = ""
            sSashBackEndName = ""
            sSashDisplayName = ""
            bIsExtrusionCP = CC_IsStandAloneComponentPartsAluminumExtrusion(oChangedWindow)
            bIsVinylExtrusionCP = CC_IsStandAloneComponentPartsVinylExtrusion(oChangedWindow)

            ' The aluminum check is tested first. A window for which both checks held would use
            ' the Extrusion Component Parts segment name. The chosen name decides which sub
            ' segment the Component Profile question and its entry type are read from.
            If bIsExtrusionCP = True Then
                sExtrusionSubSgmtName = "Extrusion Component Parts"
            ElseIf bIsVinylExtrusionCP = True Then
                sExtrusionSubSgmtName = "Vinyl Extrusion Component Parts"
            End If


            oQChanged = FindQuestion(oChangedWindow, sExtrusionSubSgmtName, "Component Profile")
            If Not oQChanged Is Nothing Then
                If oQChanged.Visible = True Then

                    'get current Component Profile Entry Type value
                    sProfileEntryType = GetQuestionCurrentBackEndValue(oChangedWindow, sExtrusionSubSgmtName, "Component Profile Entry Type", True)
                    sComponentProfile = GetQuestionCurrentBackEndValue(oChangedWindow, sExtrusionSubSgmtName, "Component Profile", True)

                    ' Answers are relabeled only when the entry type is exactly Select Profile
                    ' from List. Any other entry type leaves the profile answers with their
                    ' existing labels.
                    If (bIsExtrusionCP = True Or bIsVinylExtrusionCP = True) And sProfileEntryType = "Select Profile from List" Then
                        'First get the current backend value, then change its display name and for loop retrieve the old backend name to get the new display name
                        oCurrentAnswer = oQChanged.CurrentAnswer
                        If Not oQChanged Is Nothing Then
                            If oQChanged.Visible = True Then
                                ' Every answer in the list is relabeled, not only the current one,
                                ' so the whole drop-down shows code and name together.
                                For Each oSashAnswer As Answer In oQChanged.Answers
                                    sSashDisplayName = ""
                                    ' When the current Component Profile value is Nothing, the
                                    ' profile lookup is skipped for every answer, but the relabel
                                    ' below still runs.
                                    If Not sComponentProfile Is Nothing Then
                                        sAnswer = oSashAnswer.ToString()
                                        If sAnswer <> "" Then
                                            Dim bLoopExit As Object = False
                                            Dim vResult As String()
                                            ' PKProfileData returns one pipe-separated record for
                                            ' the answer, and the second field (index 1) holds the
                                            ' profile text. UBound > 0 requires at least two
                                            ' fields, so a record without a pipe is skipped.
                                            vResult = Split(PKProfileData(oChangedWindow, sAnswer), "|")
                                            If UBound(vResult) > 0 Then
                                                sChangedDisplayName = Trim(vResult(1))
                                                ' UNKNOWN and an empty second field both count as
                                                ' having no profile name. Neither one changes
                                                ' sSashDisplayName.
                                                If (sChangedDisplayName <> "UNKNOWN" And sChangedDisplayName <> "") Then
                                                    ' Mid is one-based. The profile text is expected to
                                                    ' hold a code, a hyphen and one more character
                                                    ' before the name. With a five-character code, the
                                                    ' hyphen is at position 6 and the name starts at 8.
                                                    ' With a six-character code, the hyphen is at 7 and
                                                    ' the name starts at 9. For example, ABCDE- Sill and
                                                    ' ABCDEF- Sill both give Sill. Text with its hyphen
                                                    ' anywhere else does not change sSashDisplayName.
                                                    If Mid(sChangedDisplayName, 6, 1) = "-" Then
                                                        sSashDisplayName = Mid(sChangedDisplayName, 8)
                                                    ElseIf Mid(sChangedDisplayName, 7, 1) = "-" Then
                                                        sSashDisplayName = Mid(sChangedDisplayName, 9)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    sSashBackEndName = oSashAnswer.ToString()
                                    ' Each answer is shown as its backend name, space, hyphen,
                                    ' space, then the profile name. For example, backend P1234
                                    ' with profile name Sill Extender shows P1234 - Sill Extender.
                                    sQChangedDisplayName = sSashBackEndName & " - " & sSashDisplayName

                                    ChangeAnswerDisplayName(oSashAnswer, sQChangedDisplayName)
                                Next
                            End If
                        End If

                    End If
                End If
            End If
        Next

        '//Change Vinyl extrusion backendname "Color" to "Base Color"
        For Each oWindow As AWindow In oCommon.Windows
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String
            Dim bIsEXFrtd As Boolean
            Dim bIsComponentParts As Boolean
            Dim bIsVinylextrus As Boolean
            Dim sComponentProduct As String
            Dim sChoice As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'Component Profile
            'WndwPnlChngCOM 

            sVSAQuestionName = "Color"
            ' Only the vinyl extrusion segment is searched, so Color questions in other segments
            ' are never renamed by this pass.
            oQuestion = FindQuestion(oWindow, "Vinyl Extrusion Component Parts", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName
                If (oQuestion.Visible = True) Then
                    'Ext sgmt
                    sChoice = GetQuestionCurrentBackEndValue(oWindow, "Vinyl Extrusion Component Parts", "Component Profile", True)
                    ' Mid(sChoice, 1, 2) is the first two characters of the profile value. Any
                    ' profile whose backend value begins with MW shows Base Color, and a value
                    ' shorter than two characters never equals MW.
                    If Mid(sChoice, 1, 2) = "MW" Then
                        sQOriginalBackendName = "Base Color"
                    End If
                End If
                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)
            End If

        Next

        ' The sub mull group and the wrapping are both taken from the first window only. The early
        ' exit on an empty Windows collection at the top is what keeps Windows(0) from being read
        ' when there are no windows.
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oCommon.Windows(0))
        Dim oVSAWrapping As AVSAWrapping

        ' ParentWrapping can be Nothing. The bIsMull test below checks for that before the
        ' wrapping is used.
        oVSAWrapping = oCommon.Windows(0).ParentWrapping

        bIsMull = False
        ' AndAlso stops at the first Nothing, so WIDs is read only when oSMG exists. bIsMull gates
        ' both mull sections below. Without a parent wrapping, a sub mull group, or its WIDs, both
        ' sections are skipped.
        If (Not oVSAWrapping Is Nothing) AndAlso (Not oSMG Is Nothing) AndAlso (Not (oSMG.WIDs Is Nothing)) Then
            bIsMull = True
        End If

        '//==========================================================================================================================================
        '// This routine is for if the building product is Mulled. All questions displayed for Mull Kit are visible for all Windows in the MULL.
        '//==========================================================================================================================================
        If bIsMull = True Then

            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            Dim oAnswer As Answer
            Dim sAnswerName As String

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            'JambDepth	MJDepthTCD
            'Change name to: Build Up Face Dimension
            sVSAQuestionName = "Jamb Depth"

            ' FindQuestion is given the wrapping here, not a window, so the Jamb Depth question is
            ' looked up and renamed once for the whole mull.
            oQuestion = FindQuestion(oVSAWrapping, "Casing-Jambs-Trim", sVSAQuestionName)
            If Not oQuestion Is Nothing Then
                sQOriginalBackendName = oQuestion.BackendName

                If (oQuestion.Visible = True) Then
                    Dim bExtJambs As Boolean = False
                    ' Any one window in the group with lineal extension jambs is enough. The loop
                    ' does not stop early, so the result is the same in any window order.
                    For Each oWindow As AWindow In oSMG.WIDs
                        If CC_IsLinealExtensionJambs(oWindow) = True Then
                            bExtJambs = True
                        End If
                    Next
                    If (bExtJambs = True) Then
                        sQOriginalBackendName = "Build Up Face Dimension"
                    End If
           
                End If

                ChangeQuestionDisplayName(oQuestion, sQOriginalBackendName)

            End If
        End If
        '//==========================================================================================================================================
        '// For Vista Luxe, change the sill answers ending in 2 1/4" to show 2 1/8"
        '//==========================================================================================================================================

        If bIsMull = True Then

            'Floor Sill on Bottommost Window(s)
            Dim oQuestion As Question
            Dim sQChangedBackendName As String
            Dim sQOriginalBackendName As String
            Dim sVSAQuestionName As String

            Dim oAnswer As Answer
            Dim sAnswerName As String

            sQChangedBackendName = ""
            sQOriginalBackendName = ""

            '//===========================================================================================================================
            '// *** This is where you need to set the "Alt Backend Name" value for all the Questions that needs to be translated for QA ***
            '//===========================================================================================================================

            Dim bLuxeWindq As Boolean
            Dim bViLuxeSillMatch As Boolean
            Dim bIsUserOnDevServer As Boolean
            Dim bIsUserOnTestServer As Boolean

            'Floor Sill on Bottommost Window(s)	ssFloorSill?	
            sVSAQuestionName = "Floor Sill on Bottommost Window(s)"

            oQuestion = FindQuestion(oVSAWrapping, "Casing-Jambs-Trim", sVSAQuestionName)
            If Not oQuestion Is Nothing Then

                ' Only the answer labels change in this section. This question's own display name
                ' is never set here, unlike in every other pass.
                If (oQuestion.Visible = True) Then

                    bLuxeWindq = False
                    bViLuxeSillMatch = False
                    bIsUserOnDevServer = False
                    bIsUserOnTestServer = False

                    ' Each flag is an OR across every window in the sub mull group. One window
                    ' that passes a check is enough to set that flag for the whole mull, whichever
                    ' position it holds. All four flags are cleared just before this loop, so
                    ' nothing carries over from an earlier run.
                    For Each oMullWindow As AWindow In oSMG.WIDs
                        If CC_IsVistaLuxe(oMullWindow) = True Then
                            bLuxeWindq = True
                        End If

                        If CC_IsVistaLuxeFloorSillToMatchComplementary(oMullWindow) = True Then
                            bViLuxeSillMatch = True
                        End If

                        If CC_IsUserOnDevServer(oMullWindow) = True Then
                            bIsUserOnDevServer = True
                        End If

                        If CC_IsUserOnTestServer(oMullWindow) = True Then
                            bIsUserOnTestServer = True
                        End If
                    Next

                    ' oAnswer is the variable declared above, reused as the loop variable.
                    For Each oAnswer In oQuestion.GetVisibleAnswers

                        ' The doubled quote inside the literal stands for one inch mark, so this
                        ' matches backend names that end in 2 1/4 followed by a quote character.
                        ' Only answers returned by GetVisibleAnswers are looked at, so a hidden
                        ' sill answer keeps whatever label it already has.
                        If oAnswer.BackendName.EndsWith("2 1/4""") Then
                            sAnswerName = oAnswer.BackendName

                            ' On a development or test server the inch value is kept and the 2
                            ' 1/8" value is appended, and only when some window in the mull is a
                            ' Vista Luxe window and no window matches the complementary floor
                            ' sill. For example, a backend name ending in Sill 2 1/4" becomes Sill
                            ' 2 1/4" (2 1/8"). On any other server the Vista Luxe flags are not
                            ' consulted at all. There, Replace swaps every occurrence of 2 1/4"
                            ' for 2 1/8", so the same answer shows Sill 2 1/8".
                            If (bIsUserOnDevServer Or bIsUserOnTestServer) Then
                                If bLuxeWindq And Not bViLuxeSillMatch Then
                                    sAnswerName = sAnswerName & " (2 1/8"")"
                                End If
                            Else
                                sAnswerName = sAnswerName.Replace("2 1/4""", "2 1/8""")
                            End If

                            ' Every answer that ends in 2 1/4" gets this call, even on a dev or
                            ' test server when the Vista Luxe condition fails. In that case it
                            ' receives its own backend name unchanged.
                            ChangeAnswerDisplayName(oAnswer, sAnswerName)
                        End If

                    Next

                End If
            End If
        End If
    
    End Sub
#End Region

End Class
