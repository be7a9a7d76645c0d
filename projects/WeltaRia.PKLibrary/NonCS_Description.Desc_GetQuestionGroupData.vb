Option Explicit On

Imports System.Runtime.InteropServices
Imports TormeVex
Imports ZALDETIA.Data
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface

Partial Public Class NonCS_Description
    Inherits WeltaRia.VSAPKLibrary

#Region "Global Declarations"

#End Region

#Region "Description Methods"


    ''' <summary>         Get question group data including completed questions inside
    ''' </summary>
    ''' <param name="SourceCommon">The Template</param>
    ''' <param name="DescriptionClass">The description mapping settings</param>
    ''' <param name="DescGroupList">The list of description groups to fill</param>
    Public Function Desc_GetQuestionGroupData(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup)) As List(Of clsDescriptionGroup)

        Dim DictionaryList As New Dictionary(Of String, clsDescriptionGroup)
        Dim Q As WeltaRia.QuestionGroup
        Dim Window As WeltaRia.AWindow = Nothing
        Dim WindowCounter As Integer
        Dim SubUnitList As WeltaRia.SubUnitList
        Dim SubUnit As WeltaRia.AWindow
        Dim GroupEntry As KeyValuePair(Of String, clsDescriptionGroup)

        'each window
        For WindowCounter = 1 To SourceCommon.Windows.Count
            ' Windows is zero-based but WindowCounter starts at 1, so the first unit is numbered 1
            ' in the sub-description IDs.
            Window = SourceCommon.Windows(WindowCounter - 1)
            ' An empty RestrictedUnits list means every unit is described. Otherwise only the
            ' listed units are described.
            If DescriptionClass.RestrictedUnits.Count = 0 OrElse DescriptionClass.RestrictedUnits.Contains(Window) Then
                For Each Q In Window.QuestionGroups
                    DictionaryList = Desc_GetQuestionAnswerData(DescriptionClass, Q, ParentObjectType.Window, WindowCounter, SourceCommon, Window, DictionaryList)
                Next

                'get subunit questions
                SubUnitList = Window.SubUnits
                ' Sub-unit counts start again for each unit, so nested sub-unit numbering never
                ' carries over from one unit to the next.
                m_SubUnitInfo = New SubUnitInformation
                For Each SubUnit In SubUnitList
                    If DescriptionClass.RestrictedUnits.Count = 0 OrElse DescriptionClass.RestrictedUnitsContainSub(SubUnit) Then
                        DictionaryList = Desc_GetSubUnitQuestionGroupData(SubUnit, WindowCounter, SourceCommon, DescriptionClass, DescGroupList, DictionaryList)
                    End If
                Next
            End If
        Next

        'Get the wrapping if present
        For Each Q In SourceCommon.WrappingQuestionGroups
            ' Wrapping groups are attached to the first unit, so Windows must hold at least one
            ' unit whenever wrapping groups exist. The -1 counter is never used, because the Wrap
            ' branch builds no ID.
            DictionaryList = Desc_GetQuestionAnswerData(DescriptionClass, Q, ParentObjectType.Wrap, -1, SourceCommon, SourceCommon.Windows(0), DictionaryList)
        Next

        'Create output ordered list
        For Each GroupEntry In DictionaryList
            DescGroupList.Add(GroupEntry.Value)
        Next
        Return DescGroupList

    End Function
    ''' <summary>         Get QuestionData for a the SubUnit
    ''' </summary>
    ''' <param name="SourceWindow">The sub unit being checked</param>
    ''' <param name="SourceCommon">The Template</param>
    ''' <param name="WindowCounter">The number of the unit</param>
    ''' <param name="DictionaryList">The Dictionary List of OUtputs</param>
    ''' <param name="DescriptionClass">The description mapping settings</param>
    ''' <param name="DescGroupList">The list of description groups</param>
    Public Overridable Function Desc_GetSubUnitQuestionGroupData(ByVal SourceWindow As WeltaRia.AWindow, _
                                                                 ByVal WindowCounter As Integer, _
                                                                 ByVal SourceCommon As WeltaRia.VSACommon, _
                                                                 ByVal DescriptionClass As clsDescription, _
                                                                 ByVal DescGroupList As List(Of clsDescriptionGroup), _
                                                                 ByVal DictionaryList As Dictionary(Of String, clsDescriptionGroup)) _
                                                                                       As Dictionary(Of String, clsDescriptionGroup)

        Dim SubUnit As WeltaRia.AWindow
        Dim Q As WeltaRia.QuestionGroup

        'Get all the QuestionGroups in the SourceWindow
        For Each Q In SourceWindow.QuestionGroups
            DictionaryList = Desc_GetQuestionAnswerData(DescriptionClass, Q, ParentObjectType.SubUnit, WindowCounter, SourceCommon, SourceWindow, DictionaryList)
        Next

        For Each SubUnit In SourceWindow.SubUnits
            Dim FoundCount As Integer
            ' This is the running count for this sub-unit type and name within the current unit.
            ' The recursion below only runs when the count is zero or more.
            FoundCount = m_SubUnitInfo(SubUnit.SubUnitType, SubUnit.SubUnitName)

            If FoundCount >= 0 Then
                'Get all the subUnit QuestionGroups in the interior window
                If DescriptionClass.RestrictedUnits.Count = 0 OrElse DescriptionClass.RestrictedUnitsContainSub(SubUnit) Then
                    ' Nested sub-units are numbered by this per-type-and-name count, not by the
                    ' unit number.
                    DictionaryList = Desc_GetSubUnitQuestionGroupData(SubUnit, FoundCount, SourceCommon, DescriptionClass, DescGroupList, DictionaryList)
                End If

                ' The count rises only after the recursion, so the first matching sub-unit
                ' receives the starting count.
                m_SubUnitInfo(SubUnit.SubUnitType, SubUnit.SubUnitName) += 1
            End If

        Next

        'return list 
        Return DictionaryList
    End Function

    ''' <summary>         Get Question QuestionData
    ''' </summary>
    ''' <param name="SourceCommon">The Template</param>
    ''' <param name="DictionaryList">The Dictionary List of OUtputs</param>
    ''' <param name="oW">The unit being checked</param>
    ''' <param name="WindowCounter">The number of the unit</param>
    ''' <param name="ParentObject">The kind of object the question group belongs to</param>
    ''' <param name="DescriptionClass">The description mapping settings</param>
    ''' <param name="oG">The question group being checked</param>
    Public Function Desc_GetQuestionAnswerData(ByVal DescriptionClass As clsDescription, _
                                               ByVal oG As WeltaRia.QuestionGroup, _
                                               ByVal ParentObject As ParentObjectType, _
                                               ByVal WindowCounter As Integer, _
                                               ByVal SourceCommon As WeltaRia.AVSACommon, _
                                               ByVal oW As WeltaRia.AWindow, _
                                               ByVal DictionaryList As Dictionary(Of String, clsDescriptionGroup)) _
                                               As Dictionary(Of String, clsDescriptionGroup)

        'There is an option in desc mapping to print unanswered questions
        'If the mapping class is nothing, make a generic one so that the option will work
        If DescriptionClass Is Nothing Then
            ' A default mapping keeps the option checks below working when no mapping is given.
            DescriptionClass = New clsDescription
        End If

        Dim ThisWindow As WeltaRia.AWindow = Nothing
        If ParentObject = NonCS_Description.ParentObjectType.SubUnit Then
            ' ThisWindow is set only for sub-units. It is read only in the SubUnit branches.
            ThisWindow = oW
        End If

        Dim WrapString As String
        Dim DescGroup_Temp As clsDescriptionGroup
        Dim QGN As String
        Dim para As Boolean

        QGN = oG.BackendName

        'Wrapping groups are named with the wrapping prefix
        If ParentObject = NonCS_Description.ParentObjectType.Wrap Then
            ' InStr returns 0 when the text is absent. For example, "Trim" becomes "Wrapping -
            ' Trim", while "Wrapping Trim" is left as it is.
            If InStr(oG.BackendName, NonCS_Description.SEGMENT_PREFIX_WRAPPING) = 0 Then
                QGN = NonCS_Description.WRAPPING_SECTION_NAME_PREFIX & QGN
            End If
        End If

        'If the question group backendname contains "Glass", the beginning of the groupname is always "Glass"
        If InStr(QGN, NonCS_Description.SEGMENT_PREFIX_GLASS) > 0 Then
            QGN = NonCS_Description.SEGMENT_PREFIX_GLASS
        End If

        'Non-CS Q & D descriptions should always combine segments as they are output
        '(and simply ignore the display settings for not combining segments)
        Dim _firstGroupFound As Boolean = True

        'Each Answer Group
        DescGroup_Temp = New clsDescriptionGroup(SourceCommon, DescriptionClass.AttrTableOverallSettings, Me)

        If DictionaryList.ContainsKey(QGN) Then
            ' Reusing the stored group lets answers from every unit build up under one heading.
            DescGroup_Temp = DictionaryList.Item(QGN)
            _firstGroupFound = False
        Else
            DescGroup_Temp = New clsDescriptionGroup(SourceCommon, DescriptionClass.AttrTableOverallSettings, Me)
            DescGroup_Temp.HeaderBackEndName = QGN
            'IG2 2024
            If ParentObject = NonCS_Description.ParentObjectType.Wrap Then
                DescGroup_Temp.RemoveDuplicates = False
            End If
        End If

        If ParentObject = NonCS_Description.ParentObjectType.Wrap Then
            'Update Group Order
            DescGroup_Temp.Order = DescriptionClass.NextWrappingGroupOrder
            If DescGroup_Temp.QuestionOrderAsShown Then
                DescriptionClass.NextWrappingGroupOrder += 1 'Only increase the group order if the question order is as shown.
            End If
        Else
            'Update Group Order
            DescGroup_Temp.Order = DescriptionClass.NextQuestionGroupOrder
            If DescGroup_Temp.QuestionOrderAsShown Then
                DescriptionClass.NextQuestionGroupOrder += 1 'Only increase the group order if the question order is as shown.
            End If
        End If
        Dim DescSubGroup As New clsSubDescription
        If ParentObject = NonCS_Description.ParentObjectType.Window Then
            DescSubGroup.ID = WindowCounter.ToString
            DescSubGroup.ID = Desc_OverrideQuestionGroupSubDescriptionIdentifier(DescSubGroup.ID, oG, ParentObject, WindowCounter, SourceCommon, oW, DictionaryList)
            DescSubGroup.Unique_IDs = DescSubGroup.ID
        ElseIf ParentObject = NonCS_Description.ParentObjectType.SubUnit Then
            ' Example: unit 3, sub-unit "Left Sash", group "Sash". "3 Left Sash" becomes "3 Left".
            ' Replace removes every occurrence, not just the first.
            DescSubGroup.ID = CStr(WindowCounter) & " " & ThisWindow.SubUnitName
            DescSubGroup.ID = Replace(DescSubGroup.ID, " " & QGN, "") 'If the question group name is the same as the subunit, remove it from the name
            DescSubGroup.ID = Replace(DescSubGroup.ID, QGN & " ", "") 'If the question group name is the same as the subunit, remove it from the name
            DescSubGroup.ID = Desc_OverrideQuestionGroupSubDescriptionIdentifier(DescSubGroup.ID, oG, ParentObject, WindowCounter, SourceCommon, oW, DictionaryList)
            ' The trim runs after the override, so an overridden ID is trimmed as well.
            DescSubGroup.ID = Trim(DescSubGroup.ID)
            DescSubGroup.Unique_IDs = DescSubGroup.ID
        End If

        ' para records whether the previous answer ended a line. That decides whether the next
        ' separator includes a line break.
        para = False

        'Questions
        For Each Q As WeltaRia.Question In oG.Questions

            'Add to custom description
            If DescriptionClass.CustomDescriptionList.Count > 0 Then
                ' Questions reach the custom description before the visibility check, so hidden
                ' questions are passed on too.
                AddQuestionToCustomDescription(DescriptionClass, DescGroup_Temp.HeaderBackEndName, oW, Q, SourceCommon, WindowCounter)
            End If

            'Make the question visible (even if it is not) if we IgnoreQuestionVisiblity was specified in the template.
            Dim MakeVisible As Boolean = False
            If Q.Visible = True Or Q.CommonLogicValue = WeltaRia.CommonLogicValues.AlwaysOn Then
                MakeVisible = True
            End If

            'Get override value for "IgnoreQuestionVisiblity"
            If MakeVisible = False Then
                Dim IgnoreQuestionVisibility As String = ""
                If DescriptionClass.IsAdditionalDescription Then
                    IgnoreQuestionVisibility = Desc_OverrideValues("IgnoreQuestionVisibility", Q.BackendName, DescGroup_Temp.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing)
                Else
                    IgnoreQuestionVisibility = Desc_OverrideValues("IgnoreQuestionVisibility", Q.BackendName, DescGroup_Temp, SourceCommon, Nothing)
                End If
                ' A missing override leaves the question hidden. The match ignores case.
                If IgnoreQuestionVisibility IsNot Nothing AndAlso IgnoreQuestionVisibility.ToUpper = "TRUE" Then
                    MakeVisible = True
                End If
            End If

            'Question Visible then put them on a line.
            If MakeVisible = True Then
                If DescriptionClass.IsAdditionalDescription Then
                    WrapString = Desc_Question_AnswerDisplay(Q, SourceCommon, DescGroup_Temp.HeaderBackEndName, DescriptionClass, oG)
                Else
                    WrapString = Desc_Question_AnswerDisplay(Q, SourceCommon, DescGroup_Temp, oG)
                End If
                Select Case ParentObject
                    Case NonCS_Description.ParentObjectType.SubUnit
                        WrapString = Desc_OverrideQuestionAnswerDisplay(WrapString,
                                                                              Q, oG, SourceCommon, ThisWindow)
                    Case NonCS_Description.ParentObjectType.Window
                        WrapString = Desc_OverrideQuestionAnswerDisplay(WrapString,
                                                                              Q, oG, SourceCommon, oW)
                    Case NonCS_Description.ParentObjectType.Wrap
                        WrapString = Desc_OverrideQuestionAnswerDisplay(WrapString, Q, oG, SourceCommon, Nothing)
                End Select


                ' Any "!" in the text drops the whole answer and also leaves para unchanged.
                If InStr(WrapString, "!") = 0 Then 'if the answer is "No" ignore it

                    If Len(WrapString) > 0 Then
                        ' No separator goes before the first answer. After that, the separator is
                        ' a line break when SplitLines is set, a comma plus line break after a
                        ' line-ending question, and otherwise ", ". Example: "White, Double
                        ' glazed".
                        If Len(DescSubGroup.Desc) > 0 Then
                            If DescGroup_Temp.SplitLines Then
                                DescSubGroup.Desc &= vbCrLf
                            ElseIf para = True Then
                                DescSubGroup.Desc &= "," & vbCrLf
                            Else
                                DescSubGroup.Desc &= ", "
                            End If
                        End If
                        DescSubGroup.Desc &= WrapString
                    End If

                    ' An empty answer after a line-ending question keeps para True, so the break
                    ' still applies to the next answer that has text. Desc_OverrideValues must
                    ' return a string here, because its result is trimmed without a Nothing check.
                    If DescGroup_Temp.SplitLines = False AndAlso (Len(WrapString) > 0 Or (para = False)) Then
                        If DescriptionClass.IsAdditionalDescription Then
                            para = CBool(Desc_OverrideValues("EndsLine", Q.BackendName, DescGroup_Temp.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing).Trim.ToUpper = "TRUE")
                        Else
                            para = CBool(Desc_OverrideValues("EndsLine", Q.BackendName, DescGroup_Temp, SourceCommon, Nothing).Trim.ToUpper = "TRUE")
                        End If
                    End If
                End If
            End If
        Next

        ' One sub-description is added on every call, even when no answer was written to it.
        DescGroup_Temp.SubDescList.Add(DescSubGroup)

        If _firstGroupFound Then
            ' A new name is added once. Later calls store the same group back under its key.
            DictionaryList.Add(QGN, DescGroup_Temp)
        Else
            DictionaryList.Item(QGN) = DescGroup_Temp
        End If

        Return DictionaryList
    End Function

#End Region


End Class
