' Holds the mull logic of this window dimension class. CreateWindowList starts from one window and
' repeatedly pulls in every window that shares a qualifying mull with a window already collected,
' using VerifyCommonMull to test each facing pair of sides. It then returns those windows in grid
' order by their start coordinates. After mulls are regenerated, the base handling runs first and
' then RemoveInvalidMulls deletes mulls that fail their checks from the group, every windowset and
' every window side list. ShouldMergeVMulls takes the base decision on merging two stacked
' vertical mulls and turns it to False for corner, stiffener, forced-break and series-specific
' cases. Two small helpers read and write a Hashtable property bag.
Imports TormeVex
Imports WeltaRia
Imports System.Math
Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

#Region "Mull Logic"

    ''' <summary>
    ''' Returns oW plus every window in oWindowList reachable from it through a chain of shared
    ''' mulls that satisfy strMullOption, ordered either column by column or row by row. Only
    ''' windows that are in oWindowList or are oW itself can appear in the result.
    ''' </summary>
    Private Function CreateWindowList(ByVal oWindowList As WindowList, ByVal oW As Window, ByVal strMullOption As String) As WindowList

        'get the units with the same mull options for the restrained side
        Dim oNewWindowList As New WindowList, oMatchWindowList As New WindowList
        ' The seed window goes in first, so every later match is tested against it or against
        ' something joined to it.
        oMatchWindowList.Add(oW)



        ' The whole list is rescanned Count times so that chains are followed. With oW = A, a
        ' chain A-B-C and the list in the order C, B, A, the first pass skips C because only A is
        ' matched, then adds B. The second pass adds C through B. Each useful pass adds at least
        ' one window, so Count passes are enough.
        For i = 0 To oWindowList.Count - 1
            For Each oWindow As AWindow In oWindowList
                Dim isInMatchedList As Boolean = False
                ' Membership is tested by object identity with Is, so two distinct window objects
                ' with equal data are both kept.
                For k = 0 To oMatchWindowList.Count - 1
                    If oWindow Is oMatchWindowList(k) Then
                        isInMatchedList = True
                        Exit For
                    End If
                Next
                If isInMatchedList = False Then
                    'start if
                    For Each owindow2 As AWindow In oMatchWindowList
                        'if verify mull
                        If VerifyCommonMull(oWindow.LeftMulls, owindow2.RightMulls, strMullOption) = False Then
                            If VerifyCommonMull(oWindow.RightMulls, owindow2.LeftMulls, strMullOption) = False Then
                                If VerifyCommonMull(oWindow.TopMulls, owindow2.BottomMulls, strMullOption) = False Then
                                    If VerifyCommonMull(oWindow.BottomMulls, owindow2.TopMulls, strMullOption) = False Then
                                        Continue For
                                    End If
                                End If
                            End If
                        End If
                        ' Exit For follows the Add at once, because oMatchWindowList is the list
                        ' being enumerated. This leaves the loop before its enumerator moves over
                        ' the changed list.
                        oMatchWindowList.Add(oWindow)
                        Exit For
                    Next
                    'end if
                End If
            Next
        Next


        ' Collects the distinct start coordinates using exact Single equality, so values that
        ' differ only by rounding make separate rows or columns.
        Dim colX As New List(Of Single)
        Dim colY As New List(Of Single)
        For Each oWindow As Window In oMatchWindowList
            If Not colX.Contains(oWindow.StartX) Then colX.Add(oWindow.StartX)
            If Not colY.Contains(oWindow.StartY) Then colY.Add(oWindow.StartY)
        Next
        colX.Sort()
        colY.Sort()

        ' Column-major order is used only when the first window's group holds exactly one
        ' windowset and the matched windows span more than one distinct StartY. A window with no
        ' parent windowset or group gets row-major order.
        Dim bColSort As Boolean = False
        If Not oW.ParentWindowset Is Nothing Then
            If Not oW.ParentWindowset.ParentWindowGroup Is Nothing Then
                If oW.ParentWindowset.ParentWindowGroup.WindowSets.Count = 1 And colY.Count > 1 Then
                    bColSort = True
                End If
            End If
        End If

        ' For windows at X {0, 30} and Y {0, 40}, column-major gives (0,0), (0,40), (30,0),
        ' (30,40). Row-major gives (0,0), (30,0), (0,40), (30,40). Empty grid cells are skipped.
        ' Windows sharing one start point are all added, in matched-list order.
        If bColSort = True Then
            'aligning with the colY demension first
            For Each fltX As Single In colX
                For Each fltY As Single In colY
                    For Each oWindow As Window In oMatchWindowList
                        If oWindow.StartX = fltX And oWindow.StartY = fltY Then oNewWindowList.Add(oWindow)
                    Next
                Next
            Next
        Else
            'aligning with the colx dimension first for 2d meda-vent dimension
            For Each fltY As Single In colY
                For Each fltX As Single In colX
                    For Each oWindow As Window In oMatchWindowList
                        If oWindow.StartX = fltX And oWindow.StartY = fltY Then oNewWindowList.Add(oWindow)
                    Next
                Next
            Next
        End If

        Return oNewWindowList

    End Function

    ''' <summary>
    ''' True as soon as one mull object, compared by identity, is in both lists and its type fits
    ''' the option. Empty lists or an option string not named below give False. "FactoryOrFieldMull"
    ''' accepts only Factory_Mull and Field_Mull, not FieldAndFactoryMull. "IntegralMull" also needs
    ''' a selected option whose backend name contains "Integral", and that test is case-sensitive.
    ''' </summary>
    Private Function VerifyCommonMull(ByVal oMullList1 As MullList, ByVal oMullList2 As MullList, ByVal strMullOption As String) As Boolean

        For Each oMull1 As Mull In oMullList1
            For Each oMull2 As Mull In oMullList2
                If oMull1 Is oMull2 Then
                    Select Case strMullOption
                        Case "FactoryMull"
                            If oMull1.MullType = MullTypes.Factory_Mull Then
                                Return True
                            End If
                        Case "FactoryOrFieldMull"
                            If oMull1.MullType = MullTypes.Factory_Mull Or oMull1.MullType = MullTypes.Field_Mull Then
                                Return True
                            End If
                        Case "IntegralMull"
                            If (oMull1.MullType = MullTypes.Factory_Mull) Then
                                ' Find the query answer corresponding to integral mull
                                If (Not oMull1.SelectedMullOption Is Nothing) AndAlso _
                                        oMull1.SelectedMullOption.BackendName.Contains("Integral") Then
                                    Return True
                                End If
                            End If
                    End Select
                End If
            Next
        Next

        Return False
    End Function

    ''' <summary>
    ''' Inserts or overwrites, so calling twice with the same key leaves the second value.
    ''' Hashtable.Add alone would throw on a duplicate key.
    ''' </summary>
    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        If APropertyBag.Contains(Key) Then
            APropertyBag.Item(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the bag itself is Nothing or the key is absent, because the Hashtable
    ''' indexer yields Nothing for a missing key. A Nothing key still makes Hashtable throw.
    ''' </summary>
    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim RetValue As Object = Nothing

        If Not IsNothing(APropertyBag) Then
            RetValue = APropertyBag.Item(FindKey)
        End If

        Return RetValue

    End Function

    ''' <summary>
    ''' The base regeneration runs first, so the cleanup below judges the freshly regenerated mull
    ''' set.
    ''' </summary>
    Public Overrides Sub AfterRegenerateMulls(ByVal Params As AfterRegenerateMullsParameters)
        MyBase.AfterRegenerateMulls(Params)

        'Remove orphan or incorrect floating mulls
        RemoveInvalidMulls(Params.WindowGroup)

    End Sub

    ''' <summary>
    ''' Runs two passes. The first deletes mulls whose own data fails a check. The second deletes
    ''' windowset mulls that are no longer in the group list. Nothing is removed while the group is
    ''' loading a configuration.
    ''' </summary>
    Private Sub RemoveInvalidMulls(ByVal oWindowgroup As AWindowGroup)
        If Not oWindowgroup Is Nothing Then
            If Not oWindowgroup.LoadingConfiguration Then
                Dim bValid As Boolean = True
                Dim bDelete As Boolean = False
                Dim oMull As Mull = Nothing

                ' The index runs downward because matching mulls are removed from this same list.
                ' Lower indices stay valid after each removal.
                For i As Integer = oWindowgroup.mulls.Count - 1 To 0 Step -1
                    bDelete = False
                    oMull = oWindowgroup.mulls.Item(i)
                    Select Case oMull.MullType
                        ' Only mulls of these three types with a selection-list question can fail
                        ' here. The value must lie within 0.03125 of some answer. A value of 24.97
                        ' against an answer of 25 differs by 0.03 and is kept. A value of 24.96
                        ' differs by 0.04 and is deleted, as is any such mull with no answers.
                        Case MullTypes.Factory_Mull, MullTypes.Field_Mull, MullTypes.FieldAndFactoryMull
                            bValid = True
                            Select Case oMull.QuestionType
                                Case MullQuestionTypes.SELECTIONLIST
                                    bValid = False
                                    For Each oAnswer As MullAnswer In oMull.Answers
                                        'the value could be a rounded off value, so compare within a tolerance
                                        If System.Math.Abs(oMull.Value - oAnswer.FloatValue) < 0.03125 Then
                                            bValid = True
                                            Exit For
                                        End If
                                    Next
                            End Select
                            'If value not in answers then set delete flag true
                            If bValid = False Then bDelete = True
                        ' Loose mulls are deleted only for a negative width or height. Zero is
                        ' kept. Mull types not listed in this Select are never deleted in this
                        ' pass.
                        Case MullTypes.Loose_Mull
                            If oMull.Width < 0 OrElse oMull.Height < 0 Then
                                bDelete = True
                            End If
                    End Select

                    'delete the wrong mulls
                    If bDelete Then
                        ' The mull is removed from the group, every windowset and all four side
                        ' lists of every window, so no window keeps a reference that later side
                        ' checks such as VerifyCommonMull could still match.
                        oWindowgroup.mulls.Remove(oMull)
                        For Each oWindowset As AWindowset In oWindowgroup.WindowSets
                            oWindowset.mulls.Remove(oMull)
                            For Each oWindow As AWindow In oWindowset.Windows
                                oWindow.LeftMulls.Remove(oMull)
                                oWindow.RightMulls.Remove(oMull)
                                oWindow.TopMulls.Remove(oMull)
                                oWindow.BottomMulls.Remove(oMull)
                            Next
                        Next
                    End If
                Next
                'for each windowset
                For Each oWindowset As AWindowset In oWindowgroup.WindowSets
                    'for each mull
                    For i As Integer = oWindowset.mulls.Count - 1 To 0 Step -1
                        ' Any mull a windowset still holds that is missing from the group list,
                        ' including one just deleted above, is treated as orphaned. The downward
                        ' index keeps the loop valid while the same windowset list shrinks.
                        bDelete = False
                        oMull = oWindowset.mulls.Item(i)
                        If Not oWindowgroup.mulls.Contains(oMull) Then
                            bDelete = True
                        End If
                        'delete
                        If bDelete Then
                            oWindowgroup.mulls.Remove(oMull)
                            For Each oWindowset2 As AWindowset In oWindowgroup.WindowSets
                                oWindowset2.mulls.Remove(oMull)
                                For Each oWindow As AWindow In oWindowset2.Windows
                                    oWindow.LeftMulls.Remove(oMull)
                                    oWindow.RightMulls.Remove(oMull)
                                    oWindow.TopMulls.Remove(oMull)
                                    oWindow.BottomMulls.Remove(oMull)
                                Next
                            Next
                        End If
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the sub-unit has both a Stile_Sum and a Stile_Width dimension. Both are then
    ''' switched to individual actual values that no longer require every unit in the windowset to
    ''' be selected.
    ''' </summary>
    Private Sub SetRailStileDimensionVisibility(ByVal SourceSubUnit As AWindow)
        'find the rail and stile sums
        Dim oDimSum As Dimension = SourceSubUnit.Dimensions.FindByType(MeasurementTypes.Stile_Sum)
        'exit if not found
        If Not oDimSum Is Nothing Then
            Dim oDimWidth As Dimension = SourceSubUnit.Dimensions.FindByType(MeasurementTypes.Stile_Width)
            'exit if not found
            If Not oDimWidth Is Nothing Then
                oDimWidth.RequireAllUnitsInWindowSetSelected = False
                oDimWidth.CommonLogicValue = CommonLogicValues.Individual_Actual
                oDimSum.RequireAllUnitsInWindowSetSelected = False
                oDimSum.CommonLogicValue = CommonLogicValues.Individual_Actual
            End If
        End If
    End Sub

    ''' <summary>
    ''' The base answer is the starting point. Every rule here can only change it to False, so a
    ''' merge happens only if the base allowed it.
    ''' </summary>
    Protected Overrides Function ShouldMergeVMulls(ByVal LowerMull As WeltaRia.Mull, ByVal UpperMull As WeltaRia.Mull, ByVal Params As WeltaRia.AfterRegenerateMullsParameters) As Boolean
        Dim FuncResult As Boolean = MyBase.ShouldMergeVMulls(LowerMull, UpperMull, Params)

        ' The first window of the first windowset supplies the vinyl flag, the series name and the
        ' library object used for every later check on this pair.
        Dim oWindow As AWindow = Params.WindowGroup.WindowSets(0).Windows(0)
        Dim IsVinylProduct As Boolean = False
        Dim oSeries As String = ""
        If Not (Params.WindowGroup.WindowSets(0) Is Nothing) Then
            IsVinylProduct = CSSharedFunctions.CC_IsVinyl(oWindow)
            oSeries = oWindow.SeriesName.ToString()
        End If

        'Do handling for split mull.  Units can not be connected if the
        'boxed corner mulls answers do not match.  If the mulls are mitered corners,
        'they can not be connected.
        If FuncResult = True Then
            ' Missing option, question or answer data leaves the defaults of an empty string and
            ' zeros, so the comparisons below compare those defaults.
            Dim szSide1LowerMullType As String = ""
            Dim dbSide1LowerCornerExtension As Single = 0
            Dim dbSide2LowerCornerExtension As Single = 0
            Dim dbLowerMullValue As Single = 0
            If Not LowerMull.SelectedMullOption Is Nothing Then
                szSide1LowerMullType = LowerMull.SelectedMullOption.BackendName
                Dim oCornerWidth As ExtensibleMullQuestion = LowerMull.QuestionsForSelectedOption.Item("Side 1 Corner Mull Width")
                If Not oCornerWidth Is Nothing Then
                    dbSide1LowerCornerExtension = oCornerWidth.CurrentFloatValue
                End If
                Dim oCornerWidth2 As ExtensibleMullQuestion = LowerMull.QuestionsForSelectedOption.Item("Side 2 Corner Mull Width")
                If Not oCornerWidth2 Is Nothing Then
                    dbSide2LowerCornerExtension = oCornerWidth2.CurrentFloatValue
                End If
            End If
            If Not (LowerMull.CurrentAnswer Is Nothing) Then
                dbLowerMullValue = LowerMull.CurrentAnswer.FloatValue
            End If

            Dim szSide1UpperMullType As String = ""
            Dim dbSide1UpperCornerExtension As Single = 0
            Dim dbSide2UpperCornerExtension As Single = 0
            Dim dbUpperMullValue As Single = 0
            If Not (UpperMull.SelectedMullOption Is Nothing) Then
                szSide1UpperMullType = UpperMull.SelectedMullOption.BackendName
                Dim oCornerWidth As ExtensibleMullQuestion = UpperMull.QuestionsForSelectedOption.Item("Side 1 Corner Mull Width")
                If Not oCornerWidth Is Nothing Then
                    dbSide1UpperCornerExtension = oCornerWidth.CurrentFloatValue
                End If
                Dim oCornerWidth2 As ExtensibleMullQuestion = UpperMull.QuestionsForSelectedOption.Item("Side 2 Corner Mull Width")
                If Not oCornerWidth2 Is Nothing Then
                    dbSide2UpperCornerExtension = oCornerWidth2.CurrentFloatValue
                End If
            End If
            If Not (UpperMull.CurrentAnswer Is Nothing) Then
                dbUpperMullValue = UpperMull.CurrentAnswer.FloatValue
            End If
            ' A mitered corner on either mull always blocks the merge. A boxed corner on either
            ' mull requires both mulls to have the same option, the same two corner widths and the
            ' same value. For example, equal options with widths 2 and 2 on one mull and 2 and 2.5
            ' on the other give False.
            If szSide1LowerMullType = "Mitered Corner" Or szSide1UpperMullType = "Mitered Corner" Then
                Return False
            ElseIf szSide1LowerMullType = "Boxed Corner" Or szSide1UpperMullType = "Boxed Corner" Then
                If szSide1LowerMullType <> szSide1UpperMullType Or _
                        dbSide1LowerCornerExtension <> dbSide1UpperCornerExtension Or _
                        dbSide2LowerCornerExtension <> dbSide2UpperCornerExtension Or _
                        dbLowerMullValue <> dbUpperMullValue Then
                    Return False
                End If
            End If

            '*** Check for unconnecting with steel stiffener mulls.
            Dim iStiffener1 As Integer = 0
            ' The flag is 1 only when an option is selected and it is not "Steel Stiffener". A
            ' mull with no selected option counts as 0, like a stiffener.
            If Not (LowerMull.SelectedMullOption Is Nothing) AndAlso LowerMull.SelectedMullOption.BackendName <> "Steel Stiffener" Then iStiffener1 = 1
            Dim iStiffener2 As Integer = 0
            If Not (UpperMull.SelectedMullOption Is Nothing) AndAlso UpperMull.SelectedMullOption.BackendName <> "Steel Stiffener" Then iStiffener2 = 1
            '1=Not Steel Stiffener
            '0= Steel Stiffener
            If iStiffener1 And iStiffener2 Then

                ' Reached only when both flags are 1, because Integer And gives 1 And 1 = 1 and 1
                ' And 0 = 0. This loop notes whether the two mulls share any left window. It also
                ' finds the lower mull's left window with the largest StartY.
                Dim bSharedLowerLeft As Boolean = False
                Dim oLowerLeftUnit As AWindow = Nothing
                For Each oUnit As AWindow In LowerMull.LeftWindows
                    If UpperMull.LeftWindows.Contains(oUnit) Then
                        bSharedLowerLeft = True
                    End If
                    If oLowerLeftUnit Is Nothing OrElse oUnit.StartY > oLowerLeftUnit.StartY Then
                        oLowerLeftUnit = oUnit
                    End If
                Next
                Dim bSharedLowerRight As Boolean = False
                Dim oLowerRightUnit As AWindow = Nothing
                For Each oUnit As AWindow In LowerMull.RightWindows
                    If UpperMull.RightWindows.Contains(oUnit) Then
                        bSharedLowerRight = True
                    End If
                    If oLowerRightUnit Is Nothing OrElse oUnit.StartY > oLowerRightUnit.StartY Then
                        oLowerRightUnit = oUnit
                    End If
                Next

                ' The stiffener check needs units on both sides of the lower mull and no window
                ' shared by the two mulls on either side.
                If Not (bSharedLowerLeft Or bSharedLowerRight Or oLowerLeftUnit Is Nothing Or oLowerRightUnit Is Nothing) Then

                    'get the steel stiffeners
                    Dim oLeftMull As Mull = Nothing
                    ' The stiffeners are taken as the top mulls of those units that end exactly at
                    ' the lower mull's StartX or start exactly at its EndX. The first such mull
                    ' found is used.
                    For Each oMull As Mull In oLowerLeftUnit.TopMulls
                        If oMull.EndX = LowerMull.StartX Then
                            oLeftMull = oMull : Exit For
                        End If
                    Next
                    Dim oRightMull As Mull = Nothing
                    For Each oMull As Mull In oLowerRightUnit.TopMulls
                        If oMull.StartX = LowerMull.EndX Then
                            oRightMull = oMull : Exit For
                        End If
                    Next
                    ' Two distinct stiffeners spanning the same vertical range with the same
                    ' "Steel Stiffener" option and the same answer backend name block the merge.
                    If Not (oLeftMull Is Nothing Or oRightMull Is Nothing Or oLeftMull Is oRightMull) Then

                        'check the y range of the overlap of the stiffeners
                        If oLeftMull.StartY = oRightMull.StartY And oLeftMull.EndY = oRightMull.EndY Then

                            '*** Do not Merge Units when the final upper floating dimension is ENFORCED in later logic.
                            If Not oLeftMull.SelectedMullOption Is Nothing AndAlso _
                                    oLeftMull.SelectedMullOption.BackendName = "Steel Stiffener" AndAlso _
                                    Not oRightMull.SelectedMullOption Is Nothing AndAlso _
                                    oRightMull.SelectedMullOption.BackendName = oLeftMull.SelectedMullOption.BackendName Then
                                If Not oLeftMull.CurrentAnswer Is Nothing AndAlso Not oRightMull.CurrentAnswer Is Nothing AndAlso oRightMull.CurrentAnswer.BackendName = oLeftMull.CurrentAnswer.BackendName Then
                                    Return False
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' A forced break counts only when "Force Mull Break" is answered "Yes" and the library
            ' check CheckForceMullBreak, called through the window's library object, also returns
            ' True.
            Dim bForceBreak1 As Boolean = False
            If Not (LowerMull.SelectedMullOption Is Nothing) Then
                Dim oForceMullBreak1 As ExtensibleMullQuestion = LowerMull.QuestionsForSelectedOption.Item("Force Mull Break")
                If Not (oForceMullBreak1 Is Nothing) AndAlso Not (oForceMullBreak1.CurrentAnswer Is Nothing) AndAlso oForceMullBreak1.CurrentAnswerBackendName = "Yes" Then
                    If CType(oWindow.LibraryObject.RunPKLibraryClassFunction(210, "WindowQuestionFiltering", "CheckForceMullBreak", New Object() {LowerMull}), Boolean) = True Then bForceBreak1 = True
                End If
            End If

            Dim bForceBreak2 As Boolean = False
            If Not (UpperMull.SelectedMullOption Is Nothing) Then
                Dim oForceMullBreak2 As ExtensibleMullQuestion = UpperMull.QuestionsForSelectedOption.Item("Force Mull Break")
                If Not (oForceMullBreak2 Is Nothing) AndAlso Not (oForceMullBreak2.CurrentAnswer Is Nothing) AndAlso oForceMullBreak2.CurrentAnswerBackendName = "Yes" Then
                    If CType(oWindow.LibraryObject.RunPKLibraryClassFunction(210, "WindowQuestionFiltering", "CheckForceMullBreak", New Object() {UpperMull}), Boolean) = True Then bForceBreak2 = True
                End If
            End If

            ' This override is causing the window to float incorrectly.  Split off windows only.
            If bForceBreak1 Or bForceBreak2 Then
                ' When a break is forced on either mull, both must be field mulls or the merge is
                ' refused outright.
                If LowerMull.MullType = MullTypes.Field_Mull AndAlso _
                        UpperMull.MullType = MullTypes.Field_Mull Then
                    Dim bSharedLowerLeft As Boolean = False
                    Dim oLowerLeftUnit As AWindow = Nothing
                    For Each oUnit As AWindow In LowerMull.LeftWindows
                        If UpperMull.LeftWindows.Contains(oUnit) Then
                            bSharedLowerLeft = True
                        End If
                        If oLowerLeftUnit Is Nothing OrElse oUnit.StartY > oLowerLeftUnit.StartY Then
                            oLowerLeftUnit = oUnit
                        End If
                    Next
                    Dim bSharedLowerRight As Boolean = False
                    Dim oLowerRightUnit As AWindow = Nothing
                    For Each oUnit As AWindow In LowerMull.RightWindows
                        If UpperMull.RightWindows.Contains(oUnit) Then
                            bSharedLowerRight = True
                        End If
                        If oLowerRightUnit Is Nothing OrElse oUnit.StartY > oLowerRightUnit.StartY Then
                            oLowerRightUnit = oUnit
                        End If
                    Next

                    ' The same side-unit and top-mull lookup as the stiffener check is used here.
                    ' Unlike that check, the left and right mulls may be the same object.
                    If Not (bSharedLowerLeft Or bSharedLowerRight Or oLowerLeftUnit Is Nothing Or oLowerRightUnit Is Nothing) Then

                        Dim oLeftMull As Mull = Nothing
                        For Each oMull As Mull In oLowerLeftUnit.TopMulls
                            If oMull.EndX = LowerMull.StartX Then
                                oLeftMull = oMull : Exit For
                            End If
                        Next
                        Dim oRightMull As Mull = Nothing
                        For Each oMull As Mull In oLowerRightUnit.TopMulls
                            If oMull.StartX = LowerMull.EndX Then
                                oRightMull = oMull : Exit For
                            End If
                        Next
                        ' With both adjoining top mulls found, two field mulls beside two
                        ' forced-break field mulls block the merge. Otherwise the earlier result
                        ' stands.
                        If Not (oLeftMull Is Nothing Or oRightMull Is Nothing) Then

                            'check the MullType of the adjoining mulls
                            'if the mulls have a MullType of Field Mull the Units can not be Combined.

                            If oLeftMull.MullType = MullTypes.Field_Mull And oRightMull.MullType = MullTypes.Field_Mull Then
                                Return False
                            End If

                        End If
                    End If
                Else
                    Return False
                End If
            End If
        End If

        ' For this series on a vinyl product, the result is set to False whatever the base or
        ' earlier rules decided.
        If IsVinylProduct And oSeries = "Windquest Series" Then
            ' Starting from 702, ALL Windquest Mulls are "connected".
            FuncResult = False
        End If

        If IsVinylProduct And oSeries = "Teutonic Series" Then
            ' This rule applies only when the upper mull starts exactly where the lower one ends
            ' in the same column, compared with SinglesAreEqual rather than exact equality.
            If CommonConstants.SinglesAreEqual(LowerMull.StartX, UpperMull.StartX) Then
                If CommonConstants.SinglesAreEqual(LowerMull.EndY, UpperMull.StartY) Then
                    Dim SMGMullBoxWidth As Single = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oWindow.ParentCommon, oWindow)
                    Dim SMGMullBoxHeight As Single = CSSharedFunctions.CustomValue("CalculateSMGMullBoxHeight", oWindow.ParentCommon, oWindow)
                    ' Inner Exit For leaves only the inner loop, so the outer scan continues. This
                    ' is harmless because the flag, once True, stays True.
                    Dim bCommonWindow As Boolean = False
                    For Each lWindow As AWindow In LowerMull.LeftWindows
                        For Each UWindow As AWindow In UpperMull.LeftWindows
                            If lWindow Is UWindow Then bCommonWindow = True : Exit For
                        Next
                    Next

                    For Each lWindow As AWindow In LowerMull.RightWindows
                        For Each UWindow As AWindow In UpperMull.RightWindows
                            If lWindow Is UWindow Then bCommonWindow = True : Exit For
                        Next
                    Next

                    ' With no window shared on either side, a box height at least as large as its
                    ' width blocks the merge. A width and height of 3 and 3 give False. A width of
                    ' 3 and height of 2 leave the result unchanged.
                    If Not (bCommonWindow) And SMGMullBoxHeight >= SMGMullBoxWidth Then
                        FuncResult = False
                    End If

                End If
            End If
        End If

        ' Returns the base answer unless one of the rules above turned it to False.
        Return FuncResult
    End Function

#End Region

End Class
