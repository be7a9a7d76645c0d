' Decides whether a description segment meets a condition by reading the current answers of
' questions on the window model. The two level checks turn the segment's key into a list of
' related wrappings or glass objects, then test each one until a match is found. Each condition
' string is split on "::" with empty parts dropped, and it must have an exact number of parts:
' three (group, question, answer) for wrappings, two (question, answer) for glass, and two
' (dimension label, value) for windowset dimensions. A wrong part count, a missing lookup or a key
' of the wrong type ends in False. Option Strict Off lets the code assign collection items such as
' TopWindows(0) straight to AWindow and loop over ParentWrapping without a cast.
Option Strict Off

Imports System.IO.File
Imports WeltaRia
Imports WeltaRia.BaseObjects
Imports WeltaRia.Enumerations
Imports WeltaRia.Objects
Imports WeltaRia.Interface
Imports WeltaRia.Extensions
Imports System.Security.AccessControl
Imports ZALDETIA.BackEndLibrary
Imports WeltaRia.CompositeLibrary
Imports ZALDETIA.Language
Imports ZALDETIA.Services.ParadigmPlus.ParadigmPlusServices


Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns True only when the named dimension of the windowset currently holds the expected
    ''' value; the function-name assignment below makes False the result of every path that does not
    ''' reach the final match.
    ''' </summary>
    Private Function CheckWindowsetDimension(ByVal WindowsetDimensionInfo As String, _
                                      ByVal SourceWindowset As AWindowset) As Boolean
        CheckWindowsetDimension = False

        Dim WsetDimArray() As String
        ' For example, "Width::36" gives the parts "Width" and "36". "Width::::36" also gives two
        ' parts, because empty entries are dropped, while "::36" gives only one part and fails the
        ' length test.
        WsetDimArray = WindowsetDimensionInfo.Split(New String() {"::"}, StringSplitOptions.RemoveEmptyEntries)
        If WsetDimArray.Length = 2 Then
            Dim DimensionLabel As String = WsetDimArray(0)
            Dim DimensionValue As String = WsetDimArray(1)
            Dim TargetDimension As WeltaRia.Dimension
            ' A label that the windowset does not know leaves TargetDimension as Nothing, and the
            ' check stays False.
            TargetDimension = SourceWindowset.Dimensions(DimensionLabel)
            If Not TargetDimension Is Nothing Then
                Dim TargetAnswerBackendName As String = String.Empty
                ' Only float and LOV dimensions produce a name to compare. With any other type, or
                ' with an LOV that has no current answer, the name stays empty and can never
                ' match, because RemoveEmptyEntries ensures DimensionValue is not empty.
                Select Case TargetDimension.QuestionType
                    Case QuestionTypes.pkFloatQuestion
                        TargetAnswerBackendName = TargetDimension.Value.ToString()
                    Case QuestionTypes.pkLOVQuestion
                        Dim TargetAnswer As Answer = TargetDimension.CurrentAnswer
                        If Not TargetAnswer Is Nothing Then
                            TargetAnswerBackendName = TargetAnswer.BackendName
                        End If
                End Select
                ' This is a plain string comparison, so a float matches only when its ToString
                ' text equals the condition text character for character.
                If DimensionValue = TargetAnswerBackendName Then
                    CheckWindowsetDimension = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Gathers the wrappings that relate to the segment's key, then returns True as soon as any of
    ''' them satisfies the "Group::Question::Answer" condition through CheckWrappingQuestion. If the
    ''' key cannot be cast to the type its KeyType implies, nothing is gathered and the result is
    ''' False.
    ''' </summary>
    Private Function WrappingLevelCheck(ByVal SourceSegment As DescriptionSegment, _
                                 ByVal Source As DescriptionSource, _
                                 ByVal ConditionType As String, _
                                 ByVal Condition As String) As Boolean
        WrappingLevelCheck = False

        ' The same wrapping may be added more than once, for example when several windows share
        ' one parent. This only repeats a check and does not change the result.
        Dim WrappingList As New List(Of AVSAWrapping)
        Dim TargetWrapping As AVSAWrapping = Nothing

        Select Case SourceSegment.KeyType
            Case SegmentKeyType.Common
                Dim SourceCommon As AVSACommon = TryCast(SourceSegment.Key, AVSACommon)
                If Not SourceCommon Is Nothing Then
                    ' For a common key, only the parent wrapping of the first window is used. With
                    ' no windows the list stays empty.
                    If SourceCommon.Windows.Count > 0 Then
                        TargetWrapping = SourceCommon.Windows.Item(0).ParentWrapping
                        If Not TargetWrapping Is Nothing Then
                            WrappingList.Add(TargetWrapping)
                        End If
                    End If
                End If
            Case SegmentKeyType.Glass
                Dim SourceGlass As Glass = TryCast(SourceSegment.Key, Glass)
                If Not SourceGlass Is Nothing Then
                    ' A glass key has no direct link to a wrapping here, so every window of the
                    ' source that contains this glass supplies its parent wrapping.
                    For Each SourceWindow As AWindow In Source.Windows
                        If SourceWindow.glass.Contains(SourceGlass) Then
                            TargetWrapping = SourceWindow.ParentWrapping
                            If Not TargetWrapping Is Nothing Then
                                WrappingList.Add(TargetWrapping)
                            End If
                        End If
                    Next
                End If
            Case SegmentKeyType.Mull
                Dim SourceMull As Mull = TryCast(SourceSegment.Key, Mull)
                If Not SourceMull Is Nothing Then
                    Select Case SourceMull.MullType
                        ' For a transom, one neighbouring window is enough. A horizontal transom
                        ' prefers the first top window and falls back to the first bottom window;
                        ' any other orientation prefers the first left window and falls back to
                        ' the first right window.
                        Case MullTypes.pkTransom, MullTypes.pkStructuralTransom 'Transom Type - check first top or bottom
                            Dim TopWindow As AWindow = Nothing
                            If SourceMull.MullOrientation = MullOrientations.pkOrientationHorizontal Then
                                If SourceMull.TopWindows.Count > 0 Then
                                    TopWindow = CType(SourceMull.TopWindows(0), AWindow)
                                ElseIf SourceMull.BottomWindows.Count > 0 Then
                                    TopWindow = CType(SourceMull.BottomWindows(0), AWindow)
                                End If
                            Else
                                If SourceMull.LeftWindows.Count > 0 Then
                                    TopWindow = CType(SourceMull.LeftWindows(0), AWindow)
                                ElseIf SourceMull.RightWindows.Count > 0 Then
                                    TopWindow = CType(SourceMull.RightWindows(0), AWindow)
                                End If
                            End If
                            If Not TopWindow Is Nothing Then
                                TargetWrapping = TopWindow.ParentWrapping
                                If Not TargetWrapping Is Nothing Then
                                    WrappingList.Add(TargetWrapping)
                                End If
                            End If
                        ' A mullion needs windows on both sides. If one side is empty, neither
                        ' window is taken and the list stays empty for this key.
                        Case MullTypes.pkMullion, MullTypes.pkStructuralMullion 'Mullion Type - Check first left & right or top/bottom
                            Dim FirstWindow As AWindow = Nothing
                            Dim SecondWindow As AWindow = Nothing
                            If SourceMull.MullOrientation = MullOrientations.pkOrientationHorizontal Then
                                If SourceMull.TopWindows.Count > 0 AndAlso _
                                        SourceMull.BottomWindows.Count > 0 Then
                                    FirstWindow = SourceMull.TopWindows(0)
                                    SecondWindow = SourceMull.BottomWindows(0)
                                End If
                            Else
                                If SourceMull.LeftWindows.Count > 0 AndAlso _
                                        SourceMull.RightWindows.Count > 0 Then
                                    FirstWindow = SourceMull.LeftWindows(0)
                                    SecondWindow = SourceMull.RightWindows(0)
                                End If
                            End If
                            ' Both side windows are checked, so the condition passes when either
                            ' neighbour's wrapping matches.
                            If Not FirstWindow Is Nothing Then
                                TargetWrapping = FirstWindow.ParentWrapping
                                If Not TargetWrapping Is Nothing Then
                                    WrappingList.Add(TargetWrapping)
                                End If
                            End If
                            If Not SecondWindow Is Nothing Then
                                TargetWrapping = SecondWindow.ParentWrapping
                                If Not TargetWrapping Is Nothing Then
                                    WrappingList.Add(TargetWrapping)
                                End If
                            End If
                    End Select
                End If
            Case SegmentKeyType.Text
                ' Text segments have no single owner, so every wrapping of the source is a
                ' candidate.
                For Each TargetWrapping In Source.Wrappings
                    WrappingList.Add(TargetWrapping)
                Next
            Case SegmentKeyType.Window
                Dim SourceWindow As AWindow = TryCast(SourceSegment.Key, AWindow)
                If Not SourceWindow Is Nothing Then
                    TargetWrapping = SourceWindow.ParentWrapping
                    If Not TargetWrapping Is Nothing Then
                        WrappingList.Add(TargetWrapping)
                    End If
                End If
            Case SegmentKeyType.Windowgroup
                Dim SourceGroup As AWindowGroup = TryCast(SourceSegment.Key, AWindowGroup)
                If Not SourceGroup Is Nothing Then
                    Dim WSETWrappingList As New List(Of AVSAWrapping)
                    ' ParentWrapping is enumerated here, so each windowset of the group can supply
                    ' several wrappings, and all of them are collected.
                    For Each SourceSet As AWindowset In SourceGroup.WindowSets
                        For Each TargetWrapping In SourceSet.ParentWrapping
                            WrappingList.Add(TargetWrapping)
                        Next
                    Next
                End If
            Case SegmentKeyType.Windowset
                Dim SourceSet As AWindowset = TryCast(SourceSegment.Key, AWindowset)
                If Not SourceSet Is Nothing Then
                    For Each TargetWrapping In SourceSet.ParentWrapping
                        WrappingList.Add(TargetWrapping)
                    Next
                End If
            Case SegmentKeyType.Wrapping
                ' A wrapping key is tested directly, with no lookup through windows.
                TargetWrapping = TryCast(SourceSegment.Key, AVSAWrapping)
                If Not TargetWrapping Is Nothing Then
                    WrappingList.Add(TargetWrapping)
                End If
        End Select

        'Check wrappings for conditions
        For Each TargetWrapping In WrappingList
            ' The loop stops at the first match, so the order of the list affects only how many
            ' checks are made, not the result.
            If CheckWrappingQuestion(Condition, TargetWrapping) Then
                WrappingLevelCheck = True
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Parses "Group::Question::Answer", finds the question in the named group of the wrapping, and
    ''' compares its current value, as text, with the answer part. For example,
    ''' "Hardware::Color::WHT" is True only if the Color question in group Hardware has a current
    ''' answer whose BackendName is "WHT".
    ''' </summary>
    Private Function CheckWrappingQuestion(ByVal WrappingQuestionInfo As String, _
                                     ByVal SourceWrapping As AVSAWrapping) As Boolean
        CheckWrappingQuestion = False
        Dim WrappingArray() As String
        WrappingArray = WrappingQuestionInfo.Split(New String() {"::"}, StringSplitOptions.RemoveEmptyEntries)
        ' Two or four parts, such as "Color::WHT", fail here, so a glass-style condition never
        ' passes a wrapping check.
        If WrappingArray.Length = 3 Then
            Dim QGName As String = WrappingArray(0)
            Dim QName As String = WrappingArray(1)
            Dim AnsName As String = WrappingArray(2)

            'Check Selected Answer
            Dim TargetQuestion As WeltaRia.Question
            ' A group name the wrapping lacks gives Nothing and a False result. An unknown
            ' question name inside the group is handled the same way.
            Dim QGroup As WeltaRia.QuestionGroup = SourceWrapping.QuestionGroups(QGName)
            If Not QGroup Is Nothing Then
                TargetQuestion = QGroup.Questions(QName)
                If Not TargetQuestion Is Nothing Then
                    Dim AnswerBackendName As String = String.Empty
                    ' Float values are compared through ToString, string values directly, and list
                    ' questions by the BackendName of CurrentAnswer. For a multi-select list, only
                    ' CurrentAnswer is read. Other types keep an empty name, which a non-empty
                    ' AnsName never equals.
                    Select Case TargetQuestion.QuestionType
                        Case QuestionTypes.pkFloatQuestion
                            AnswerBackendName = TargetQuestion.CurrentFloatValue.ToString()
                        Case QuestionTypes.pkStringQuestion
                            AnswerBackendName = CStr(TargetQuestion.CurrentStringValue)
                        Case QuestionTypes.pkLOVQuestion, QuestionTypes.pkMLOVQuestion
                            Dim TargetAnswer As Answer = TargetQuestion.CurrentAnswer
                            If Not TargetAnswer Is Nothing Then
                                AnswerBackendName = TargetAnswer.BackendName
                            End If
                    End Select
                    If AnsName = AnswerBackendName Then
                        CheckWrappingQuestion = True
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Mirrors WrappingLevelCheck at glass level. It collects every glass reachable from the
    ''' segment's key and returns True once any glass satisfies the "Question::Answer" condition
    ''' through CheckGrilleQuestion.
    ''' </summary>
    Private Function GlassLevelCheck(ByVal SourceSegment As DescriptionSegment, _
                              ByVal Source As DescriptionSource, _
                              ByVal ConditionType As String, _
                              ByVal Condition As String) As Boolean
        GlassLevelCheck = False
        ' The list can hold the same glass twice, for example through a mull whose side lists
        ' share a window. Repeats only cost extra checks.
        Dim GrilleList As New List(Of Glass)
        Select Case SourceSegment.KeyType
            Case SegmentKeyType.Common
                Dim SourceCommon As AVSACommon = TryCast(SourceSegment.Key, AVSACommon)
                If Not SourceCommon Is Nothing Then
                    ' Unlike the wrapping check, a common key here includes the glass of every
                    ' window it holds, not just the first.
                    For Each SourceWindow As AWindow In SourceCommon.Windows
                        For Each SourceGlass As Glass In SourceWindow.glass
                            GrilleList.Add(SourceGlass)
                        Next
                    Next
                End If
            Case SegmentKeyType.Glass
                Dim TargetGlass As Glass = TryCast(SourceSegment.Key, Glass)
                If Not TargetGlass Is Nothing Then
                    GrilleList.Add(TargetGlass)
                End If
            Case SegmentKeyType.Mull
                Dim SourceMull As Mull = TryCast(SourceSegment.Key, Mull)
                If Not SourceMull Is Nothing Then
                    ' Both sides of the mull are gathered in full, with no preference between
                    ' them. OfType keeps only the items that really are AWindow.
                    Dim TargetWindows As New List(Of AWindow)
                    'Get all the windows first
                    If SourceMull.MullOrientation = MullOrientations.pkOrientationHorizontal Then
                        If SourceMull.TopWindows.Count > 0 Then
                            TargetWindows.AddRange(SourceMull.TopWindows.OfType(Of AWindow))
                        End If
                        If SourceMull.BottomWindows.Count > 0 Then
                            TargetWindows.AddRange(SourceMull.BottomWindows.OfType(Of AWindow))
                        End If
                    Else
                        If SourceMull.LeftWindows.Count > 0 Then
                            TargetWindows.AddRange(SourceMull.LeftWindows.OfType(Of AWindow))
                        End If
                        If SourceMull.RightWindows.Count > 0 Then
                            TargetWindows.AddRange(SourceMull.RightWindows.OfType(Of AWindow))
                        End If
                    End If
                    For Each TargetWindow As AWindow In TargetWindows
                        For Each SourceGlass As Glass In TargetWindow.glass
                            GrilleList.Add(SourceGlass)
                        Next
                    Next
                End If
            Case SegmentKeyType.Text
                GlassLevelCheck = False
                ' For text segments, every glass in every window of the source is a candidate.
                For Each SourceWindow As AWindow In Source.Windows
                    For Each SourceGlass As Glass In SourceWindow.glass
                        GrilleList.Add(SourceGlass)
                    Next
                Next
            Case SegmentKeyType.Window
                Dim SourceWindow As AWindow = TryCast(SourceSegment.Key, AWindow)
                If Not SourceWindow Is Nothing Then
                    For Each SourceGlass As Glass In SourceWindow.glass
                        GrilleList.Add(SourceGlass)
                    Next
                End If
            Case SegmentKeyType.Windowgroup
                Dim SourceGroup As AWindowGroup = TryCast(SourceSegment.Key, AWindowGroup)
                If Not SourceGroup Is Nothing Then
                    ' GetAllWindows supplies the group's windows, and all of their glass is
                    ' collected before any question is checked.
                    For Each SourceWindow As AWindow In SourceGroup.GetAllWindows
                        For Each SourceGlass As Glass In SourceWindow.glass
                            GrilleList.Add(SourceGlass)
                        Next
                        If GlassLevelCheck Then Exit For
                    Next
                End If
            Case SegmentKeyType.Windowset
                Dim SourceWindowset As AWindowset = TryCast(SourceSegment.Key, AWindowset)
                If Not SourceWindowset Is Nothing Then
                    ' All windows of the windowset contribute their glass.
                    For Each SourceWindow As AWindow In SourceWindowset.Windows
                        For Each SourceGlass As Glass In SourceWindow.glass
                            GrilleList.Add(SourceGlass)
                        Next
                    Next
                End If
            Case SegmentKeyType.Wrapping
                Dim SourceWrapping As AVSAWrapping = TryCast(SourceSegment.Key, AVSAWrapping)
                If Not SourceWrapping Is Nothing Then
                    GlassLevelCheck = False
                    ' A wrapping key contributes the glass of every window it holds.
                    For Each SourceWindow As AWindow In SourceWrapping.Windows
                        For Each SourceGlass As Glass In SourceWindow.glass
                            GrilleList.Add(SourceGlass)
                        Next
                    Next
                End If
        End Select

        ' Checking stops at the first glass whose question answer matches.
        For Each TargetGlass As Glass In GrilleList
            If CheckGrilleQuestion(Condition, TargetGlass) Then
                GlassLevelCheck = True
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Parses "Question::Answer" and looks the question up directly on the glass, with no group
    ''' level. For example, "Pattern::COL" is True only when the glass's Pattern question currently
    ''' yields the text "COL".
    ''' </summary>
    Private Function CheckGrilleQuestion(ByVal GrilleQuestionInfo As String, _
                               ByVal SourceGlass As Glass) As Boolean
        CheckGrilleQuestion = False
        Dim GrilleArray() As String
        GrilleArray = GrilleQuestionInfo.Split(New String() {"::"}, StringSplitOptions.RemoveEmptyEntries)
        ' A three-part wrapping-style condition fails this length test and returns False.
        If GrilleArray.Length = 2 Then
            Dim QName As String = GrilleArray(0)
            Dim AnsName As String = GrilleArray(1)

            'Check Selected Answer
            Dim TargetQuestion As WeltaRia.Question
            TargetQuestion = SourceGlass.Questions(QName)
            If Not TargetQuestion Is Nothing Then
                Dim AnswerBackendName As String = String.Empty
                ' Values are read in the same way as in CheckWrappingQuestion. Unhandled types, or
                ' a list with no current answer, leave an empty name that never equals the
                ' non-empty AnsName.
                Select Case TargetQuestion.QuestionType
                    Case QuestionTypes.pkFloatQuestion
                        AnswerBackendName = TargetQuestion.CurrentFloatValue.ToString()
                    Case QuestionTypes.pkStringQuestion
                        AnswerBackendName = CStr(TargetQuestion.CurrentStringValue)
                    Case QuestionTypes.pkLOVQuestion, QuestionTypes.pkMLOVQuestion
                        Dim TargetAnswer As Answer = TargetQuestion.CurrentAnswer
                        If Not TargetAnswer Is Nothing Then
                            AnswerBackendName = TargetAnswer.BackendName
                        End If
                End Select
                ' The match is an exact text comparison of the value against the condition's
                ' answer part.
                If AnswerBackendName = AnsName Then
                    CheckGrilleQuestion = True
                End If
            End If
        End If
    End Function

End Class
