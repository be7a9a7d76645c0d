' Caches query results in the property bag, hides and renames window dimensions for display, and
' supplies call-size answers and visual indicators. FillAttributeDataset uses the SQL text as a
' key: it looks it up through GetDataSet and FindProperty, and only when nothing usable is cached
' does it query through PKDataAccess and store the result under that same key.
' StandardGlassSubUnitDimenesionFiltering runs the base filtering, then hides glass dimensions
' across the windowset, then hides insert dimensions for component parts, and finally filters
' radius DLO dimensions on the sub unit. AdjustWindowFrameDimensionDisplayName applies exactly one
' renaming rule per window, chosen by the first matching branch of its ElseIf chain.
Imports System
Imports WeltaRia
Imports TormeVex
Imports System.Math
Imports System.Web
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Data

Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

    ''' <summary>
    ''' The result comes back through ByRef oDT. When the query returns no tables, oDT keeps
    ''' whatever the caller passed in, and that value is still cached under the SQL text.
    ''' </summary>
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)

        Dim bFillDataset As Boolean = True

        Dim dsO As Object = GetDataSet(strSQL)

        If Not IsNothing(dsO) Then
            Try
                ' If the cached object is not a DataTable, CType throws and the empty Catch
                ' swallows it. bFillDataset then stays True, so a fresh query replaces the bad
                ' cache entry.
                oDT = CType(dsO, DataTable)
                bFillDataset = False
            Catch ex As Exception

            End Try
        End If

        If bFillDataset Then
            Dim oPKDataAccess As New PKDataAccess(Me)
            Dim ds As DataSet = oPKDataAccess.ExecuteQuery(strSQL)
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                oDT = ds.Tables(0)
            End If

            ' Caching under the exact SQL string means a later call with identical text takes the
            ' cached path. Text that differs even in spacing is a separate key.
            AddToPropertyBag(Me.PropertyBag, strSQL, oDT)

        End If

    End Sub

    ''' <summary>
    ''' Returns whatever FindProperty holds for the key, untyped. FillAttributeDataset does its own
    ''' Nothing check and cast.
    ''' </summary>
    Private Function GetDataSet(ByVal Model As String) As Object
        Dim oRet As Object
        oRet = FindProperty(Me.PropertyBag, Model)
        Return oRet
    End Function

    Public Overrides Sub StandardGlassSubUnitDimenesionFiltering(ByVal SourceWindowset As WeltaRia.AWindowset, ByVal SourceWindow As WeltaRia.AWindow, ByVal SourceSubUnit As WeltaRia.AWindow)

        'Do base class first
        MyBase.StandardGlassSubUnitDimenesionFiltering(SourceWindowset, SourceWindow, SourceSubUnit)

        ' Every window in the set is checked, not only SourceWindow. RemoveInvalidGlassDimension
        ' recurses into sub units itself.
        For Each w As Window In SourceWindowset.Windows
            RemoveInvalidGlassDimension(w)
        Next

        ' Or evaluates both checks. In the component-parts case, dimensions are hidden on
        ' SourceSubUnit, on each sub unit of SourceWindow, and on each of their sub units, which
        ' is two levels down and no deeper. Setting Visible to False keeps the collections' counts
        ' and indexes unchanged.
        If CC_IsComponentPartsOtherComponent(SourceWindow) Or CC_IsComponentPartsFromUnit(SourceWindow) Then

            'Me is component parts, SubUnit is Insert

            'Just remove all dimensions from inserts for RP for now
            'issue 78353
            Dim wrk_SU As WeltaRia.AWindow = Nothing
            Dim widSU As WeltaRia.AWindow = Nothing
            Dim iSuDim As Integer = 0
            Dim iCPDim As Integer = 0
            Dim iCPSU As Integer = 0
            'remove dims for sub unit
            For iSuDim = 0 To SourceSubUnit.Dimensions.Count - 1
                ' Null entries in the collection are skipped rather than dereferenced.
                If SourceSubUnit.Dimensions.Item(iSuDim) IsNot Nothing Then
                    SourceSubUnit.Dimensions.Item(iSuDim).Visible = False
                End If
            Next


            For Each wrk_SU In SourceWindow.SubUnits
                'CP SubUnit is Inserts
                'remove dims for CP SubUnit
                If wrk_SU.Dimensions IsNot Nothing Then
                    For iCPDim = 0 To wrk_SU.Dimensions.Count - 1
                        If wrk_SU.Dimensions.Item(iCPDim) IsNot Nothing Then
                            wrk_SU.Dimensions.Item(iCPDim).Visible = False
                        End If
                    Next
                End If

                For Each widSU In wrk_SU.SubUnits
                    If widSU.Dimensions IsNot Nothing Then
                        For iCPSU = 0 To widSU.Dimensions.Count - 1
                            If widSU.Dimensions.Item(iCPSU) IsNot Nothing Then
                                widSU.Dimensions.Item(iCPSU).Visible = False
                            End If
                        Next
                    End If
                Next
            Next

        End If

        ' Runs for every window type, after any hiding above. It always receives SourceSubUnit.
        FilterRadiusDLODimensions(SourceSubUnit)

    End Sub


    ''' <summary>
    ''' Hides a dimension when its BackendName contains "Glass" (case-sensitive) and either its
    ''' value is zero or less, or the window is an interior door, stand-alone glass, other shape, or
    ''' stand-alone screen. For example, on a plain unit a Glass Width of 0.0 is hidden while 24.5
    ''' stays visible; on an interior door both are hidden. The method recurses through sub units at
    ''' every depth.
    ''' </summary>
    Private Sub RemoveInvalidGlassDimension(ByVal oW As Window)

        Dim bIDS As Boolean = CC_IsInteriorDoor(oW)
        Dim bOS As Boolean = False
        Dim bGT As Boolean = CC_IsStandAloneComponentPartsGlass(oW)
        bOS = CC_IsOtherShape(oW)
        Dim bCPS As Boolean = CC_IsStandAloneComponentPartsScreen(oW)
        For Each dim1 As Dimension In oW.Dimensions
            ' The five window flags are computed once before the loop, so only the value and the
            ' name vary per dimension.
            If dim1.BackendName.Contains("Glass") And (dim1.Value <= 0.0 Or bIDS Or bGT Or bOS Or bCPS) Then
                dim1.Visible = False
            End If
        Next

        For Each W1 As Window In oW.SubUnits
            RemoveInvalidGlassDimension(W1)
        Next

    End Sub

    ''' <summary>
    ''' Each Replace call uses a binary (case-sensitive) comparison and rebuilds DisplayName from
    ''' BackendName, replacing every occurrence of "Frame". Any earlier display name is discarded.
    ''' For example, a sash kit's "Frame Width" becomes "Sash Opening Width".
    ''' </summary>
    Private Sub AdjustWindowFrameDimensionDisplayName(ByVal oW As Window)

        Dim sTypeOfWindow_Exterior As String = GetQuestionCurrentBackEndValue(oW, "Unit", QUESTION_TYPE_OF_WINDOW_EXTERIOR_UNITS)
        Dim bDbleHungStudio As Boolean = CC_IsDoubleHungStudio(oW)

        If CC_IsSashKit(oW) Then

            'Rename all of the frame dimensions to SashOpening
            For Each dim1 As Dimension In oW.Dimensions
                If dim1.BackendName.Contains("Frame") Then
                    dim1.DisplayName = Replace(dim1.BackendName, "Frame", "Sash Opening", , , CompareMethod.Binary)
                End If
            Next

        ElseIf CC_IsStandAloneComponentPartsGlass(oW) Then

            'Rename all of the frame dimensions to Glass
            For Each dim1 As Dimension In oW.Dimensions
                If dim1.BackendName.Contains("Frame") Then
                    dim1.DisplayName = Replace(dim1.BackendName, "Frame", "Glass", , , CompareMethod.Binary)
                End If
            Next

        ElseIf CC_IsStandAloneComponentPartsScreen(oW) Then

            'Rename all of the frame dimensions to Screen Opening or Screen OSM
            For Each dim1 As Dimension In oW.Dimensions
                ' The part-category answer is read again for each dimension. A product containing
                ' "Retractable" gives "Screen Opening"; anything else gives "Screen OSM", so
                ' "Frame Height" becomes "Screen OSM Height".
                If GetQuestionCurrentBackEndValue(oW, QUESTION_PART_CATEGORY, QUESTION_MANUFACTURED_PRODUCT).Contains("Retractable") Then
                    If dim1.BackendName.Contains("Frame") Then
                        dim1.DisplayName = Replace(dim1.BackendName, "Frame", "Screen Opening", , , CompareMethod.Binary)
                    End If
                Else
                    If dim1.BackendName.Contains("Frame") Then
                        dim1.DisplayName = Replace(dim1.BackendName, "Frame", "Screen OSM", , , CompareMethod.Binary)
                    End If
                End If
            Next

        ElseIf CC_IsStandAloneComponentPartsPanelInsert(oW) Then

            'Rename all of the frame dimensions to Panel Insert
            For Each dim1 As Dimension In oW.Dimensions
                If dim1.BackendName.Contains("Frame") Then
                    dim1.DisplayName = Replace(dim1.BackendName, "Frame", "Panel Insert", , , CompareMethod.Binary)
                End If
            Next

        ElseIf bDbleHungStudio And oW.SeriesName = "Latitude Series" Then
            'Rename all frame dimensions to Individual Frame .
            'Except for Replacement... rename those to just Window Width and Height which is done using RenameReplacementDimensons

            Dim sTypeOfWindow_Universal As String = GetQuestionCurrentBackEndValue(oW, "Unit", QUESTION_TYPE_UNIVERSAL_WINDOW)

            ' This is an exact string match, and the doubled quote is one literal quote character.
            ' On a match, "Frame Width" becomes "Sash Width"; otherwise it becomes "Individual
            ' Frame Width".
            If sTypeOfWindow_Universal = "Replacement : 1 7/16"" Sash" Then

                'Rename all of the frame dimensions to Sash
                For Each dim1 As Dimension In oW.Dimensions
                    If dim1.BackendName.Contains("Frame") Then
                        dim1.DisplayName = Replace(dim1.BackendName, "Frame", "Sash", , , CompareMethod.Binary)
                    End If
                Next

            Else
                'Rename all of the frame dimensions to Individual
                For Each dim1 As Dimension In oW.Dimensions
                    If dim1.BackendName.Contains("Frame") Then
                        dim1.DisplayName = "Individual " & dim1.BackendName
                    End If
                Next
            End If
        ElseIf oW.SubUnitType = SubUnitTypes.Unit AndAlso oW.ProductConfiguration = ProductConfigurations.ComboUnit Then

            ' With a mitered corner, frame width dimensions get the CommonDescriptor "Corner,
            ' Frame Width" and become "Exterior Unit Width". Without one, the Else branch resets
            ' the descriptor and any "Exterior Unit" display name back to BackendName, undoing an
            ' earlier corner rename.
            If CC_IsMiteredCornerOnRightSide(oW) Or CC_IsMiteredCornerOnLeftSide(oW) Then

                For Each dim1 As Dimension In oW.Dimensions
                    If dim1.BackendName.Contains("Frame") AndAlso dim1.BackendName.Contains("Width") Then
                        dim1.CommonDescriptor = "Corner, " & dim1.BackendName
                        If Not dim1.DisplayName.Contains("Exterior Unit") Then
                            dim1.DisplayName = Replace(dim1.BackendName, "Frame", "Exterior Unit", , , CompareMethod.Binary)
                        End If
                    End If
                Next

            Else

                For Each dim1 As Dimension In oW.Dimensions
                    If dim1.BackendName.Contains("Frame") AndAlso dim1.BackendName.Contains("Width") Then
                        dim1.CommonDescriptor = dim1.BackendName
                        If dim1.DisplayName.Contains("Exterior Unit") Then
                            dim1.DisplayName = dim1.BackendName
                        End If
                    End If
                Next

            End If

            ' The prefix is added once per frame dimension, keyed on BackendName. The Contains
            ' check stops repeated calls from doubling it; for example, "Exterior Unit Width"
            ' becomes "Individual Exterior Unit Width".
            For Each dim1 As Dimension In oW.Dimensions
                If dim1.BackendName.Contains("Frame") AndAlso Not dim1.DisplayName.Contains("Individual") Then
                    dim1.DisplayName = "Individual " & dim1.DisplayName
                End If
            Next
        ElseIf oW.SubUnitType = SubUnitTypes.Unit Then
            'This deals with some regular Milenix specific issues with frame widths and heights

            For Each dim1 As Dimension In oW.Dimensions

                ' This branch tests DisplayName, not BackendName, so a frame dimension already
                ' renamed without the word "Frame" is left as it is.
                If dim1.DisplayName.Contains("Frame") AndAlso Not dim1.DisplayName.Contains("Individual") Then
                    dim1.DisplayName = "Individual " & dim1.DisplayName
                End If
            Next

        End If


    End Sub

    ''' <summary>
    ''' Public entry point that forwards to the protected override below, giving callers outside the
    ''' class hierarchy the same answers.
    ''' </summary>
    Public Function CallGetWindowCallSizeAnswers(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow) As CallWidthToCallHeightList

        Return GetWindowCallSizeAnswers(SourceWindowset, SourceWindow)

    End Function

    ''' <summary>
    ''' The flag fields record which reference was missing. Call sizes are looked up by
    ''' SourceWindow.ShortDescription; when DataAccess or SourceWindow is Nothing, an empty list is
    ''' returned instead.
    ''' </summary>
    Protected Overrides Function GetWindowCallSizeAnswers(ByVal SourceWindowset As WeltaRia.AWindowset, ByVal SourceWindow As WeltaRia.AWindow) As WeltaRia.CallWidthToCallHeightList


        If Me Is Nothing Then
            bMeIsnothing = True
        End If
        If Not Me Is Nothing AndAlso Me.DataAccess Is Nothing Then
            bDataAccessIsnothing = True
        End If

        If SourceWindow Is Nothing Then
            bSourceWindowIsnothing = True
        End If

        If Not Me Is Nothing AndAlso Not Me.DataAccess Is Nothing AndAlso Not SourceWindow Is Nothing Then
            Return Me.DataAccess.GetWindowCallSizeAnswers(SourceWindow.ShortDescription)
        End If

        Return New CallWidthToCallHeightList

    End Function

    ''' <summary>
    ''' The base indicators run first, then the free-text formatting, then the Milenix-specific
    ''' indicators.
    ''' </summary>
    Public Overrides Sub SetVisualIndicators(ByVal oAWindowGroup As WeltaRia.AWindowGroup)

        MyBase.SetVisualIndicators(oAWindowGroup)

        FormatQAFreeText(oAWindowGroup)

        SetVisualIndicators_Milenix(oAWindowGroup)

    End Sub

End Class
