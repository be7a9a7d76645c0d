' Turns a window configuration into description text and related data. Desc_OverrideSettings
' decides a boolean option by looking up an attribute override through the overridable
' Desc_LookupAttribute hook. BuildWindowsetDescList and BuildWindowDescList walk a windowset, its
' windows and their sub-units depth-first, emitting DescriptionGroup objects tagged with unit
' index, tier and an associated group. Description_RemoveDuplicates and then
' Description_FormatGroupDescription work on a Struct_DescriptionGroup: the first collapses
' repeated lines into DescList_Unique, and the second renders that list into Desc_Formatted.
' Performance ratings are merged across all windows and finished by CalculateDPRatings, and EDI
' output gathers question values into one dictionary before serializing it.
Option Compare Binary
Option Explicit On
Option Strict On

Imports WeltaRia.VSAPKLibrary
Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "Description Override Attributes"
    ''' <summary>
    ''' Only the field names listed below get a group number; any other Field leaves the group
    ''' empty, so OrigValue comes back without a lookup. The lookup uses the table key, the field
    ''' name and the value "N/A". A non-empty result of "TRUE" in any letter case gives True. Any
    ''' other non-empty result gives False, so "yes" also gives False. An empty or Nothing result
    ''' keeps OrigValue, because Len returns 0 for both.
    ''' </summary>
    Public Function Desc_OverrideSettings(ByVal Field As String, ByVal OrigValue As Boolean, ByVal sTableKey As String, ByVal DescriptionClass As clsDescription, ByVal SourceCommon As AVSACommon) As Boolean
        Dim sGroupNumber As String = String.Empty
        Dim sTableName As String = sTableKey
        Dim sAttribute As String = Field
        Dim sValue As String = "N/A"
        Dim bRtnValue As Boolean = OrigValue
        Dim sOverrideValue As String
        ' Option Compare Binary makes this match case-sensitive, so "showheadername" takes no
        ' group and never triggers a lookup.
        Select Case Field
            Case "ShowLocationPrefix", "ShowPrefixOnSingleEntry", "ShowHeaderName", "RemoveDuplicates",
                    "RoundDimensions", "IncludeSeries", "IncludeProductType", "IncludeShape", "IncludeOperation",
                    "IncludeOASize", "ShowDescGroup", "AddToLineItemShortDescription", "ReportAsDecimal",
                    "UseProductTypeOneWide", "UseFirstProductTypeAlways", "IncludeMullOrientation", "IncludeMullType",
                    "IncludeMullSize", "IncludeMullOption"

                If DescriptionClass IsNot Nothing Then
                    sGroupNumber = DescriptionClass.AttrTableGroupSettings
                Else
                    ' With no description class, the fixed group "8" is used; the DescriptionGroup
                    ' overload below always lands here.
                    sGroupNumber = "8"
                End If
        End Select
        If Len(sGroupNumber) > 0 Then
            sOverrideValue = Desc_LookupAttribute(SourceCommon, sTableName, sAttribute, sValue, sGroupNumber)
            If Len(sOverrideValue) > 0 Then
                If sOverrideValue.ToUpper = "TRUE" Then
                    bRtnValue = True
                Else
                    bRtnValue = False
                End If
            End If
        End If
        Return bRtnValue
    End Function
    ''' <summary>
    ''' Uses the group's HeaderBackEndName as the table key and passes no description class, so the
    ''' lookup always uses group "8". DescGroup is dereferenced, so it must not be Nothing.
    ''' </summary>
    Public Function Desc_OverrideSettings(ByVal Field As String, ByVal OrigValue As Boolean, ByVal DescGroup As clsDescriptionGroup, ByVal SourceCommon As AVSACommon) As Boolean
        Return Desc_OverrideSettings(Field, OrigValue, DescGroup.HeaderBackEndName, Nothing, SourceCommon)
    End Function

    ''' <summary>
    ''' Inserts a space before each digit or uppercase letter that directly follows a lowercase
    ''' letter. "RoundDimensions" becomes "Round Dimensions", "Size2" becomes "Size 2", and
    ''' "IncludeOASize" becomes "Include OASize" because the letters after O follow uppercase ones.
    ''' Both Nothing and an empty string return Nothing, since the result starts as Nothing and is
    ''' only built inside the loop.
    ''' </summary>
    Public Function AddSpacesBetweenUCaseSegments(ByVal sText As String) As String
        Dim sRtnValue As String = Nothing
        Dim x As Integer
        Dim sC As Char
        If sText IsNot Nothing Then
            For x = 0 To sText.Length - 1
                sC = sText.Chars(CInt(x))
                If Char.IsDigit(sC) OrElse Char.IsUpper(sC) Then 'if the character is a number or uppercase letter
                    If x > 0 AndAlso Char.IsLower(sText.Chars(x - 1)) Then
                        sRtnValue &= " "
                    End If
                End If
                sRtnValue &= CStr(sC)
            Next
        End If
        AddSpacesBetweenUCaseSegments = sRtnValue
    End Function
    ''' <summary>
    ''' Overridable seam for attribute lookups; the parameters are reordered so that Group goes
    ''' first to the common object's LookupAttribute.
    ''' </summary>
    Public Overridable Function Desc_LookupAttribute(ByVal SourceCommon As AVSACommon, ByVal Attr1 As String, ByVal Attr2 As String, ByVal Attr3 As String, ByVal Group As String) As String
        Return SourceCommon.LookupAttribute(Group, Attr1, Attr2, Attr3)
    End Function
#End Region

#Region "Build Description Lists"
    ''' <summary>
    ''' Emits up to two windowset-level groups (dimensions, then layout questions) under
    ''' SEGMENT_PREFIX_WINDOWSET, then appends each qualifying window's groups one tier deeper. The
    ''' dimension and layout groups are added even when no line was appended to them.
    ''' </summary>
    Public Function BuildWindowsetDescList(ByVal windowset As AWindowset, ByVal UnitIndex As Integer, ByVal Teir As Integer, ByVal SourceCommon As AVSACommon) As List(Of DescriptionGroup)
        Dim rtnValue As New List(Of DescriptionGroup)
        Dim DescGroupCount As Integer = 0
        Dim Dimension As Dimension
        Dim Question As Question
        Dim DescLine As System.Text.StringBuilder
        Dim DescSeparator As String = " - "
        Dim DescGroup As DescriptionGroup
        Dim itmX As Integer

        If windowset IsNot Nothing Then
            If windowset.Dimensions IsNot Nothing AndAlso windowset.Dimensions.Count > 0 Then
                ' Numbering is sequential per section present, so the layout group is number 1
                ' when the windowset has no dimensions.
                DescGroupCount += 1
                DescGroup = New DescriptionGroup(UnitIndex.ToString, SEGMENT_PREFIX_WINDOWSET, DescGroupCount, WINDOW_DIMENSIONS_SECTION_NAME, DescSeparator)
                DescGroup.AssociatedDescGroup = Nothing
                DescGroup.Teir = Teir
                For Each Dimension In windowset.Dimensions
                    If Dimension.Visible Then
                        DescLine = New System.Text.StringBuilder
                        ' Only numeric and DNSET dimensions produce text; a visible dimension of
                        ' any other type still passes an empty line to AddToDesc.
                        Select Case Dimension.QuestionType
                            Case QuestionTypes.TYPE_NUMERIC
                                DescLine.Append(Dimension.DisplayName)
                                DescLine.Append(": ")
                                DescLine.Append(Dimension.Value.ToString)
                            Case QuestionTypes.TYPE_DNSET
                                DescLine.Append(Dimension.DisplayName)
                                DescLine.Append(": ")
                                ' DNSET prefers the chosen answer's display name and falls back to
                                ' the raw value when nothing is chosen.
                                If Dimension.CurrentAnswer IsNot Nothing Then
                                    DescLine.Append(Dimension.CurrentAnswer.DisplayName)
                                Else
                                    DescLine.Append(Dimension.Value.ToString)
                                End If
                        End Select
                        DescGroup.AddToDesc(DescLine.ToString)
                    End If
                Next
                If DescGroup IsNot Nothing Then
                    rtnValue.Add(DescGroup)
                End If
            End If
            If windowset.LayoutQuestions IsNot Nothing AndAlso windowset.LayoutQuestions.Count > 0 Then
                DescGroupCount += 1
                DescGroup = New DescriptionGroup(UnitIndex.ToString, SEGMENT_PREFIX_WINDOWSET, DescGroupCount, "Layout Questions", DescSeparator)

                DescGroup.Teir = Teir
                ' Links the layout group to the dimension group when one was built; otherwise its
                ' association is left unassigned.
                If rtnValue.Count > 0 Then DescGroup.AssociatedDescGroup = rtnValue(0)
                For Each Question In windowset.LayoutQuestions
                    ' Unanswered or hidden questions are skipped, so the group may end up with no
                    ' lines.
                    If Question.Visible AndAlso Question.CurrentAnswer IsNot Nothing Then
                        DescLine = New System.Text.StringBuilder
                        DescLine.Append(Question.DisplayName)
                        DescLine.Append(": ")
                        DescLine.Append(Question.CurrentAnswer.DisplayName)
                        DescGroup.AddToDesc(DescLine.ToString)
                    End If
                Next
                If DescGroup IsNot Nothing Then
                    rtnValue.Add(DescGroup)
                End If
            End If
            If windowset.Windows IsNot Nothing AndAlso windowset.Windows.Count > 0 Then
                Dim WindowTeir As Integer = Teir + 1
                For itmX = 0 To windowset.Windows.Count - 1
                    ' A window is described only if the common object's window list also holds it,
                    ' and SourceCommon must be non-null here. Numbering uses the position in the
                    ' windowset, so skipped windows leave gaps: if window 2 of 3 is absent, the
                    ' described windows are numbered 1 and 3.
                    If SourceCommon.Windows IsNot Nothing AndAlso SourceCommon.Windows.Contains(windowset.Windows(itmX)) Then
                        ' Passing "Window" as the unit type is what lets BuildWindowDescList add
                        ' its grille section for these windows.
                        rtnValue.AddRange(Me.BuildWindowDescList(windowset.Windows(itmX), itmX + 1, WindowTeir, If(rtnValue.Count > 0, rtnValue(0), Nothing), "Window"))
                    End If
                Next
            End If
        End If
        Return rtnValue
    End Function
    ''' <summary>
    ''' Builds a dimension group, one group per non-empty question group and, for "Window" units, a
    ''' grille group, then recurses into sub-units. The tier, unit index and unit label are shared
    ''' by all groups of this window. The association passed in is replaced by this window's own
    ''' dimension group once that group is kept.
    ''' </summary>
    Public Function BuildWindowDescList(ByVal window As AWindow, ByVal UnitIndex As Integer, ByVal Teir As Integer,
                            Optional ByVal AssociatedDescGroup As DescriptionGroup = Nothing, Optional ByVal sUnitType As String = "") As List(Of DescriptionGroup)
        Dim rtnValue As New List(Of DescriptionGroup)
        Dim DescGroupCount As Integer = 0
        Dim Dimension As Dimension
        Dim Question As Question
        Dim QGroup As QuestionGroup
        Dim DescLine As System.Text.StringBuilder
        Dim DescSeparator As String = " - "
        Dim AddGrille As Boolean = False
        Dim DescGroup As DescriptionGroup
        Dim sUnit As String
        Dim itmX As Integer

        If window IsNot Nothing Then
            ' Recursive sub-unit calls pass no unit type, so sub-units are labelled by SubUnitType
            ' and get a grille group only if that text equals "Window" exactly.
            If sUnitType.Length > 0 Then
                sUnit = sUnitType
            Else
                sUnit = window.SubUnitType.ToString
            End If
            If window.Dimensions IsNot Nothing AndAlso window.Dimensions.Count > 0 Then
                ' The counter advances even for groups later dropped as empty. If the dimension
                ' group takes number 1 and is dropped, the first question group is number 2.
                DescGroupCount += 1
                DescGroup = New DescriptionGroup(UnitIndex.ToString, sUnit, DescGroupCount, WINDOW_DIMENSIONS_SECTION_NAME, DescSeparator)
                DescGroup.AssociatedDescGroup = AssociatedDescGroup
                DescGroup.Teir = Teir
                For Each Dimension In window.Dimensions
                    If Dimension.Visible Then
                        DescLine = New System.Text.StringBuilder
                        Select Case Dimension.QuestionType
                            Case QuestionTypes.TYPE_NUMERIC
                                DescLine.Append(Dimension.DisplayName)
                                DescLine.Append(": ")
                                DescLine.Append(Dimension.Value.ToString)
                            Case QuestionTypes.TYPE_DNSET
                                DescLine.Append(Dimension.DisplayName)
                                DescLine.Append(": ")
                                If Dimension.CurrentAnswer IsNot Nothing Then
                                    DescLine.Append(Dimension.CurrentAnswer.DisplayName)
                                Else
                                    DescLine.Append(Dimension.Value.ToString)
                                End If
                        End Select
                        DescGroup.AddToDesc(DescLine.ToString)
                    End If
                Next
                ' Only a group with text is kept. Keeping it makes it the association for every
                ' later group of this window.
                If DescGroup IsNot Nothing AndAlso DescGroup.Description.Length > 0 Then
                    rtnValue.Add(DescGroup)
                    AssociatedDescGroup = DescGroup
                    AddGrille = True
                End If
            End If
            If window.QuestionGroups IsNot Nothing AndAlso window.QuestionGroups.Count > 0 Then
                For Each QGroup In window.QuestionGroups
                    If QGroup.Questions IsNot Nothing AndAlso QGroup.Questions.Count > 0 Then
                        DescGroupCount += 1
                        DescGroup = New DescriptionGroup(UnitIndex.ToString, sUnit, DescGroupCount, QGroup.Name, DescSeparator)
                        DescGroup.Teir = Teir
                        ' Without an incoming or dimension association, the group points at the
                        ' first group already kept for this window. The first question group
                        ' therefore gets Nothing, and the second gets the first.
                        If AssociatedDescGroup Is Nothing Then
                            DescGroup.AssociatedDescGroup = If(rtnValue.Count > 0, rtnValue(0), Nothing)
                        Else
                            DescGroup.AssociatedDescGroup = AssociatedDescGroup
                        End If
                        For Each Question In QGroup.Questions
                            If Question.Visible AndAlso Question.CurrentAnswer IsNot Nothing Then
                                DescLine = New System.Text.StringBuilder
                                DescLine.Append(Question.DisplayName)
                                DescLine.Append(": ")
                                DescLine.Append(Question.CurrentAnswer.DisplayName)
                                DescGroup.AddToDesc(DescLine.ToString)
                            End If
                        Next
                        If DescGroup IsNot Nothing AndAlso DescGroup.Description.Length > 0 Then
                            rtnValue.Add(DescGroup)
                            AddGrille = True
                        End If
                    End If
                Next
            End If
            ' The grille section needs the "Window" label and both a grille application and a
            ' grille pattern.
            If sUnit = "Window" AndAlso window.Grilleapp IsNot Nothing AndAlso window.Grillepattern IsNot Nothing Then
                DescGroupCount += 1
                DescGroup = New DescriptionGroup(UnitIndex.ToString, sUnit, DescGroupCount, GRILLE_SECTION_NAME, DescSeparator)
                DescGroup.Teir = Teir
                If AssociatedDescGroup Is Nothing Then
                    DescGroup.AssociatedDescGroup = If(rtnValue.Count > 0, rtnValue(0), Nothing)
                Else
                    DescGroup.AssociatedDescGroup = AssociatedDescGroup
                End If
                DescLine = New System.Text.StringBuilder
                DescLine.Append("Grille Type: ")
                DescLine.Append(window.Grilleapp.DisplayName)
                DescGroup.AddToDesc(DescLine.ToString)
                DescLine = New System.Text.StringBuilder
                DescLine.Append("Grille Pattern: ")
                DescLine.Append(window.Grillepattern.DisplayName)
                DescGroup.AddToDesc(DescLine.ToString)
                ' Glass questions are appended to the grille group. Numeric and DNSET questions
                ' print the float value, multichoice and dropdown questions print the string
                ' value, and other types print only "Name: ".
                If window.glass IsNot Nothing AndAlso window.glass.Count > 0 Then
                    For itmX = 0 To window.glass.Count - 1
                        If window.glass(itmX).Questions IsNot Nothing AndAlso window.glass(itmX).Questions.Count > 0 Then
                            For Each Question In window.glass(itmX).Questions
                                If Question.Visible Then
                                    DescLine = New System.Text.StringBuilder
                                    DescLine.Append(Question.DisplayName)
                                    DescLine.Append(": ")
                                    Select Case Question.QuestionType
                                        Case QuestionTypes.TYPE_NUMERIC, QuestionTypes.TYPE_DNSET
                                            DescLine.Append(Question.CurrentFloatValue)
                                        Case QuestionTypes.TYPE_MULTICHOICE, QuestionTypes.TYPE_DROPDOWN
                                            DescLine.Append(Question.CurrentStringValue)
                                    End Select
                                    DescGroup.AddToDesc(DescLine.ToString)
                                End If
                            Next
                        End If
                    Next
                End If
                If DescGroup IsNot Nothing AndAlso DescGroup.Description.Length > 0 Then
                    rtnValue.Add(DescGroup)
                    AddGrille = True
                End If
            End If
        End If
        ' Sub-units are numbered from 1 by position, placed one tier deeper and associated with
        ' this window's first kept group. Their groups follow this window's own groups, giving
        ' depth-first order.
        If window IsNot Nothing AndAlso window.SubUnits IsNot Nothing AndAlso window.SubUnits.Count > 0 Then
            Dim WindowTeir As Integer = Teir + 1
            For itmX = 0 To window.SubUnits.Count - 1
                rtnValue.AddRange(Me.BuildWindowDescList(window.SubUnits(itmX), itmX + 1, WindowTeir, If(rtnValue.Count > 0, rtnValue(0), Nothing)))
            Next
        End If
        Return rtnValue
    End Function
#End Region

#Region "Remove Duplicates"
    ''' <summary>
    ''' Fills DescList_Unique from DescList, collapsing entries with equal Desc text and
    ''' comma-joining their IDs into Unique_IDs. With Descs A(1), B(2), A(3), the Both method gives
    ''' A "1,3" and B "2", while Adjecant_Only keeps all three. A(1), A(2), B(3) gives A "1,2" and B
    ''' "3" under either method. Do_Not_Remove_Duplicates or any other method keeps every entry.
    ''' </summary>
    Public Function Description_RemoveDuplicates(ByVal DescGroup As Struct_DescriptionGroup) As Struct_DescriptionGroup
        Dim itmX As Integer
        Dim itmY As Integer
        Dim DupFound As Boolean
        Dim SubDescList() As Struct_SubDescriptions
        Dim SubDescID() As String

        ' Each array starts with one default slot, so a Nothing DescList still yields a
        ' one-element DescList_Unique holding a default entry whose Unique_IDs is Nothing.
        ReDim DescGroup.DescList_Unique(0)
        ReDim SubDescList(0)
        ReDim SubDescID(0)
        If DescGroup.DescList IsNot Nothing Then
            For itmX = 0 To UBound(DescGroup.DescList)
                DupFound = False
                If itmX = 0 Then
                    SubDescList(0) = DescGroup.DescList(itmX)
                    SubDescID(0) = CStr(DescGroup.DescList(itmX).ID)
                Else
                    ' Do_Not_Remove_Duplicates keeps every entry as its own line.
                    If DescGroup.Do_Not_Remove_Duplicates Then
                        DupFound = False
                    Else
                        If Description_Settings.Duplicate_Removal_Method = DuplicateRemovalMethod.Both Then
                            For itmY = 0 To UBound(SubDescList)
                                ' Comparison is case-sensitive under Option Compare Binary, so
                                ' "Clear" and "clear" stay separate; Exit For merges into the
                                ' first matching entry only.
                                If SubDescList(itmY).Desc = DescGroup.DescList(itmX).Desc Then
                                    DupFound = True
                                    SubDescID(itmY) &= "," & CStr(DescGroup.DescList(itmX).ID)
                                    Exit For
                                End If
                            Next
                        ElseIf Description_Settings.Duplicate_Removal_Method = DuplicateRemovalMethod.Adjecant_Only Then
                            ' Compares with the previous raw entry. In this mode that entry always
                            ' has the same text as the last kept entry, whether it was kept or
                            ' merged, so the ID is appended to the last slot.
                            If DescGroup.DescList(itmX).Desc = DescGroup.DescList(itmX - 1).Desc Then
                                DupFound = True
                                SubDescID(UBound(SubDescID)) &= "," & CStr(DescGroup.DescList(itmX).ID)
                            End If
                        End If
                    End If
                    If Not DupFound Then
                        ' Both arrays grow together, so SubDescList(i) and SubDescID(i) always
                        ' describe the same kept line.
                        ReDim Preserve SubDescList(UBound(SubDescList) + 1)
                        ReDim Preserve SubDescID(UBound(SubDescID) + 1)
                        SubDescList(UBound(SubDescList)) = DescGroup.DescList(itmX)
                        SubDescID(UBound(SubDescID)) = CStr(DescGroup.DescList(itmX).ID)
                    End If
                End If
            Next
        End If

        ' Copies the kept entries in order, attaching each one's joined ID list as Unique_IDs.
        If SubDescList IsNot Nothing Then
            For itmX = 0 To UBound(SubDescList)
                If itmX = 0 Then
                    DescGroup.DescList_Unique(0) = SubDescList(itmX)
                    DescGroup.DescList_Unique(0).Unique_IDs = SubDescID(itmX)
                Else
                    ReDim Preserve DescGroup.DescList_Unique(UBound(DescGroup.DescList_Unique) + 1)
                    DescGroup.DescList_Unique(UBound(DescGroup.DescList_Unique)) = SubDescList(itmX)
                    DescGroup.DescList_Unique(UBound(DescGroup.DescList_Unique)).Unique_IDs = SubDescID(itmX)
                End If
            Next
        End If

        Return DescGroup
    End Function
#End Region

#Region "Format Description"
    ''' <summary>
    ''' A single unique entry is output as its bare text with no identifiers. Several entries each
    ''' become a line of identifier, space, IDs, two spaces and text: Identifier_Unit "Unit" with
    ''' IDs "1,3" and text "Clear" gives "Unit 1,3  Clear". A SortBy other than Unit or Glass
    ''' appends nothing for the entry, and Do_Not_Report_Identifiers prints the text alone.
    ''' </summary>
    Public Function Description_FormatGroupDescription(ByVal DescGroup As Struct_DescriptionGroup) As Struct_DescriptionGroup
        Dim Value As String = Nothing
        Dim itmX As Integer
        If DescGroup.DescList_Unique IsNot Nothing Then
            For itmX = 0 To UBound(DescGroup.DescList_Unique)
                If UBound(DescGroup.DescList_Unique) = 0 Then
                    Value &= DescGroup.DescList_Unique(itmX).Desc
                Else
                    ' A line break comes before an entry only when that entry has text, so empty
                    ' entries add no blank lines.
                    If itmX > 0 And (Len(DescGroup.DescList_Unique(itmX).Desc) > 0) Then Value &= vbCrLf
                    If DescGroup.Do_Not_Report_Identifiers Then
                        Value &= DescGroup.DescList_Unique(itmX).Desc
                    Else
                        Select Case DescGroup.SortBy
                            Case Desc_Sort.Unit
                                Value &= DescGroup.Identifier_Unit & " "
                                Value &= DescGroup.DescList_Unique(itmX).Unique_IDs & "  " & DescGroup.DescList_Unique(itmX).Desc
                            Case Desc_Sort.Glass
                                Value &= DescGroup.Indentifier_Glass & " "
                                Value &= DescGroup.DescList_Unique(itmX).Unique_IDs & "  " & DescGroup.DescList_Unique(itmX).Desc
                        End Select
                    End If
                End If
            Next
        End If
        ' The "*** name ***" header line is added only when there is text, so an empty or Nothing
        ' result stays without a header.
        If DescGroup.ShowHeaderName Then
            If Len(Value) > 0 Then Value = "*** " & DescGroup.HeaderName & " ***" & vbCrLf & Value
        End If
        DescGroup.Desc_Formatted = Value
        Return DescGroup
    End Function
#End Region

    ''' <summary>
    ''' Maps this window and every nested sub-unit, depth-first, to its GetDescAttrHierarchy result.
    ''' The dictionary is created when Nothing and returned through ByRef. A window already present
    ''' keeps its first entry. SubUnits is iterated without a check, so it must not be Nothing.
    ''' </summary>
    Private Sub BuildWindowKeysList(ByVal BaseWindow As AWindow, ByVal SourceCommon As AVSACommon, ByRef KeysList As Dictionary(Of AWindow, List(Of String)))
        Dim window As AWindow

        If KeysList Is Nothing Then KeysList = New Dictionary(Of AWindow, List(Of String))
        If Not KeysList.ContainsKey(BaseWindow) Then
            KeysList.Add(BaseWindow, GetDescAttrHierarchy(BaseWindow, SourceCommon))
        End If

        For Each window In BaseWindow.SubUnits
            BuildWindowKeysList(window, SourceCommon, KeysList)
        Next
    End Sub
#Region "Lookup Attribute Cache"
    ''' <summary>
    ''' The cache key joins the four arguments with "___": "T", "A", "N/A", "8" becomes
    ''' "T___A___N/A___8". Every result is stored, including Nothing, and TryGetValue finds a stored
    ''' Nothing, so a missing attribute is not queried again. AttrCache must be supplied by the
    ''' caller.
    ''' </summary>
    Protected Function LookupAttribute(ByVal Attr1 As String, ByVal Attr2 As String, ByVal Attr3 As String, ByVal Group As String, ByVal AttrCache As Dictionary(Of String, String)) As String
        Dim sTemp As String
        Dim sRtnValue As String
        sTemp = Attr1 & "___" & Attr2 & "___" & Attr3 & "___" & Group
        sRtnValue = Nothing
        If Not AttrCache.TryGetValue(sTemp, sRtnValue) Then
            sRtnValue = DataAccess.LookupAttribute(Attr1, Attr2, Attr3, Group)
            AttrCache.Add(sTemp, sRtnValue)
        End If
        Return sRtnValue
    End Function
#End Region

#Region "Set Performance Rattings"
    ''' <summary>
    ''' With no windows, a default rating structure is applied. Otherwise the first window seeds the
    ''' totals and each later window is merged with GetOverallRatings. One attribute cache is shared
    ''' across all windows in the call. SourceCommon.Windows is dereferenced unchecked and must
    ''' exist.
    ''' </summary>
    Protected Overridable Sub SetPerformanceRatings(ByVal SourceCommon As AVSACommon)
        Dim itmX As Integer
        Dim Window As AWindow
        Dim WindowRatings As Struct_PerformaceRatings
        Dim CommonRatings As Struct_PerformaceRatings

        Call StatusLogging.WriteSimpleLogMessage("<SetPerformanceRatings>")

        If SourceCommon.Windows.Count = 0 Then
            CommonRatings = New Struct_PerformaceRatings
        Else
            Dim sAttrCache As New Dictionary(Of String, String)
            Window = SourceCommon.Windows(0)
            CommonRatings = GetPerformanceRatings(Window, sAttrCache)
            For itmX = 1 To SourceCommon.Windows.Count - 1
                Window = SourceCommon.Windows(itmX)
                WindowRatings = GetPerformanceRatings(Window, sAttrCache)
                CommonRatings = CommonRatings.GetOverallRatings(WindowRatings)
            Next
            ' DPNeg and DPPos go ByRef, so values CalculateDPRatings picks replace them before
            ' ApplyToCommon copies the ratings to the common object.
            Call Me.CalculateDPRatings(SourceCommon, CommonRatings.DPNeg, CommonRatings.DPPos)
        End If
        CommonRatings.ApplyToCommon(SourceCommon)
    End Sub

    ''' <summary>
    ''' The base version contributes a default structure for every window; derived classes override
    ''' it to supply real ratings.
    ''' </summary>
    Protected Overridable Function GetPerformanceRatings(ByVal window As AWindow, ByVal AttrCache As Dictionary(Of String, String)) As Struct_PerformaceRatings
        Return New Struct_PerformaceRatings
    End Function

    ''' <summary>
    ''' Builds one rule per window that has a "Performance" question group, from its negative,
    ''' positive and overall ratings and its rating type. The rules are sorted ascending, and only
    ''' the first rule's values that are greater than 0 replace the ByRef inputs. With overall 50,
    ''' positive 0 and negative 40, DPPostive becomes 50 and DPNegative becomes 40. Non-positive
    ''' values leave the caller's numbers untouched.
    ''' </summary>
    Public Overridable Sub CalculateDPRatings(ByVal SourceCommon As AVSACommon, ByRef DPNegative As Single, ByRef DPPostive As Single)
        Dim RuleList As RatingRuleCollection
        Dim oRatingType As RatingType
        Dim ComparisonType As RatingComparisonType
        Dim LowestValue As Single = Single.MaxValue
        Dim HighestValue As Single = Single.MinValue
        RuleList = New RatingRuleCollection
        oRatingType = New RatingType
        Dim QGroup As QuestionGroup
        Dim Question As Question
        Dim Rule As RatingRule
        Dim Window As AWindow

        If SourceCommon IsNot Nothing Then
            For Each Window In SourceCommon.Windows
                Rule = New RatingRule
                QGroup = Window.QuestionGroups("Performance")
                If QGroup IsNot Nothing Then
                    Question = QGroup.Questions("Current Calculated Negative DP Rating")
                    If Question IsNot Nothing Then
                        Rule.NegativeRatingValue = Question.CurrentFloatValue
                    End If
                    Question = QGroup.Questions("Current Calculated Positive DP Rating")
                    If Question IsNot Nothing Then
                        Rule.PositiveRatingValue = Question.CurrentFloatValue
                    End If
                    Question = QGroup.Questions("Current Calculated PG Rating")
                    If Question IsNot Nothing Then
                        Rule.OverallRatingValue = Question.CurrentFloatValue
                    End If
                    Question = QGroup.Questions("Rating Type")
                    If Question IsNot Nothing Then
                        Rule.oRatingType = New RatingType(Question.CurrentStringValue, LibraryObject)
                    End If
                    ' Overwritten for each rule, so the last window with a Performance group
                    ' decides the comparison type used for sorting.
                    oRatingType = Rule.oRatingType
                    RuleList.Add(Rule)
                End If
            Next
            ComparisonType = RatingComparisonType.None
            ' If no rule set a rating type, sorting falls back to the None comparison.
            If oRatingType IsNot Nothing Then
                ComparisonType = oRatingType.ComparisonType
            End If
            RuleList.Sort(New SortRatingRuleByComparisonType(ComparisonType, RatingSortOrder.Ascending))
            If RuleList.Count > 0 Then
                Rule = RuleList(0)
                ' A positive rating greater than 0 takes precedence over the overall rating,
                ' because it is assigned after it.
                If Rule.OverallRatingValue > 0 Then
                    DPPostive = Rule.OverallRatingValue
                End If
                If Rule.PositiveRatingValue > 0 Then
                    DPPostive = Rule.PositiveRatingValue
                End If
                If Rule.NegativeRatingValue > 0 Then
                    DPNegative = Rule.NegativeRatingValue
                End If
            End If
        End If
        ' Runs even when SourceCommon is Nothing. CType raises an InvalidCastException if the
        ' object is not a VSACommon.
        UpdateCommonPerformanceRatingDPValues(CType(SourceCommon, VSACommon), DPPostive, DPNegative)
    End Sub
#End Region

#Region "Create EDI"
    ''' <summary>
    ''' Collects all question values into one dictionary, then serializes that dictionary into the
    ''' returned EDI string.
    ''' </summary>
    Public Overridable Function EDIString_CreateEDIData(ByVal Common As AVSACommon) As String
        Dim oEDIDictionary As New EDIDictionary()
        EDIString_GatherQAValues(Common, oEDIDictionary)
        Dim sEdiString As String = EDIString_CreateEDIString(oEDIDictionary)
        Return sEdiString
    End Function

    ''' <summary>
    ''' Fills the shared dictionary in a fixed order: windowset values, then window values, then
    ''' wrapping values, then mull values.
    ''' </summary>
    Public Overridable Sub EDIString_GatherQAValues(ByVal Common As AVSACommon, ByRef QAValues As EDIDictionary)
        EDIString_GatherWindowSetQA(Common, QAValues)
        EDIString_GatherWindowQA(Common, QAValues)
        EDIString_GatherWrappingQA(Common, QAValues)
        EDIString_GatherMullQA(Common, QAValues)
    End Sub
#End Region

End Class
