' Filters dimension answers and looks up data for windows, with WindowDimensionFiltering as a
' partial class of VSAPKLibrary. ModifyIntermediateStiles decides which answers of the "Modify
' Intermediate Stiles" dimension are shown and which one is the default.
' GetAvailableStandardHeights builds the call heights allowed for a call width: it reads
' Attributes rows through FillAttributeDataset, which keeps each query result in PropertyBag keyed
' by its SQL text. ValidateCurrentDimension validates and filters a dimension, then sets a dynamic
' default that can be copied from the first glass sub-unit or mirrored from the left stile. The
' remaining functions are yes/no checks on a window's answers, shape and windowset.
Partial Public Class WindowDimensionFiltering
    Inherits VSAPKLibrary
#Region "Change Modify Intermediate Stiles Question from hidden question to Choose Sash or Slab type question"
    Private Sub ModifyIntermediateStiles(ByVal SourceWindow As AWindow)
        Dim oDim As Dimension = SourceWindow.Dimensions("Modify Intermediate Stiles")
        Dim strMullionOption As String = ""
        If Not oDim Is Nothing Then
            Dim oSashQuestion As Question
            Dim oStyleQuestion As QuestionGroup
            Dim hasNoIStiles As Boolean
            Dim IsVinyl As Boolean
            Dim isVL As Boolean
            Dim IsExteriorDoor As Boolean
            ' Back-end values are read once up front and only compared as strings below, so a
            ' missing answer has to match none of the literals.
            Dim oModelValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
            Dim oPerfValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
            Dim oSashValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
            Dim Style As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
            IsVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
            isVL = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
            IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
            hasNoIStiles = False
            ' For "Configure Panel Style" the stile sub-units decide the outcome. hasNoIStiles is
            ' set True as soon as one stile reports more than zero intermediate stiles, and the
            ' loop stops there.
            If Style = "Configure Panel Style" Then
                'Check if any stile sub-unit of the window has intermediate stiles
                Dim oWin As AWindow
                For Each oWin In CommonConstants.FindSubUnits(SourceWindow, "")
                    If oWin.SubUnitType = SubUnitTypes.Stile Then
                        oStyleQuestion = oWin.QuestionGroups("General Sash Or Slab Options")
                        If Not oStyleQuestion Is Nothing Then
                            oSashQuestion = oStyleQuestion.Questions("Number of Intermediate Stiles")
                            ' A stile with no current answer is skipped, so its CurrentFloatValue
                            ' is never read.
                            If Not oSashQuestion Is Nothing AndAlso Not oSashQuestion.CurrentAnswer Is Nothing Then
                                If oSashQuestion.CurrentFloatValue > 0 Then
                                    hasNoIStiles = True
                                    Exit For 'No need to go further
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' "No" is the fallback target for the defaulting step below, used whenever the door
            ' does not qualify for a mullion.
            strMullionOption = "No"
            ' VB's And binds tighter than Or, so the last term reads as (Style = "Configure Panel
            ' Style" And hasNoIStiles = True). The door qualifies only if it is a non-vinyl
            ' stile-and-rail door whose style is not excluded and is a 2-lite, 2-panel, 6-panel or
            ' 8-panel style, or a configured style with intermediate stiles. Example: Style
            ' "Configure Panel Style" with hasNoIStiles False is caught by the Not clause and
            ' fails.
            If (SourceWindow.ProductType.ToString.Contains("StileAndRailDoor") AndAlso Not IsVinyl AndAlso Not (Style = "Full Lite" Or Style = "Full Panel" Or Style.Contains("Custom") Or Style = "" Or Style.Contains("Cross Rail at") Or oModelValue = "Craftsman" Or (Style = "Configure Panel Style" And hasNoIStiles = False)) AndAlso (Style.Contains("2 Lites") Or Style.Contains("2 Panels") Or Style = "6 Panels" Or Style = "8 Panels" Or Style = "Configure Panel Style" And hasNoIStiles = True)) Then
                oDim.Visible = True
                ' All answers are hidden first, so after this block only "Yes" (when allowed) and
                ' the one mullion answer chosen below are visible.
                oDim.Answers.HideAllAnswers()
                oDim.Locked = False
                ' Impact or Hurricane Zone performance keeps "Yes" hidden.
                If Not (oPerfValue.Contains("Impact") Or oPerfValue.Contains("Hurricane Zone")) Then
                    Call oDim.Answers.SetVisible(True, "Yes")
                End If
                ' The mullion size is picked in this order: VistaLuxe gives 3", then Extruded sash
                ' material gives 4 5/8", and anything else gives 4 1/2".
                If isVL Then
                    strMullionOption = "3"" Vertical Mullion"
                ElseIf oSashValue = "Extruded" Then
                    strMullionOption = "4 5/8"" Vertical Mullion"
                Else
                    strMullionOption = "4 1/2"" Vertical Mullion"
                End If
                If strMullionOption <> "" Then
                    Call oDim.Answers.SetVisible(True, strMullionOption)
                End If
            End If

            ' The default is applied only when the target answer exists in the dimension. A hidden
            ' current answer or no current answer is always replaced. A visible one is replaced
            ' only when AnsweredBy is not 0, 4 or 5, so those answered-by states keep their
            ' choice.
            If strMullionOption <> "" AndAlso oDim.Answers.Item(strMullionOption) IsNot Nothing Then
                If Not oDim.CurrentAnswer Is Nothing Then
                    If oDim.CurrentAnswer.Visible = False Then
                        oDim.CurrentAnswer = oDim.Answers.Item(strMullionOption)
                    Else
                        If Not (oDim.AnsweredBy = 0 Or oDim.AnsweredBy = 5 Or oDim.AnsweredBy = 4) Then
                            'Setting by default in this case
                            oDim.CurrentAnswer = oDim.Answers.Item(strMullionOption)
                        End If
                    End If
                Else
                    'Setting by default in this case
                    oDim.CurrentAnswer = oDim.Answers.Item(strMullionOption)
                End If
            End If
        End If
    End Sub
#End Region 'ticket 867
    ''' <summary>
    ''' Hides the dimension if present; nothing else about it is changed.
    ''' </summary>
    Private Sub HideCornerUnitLocation(ByVal SourceWindow As AWindow)
        Dim oDimension As Dimension = SourceWindow.Dimensions("Corner Unit Location")
        If Not oDimension Is Nothing Then
            oDimension.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' True only when a current "Bottom Bevel" answer exists and its back-end name contains
    ''' "Standard Bevel"; a missing dimension or answer gives False.
    ''' </summary>
    Private Function IsStandardBevel(ByVal SourceWindow As AWindow) As Boolean
        Dim oDimension As Dimension = SourceWindow.Dimensions("Bottom Bevel")
        If Not oDimension Is Nothing AndAlso Not oDimension.CurrentAnswer Is Nothing AndAlso oDimension.CurrentAnswer.BackendName.Contains("Standard Bevel") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only for a "Push Out" model in a windowset when both flags are set. The operating flag
    ''' and the multi-point lock flag are gathered across all windows of the windowset, so they may
    ''' come from different windows.
    ''' </summary>
    Private Function IsAnyPoMptOper(ByVal SourceWindow As AWindow) As Boolean
        Dim oModelValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim oWin As Window
        'Identifies IsApm based on a different logic for the validation
        'that is prior to the main filtering procedure
        Dim HasMPLopMullStile As Boolean = False 'tkt #963
        Dim HasMPOper As Boolean = False 'tkt #963
        Dim WinHinge As String
        Dim WinHardware As String
        Dim oWin1 As Window
        Dim WinHinge1 As String
        Dim WinHardware1 As String

        ' Non-casement, non-awning windows leave both flags False and return False.
        If oModelValue.Contains("Push Out") And Not SourceWindow.ParentWindowset Is Nothing Then
            'tkt #963.
            If CSSharedFunctions.CC_IsCasement(SourceWindow) Then
                ' For casements, any window hinged L or R counts as operating.
                For Each oWin In SourceWindow.ParentWindowset.Windows
                    WinHinge = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Unit", "Hinging", True)
                    WinHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Hardware-Accessories", "Window Hardware", True)
                    If WinHinge = "L" Or WinHinge = "R" Then
                        HasMPOper = True
                    End If
                    If WinHardware.Contains("Multi-Point Lock") Then
                        HasMPLopMullStile = True
                    End If
                Next
            ElseIf CSSharedFunctions.CC_IsAwning(SourceWindow) Then
                ' For awnings, only hinging "V" counts as operating.
                For Each oWin1 In SourceWindow.ParentWindowset.Windows
                    WinHinge1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin1, "Unit", "Hinging", True)
                    WinHardware1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin1, "Hardware-Accessories", "Window Hardware", True)
                    If WinHinge1 = "V" Then
                        HasMPOper = True
                    End If
                    If WinHardware1.Contains("Multi-Point Lock") Then
                        HasMPLopMullStile = True
                    End If
                Next
            End If

        End If

        If HasMPOper And HasMPLopMullStile Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' True only for a vinyl half-circle window whose windowset name contains "Half Circle w/o
    ''' Legs" and is exactly one wide.
    ''' </summary>
    Private Function IsKVWEyebrowHalfRound(ByVal SourceWindow As AWindow) As Boolean
        Dim isKVWEyebrow As Boolean = False

        If CSSharedFunctions.CC_IsVinyl(SourceWindow) Then
            ' Stays 0 when there is no windowset or no "Number Wide" question, which makes the
            ' width test below fail.
            Dim iNumWide As Single = 0
            If Not SourceWindow.ParentWindowset Is Nothing Then
                If Not SourceWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
                    iNumWide = SourceWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
                End If
            End If

            If SourceWindow.Shape = WindowTypes.HalfCircle AndAlso Not SourceWindow.ParentWindowset Is Nothing AndAlso SourceWindow.ParentWindowset.Name.Contains("Half Circle w/o Legs") AndAlso iNumWide = 1 Then
                'Half Round being selected for KestrelVinylWoodclad Eyebrows
                isKVWEyebrow = True
            End If
        End If

        Return isKVWEyebrow
    End Function

    ''' <summary>
    ''' Reads the table for strSQL from PropertyBag if it is cached there, and otherwise runs the
    ''' query and caches the result under the same SQL text. If the cached object cannot be cast to
    ''' a DataTable, the exception is swallowed and the database is queried instead.
    ''' </summary>
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        Dim bUseDB As Boolean = True

        Dim oTempTable = GetDataSet(strSQL)
        If Not IsNothing(oTempTable) Then
            'If the Attribute Table was cached, use it
            Try
                oDT = CType(oTempTable, DataTable)
                bUseDB = False
            Catch ex As Exception
            End Try
        End If

        ' When the query returns no tables, oDT keeps the value the caller passed in, and that
        ' value is what gets cached. A Nothing entry fails the IsNothing check on the next call,
        ' so the query runs again.
        If bUseDB Then
            'otherwise query the attribute table
            Dim oPkDataAccess As New PKDataAccess(Me)
            Dim dsAttr As DataSet = oPkDataAccess.ExecuteQuery(strSQL)
            If Not dsAttr Is Nothing AndAlso dsAttr.Tables.Count > 0 Then
                oDT = dsAttr.Tables(0)
            End If
            AddToPropertyBag(PropertyBag, strSQL, oDT)
        End If
    End Sub

    ''' <summary>
    ''' Despite the parameter name, callers pass the SQL text, which is the cache key.
    ''' </summary>
    Private Function GetDataSet(ByVal Model As String) As Object
        Dim oDataSet As Object
        oDataSet = FindProperty(PropertyBag, Model)
        Return oDataSet
    End Function

    ''' <summary>
    ''' Adds or overwrites, so a repeated key never throws on the Hashtable.
    ''' </summary>
    Public Sub AddToPropertyBag(ByVal APropertyBag As System.Collections.Hashtable, ByVal Key As Object, ByVal Value As Object)
        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the bag is Nothing or the key is absent; the Hashtable indexer yields
    ''' Nothing for missing keys.
    ''' </summary>
    Public Function FindProperty(ByVal APropertyBag As System.Collections.Hashtable, ByVal FindKey As Object) As Object
        Dim retVal As System.Object = Nothing
        If Not IsNothing(APropertyBag) Then
            retVal = APropertyBag(FindKey)
        End If
        FindProperty = retVal
    End Function

    ''' <summary>
    ''' Returns the "Call Height" answers allowed for the given call-width back-end name. Candidates
    ''' come from the width-to-height pairs, are filtered by group rules and by Attributes rows, and
    ''' custom heights are appended when permitted.
    ''' </summary>
    Public Function GetAvailableStandardHeights(ByVal oWindow As Window, ByVal strCallWidth As String) As AnswerList
        Dim oAL As New AnswerList
        Dim iAreaID As Integer
        Dim oDTAttributeData As DataTable = Nothing
        Dim oWinDim1 As Dimension
        Dim oWinDim2 As Dimension
        Dim oWinCallSizeAnsInfo As Answer
        Dim GroupName As String
        Dim oCDT_CurrentCall As Answer
        Dim RS As DataRow
        Dim strSQL As String

        'Get current call width and call height dimensions from window
        GroupName = GetGroupName(oWindow, iAreaID)
        oWinDim1 = oWindow.Dimensions("Call Width")
        oCDT_CurrentCall = oWinDim1.Answers(strCallWidth)
        ' Rows are selected by group name and area ID; the group name's single quotes are doubled
        ' for the SQL literal. Attr2 is compared to the width value, Attr3 to the height value,
        ' and AttrValue marks the pair as allowed.
        strSQL = "SELECT Attr2, Attr3, AttrValue FROM Attributes WHERE Attr1 = '" & Replace(GroupName, "'", "''") & "' AND GroupID = " & iAreaID
        FillAttributeDataset(strSQL, oDTAttributeData)

        'If comparing call sizes, get the call width/height combo list
        oWinDim1 = oWindow.Dimensions("Call Width")
        oWinDim2 = oWindow.Dimensions("Call Height")
        If Not oWinDim1 Is Nothing AndAlso Not oWinDim2 Is Nothing Then
            Dim oTempAnswerList As New AnswerList
            'Get call width, call height dependencies from table
            Dim oCallWidthCallHeightList As CallWidthToCallHeightList = LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "CallGetWindowCallSizeAnswers", New Object() {oWindow.ParentWindowset, oWindow})

            Dim oCWTCH As CallWidthToCallHeight
            Dim oCurCallSizeAnswer As Answer
            'Find the supported heights for the width selected
            For Each oCWTCH In oCallWidthCallHeightList
                oWinCallSizeAnsInfo = oWinDim1.Answers(oCWTCH.WidthAnswerID)
                If Not oWinCallSizeAnsInfo Is Nothing AndAlso oWinCallSizeAnsInfo.BackendName = strCallWidth Then
                    oWinCallSizeAnsInfo = oWinDim2.Answers(oCWTCH.HeightAnswerID)
                    If Not oWinCallSizeAnsInfo Is Nothing Then
                        If oTempAnswerList.Contains(oWinCallSizeAnsInfo) = False Then oTempAnswerList.Add(oWinCallSizeAnsInfo)
                    End If
                End If
            Next

            Dim bIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(oWindow)

            Dim bIsStandardCottage As Boolean = False
            ' The cottage flag applies only to groups containing ALL142, ALL153 or ALL175 (but not
            ' ALL175R), and only when the window is a standard or custom cottage.
            If (GroupName.Contains("ALL142") Or GroupName.Contains("ALL153") Or (GroupName.Contains("ALL175") And GroupName.Contains("ALL175R") = False)) AndAlso (IsStandardCottage(oWindow) Or IsCustomCottage(oWindow)) Then
                bIsStandardCottage = True
            End If

            ' Custom heights are never offered to a vinyl eyebrow half round or a Classic Series
            ' exterior door.
            Dim bCustomAllowed As Boolean = (IsKVWEyebrowHalfRound(oWindow) = False) AndAlso (CSSharedFunctions.CC_IsExteriorDoor(oWindow) = False Or oWindow.SeriesName <> "Classic Series")

            For Each oCurCallSizeAnswer In oTempAnswerList
                ' Each GoTo skips the Attributes check only, so a skipped answer can still be
                ' added if it is a custom answer.
                If GroupName.Contains("ALL153") AndAlso oCurCallSizeAnswer.DisplayName.Length <> 2 Then
                    GoTo CheckCustomAnswer
                End If
                If GroupName.Contains("ALL157") AndAlso oCurCallSizeAnswer.DisplayName.Length <> 5 Then
                    GoTo CheckCustomAnswer
                End If
                'Added validation for bug 60676
                If bIsStandardCottage AndAlso oCurCallSizeAnswer.FloatValue > 0 Then
                    GoTo CheckCustomAnswer
                End If
                ' Remod and Modular sizes are not mixed: a Remod width skips Modular heights, and
                ' the reverse.
                If Not oWinDim1.CurrentAnswer Is Nothing Then
                    If oWinDim1.CurrentAnswer.DisplayName.Contains("(Remod)") AndAlso (oCurCallSizeAnswer.DisplayName.Contains("(Modular)") = True) Then
                        GoTo CheckCustomAnswer
                    End If

                    If oWinDim1.CurrentAnswer.DisplayName.Contains("(Modular)") AndAlso (oCurCallSizeAnswer.DisplayName.Contains("(Remod)") = True) Then
                        GoTo CheckCustomAnswer
                    End If
                End If
                '---------------

                If Not oCDT_CurrentCall Is Nothing Then
                    For Each RS In oDTAttributeData.Rows
                        ' A row matches when its Attr2 equals the width value, or for every row
                        ' when the width value is negative. Example: width -1 with an allowed row
                        ' whose Attr3 equals the height adds that height. Exit For stops after the
                        ' first allowed match.
                        If (CommonConstants.SinglesAreEqual(oCDT_CurrentCall.FloatValue, CType(RS("Attr2").ToString(), System.Single))) Or (oCDT_CurrentCall.FloatValue < 0) Then
                            If RS("AttrValue").ToString() = "True" AndAlso (CommonConstants.SinglesAreEqual(oCurCallSizeAnswer.FloatValue, CType(RS("Attr3").ToString(), System.Single))) Then
                                oAL.Add(oCurCallSizeAnswer)
                                Exit For
                            End If
                        End If
                    Next
                End If
CheckCustomAnswer:
                If (oCurCallSizeAnswer.BackendName.Contains("Custom")) AndAlso bCustomAllowed Then
                    oAL.Add(oCurCallSizeAnswer)
                End If
            Next

            ' When the windowset cannot grow, the list already has entries, and custom heights are
            ' allowed, the "Custom" height answer is appended if it is not already present.
            If Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.GrowSize = False AndAlso oAL.Count > 0 AndAlso oWinDim2.Answers("Custom") IsNot Nothing AndAlso oAL.Contains(oWinDim2.Answers("Custom")) = False AndAlso bCustomAllowed Then
                oAL.Add(oWinDim2.Answers("Custom"))
            End If
        End If

        Return oAL
    End Function

    ''' <summary>
    ''' Validates and filters the dimension, then sets its dynamic default when answered-by state
    ''' permits. The default is chosen in this order: copy from the first glass sub-unit, then "Use
    ''' Q&amp;A Default Values", or for the right stile the mirrored left-stile answer.
    ''' </summary>
    Private Sub ValidateCurrentDimension(ByRef oDim As Dimension, Optional ByVal SourceWindow As Window = Nothing)
        If Not oDim Is Nothing Then
            Call SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(oDim, SharedLibrary.IsNomenclatureBrand(Me))
            Call SharedLibrary.QnAHelpers.ApplyStandardFiltering(oDim, Nothing)

            'Bug972: Pano Left Outswing Subsequent Window Dims Should Be Locked by default
            If Not SourceWindow Is Nothing AndAlso CSSharedFunctions.DynamicDefaulting_IsAnsweredByValid(oDim, SourceWindow) Then
                Dim OverrideBackEndName As String = ""
                ' Walks up the ParentWindow chain so that the glass sub-units are searched from
                ' the top-level window.
                Dim rWin As Window = SourceWindow
                While rWin.ParentWindow IsNot Nothing
                    rWin = CType(rWin.ParentWindow, Window)
                End While

                'For Bug 972
                If SourceWindow.SubUnitType = SubUnitTypes.Panel Then
                    Dim SelectedGlassSubUnits As New WindowList
                    For Each oWin As Window In CommonConstants.FindSubUnits(rWin, "Glass")
                        SelectedGlassSubUnits.Add(oWin)
                    Next
                    ' Copying applies only to a panel that is not the first of two or more glass
                    ' sub-units; the first glass sub-unit keeps its own default.
                    If SelectedGlassSubUnits.Count > 1 Then
                        If Not SourceWindow Is SelectedGlassSubUnits(0) Then
                            'Since SourceWindow is not first glass subunit window
                            Dim frmRWin As Integer = -1
                            ' Only the four rail and stile dimensions get frmRWin 0; any other
                            ' dimension stays -1 and skips copying.
                            Select Case oDim.BackendName
                                Case "Window Top Rail"
                                    frmRWin = 0
                                Case "Window Bottom Rail"
                                    frmRWin = 0
                                Case "Window Left Stile"
                                    frmRWin = 0
                                Case "Window Right Stile"
                                    frmRWin = 0
                            End Select
                            If frmRWin >= 0 AndAlso CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oDim, SourceWindow, frmRWin) Then
                                'Copy dynamic defaults from first Glass subunits' (SelectedGlassSubUnits(0))counterpart dimension to current window dimension
                                Dim dimGlassCounterpart As Dimension = SelectedGlassSubUnits(0).Dimensions(oDim.BackendName)
                                Dim BEName1stGlass As String = ""
                                If Not dimGlassCounterpart Is Nothing AndAlso Not dimGlassCounterpart.CurrentAnswer Is Nothing AndAlso dimGlassCounterpart.CurrentAnswer.Visible Then
                                    BEName1stGlass = dimGlassCounterpart.CurrentAnswerBackendName
                                End If
                                ' The copied name is used only if it is visible on both the first
                                ' glass sub-unit and this dimension; otherwise the fallback below
                                ' runs.
                                If BEName1stGlass <> "" AndAlso Not oDim.Answers.Item(BEName1stGlass) Is Nothing AndAlso oDim.Answers.Item(BEName1stGlass).Visible Then
                                    OverrideBackEndName = BEName1stGlass
                                End If
                            End If
                        End If
                    End If
                End If
                If OverrideBackEndName = "" Then
                    Select Case oDim.BackendName
                        Case "Window Top Rail", "Window Bottom Rail", "Window Left Stile"
                            If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oDim, SourceWindow, 0) Then
                                OverrideBackEndName = "Use Q&A Default Values"
                            End If
                        Case "Window Right Stile"
                            If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oDim, SourceWindow, 0) Then
                                Dim dimLeftStile As Dimension = SourceWindow.Dimensions("Window Left Stile")
                                If Not dimLeftStile Is Nothing AndAlso Not dimLeftStile.CurrentAnswer Is Nothing AndAlso dimLeftStile.CurrentAnswer.Visible Then
                                    ' The right stile mirrors the left stile's visible answer by
                                    ' swapping every "Left" for "Right", e.g. "Wide Left" becomes
                                    ' "Wide Right".
                                    OverrideBackEndName = Replace(dimLeftStile.CurrentAnswerBackendName, "Left", "Right")
                                Else
                                    OverrideBackEndName = "Use Q&A Default Values"
                                End If
                            End If
                    End Select
                End If
                ' Called even when OverrideBackEndName is still empty, because no case matched or
                ' defaulting was not allowed.
                CSSharedFunctions.DynamicDefaulting_SetDynamicDefault(oDim, OverrideBackEndName)
            End If
        End If
    End Sub
End Class
