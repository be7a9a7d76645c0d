' Works out a default answer for a question on a glass unit of a window, and caches query results
' in a hashtable. ValidateCurrentQuestion first validates the current answer and applies standard
' filtering. When a source window is given and dynamic defaulting applies, it picks a new default.
' A glass sub-unit other than the first copies the first glass sub-unit's answer; otherwise a
' fixed rule keyed by the question's backend name is used. The result, empty or not, goes to
' DynamicDefaulting_SetDynamicDefault. FillAttributeDataset, GetDataSet, AddToPropertyBag and
' FindProperty cache DataTables in PropertyBag keyed by SQL text: look up first, query on a miss,
' then store.
Option Strict Off
Option Explicit On

Partial Public Class WindowQuestionFiltering_Glass
	Inherits VSAPKLibrary


    ''' <summary>
    ''' With SourceWindow left as Nothing, only validation and standard filtering run and no dynamic
    ''' default is set.
    ''' </summary>
    Private Sub ValidateCurrentQuestion(ByRef oQ As Question, Optional ByVal SourceWindow As Window = Nothing)

        'Validate the current answer
        If oQ Is Nothing = False Then
            ' Validation is told whether the brand for this library object uses nomenclature, as
            ' decided by SharedLibrary.IsNomenclatureBrand(Me).
            Call SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(oQ, SharedLibrary.IsNomenclatureBrand(Me))

            'Now apply standard filtering rules in
            ' case the default isn't valid.
            Call SharedLibrary.QnAHelpers.ApplyStandardFiltering(oQ, Nothing)
        End If


        If (oQ IsNot Nothing) Then

            If (SourceWindow Is Nothing = False) Then
                ' Nothing below runs unless DynamicDefaulting_IsAnsweredByValid accepts this
                ' question and window, so no default is set otherwise.
                If (DynamicDefaulting_IsAnsweredByValid(oQ, SourceWindow) = True) Then

                    ' Stays empty unless a branch below fills it; an empty value is still handed
                    ' to DynamicDefaulting_SetDynamicDefault at the end.
                    Dim sNewDefault As String = ""
                    'Find the outermost parent window of the given unit
                    Dim Unit As Window = SourceWindow
                    ' Climbs ParentWindow links until one is Nothing, so Unit is the top window.
                    ' It is used for the sub-unit search and for the "Fractional Glass Thickness"
                    ' and "Tempered" checks.
                    While Unit.ParentWindow IsNot Nothing
                        Unit = CType(Unit.ParentWindow, Window)
                    End While
                    If (SourceWindow.SubUnitType = SubUnitTypes.Glass) Then
                        Dim windows As New WindowList
                        ' Gathers the top unit's "Glass" sub-units into a WindowList so that
                        ' windows(0) can serve as the lead pane whose answers the others copy.
                        For Each subUnit As Window In CommonConstants.FindSubUnits(Unit, "Glass")
                            windows.Add(subUnit)
                        Next
                        ' Copying needs at least two glass sub-units and a source that is not the
                        ' first. For example, with three glass sub-units and the source being the
                        ' second, the first one's answer is read; the first sub-unit itself falls
                        ' through to the fixed defaults.
                        If (windows.Count > 1) Then
                            If (SourceWindow Is windows(0) = False) Then
                                Dim answerID As Integer = -1
                                ' Every listed name maps to the same ID, 156; any other name
                                ' leaves -1, so the permission check below is skipped and no value
                                ' is copied.
                                Select Case oQ.BackendName
                                    Case "Art Glass Caming"
                                        answerID = 156
                                    Case "Center Pane Thickness"
                                        answerID = 156
                                    Case "Engineered Glass"
                                        answerID = 156
                                    Case "Exterior Pane Thickness"
                                        answerID = 156
                                    Case "Glass Pattern"
                                        answerID = 156
                                    Case "Glass Pattern on which Surface of Glass"
                                        answerID = 156
                                    Case "Glass Type"
                                        answerID = 156
                                    Case "Interior Pane Thickness"
                                        answerID = 156
                                    Case "Laminate Color / Glass Tint"
                                        answerID = 156
                                    Case "Obscure / Opaque Glass"
                                        answerID = 156
                                    Case "Spandrel Type"
                                        answerID = 156
                                    Case "Tempered"
                                        answerID = 156
                                End Select

                                If (answerID >= 0 AndAlso DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, answerID) = True) Then
                                    Dim CurrentBackendValue As String = GetQuestionCurrentBackEndValue(windows(0), "Glass", oQ.BackendName, True, "")
                                    ' The lead pane's value is used only if it is non-empty and
                                    ' this question has a visible answer under that key. Otherwise
                                    ' sNewDefault stays empty and the fixed defaults are tried.
                                    If (CurrentBackendValue <> "" AndAlso oQ.Answers(CurrentBackendValue) IsNot Nothing AndAlso oQ.Answers(CurrentBackendValue).Visible = True) Then
                                        sNewDefault = CurrentBackendValue
                                    End If
                                End If
                            End If
                        End If
                    End If


                    'if dynamic defaulting isn't picking one up then set the hard default here
                    If (sNewDefault = "") Then
                        ' Fixed defaults. Each case first asks
                        ' DynamicDefaulting_IsDynamicDefaultingAllowed with its own ID. Names not
                        ' listed here leave sNewDefault empty.
                        Select Case oQ.BackendName
                            Case "Glass Preserve / Neat+ Coating"
                                ' The IDs 1021, 243 and 125 are tried in that order, and only the
                                ' first allowed branch runs. Under 1021, Forgent Series units and
                                ' Teutonic Series sliding doors or transoms get "without Neat+"
                                ' only when the wrapping's "Display Unit" answer is "No". Under
                                ' 243 they get "No Preserve or Neat+ Coating", which replaces any
                                ' earlier assignment.
                                If (DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1021) = True) Then
                                    Dim IsSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
                                    Dim IsDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(SourceWindow)

                                    ' And and Or do not short-circuit, so every operand is
                                    ' evaluated. For example, a Latitude Series unit gets this
                                    ' default only when CC_IsWithPreserveNoNeatDefault is true.
                                    If ((SourceWindow.SeriesName <> "Latitude Series" And SourceWindow.SeriesName <> "Forgent Series") Or CC_IsWithPreserveNoNeatDefault(SourceWindow)) Then 'PRISM-4387 PK1229 sets this default for LS
                                        sNewDefault = "Glass Preserve without Neat+ Coating"
                                    End If

                                    If (SourceWindow.SeriesName = "Forgent Series" Or (SourceWindow.SeriesName = "Teutonic Series" And (IsDoorTransom = True Or IsSlidingDoor = True))) Then 'PRISM-37591, PRISM-37592
                                        Dim BackendValue As String
                                        ' The "Display Unit" answer is read from the window's
                                        ' parent wrapping under "Casing-Jambs-Trim", not from the
                                        ' window itself.
                                        BackendValue = GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Display Unit", False, "")
                                        If (BackendValue = "No") Then
                                            sNewDefault = "Glass Preserve without Neat+ Coating"
                                        End If
                                    End If
                                ElseIf (DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 243) = True) Then
                                    Dim IsSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
                                    Dim IsDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(SourceWindow)

                                    If ((SourceWindow.SeriesName <> "Latitude Series" And SourceWindow.SeriesName <> "Forgent Series") Or CC_IsWithPreserveNoNeatDefault(SourceWindow)) Then 'PRISM-4387 PK1229 sets this default for LS
                                        sNewDefault = "Glass Preserve without Neat+ Coating"
                                    End If

                                    If (SourceWindow.SeriesName = "Forgent Series" Or (SourceWindow.SeriesName = "Teutonic Series" And (IsDoorTransom = True Or IsSlidingDoor = True))) Then 'PRISM-37591, PRISM-37592 
                                        sNewDefault = "No Preserve or Neat+ Coating"
                                    End If
                                ElseIf (DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 125) = True) Then
                                    If (CC_IsWithPreserveNoNeatDefault(SourceWindow)) Then
                                        sNewDefault = "Glass Preserve without Neat+ Coating"
                                    End If
                                End If
                            ' Vinyl units whose "Unit Type" is "Glass Only" get "Not Included".
                            ' Every other unit falls to the sticking-based choice, including vinyl
                            ' units of another type.
                            Case "Glazing Bead"
                                If (DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 139) = True) Then
                                    'PRISM-46746 and 46747
                                    If (CC_IsVinyl(SourceWindow) AndAlso GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "") = "Glass Only") Then
                                        If (GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "") = "Glass Only") Then
                                            sNewDefault = "Not Included"
                                        End If
                                    Else
                                        Dim strPanelSticking As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Sticking", True, "")
                                        Dim IsTiltTurn As Boolean = CC_IsTiltTurn(SourceWindow)
                                        Dim IsFrenchDoor As Boolean = (GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "") = "Old World Classic")

                                        Dim SeriesName As String = SourceWindow.SeriesName
                                        ' Checks run in order and the first match wins, so impact
                                        ' beats sticking. For example, a non-impact unit with
                                        ' "Square Sticking" gets "Square (S4S)", and a unit
                                        ' matching none of the tests gets "Beveled".
                                        If (CC_IsImpact(SourceWindow)) Then
                                            sNewDefault = "Impact - Bevel"
                                        ElseIf (strPanelSticking = "Ovolo Sticking (Type A)" Or strPanelSticking = "Ovolo Sticking" _
                                            Or IsFrenchDoor = True Or (SeriesName = "Heritage Series" And IsTiltTurn = True)) Then
                                            sNewDefault = "Ovolo"
                                        ElseIf (strPanelSticking = "Mission Sticking (Type C)" Or strPanelSticking = "Square Sticking") Then
                                            sNewDefault = "Square (S4S)"
                                        Else
                                            sNewDefault = "Beveled"
                                        End If
                                    End If
                                End If
                            Case "Glass Thickness"
                                If (DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 152) = True) Then
                                    Dim ModelQA As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
                                    Dim FS As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Style", True, "")
                                    Dim IsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)

                                    Dim SeriesName As String = SourceWindow.SeriesName
                                    ' Contains is an ordinal, case-sensitive test, so any model
                                    ' whose name holds "EP Crank Out" gets "Triple Glazed" before
                                    ' the series checks. If no test matches, the default stays
                                    ' empty.
                                    If (ModelQA.Contains("EP Crank Out")) Then 'PRISM-30414
                                        sNewDefault = "Triple Glazed"
                                    ElseIf (SeriesName = "Ultra Series" And IsSlidingDoor = True) Then
                                        sNewDefault = "Double Glazed"
                                    ElseIf (SeriesName = "VistaLuxe Collection" And FS = "Accent Plus") Then
                                        sNewDefault = "Triple Glazed"
                                    End If
                                End If
                            Case "Fractional Glass Thickness"
                                If (DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 301) = True) Then
                                    ' Both tests look at the top Unit rather than SourceWindow;
                                    ' the result is one of only two values.
                                    If (CC_IsVistaLuxeDirectSet(Unit) AndAlso CC_IsMiteredCornerWithoutPost(Unit)) Then
                                        sNewDefault = "1/4"""
                                    Else
                                        sNewDefault = "7/8"""
                                    End If
                                End If
                            Case "Glass"
                                If (DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True) Then
                                    Dim SeriesName As String = SourceWindow.SeriesName
                                    Dim FS As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Style", True, "")
                                    If (SeriesName = "VistaLuxe Collection" And FS = "Accent Plus") Then
                                        ' Only VistaLuxe Collection units with the "Accent Plus"
                                        ' frame style get a value; every other unit leaves it
                                        ' empty.
                                        sNewDefault = "H-K LoE 270 surface #2/Non-H-K LoE surface #5"
                                    End If
                                End If
                            Case "Glass Spacer"
                                If (DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True) Then
                                    'PRISM-7355
                                    Dim SeriesName As String = SourceWindow.SeriesName
                                    ' Only the two named series get "Black"; others leave the
                                    ' default empty.
                                    If (SeriesName = "Vivante Windows and Doors" Or SeriesName = "VistaLuxe Collection AL") Then
                                        sNewDefault = "Black"
                                    End If
                                End If
                            Case "Tempered"
                                If (DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True) Then

                                    ' Units outside these checks get "Use Q&A Default Values".
                                    ' Matching units get a value only if the window has at least
                                    ' one glass entry, and only the first entry's size is used.
                                    If (CC_Is4500Fixed(Unit) Or (CC_Is4500(Unit) And (CC_IsTiltTurn(Unit) Or CC_IsSlidingDoorTransom(Unit)))) Then
                                        If (SourceWindow.glass.Count <> 0) Then
                                            Dim Width As Single = SourceWindow.glass(0).Width
                                            Dim Height As Single = SourceWindow.glass(0).Height
                                            Dim industryType As String = GetQuestionCurrentBackEndValue(Unit, "Performance", "Performance", True, "")
                                            Dim strGlassSpacer As String = GetQuestionCurrentBackEndValue(Unit, "Glass", "Glass Thickness", True, "")
                                            ' (Width * Height) / 144 must reach 17. For example,
                                            ' 36 by 72 gives 2592 / 144 = 18, which qualifies,
                                            ' while 36 by 60 gives 15, which does not. The "Glass
                                            ' Thickness" answer, held in strGlassSpacer, must also
                                            ' be "Double Glazed", and the performance answer must
                                            ' contain "Commercial".
                                            If (industryType.Contains("Commercial") And strGlassSpacer = "Double Glazed" And (Width * Height) / 144 >= 17) Then
                                                sNewDefault = "Yes"
                                            End If
                                            ' A sliding door transom gets "Yes" whatever its size
                                            ' or performance, so this test is run after the size
                                            ' rule.
                                            If (CC_IsSlidingDoorTransom(Unit)) Then
                                                sNewDefault = "Yes"
                                            End If
                                        End If
                                    Else
                                        sNewDefault = "Use Q&A Default Values"
                                    End If

                                End If
                        End Select
                    End If

                    ' Called whenever the answered-by check passed, even with an empty default.
                    Call DynamicDefaulting_SetDynamicDefault(oQ, sNewDefault)
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Fills oDT from the PropertyBag cache when possible, otherwise by running strSQL, and then
    ''' caches the result under the SQL text.
    ''' </summary>
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)

        Dim fillDataTbl As Boolean = True
        ' On a miss this is Nothing, which forces a query below.
        Dim oTbl As Object = GetDataSet(strSQL)
        Dim ds As DataSet

        If Not IsNothing(oTbl) Then
            Try
                ' A cached object that is not a DataTable makes CType throw. The empty Catch
                ' swallows the error, fillDataTbl stays True, and the query runs instead.
                oDT = CType(oTbl, System.Data.DataTable)
                fillDataTbl = False
            Catch ex As Exception
            End Try
        End If

        If fillDataTbl Then

            'DT not in property bag.  Must fill dataset using SQL query
            Dim DataAccess As New PKDataAccess(Me)
            ds = DataAccess.ExecuteQuery(strSQL)

            ' If the query returns Nothing or no tables, oDT keeps whatever the caller passed in,
            ' and that value is still cached under strSQL.
            If (ds Is Nothing = False) AndAlso ds.Tables.Count > 0 Then
                oDT = ds.Tables(0)
            End If

            'Put DT into property bag for future use.
            Call AddToPropertyBag(PropertyBag, strSQL, oDT)

        End If

    End Sub
    ''' <summary>
    ''' Returns the PropertyBag entry stored under the given key, here the SQL text, or Nothing when
    ''' there is none.
    ''' </summary>
    Private Function GetDataSet(ByVal Model As String) As Object
        Dim ps(1) As Object
        Dim oTable As Object

        ps(0) = PropertyBag
        ps(1) = Model
        oTable = FindProperty(PropertyBag, Model)

        GetDataSet = oTable

    End Function
    ''' <summary>
    ''' Replaces an existing key rather than calling Hashtable.Add, which throws on duplicates, so
    ''' caching the same SQL twice simply overwrites the entry.
    ''' </summary>
    Public Sub AddToPropertyBag(ByVal APropertyBag As Collections.Hashtable, ByVal Key As Object, ByVal Value As Object)
        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub
    ''' <summary>
    ''' The Hashtable indexer returns Nothing for a missing key, and a Nothing bag also yields
    ''' Nothing, so callers treat Nothing as a cache miss.
    ''' </summary>
    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim oVal As Object = Nothing

        'Is key present in the passed hashtable
        If Not IsNothing(APropertyBag) Then
            oVal = APropertyBag.Item(FindKey)
        End If

        Return oVal
    End Function

End Class
