' Extends the base window group with customized mull validation, limitation filtering,
' bill-of-materials generation and description building, passing most of the work to library calls
' made through LibraryObject.RunPKLibraryClassFunction. Mull validation looks only at the first
' window of the first window set, and a library custom condition decides which unit question marks
' the replacement as sash-only. WindowConfig turns a window's answers into a configuration key,
' and AddTabs uses that key to match rows in oLocalDT and append drawing tabs to a caller's table
' and section list through SetDrawingSection. GenerateDescription runs the base description first
' and then copies overall dimensions, computed on a temporary wrapping object, into the group's
' Dimensions.
Imports TormeVex
Imports WeltaRia

''' <summary>
''' <para>Inherited from WindowGroup business object.</para>
''' </summary>
Public Class WindowGroup

    Inherits WeltaRia.WindowGroup

    ''' <summary>
    ''' Rows read by AddTabs, matched on Attr1 (window set ID) and Attr2 (configuration key), with
    ''' tab specs in AttrValue; it must hold those rows before AddTabs runs.
    ''' </summary>
    Dim oLocalDT As DataTable

    ''' <summary>
    ''' Inherited by sub class from WindowGroup.getAvailableDrawings
    ''' </summary>
    Public Overrides Function GetAvailableDrawings() As DrawingSectionList
        ' The result is exactly the base list; tabs built by AddTabs are not added here.
        Return MyBase.GetAvailableDrawings()

    End Function

    ''' <summary>
    ''' <para>Checks Custom Validations for Mullable Window Group</para>
    ''' </summary>
    Protected Overrides Function MullSplitsWrapping(ByVal mull As Mull, ByVal LookAtWrapUnitSeparately As Boolean) As Boolean

        'Mull window with replacement item other then complete unit and frame only is not allowed to mull
        Dim FunctionReturnValue As Boolean = MyBase.MullSplitsWrapping(mull, LookAtWrapUnitSeparately)


        'Mull is not allowed if Replacement Item/Type is sash
        If Not mull Is Nothing AndAlso mull.MullType = MullTypes.MULL Then
            ' This check can only turn a base True into False, never the reverse, and it applies
            ' only to plain MULL types; a Nothing mull keeps the base result.
            Dim bSash As Boolean = False
            ' With no window sets, or an empty first set, bSash stays False and the base result
            ' stands.
            If WindowSets.Windowsets.Count > 0 AndAlso WindowSets.Windowsets(0).Windows.Count > 0 Then
                ' The IsFieldService condition picks the deciding question: Replacement Item when
                ' it holds, Unit Type otherwise.
                If Me.CallCustomConditionLibrary("IsFieldService", WindowSets.Windowsets(0).Windows(0)) = True Then
                    'Replacement Item is sash when other then complete unit
                    If Not WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit") Is Nothing Then    'PR 6344
                        If Not WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit").Questions("Replacement Item") Is Nothing Then
                            If WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit").Questions("Replacement Item").Visible = True Then
                                If Not WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit").Questions("Replacement Item").CurrentAnswer Is Nothing Then
                                    ' Each level above is null-checked, and the question must be
                                    ' visible and answered with a visible answer; any answer text
                                    ' other than "Complete Unit" counts as sash.
                                    If WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit").Questions("Replacement Item").CurrentAnswer.ToString() <> "Complete Unit" And WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit").Questions("Replacement Item").CurrentAnswer.Visible = True Then
                                        bSash = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    'Replacement Type is sash when other then complete unit and frame only
                    If Not WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit") Is Nothing Then    'PR 6344
                        If Not WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit").Questions("Unit Type") Is Nothing Then
                            If WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit").Questions("Unit Type").Visible = True Then
                                If Not WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit").Questions("Unit Type").CurrentAnswer Is Nothing Then
                                    ' Unlike the field-service branch, "Frame Only" is allowed
                                    ' here as well as "Complete Unit"; any other visible answer
                                    ' blocks the mull.
                                    If WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit").Questions("Unit Type").CurrentAnswer.ToString() <> "Complete Unit" And WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit").Questions("Unit Type").CurrentAnswer.ToString() <> "Frame Only" And WindowSets.Windowsets(0).Windows(0).QuestionGroups("Unit").Questions("Unit Type").CurrentAnswer.Visible = True Then
                                        bSash = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If bSash = True Then
                FunctionReturnValue = False
            End If
        End If

        Return FunctionReturnValue


    End Function

    ''' <summary>
    ''' Dim args(1) gives a two-element array, index 0 for the condition name and 1 for the window,
    ''' and the library result is used as a Boolean.
    ''' </summary>
    Private Function CallCustomConditionLibrary(ByVal FunctionName As String, ByVal oWindow As Window) As Boolean
        Dim args(1) As Object
        args(0) = FunctionName
        args(1) = oWindow
        Return LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition", args)
    End Function

    ''' <summary>
    ''' <para>Returns the Mull Limitations.</para>
    ''' </summary>
    Public Overrides Function CalcCustomInclusionLimitations() As LimitationList
        ' Starts from the base limitations and drops every one whose message contains the
        ' case-sensitive text "cannot be mulled to the".
        Dim ll As LimitationList = MyBase.CalcCustomInclusionLimitations()

        ' Matches are collected in a separate list first and removed afterwards, so ll is not
        ' changed while it is being enumerated; an empty list comes back unchanged.
        Dim llTemp As New LimitationList
        For Each lm As Limitations In ll
            If lm.Message.Contains("cannot be mulled to the") Then
                llTemp.Add(lm)
            End If
        Next
        If llTemp.Count > 0 Then
            For Each lm As Limitations In llTemp
                ll.Remove(lm)
            Next
        End If

        Return ll
    End Function

    ''' <summary>
    ''' Replaces the base BOM calculation completely, because MyBase.CalculateBOM is not called;
    ''' line items come only from the library routine, which receives this group and its window
    ''' sets.
    ''' </summary>
    Public Overrides Sub CalculateBOM()

        Dim Args(1) As Object
        Args(0) = Me
        Args(1) = Me.WindowSets
        LibraryObject.RunPKLibraryClassFunction(205, "WindowsetInitialSetup", "CreateAdditionalLineItems", Args)


    End Sub

    ''' <summary>
    ''' For one window and its configuration key, appends a row to oDT and a matching drawing
    ''' section to sDetailsList for each new, allowed tab spec found in oLocalDT.
    ''' </summary>
    Private Sub AddTabs(ByVal ow As Window, ByVal sConfig As String, ByRef sDetailsList As DrawingSectionList, ByRef oDT As DataTable)

        Dim oDV As DataView
        ' Base drawing numbers, 100 apart per tab kind; the window's SeqID is added so each window
        ' gets its own number within a kind.
        Dim DraftingTabStartIndex As Integer = 1000
        Dim DimensionTabStartIndex As Integer = 1100
        Dim FrontPlumbViewStartIndex As Integer = 1200
        Dim HeadJambDetailStartIndex As Integer = 1300
        Dim SillJambDetailStartIndex As Integer = 1400
        Dim HeadMullDetailStartIndex As Integer = 1500
        Dim SillMullDetailStartIndex As Integer = 1600
        Dim HeadMullWideDetailStartIndex As Integer = 1700
        Dim SillMullWideDetailStartIndex As Integer = 1800
        Dim ArchitecturalSpecsStartIndex As Integer = 1900
        Dim sFilter As String
        Dim sTabs() As String
        Dim sSpl() As String
        Dim sTabName, sModelName, sSkid, sDefaultTabName As String
        Dim bExists, bInclude As Boolean
        Dim iTabStartId As Integer
        Dim dr As DataRow
        Dim oDV2 As DataView
        Dim sRowFilter As String

        ' Selects oLocalDT rows for this window's window set and the configuration key from
        ' WindowConfig.
        sFilter = "Attr1 = '" & ow.ParentWindowset.WSID.ToString & "' and Attr2 = '" & sConfig & "'"
        oDV = New DataView(oLocalDT, sFilter, "", DataViewRowState.CurrentRows)

        If oDV.Count > 0 Then
            For i As Integer = 0 To oDV.Count - 1
                sSkid = oDV(i)("AttrValue")
                ' AttrValue holds brace-wrapped entries such as
                ' "{1000,Drafting,ModelA}{1100,Dims,ModelB}"; dropping the outer braces and
                ' splitting on "}{" yields "1000,Drafting,ModelA" and "1100,Dims,ModelB".
                sSkid = sSkid.Substring(1, sSkid.Length - 2)
                sTabs = Split(sSkid, "}{")

                If sTabs.Length > 0 Then
                    For j As Integer = 0 To sTabs.Length - 1
                        bInclude = True
                        bExists = False
                        iTabStartId = 0
                        ' Each entry must have at least three comma-separated parts: default tab
                        ' number, tab name and model name.
                        sSpl = Split(sTabs(j), ",")

                        sDefaultTabName = sSpl(0)
                        sTabName = sSpl(1)
                        sModelName = sSpl(2)


                        ' Models whose name contains "Mull" are kept only when the
                        ' MultiWideCasementPricing condition holds for this window.
                        If sModelName.Contains("Mull") Then
                            If LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetCustomCondition", New Object() {"MultiWideCasementPricing", ow}) Then
                                bInclude = True
                            Else
                                bInclude = False
                            End If

                        End If

                        'Also check duplicate entries in dataTable and exists flag
                        If oDT.Rows.Count > 0 Then
                            ' bExists ends True when oDT is empty or has no row with the same
                            ' model, default number and tab name, so it marks the entry as new and
                            ' blocks duplicates.
                            sRowFilter = "modelName = '" & sModelName & "' and defDrawNum = '" & sDefaultTabName & "' and defTabName = '" & sTabName & "'"
                            oDV2 = New DataView(oDT, sRowFilter, "", DataViewRowState.CurrentRows)

                            If oDV2.Count = 0 Then bExists = True
                        Else
                            bExists = True
                        End If

                        If bExists = True And bInclude = True Then

                            ' Example: default "1300" for a window with SeqID 2 gives drawing
                            ' number 1302; an unlisted default number leaves iTabStartId at 0.
                            Select Case sDefaultTabName
                                Case "1000"
                                    iTabStartId = DraftingTabStartIndex + ow.SeqID
                                Case "1100"
                                    iTabStartId = DimensionTabStartIndex + ow.SeqID
                                Case "1200"
                                    iTabStartId = FrontPlumbViewStartIndex + ow.SeqID
                                Case "1300"
                                    iTabStartId = HeadJambDetailStartIndex + ow.SeqID
                                Case "1400"
                                    iTabStartId = SillJambDetailStartIndex + ow.SeqID
                                Case "1500"
                                    iTabStartId = HeadMullDetailStartIndex + ow.SeqID
                                Case "1600"
                                    iTabStartId = SillMullDetailStartIndex + ow.SeqID
                                Case "1700"
                                    iTabStartId = HeadMullWideDetailStartIndex + ow.SeqID
                                Case "1800"
                                    iTabStartId = SillMullWideDetailStartIndex + ow.SeqID
                                Case "1900"
                                    iTabStartId = ArchitecturalSpecsStartIndex + ow.SeqID
                            End Select

                            dr = oDT.NewRow
                            dr.Item("drawNum") = iTabStartId
                            ' The tab name suffix is one-based (SeqID 2 gives "_3"), while drawNum
                            ' and windowNum use the raw SeqID.
                            dr.Item("tabName") = sTabName & "_" & Convert.ToString(ow.SeqID + 1)
                            dr.Item("modelName") = sModelName
                            dr.Item("defDrawNum") = sDefaultTabName
                            dr.Item("defTabName") = sTabName
                            dr.Item("windowNum") = ow.SeqID

                            oDT.Rows.Add(dr)

                            ' The section reuses the number and name just stored, so the row and
                            ' the drawing section stay in step.
                            sDetailsList.Add(SetDrawingSection(CInt(dr.Item("drawNum").ToString), dr.Item("tabName").ToString))
                        End If

                    Next

                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Returns the string "False" for a non-complete unit, Historical production or a sash material
    ''' that differs from the series' expected material; otherwise it returns a comma-separated key,
    ''' or an empty string when no block below applies.
    ''' </summary>
    Private Function WindowConfig(ByVal ow As Window) As String
        Dim QG As QuestionGroup
        Dim QG2 As QuestionGroup
        Dim sConfig As String = ""
        Dim sHingeType As String = ""
        Dim sUnitType As String = ""
        Dim sHInging As Object
        Dim sProduction As String = ""
        Dim sScreen As String = ""
        Dim sModel As String = ""
        Dim sClad As String = ""

        QG = ow.QuestionGroups("Performance")
        QG2 = ow.QuestionGroups("Unit")

        sUnitType = LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Unit", "Unit Type"})


        If sUnitType <> "Complete Unit" Then
            sConfig = "False"
            Return sConfig
        End If

        sProduction = LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Unit", "Production"})
        If sProduction = "Historical" Then
            sConfig = "False"
            Return sConfig
        End If

        ' The first matching series word wins and sets the sash material the series is expected to
        ' have.
        If ow.SeriesName.Contains("Heritage") Then
            sHingeType = "Wood"
        ElseIf ow.SeriesName.Contains("Classic") Then
            sHingeType = "Clad"
        ElseIf ow.SeriesName.Contains("Ultra") Then
            sHingeType = "Extruded"
        ElseIf ow.SeriesName.Contains("Latitude") Or ow.SeriesName.Contains("Windquest") Then
            sHingeType = "Vinyl"
        Else
            sHingeType = "None"
        End If

        sClad = LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Unit", "Sash Material"})

        ' An empty Sash Material skips the check. Example: a "Classic" series expects "Clad", so a
        ' Sash Material of "Wood" returns "False".
        If sClad <> "" AndAlso sHingeType <> sClad Then
            sConfig = "False"
            Return sConfig
        End If

        ' Or does not short-circuit, so all three conditions are evaluated.
        If LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetCustomCondition", New Object() {"IsCasement", ow}) Or LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetCustomCondition", New Object() {"IsAwning", ow}) Or LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetCustomCondition", New Object() {"IsFrenchCasement", ow}) Then
            sConfig = LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Performance", "Performance"})
            sModel = LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Unit", "Model"})
            ' Example: Performance "P" and Model "M" give "P, M"; Heritage series also adds the
            ' clad profile before the hinging part.
            sConfig = sConfig & ", " & sModel

            If ow.SeriesName.Contains("Heritage") Then
                sConfig = sConfig + ", " + LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Unit", "Clad Profile"})
            End If
            sHInging = LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Unit", "Hinging"})

            ' Hinging "S", "SS" or empty counts as Static; any other value counts as Active.
            If sHInging = "S" Or sHInging = "SS" Or sHInging = "" Then
                sConfig = sConfig & ", Static"
            Else
                sConfig = sConfig & ", Active"
            End If

            ' For Push models without "S" hinging, screen and hardware are added; sHingeType is
            ' reused here to hold the Window Hardware answer.
            If sModel.Contains("Push") And (Not sHInging = "S") Then
                sScreen = LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Hardware-Accessories", "Screen"})

                sHingeType = LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Hardware-Accessories", "Window Hardware"})
                If sScreen.Contains("Retractable") Then
                    sConfig = sConfig & ", Ret Screen"
                Else
                    sConfig = sConfig & ", Swing Screen"
                End If
                If sHingeType.Contains("Multi-Point") Then
                    sConfig = sConfig & ", MultiPoint"
                End If

            End If

        End If

        ' When this block applies to an exact "Heritage Series" window, it overwrites any key
        ' built by the casement block above.
        If LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetCustomCondition", New Object() {"IsCasementAwningPicture", ow}) Or LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetCustomCondition", New Object() {"IsCasementAwningTransom", ow}) Then

            If ow.SeriesName = "Heritage Series" Then
                sConfig = LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Performance", "Performance"})
                sModel = LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Unit", "Model"})
                sConfig = sConfig & ", " & sModel

                sConfig = sConfig + ", " + LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Unit", "Clad Profile"})

                ' sUnitType is reused for Frame Type; an empty answer adds "Sash Set" in place of
                ' a frame type.
                sUnitType = LibraryObject.RunPKLibraryClassFunction(1014, "WindowEDMLDrawingLibrary", "GetOptionValue", New Object() {ow, "Unit", "Frame Type"})
                If sUnitType = "" Then
                    sConfig = sConfig & ", Sash Set"
                Else
                    sConfig = sConfig & ", " & sUnitType
                End If

            End If
        End If


        Return sConfig



    End Function

    Private Function SetDrawingSection(ByVal iDetailNum As Integer, ByVal sTabName As String) As DrawingSection
        ' Every section built here is also marked as a design point detail.
        Dim oDS As New DrawingSection(iDetailNum, sTabName, False, False, True, False, True)
        oDS.DesignPointDetail = True

        Return oDS
    End Function

    'PR4770 - Generate LIM Description
    Public Overrides Sub GenerateDescription()
        ' The base description runs first, and the dimension values are added after it.
        MyBase.GenerateDescription()
        GenerateLIMDescription(Me)
    End Sub

    ''' <summary>
    ''' Builds a temporary wrapping object over all of the group's windows and window sets, has a
    ''' library routine compute overall dimensions on it, and copies the visible results into the
    ''' group's Dimensions.
    ''' </summary>
    Private Sub GenerateLIMDescription(ByVal windowgroup As AWindowGroup)

        If Not windowgroup Is Nothing Then
            Dim oMullWrapping As AVSAWrapping
            Dim questionGroup As QuestionGroup
            Dim question As Question
            Dim nameValue As TormeVex.NameValue.clsNameValue
            questionGroup = Nothing
            question = Nothing
            nameValue = Nothing
            'Changes for PR 4105:This code is used to populate the hashTable(Dimension) for Werxs Mull Suffix.
            'Geneates LIM description which contains overall Width and Overall Height.Borrowed from FlatStockIR 2851.
            oMullWrapping = windowgroup.DataAccess.GetMullWindowGroupClass(1)

            ' The temporary wrapping holds every window and window set of the group and starts
            ' with an empty question group list.
            oMullWrapping.Windows.AddRange(windowgroup.GetAllWindows)
            oMullWrapping.WindowSets.AddRange(windowgroup.WindowSets)
            oMullWrapping.QuestionGroups = New QuestionGroupList
            If oMullWrapping.Windows.Count > 0 Then
                Dim bWindowSets As Boolean = False

                ' Question groups come from the first mull window group's wrapping, and only when
                ' that wrapping exists and the temporary wrapping holds at least one window.
                If windowgroup.mullWindowGroups.Count > 0 AndAlso Not windowgroup.mullWindowGroups(0).WrappingDLL Is Nothing Then
                    bWindowSets = True
                End If

                If bWindowSets Then
                    oMullWrapping.QuestionGroups.AddRange(windowgroup.mullWindowGroups(0).WrappingDLL.QuestionGroups.Clone)
                End If

            End If

            ' Fills the temporary wrapping's question values with the computed overall dimensions.
            windowgroup.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "SetWrappingOverallDimensionValues", New Object() {oMullWrapping, True})

            'PR 4338  Erases parent Wrapping of windowsets in oMullWrapping
            For Each ws As AWindowset In oMullWrapping.WindowSets
                ' Removes the temporary wrapping from each window set's ParentWrapping list, so no
                ' set is left referring to it after this method.
                ws.ParentWrapping.Remove(oMullWrapping)
            Next

            ' Without an "Overall Dimensions" group nothing is copied into Dimensions.
            questionGroup = oMullWrapping.QuestionGroups("Overall Dimensions")

            If Not questionGroup Is Nothing Then
                For Each question In questionGroup.Questions
                    If question.Visible Then

                        'PR 4338 -Changes for decimal values to be saved in lim description.

                        Dim dimension As WeltaRia.Dimension

                        dimension = Nothing
                        ' An existing dimension with the same backend name is reused; otherwise a
                        ' new one is added, using the backend name as its display name too.
                        dimension = windowgroup.Dimensions(question.BackendName)
                        If dimension Is Nothing Then
                            dimension = New WeltaRia.Dimension
                            dimension.BackendName = question.BackendName
                            dimension.DisplayName = question.BackendName
                            If Not dimension Is Nothing Then
                                windowgroup.Dimensions.Add(dimension)
                            End If
                        End If

                        If Not dimension Is Nothing Then
                            ' The float is turned into text and parsed back into the dimension's
                            ' Value; if parsing fails, TryParse sets Value to 0.
                            Single.TryParse(CStr(question.CurrentFloatValue), dimension.Value)
                        End If

                    End If
                Next
            End If

        End If
    End Sub

End Class
