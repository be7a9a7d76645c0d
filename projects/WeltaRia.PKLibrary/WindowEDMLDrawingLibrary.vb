' Builds the list of drawing components for one cross-section of a window. BuildCrossSection finds
' the section's draw number in the models table given to SetModels, creates the named model class
' by reflection, and gathers components from its child models whose type name starts with
' "MilenixSB". It then appends glass, exterior jamb, casing and screen components in that order.
' Each is chosen from the window's question answers and the section's display name, and each is
' fetched from the base element by property name through AddComponent. Attribute tables come from
' AttrQuery, which caches results in the inherited PropertyBag keyed by SQL text, and SetModels
' must be called before BuildCrossSection.
Imports WeltaRia.PKLibrary.EDMLClasses
Imports System.Drawing.Drawing2D

Public Class WindowEDMLDrawingLibrary
    Inherits VSAPKLibrary
    ''' <summary>
    ''' Set only by SetModels. BuildCrossSection filters it by drawNum, so a call made before
    ''' SetModels has no table to filter.
    ''' </summary>
    Dim oModelsData As DataTable = Nothing
    ''' <summary>
    ''' The lami, glazing, glass and casing tables are each loaded on first use and kept for the
    ''' life of the instance. AttrQuery never returns Nothing, so an empty result is also kept and
    ''' is not queried again.
    ''' </summary>
    Dim oLamiData As DataTable = Nothing
    Dim oGlazingData As DataTable = Nothing
    Dim oGlassData As DataTable = Nothing
    ''' <summary>
    ''' Set at the start of BuildCrossSection so the Add helpers can test DisplayName. They always
    ''' see the section passed to the latest call.
    ''' </summary>
    Dim oDrawSection As DrawingSection
    Dim oCasingData As DataTable

    ''' <summary>
    ''' Returns an empty list when no models row matches the section's draw number. When several
    ''' rows match, only the first is used.
    ''' </summary>
    Public Function BuildCrossSection(ByVal DrawSection As DrawingSection, ByVal oC As AVSACommon) As List(Of IComponent)
        oDrawSection = DrawSection
        Dim _models As New List(Of IComponent)
        Dim _modelrow() As DataRow = oModelsData.Select("drawNum = '" & DrawSection.DrawMeNumber.ToString & "'")

        Dim oBaseElement As AEDMLElement
        Dim oBaseElementType As Type
        Dim oBaseElementIEDMLElements As List(Of IEDMLElement)
        Dim iWinNum As Integer
        Dim sBaseElementAssemblyInfo As String
        Dim sBaseElementObject As Object
        ' The type is resolved from "namespace.modelName, PK145". For example, a modelName of X
        ' gives "WeltaRia.PKLibrary.EDMLClasses.X, PK145". Type.GetType returns Nothing for an
        ' unknown name, and CreateInstance then throws.
        Dim sAssemblyName As String = "PK145"
        Dim sNamespace As String
        Dim sCrossName As String
        sNamespace = "WeltaRia.PKLibrary.EDMLClasses."
        sCrossName = ""

        If _modelrow.Length > 0 Then
            sCrossName = sNamespace & _modelrow(0)("modelName").ToString
            iWinNum = _modelrow(0)("windowNum")

            sBaseElementAssemblyInfo = sCrossName & ", " & sAssemblyName
            Dim baseElementType As Type = Type.GetType(sBaseElementAssemblyInfo)
            sBaseElementObject = Activator.CreateInstance(baseElementType)
            oBaseElement = CType(sBaseElementObject, AEDMLElement)
            oBaseElement.Recalculate()

            oBaseElementType = oBaseElement.GetType
            oBaseElementIEDMLElements = oBaseElement.GetChildModels()

            ' The loop variable is typed AEDMLElement, so VB casts each child element on the way
            ' in.
            For Each oEDMLComp As AEDMLElement In oBaseElementIEDMLElements
                Dim _objType As Type = oEDMLComp.GetType()
                Dim _modelName As String = _objType.Name
                ' The length test guards Substring(0, 9), which needs at least nine characters.
                ' For example, "MilenixSB1" is kept, while "Milenix" is skipped without an
                ' exception.
                If _modelName.Length > 8 Then
                    If _modelName.Substring(0, 9) = "MilenixSB" Then
                        Dim _imemberNames() As String = oEDMLComp.GetAllEDMLPropertyNames()
                        ' A new Matrix is the identity transform.
                        Dim _matrix As New Matrix
                        Dim _componentlist As List(Of IComponent) = oEDMLComp.GetAllComponents(_matrix)
                        For Each _comp As IComponent In _componentlist
                            _models.Add(_comp)
                        Next
                    End If
                End If
            Next
            ' The helpers append to the same list in this order, and that is the order of the
            ' returned components.
            AddGlass(_models, oC, iWinNum, oBaseElement)
            AddExtJamb(_models, oC, iWinNum, oBaseElement)
            AddCasing(_models, oC, iWinNum, oBaseElement)
            AddScreen(_models, oC, iWinNum, oBaseElement)

        End If

        Return _models
    End Function

    ''' <summary>
    ''' Only casement units get screen parts. For Crank Out, any real screen answer adds the screen
    ''' model, plus a second one on Mull sections. For Push Out, only "Swinging Screen" and
    ''' "Retractable Screen" add anything.
    ''' </summary>
    Private Sub AddScreen(ByRef oColl As List(Of IComponent), ByVal oC As AVSACommon, ByVal iWinNum As Integer, ByVal oBaseElement As AEDMLElement)
        Dim oWin As Window = oC.Windows(iWinNum)
        Dim sScreen As String = ""
        Dim SashUnit As String = ""
        sScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Hardware-Accessories", "Screen", True, "")
        If CSSharedFunctions.CC_IsCasement(oWin) Then
            SashUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Unit", "Model", False, "")
            If SashUnit = "Crank Out" Then
                If sScreen = "" Or sScreen = "No Screen" Or sScreen = "No Screen - No Prep" Or sScreen = "Prep Only" Then Exit Sub
                AddComponent(oBaseElement, "CasementScreenModel", oColl)
                If oDrawSection.DisplayName.Contains("Mull") Then
                    AddComponent(oBaseElement, "CasementScreenModel1", oColl) 'mull
                End If
            ElseIf SashUnit = "Push Out" Then
                If sScreen = "" Or sScreen = "Swinging Screen Prep" Or sScreen = "Retractable Screen Prep" Or sScreen = "No Screen - No Prep" Then Exit Sub
                If sScreen = "Swinging Screen" Then
                    AddComponent(oBaseElement, "CasementSwingingScreenModel", oColl)
                ElseIf sScreen = "Retractable Screen" Then
                    ' The section name is tested in the order Head, Jamb, Sill, Mull, and the
                    ' first match wins. For example, a name containing both Jamb and Mull gets
                    ' only the single jamb model.
                    If oDrawSection.DisplayName.Contains("Head") Then
                        AddComponent(oBaseElement, "CasementRetractableScreenHeadModel", oColl)
                    ElseIf oDrawSection.DisplayName.Contains("Jamb") Then
                        AddComponent(oBaseElement, "CasementRetractableScreenJambModel", oColl)
                    ElseIf oDrawSection.DisplayName.Contains("Sill") Then
                        AddComponent(oBaseElement, "CasementRetractableScreenSillModel", oColl)
                    ElseIf oDrawSection.DisplayName.Contains("Mull") Then
                        AddComponent(oBaseElement, "CasementRetractableScreenJambModel", oColl)
                        AddComponent(oBaseElement, "CasementRetractableScreenJambModel1", oColl)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Casing answers are read from the window's ParentWrapping, not from the window itself. The
    ''' model name comes from a single attribute row, with a section suffix for B842 models.
    ''' </summary>
    Private Sub AddCasing(ByRef oColl As List(Of IComponent), ByVal oC As AVSACommon, ByVal iWinNum As Integer, ByVal oBaseElement As AEDMLElement)
        Dim Casing As String = ""
        Dim AllSides As String = ""
        Dim SillNosing As String = ""
        Dim BackBand As String = ""
        Dim Apply As String = ""
        Dim Fin As String = ""
        Dim sSQL As String = ""
        Dim CasingRows() As DataRow
        Dim SeriesName As String
        Dim CasingModel As String = ""
        Dim oWin As Window = oC.Windows(iWinNum)

        SeriesName = oWin.SeriesName
        sSQL = "SELECT Attr1, Attr2, Attr3, AttrValue, fldDesc FROM Attributes WHERE GroupID = 201"
        ' Mull sections never get casing. This exit comes before any answer is read or any table
        ' is loaded.
        If oDrawSection.DisplayName.Contains("Mull") Then Exit Sub

        Casing = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        AllSides = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin.ParentWrapping, "Casing-Jambs-Trim", "Casing All 4 Sides", True, "")
        SillNosing = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "")
        BackBand = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin.ParentWrapping, "Casing-Jambs-Trim", "Back Band", True, "")
        Apply = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin.ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True, "")
        Fin = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin.ParentWrapping, "Casing-Jambs-Trim", "Nailing Fin", True, "")
        ' The empty branch means the casing table is queried only while the field is still
        ' Nothing.
        If Not oCasingData Is Nothing Then

        Else
            oCasingData = AttrQuery(sSQL)
        End If

        ' For Sill sections, AllSides = "No" keys the lookup by series and sill nosing only. Any
        ' other AllSides value uses the casing key, the same as on head and jamb sections.
        If oDrawSection.DisplayName.Contains("Sill") Then
            If AllSides = "No" Then
                Select Case SillNosing
                    Case ""
                        Exit Sub
                    Case "Custom Sill Nosing"
                        Exit Sub
                    Case "No Sill Nosing"
                        ' Fin is compared case-sensitively here, while the head and jamb path
                        ' upper-cases it.
                        If Fin = "Yes" Then
                            AddComponent(oBaseElement, "CSGB5001Model", oColl)
                            Return
                        ElseIf Fin = "No" Then
                            Return
                        End If

                    Case Else
                        CasingRows = oCasingData.Select("Attr1 = '" & SeriesName & "' AND Attr2 = '" & SillNosing & "'")
                End Select
            Else
                Select Case Casing
                    Case ""
                        Exit Sub
                    Case "Custom Casing"
                        Exit Sub
                    Case "Special Width Flat Casing"
                        Exit Sub
                    Case "No Casing"
                        If Fin = "Yes" Then
                            AddComponent(oBaseElement, "CSGB5001Model", oColl)
                            Return
                        ElseIf Fin = "No" Then
                            Return
                        End If

                    Case Else
                        ' Attr3 joins three answers with ", ". For example, BackBand "Yes", Apply
                        ' "No" and Fin "Yes" give "Yes, No, Yes". On this sill path an empty
                        ' BackBand is left empty.
                        CasingRows = oCasingData.Select("Attr1 = '" & SeriesName & "' AND Attr2 = '" & Casing & "' AND Attr3 = '" & BackBand & ", " & Apply & ", " & Fin & "'")
                End Select
            End If
        ElseIf oDrawSection.DisplayName.Contains("Jamb") Or oDrawSection.DisplayName.Contains("Head") Then
            Select Case Casing
                Case ""
                    Exit Sub
                Case "Custom Casing"
                    Exit Sub
                Case "Special Width Flat Casing"
                    Exit Sub
                Case "No Casing"
                    ' For "No Casing" with a fin, Head sections get CSGB5807 and Jamb sections get
                    ' CSGB5001. Head is tested first.
                    If Fin.ToUpper = "YES" Then
                        If oDrawSection.DisplayName.Contains("Head") Then
                            AddComponent(oBaseElement, "CSGB5807Model", oColl)
                            Return
                        ElseIf oDrawSection.DisplayName.Contains("Jamb") Then
                            AddComponent(oBaseElement, "CSGB5001Model", oColl)
                            Return
                        End If
                    End If
                Case Else
                    ' On head and jamb sections, an empty BackBand becomes "No" in the key, so
                    ' "No" rows also match an unanswered question.
                    If BackBand = "" Then BackBand = "No"
                    CasingRows = oCasingData.Select("Attr1 = '" & SeriesName & "' AND Attr2 = '" & Casing & "' AND Attr3 = '" & BackBand & ", " & Apply & ", " & Fin & "'")
            End Select

        End If
        ' A name is taken only when exactly one row matches. No match or several matches leave
        ' CasingModel empty.
        If Not CasingRows Is Nothing AndAlso CasingRows.Length = 1 Then
            CasingModel = CasingRows(0)("AttrValue").ToString
        End If

        ' B842 names get a section suffix: "S" for Jamb, "H" for Head or Sill. Jamb is tested
        ' first. For example, a value of B842 on a Jamb section becomes B842S, then B842SModel.
        If CasingModel.Contains("B842") Then
            If oDrawSection.DisplayName.Contains("Jamb") Then
                CasingModel = CasingModel & "S"
            ElseIf oDrawSection.DisplayName.Contains("Head") Then
                CasingModel = CasingModel & "H"
            ElseIf oDrawSection.DisplayName.Contains("Sill") Then
                CasingModel = CasingModel & "H"
            End If
        End If

        ' The property name on the base element is the attribute value followed by "Model", and
        ' AddComponent looks it up by that name.
        CasingModel = CasingModel & "Model"
        If CasingModel <> "" Then
            AddComponent(oBaseElement, CasingModel, oColl)
        End If


    End Sub

    Private Function SillOrCasing(ByVal DrawSec As DrawingSection) As String
        Dim value As String = ""
        Return value
    End Function
    ''' <summary>
    ''' Only casement units get the exterior jamb, and only on sections whose name contains neither
    ''' Mull nor Stack.
    ''' </summary>
    Private Sub AddExtJamb(ByRef oColl As List(Of IComponent), ByVal oC As AVSACommon, ByVal iWinNum As Integer, ByVal oBaseElement As AEDMLElement)
        Dim oWin As Window = oC.Windows(iWinNum)
        If CSSharedFunctions.CC_IsCasement(oWin) Then
            If Not oDrawSection.DisplayName.Contains("Mull") And Not oDrawSection.DisplayName.Contains("Stack") Then
                AddComponent(oBaseElement, "CasementExtJambModel", oColl)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Glass is added unless the unit is flagged as not available with glass, or the Glass answer
    ''' is empty, one of the no-glass answers or Custom.
    ''' </summary>
    Private Sub AddGlass(ByRef oColl As List(Of IComponent), ByVal oC As AVSACommon, ByVal iWinNum As Integer, ByVal oBaseElement As AEDMLElement)
        Dim GlassUnits As WindowList
        Dim sGlassName As String
        Dim oGlassUnit As Window
        Dim oWin As Window = oC.Windows(iWinNum)
        Dim sGlass, sPanes, sGlazing As String

        If CSSharedFunctions.CC_UnitNotAvailableWithGlass(oWin) Then Exit Sub
        sGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oC.Windows(iWinNum), "Glass", "Glass", True, "")
        sPanes = ""
        sGlazing = CSSharedFunctions.GetQuestionCurrentBackEndValue(oC.Windows(iWinNum), "Glass", "Glazing Bead", True, "")
        GlassUnits = oC.Windows(iWinNum).SubUnits.GetByType(SubUnitTypes.GlassUnit)

        If sGlass = "" Or sGlass = "No Glass - Open for Single Glazed" Or sGlass = "No Glass - Open for Insulated" Or sGlass = "Custom" Or sGlass = "No Glass" Then
            Exit Sub
        End If
        sGlassName = ""
        ' Each glass sub-unit overwrites sGlassName, so the name built for the last sub-unit is
        ' the one used. The Glass Type answer is read from the sub-unit, not from the window.
        For Each oGlassUnit In GlassUnits
            sGlassName = CreateGlassName(oWin, sGlass, oGlassUnit.QuestionGroups.Item("Glass").Questions.Item("Glass Type").CurrentAnswerBackendName.ToString)
        Next
        AddComponent(oBaseElement, sGlassName & "Model", oColl)
        ' A second glass model ("Model1") is added for casement or awning Mull sections with
        ' multi-wide casement pricing. It is also added for French casement sections whose name
        ' contains "Meet".
        If CSSharedFunctions.CC_IsCasement(oWin) Then
            If oDrawSection.DisplayName.Contains("Mull") And CSSharedFunctions.CC_MultiWideCasementPricing(oWin) Then
                AddComponent(oBaseElement, sGlassName & "Model1", oColl)
            End If
        End If
        If CSSharedFunctions.CC_IsAwning(oWin) Then
            If oDrawSection.DisplayName.Contains("Mull") And CSSharedFunctions.CC_MultiWideCasementPricing(oWin) Then
                AddComponent(oBaseElement, sGlassName & "Model1", oColl)
            End If
        End If
        If CSSharedFunctions.CC_IsFrenchCasement(oWin) And oDrawSection.DisplayName.Contains("Meet") Then
            AddComponent(oBaseElement, sGlassName & "Model1", oColl)
        End If

    End Sub

    ''' <summary>
    ''' The name is "G", then a type code, then the panes code, then a glazing code. For example, a
    ''' thickness of "875", panes "IG" and no glazing give "G875IG", and AddGlass then asks for
    ''' "G875IGModel".
    ''' </summary>
    Private Function CreateGlassName(ByVal oWin As Window, ByVal sGlass As String, ByVal sGlassType As String) As String
        Dim value As String
        Dim sPanes As String = ""
        Dim sGlass_Type As String = ""
        Dim sGlazing As String = ""

        value = "G"
        sPanes = ""
        sGlass_Type = ""
        sGlazing = ""

        ' Only the exact answer "Single Glazed" is SG. Answers that contain "Insulated" or
        ' "surface #5" are IG, and any other answer leaves panes empty.
        If sGlass = "Single Glazed" Then
            sPanes = "SG"
        ElseIf sGlass.Contains("Insulated") Then
            sPanes = "IG"
        ElseIf sGlass.Contains("surface #5") Then
            sPanes = "IG"
        End If

        ' A type containing Laminated, Lami, PVB or HS is looked up in the lami table. Any other
        ' type takes a thickness from the unit and series.
        If sGlassType.Contains("Laminated") Or sGlassType.Contains("Lami") Or sGlassType.Contains("PVB") Or sGlassType.Contains("HS") Then
            sGlass_Type = GlassLami(sPanes, sGlassType)
            ' A type code of "", "unknown" or "Custom" drops the whole name, so no glass model is
            ' requested by that name.
            If sGlass_Type = "" Or sGlass_Type = "unknown" Or sGlass_Type = "Custom" Then
                Return ""
            End If
        Else
            sGlass_Type = GlassThickness(oWin, sPanes)

            If sGlass_Type = "" Or sGlass_Type = "unknown" Or sGlass_Type = "Custom" Then
                Return ""
            End If
        End If
        ' The type lookup has already run with the empty panes code before this check discards the
        ' name.
        If sPanes = "" Then
            Return ""
        End If
        sGlass_Type = sGlass_Type & sPanes
        sGlass_Type = sGlass_Type & Glazing(oWin, sPanes)
        If sGlass_Type = "" Then
            Return ""
        End If
        Return value & sGlass_Type
    End Function

    ''' <summary>
    ''' Returns "" for Direct Set frames or when the Glazing Bead answer is empty.
    ''' </summary>
    Private Function Glazing(ByVal oWin As Window, ByVal sPanes As String) As String
        Dim RowArray() As DataRow
        Dim sGlazingName As String = ""
        Dim sGlazing As String = ""
        Dim sDefault As String = ""
        Dim sModel As String = ""
        Dim sGlassStruc As String = ""
        Dim sSQL As String = "SELECT Attr1, Attr2, Attr3, AttrValue, fldDesc FROM Attributes WHERE GroupID = 188"

        sGlazing = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Glass", "Glazing Bead", True, "")
        If GetOptionValue(oWin, "Unit", "Frame Type") = "Direct Set" Then
            Return sGlazingName
        End If
        If sGlazing <> "" Then
            If oGlazingData Is Nothing Then
                oGlazingData = AttrQuery(sSQL)
            End If
            ' Casement-family units key the lookup with "CS". Every other unit keys it with an
            ' empty Attr1.
            If CSSharedFunctions.CC_IsCasement(oWin) Or CSSharedFunctions.CC_IsAwning(oWin) Or CSSharedFunctions.CC_IsInswingCasement(oWin) _
                Or CSSharedFunctions.CC_IsInswingFrenchCasement(oWin) Or CSSharedFunctions.CC_IsFrenchCasement(oWin) Or CSSharedFunctions.CC_IsCasementAwningPicture(oWin) Or CSSharedFunctions.CC_IsCasementAwningTransom(oWin) _
                Or CSSharedFunctions.CC_IsCasementBay(oWin) Or CSSharedFunctions.CC_IsCasementBow(oWin) Then
                sModel = "CS"

            End If
            If sGlazing.Contains("Impact") And sModel = "CS" And sPanes = "SG" Then
                If GetOptionValue(oWin, "Unit", "Hinging") = "S" Then
                    sGlassStruc = "Stationary"
                Else
                    sGlassStruc = "Operating"
                End If
                ' The lookup is keyed by model code, panes code and the bead answer.
                RowArray = oGlazingData.Select("Attr1 = '" & sModel & "' AND Attr2 = '" & sPanes & "' AND Attr3 = '" & sGlazing & "'")
            Else
                RowArray = oGlazingData.Select("Attr1 = '" & sModel & "' AND Attr2 = '" & sPanes & "' AND Attr3 = '" & sGlazing & "'")
            End If

            ' Only a single matching row gives a name. No match or several matches both return "".
            If RowArray.Length = 1 Then
                sGlazingName = RowArray(0)("AttrValue").ToString
            ElseIf RowArray.Length = 0 Then
                sGlazingName = ""
            End If
        End If
        Return sGlazingName
    End Function

    ''' <summary>
    ''' Looks up the lami code by the glass type text. It returns "" when the lookup fails or does
    ''' not give exactly one row.
    ''' </summary>
    Private Function GlassLami(ByVal sGlassPanes As String, ByVal sGlasstype As String) As String
        Dim sSQL As String
        Dim sLamiNumber As String

        sSQL = "SELECT Attr1, AttrValue FROM Attributes WHERE GroupID = 186"
        sLamiNumber = ""

        If oLamiData Is Nothing Then
            oLamiData = AttrQuery(sSQL)
        End If
        ' Laminated types get a panes suffix, where anything other than SG counts as IG. The
        ' character at index 3 is then removed. For example, "Laminated" becomes "Laminated IG",
        ' then "Lamnated IG".
        If sGlasstype.Contains("Laminated") Then
            If sGlassPanes = "SG" Then
                sGlasstype = sGlasstype & " SG"
            Else
                sGlasstype = sGlasstype & " IG"
            End If
            sGlasstype = sGlasstype.Remove(3, 1)
        End If

        If oLamiData IsNot Nothing Then
            ' Any exception from the Select yields "", which CreateGlassName treats as no name.
            Try
                Dim drArray As DataRow() = oLamiData.Select("Attr1 = '" & sGlasstype & "'")

                If drArray.Length = 1 Then
                    sLamiNumber = drArray(0)("AttrValue").ToString
                Else
                    sLamiNumber = ""
                End If
            Catch ex As Exception
                sLamiNumber = ""
            End Try
        End If
        Return sLamiNumber
    End Function

    Private Function GlassThickness(ByVal oWin As Window, ByVal sGlassPanes As String) As String
        Dim Thickness As String = ""
        ' Vinyl units use the series rules, and all other units use the attribute table.
        If CSSharedFunctions.CC_IsVinyl(oWin) Then
            Thickness = VinylGlassThinkness(oWin, sGlassPanes)
        Else
            Thickness = HeritageUltraClassicGlassThickness(oWin, sGlassPanes)
        End If
        Return Thickness
    End Function

    Private Function HeritageUltraClassicGlassThickness(ByVal oWin As Window, ByVal sGlassPanes As String) As String
        Dim RowArray() As DataRow
        Dim sThickness As String = ""
        Dim sModel As String = ""
        Dim sHungglide As String = ""
        Dim sKey As String = ""
        Dim sSQL As String

        sSQL = "SELECT Attr1, Attr2, Attr3, AttrValue FROM Attributes WHERE GroupID = 187"
        ' Direct Set frames skip the table and return "125" for SG, or "875" for any other panes
        ' code.
        If GetOptionValue(oWin, "Unit", "Frame Type") = "Direct Set" Then
            If sGlassPanes = "SG" Then
                sThickness = "125"
            Else
                sThickness = "875"
            End If
            Return sThickness
        End If
        If oGlassData Is Nothing Then
            oGlassData = AttrQuery(sSQL)
        End If

        ' The unit-type tests run one after another, so the last one that matches sets the codes.
        ' For example, a unit flagged as both casement and tilt-turn gets "TT".
        If CSSharedFunctions.CC_IsCasement(oWin) Or CSSharedFunctions.CC_IsAwning(oWin) Or CSSharedFunctions.CC_IsInswingCasement(oWin) _
                Or CSSharedFunctions.CC_IsInswingFrenchCasement(oWin) Or CSSharedFunctions.CC_IsFrenchCasement(oWin) Or CSSharedFunctions.CC_IsCasementAwningPicture(oWin) Or CSSharedFunctions.CC_IsCasementAwningTransom(oWin) _
                Or CSSharedFunctions.CC_IsCasementBay(oWin) Or CSSharedFunctions.CC_IsCasementBow(oWin) Then
            sModel = "CS"
            sHungglide = "-"
        End If
        If CSSharedFunctions.CC_IsTiltTurn(oWin) Then
            sModel = "TT"
            sHungglide = "-"
        End If
        If CSSharedFunctions.CC_IsDoubleHung(oWin) Or CSSharedFunctions.CC_IsSingleHung(oWin) Or CSSharedFunctions.CC_IsDoubleHungBay(oWin) Or CSSharedFunctions.CC_IsSingleHungBay(oWin) Then
            Dim sSeries As String = GetOptionValue(oWin, "Unit", "Model")
            sModel = "DH"
            ' Insulated hung units key Attr3 by the Unit Model answer, and single glazed ones use
            ' "-". With any other panes code Attr3 stays empty, so the lookup is skipped and "" is
            ' returned.
            If sGlassPanes = "SG" Then
                sHungglide = "-"
            ElseIf sGlassPanes = "IG" Then
                sHungglide = sSeries
            End If
        End If
        If CSSharedFunctions.CC_IsDoubleSingleHungStudio(oWin) Or CSSharedFunctions.CC_IsDoubleSingleHungTransom(oWin) Then
            sModel = "DHS"
            sHungglide = "-"
        End If
        If CSSharedFunctions.CC_IsDoubleSlider(oWin) Or CSSharedFunctions.CC_IsTripleSlider(oWin) Or CSSharedFunctions.CC_IsSingleSlider(oWin) Or CSSharedFunctions.CC_IsPictureSlider(oWin) Then
            sModel = "SL"
            sHungglide = "-"
        End If
        If CSSharedFunctions.CC_IsExteriorDoor(oWin) Then
            sModel = "XD"
            sHungglide = "-"
        End If
        If CSSharedFunctions.CC_IsSwingingDoorTransom(oWin) Then
            sModel = "XDT"
            sHungglide = "-"
        End If
        If CSSharedFunctions.CC_IsSlidingDoor(oWin) Then
            sModel = "SD"
            sHungglide = "-"
        End If
        If CSSharedFunctions.CC_IsSlidingDoorTransom(oWin) Then
            sModel = "SDT"
            sHungglide = "-"
        End If
        If CSSharedFunctions.CC_IsLiftandSlide(oWin) Then
            sModel = "LS"
            sHungglide = "-"
        End If
        If CSSharedFunctions.CC_IsPocketWindow(oWin) Then
            sModel = "PK"
            sHungglide = "-"
        End If
        ' For example, a casement unit with SG gives "Attr1 = 'CS' AND Attr2 = 'SG' AND Attr3 =
        ' '-'". Unlike the other lookups, the first of several matching rows is accepted.
        If sModel <> "" And sHungglide <> "" Then
            sKey = "Attr1 = '" & sModel & "' AND Attr2 = '" & sGlassPanes & "' AND Attr3 = '" & sHungglide & "'"
            RowArray = oGlassData.Select(sKey)
            If RowArray.Length <> 0 Then
                sThickness = RowArray(0)("AttrValue").ToString
            End If
        End If
        Return sThickness
    End Function

    ''' <summary>
    ''' Latitude gives "875". Windquest gives "125" with Energy Performance, "9375" for the listed
    ''' picture, transom, studio and sliding door units, and "875" otherwise. Any other series
    ''' returns "", which drops the glass name.
    ''' </summary>
    Private Function VinylGlassThinkness(ByVal oWin As Window, ByVal sGlassPanes As String) As String
        Dim sThickness As String = ""
        Dim sBalanceSpring As String = ""

        If oWin.SeriesName = "Latitude Series" Then
            sThickness = "875"
        End If
        If oWin.SeriesName = "Windquest Series" Then
            sBalanceSpring = GetOptionValue(oWin, "Performance", "Performance")
            If sBalanceSpring = "Energy Performance" Then
                sThickness = "125"
            Else
                If CSSharedFunctions.CC_IsCasementAwningPicture(oWin) Or CSSharedFunctions.CC_IsCasementAwningTransom(oWin) Or CSSharedFunctions.CC_IsSlidingDoor(oWin) Or CSSharedFunctions.CC_IsDoubleHungStudio(oWin) Or CSSharedFunctions.CC_IsSingleHungStudio(oWin) Or CSSharedFunctions.CC_IsDoubleHungTransom(oWin) Or CSSharedFunctions.CC_IsSingleHungTransom(oWin) Then
                    sThickness = "9375"
                Else
                    sThickness = "875"
                End If
            End If
        End If
        Return sThickness
    End Function

    ''' <summary>
    ''' Late-bound: it reads the property named sName from the base element, then that object's
    ''' Components, and appends each one. CallByName throws when either member is missing.
    ''' </summary>
    Private Sub AddComponent(ByVal oBaseElement As AEDMLElement, ByVal sName As String, ByRef oColl As List(Of IComponent))
        Dim oModel As Object

        oModel = (CallByName(oBaseElement, sName, CallType.Get))
        For Each oComp As IComponent In CallByName(oModel, "Components", CallType.Get)
            oColl.Add(oComp)
        Next

    End Sub


    ''' <summary>
    ''' The PropertyBag is checked first under the SQL text. A cached value that casts to DataTable
    ''' is used as it is. Otherwise the query runs and its first table is cached under the same key.
    ''' </summary>
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        Dim runQuery As Boolean = True
        Dim retobj As Object
        retobj = GetDataSet(strSQL)

        If Not IsNothing(retobj) Then
            Try
                ' A failed cast is swallowed, so the query runs instead.
                oDT = CType(retobj, DataTable)
                runQuery = False
            Catch ex As Exception
            End Try
        End If

        If runQuery = True Then
            Dim dataac As New PKDataAccess(Me)

            Dim oDS As DataSet = dataac.ExecuteQuery(strSQL)

            If Not oDS Is Nothing Then
                If oDS.Tables.Count > 0 Then
                    oDT = oDS.Tables(0)
                End If
            End If
            ' When the query returns no tables, the empty table passed in by AttrQuery is cached,
            ' and later calls reuse it.
            AddToPropertyBag(PropertyBag, strSQL, oDT)
        End If

    End Sub
    ' <summary>
    ' Gets the data set.
    ' </summary>
    ' <param name "Model"></param>
    ' <returns>DataSet</returns>
    Private Function GetDataSet(ByVal Model As String) As Object
        Dim oBaseDataSet As Object
        Dim rgParams(1) As Object
        Dim sMethodName As String = "FindProperty"

        rgParams(0) = PropertyBag
        rgParams(1) = Model

        ' The result is Nothing when the bag is Nothing or has no entry for this SQL text.
        oBaseDataSet = FindProperty(PropertyBag, Model)
        Return oBaseDataSet
    End Function

    Public Sub AddToPropertyBag(ByVal APropertyBag As System.Collections.Hashtable, ByVal Key As Object, ByVal Value As Object)
        ' An existing key is overwritten, because Hashtable.Add would throw on a duplicate key.
        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub
    Public Function FindProperty(ByVal APropertyBag As System.Collections.Hashtable, ByVal FindKey As Object) As Object
        If Not IsNothing(APropertyBag) Then
            ' The Hashtable indexer returns Nothing for a missing key, so a missing entry and a
            ' stored Nothing look the same.
            Return APropertyBag(FindKey)
        End If
        Return Nothing
    End Function

    Public Function AttrQuery(ByVal sqlQuery As String) As System.Data.DataTable
        Dim oDt As New System.Data.DataTable

        ' The new table is replaced by the cached or queried one. If neither exists it comes back
        ' empty, never Nothing.
        FillAttributeDataset(sqlQuery, oDt)
        Return oDt
    End Function

    Public Function GetOptionValue(ByVal oWindow As AWindow, sQG As String, sQ As String) As String
        Dim sBE As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, sQG, sQ, True, "")
        Return sBE
    End Function

    Public Sub SetModels(ByVal DT As DataTable)
        ' Both branches end with oModelsData set to DT, so each call replaces the table.
        If (oModelsData Is Nothing) Then
            oModelsData = DT
        Else
            oModelsData = Nothing
            oModelsData = DT
        End If

    End Sub
End Class
