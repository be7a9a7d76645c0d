' Reads rating rules from a library database and matches them against a window's answers and unit
' size. RatingHelperRoutines builds a filtered SQL query from a RatingRuleLookupSettings object,
' turns each returned row into a RatingRule, and keeps only rules whose width and height bounds
' contain the unit. A RatingRule with a positive requirement group ID loads its
' RatingRuleRequirement rows and its RatingType as it is built. Requirement questions are then
' found by walking a window and its sub-units, and checked with IsRatingRequirementApplied. Rating
' type and requirement lookups are cached in the library's PropertyBag, keyed by the exact SQL
' text, so repeated lookups reuse one DataTable.
Option Strict On
Option Explicit On

Imports System.Text
Imports WeltaRia
''' <summary>
''' Shared helpers with no state of their own. Every database call goes through a PKDataAccess built
''' from the window's or caller's library object.
''' </summary>
Public Class RatingHelperRoutines
    ''' <summary>
    ''' Returns the current numeric answer of a named question, or -1 when the window, group or
    ''' question is missing or the answer is not numeric text. A real answer of -1 cannot be told
    ''' apart from "not found".
    ''' </summary>
    Public Shared Function GetQuestionFloatValue(ByVal SourceWindow As AWindow, ByVal QuestionGroupName As String, ByVal QuestionName As String) As Single
        If SourceWindow IsNot Nothing Then
            Dim oQuestionGroup As QuestionGroup = SourceWindow.QuestionGroups(QuestionGroupName)
            If oQuestionGroup IsNot Nothing Then
                Dim oQuestion As Question = oQuestionGroup.Questions(QuestionName)
                If oQuestion IsNot Nothing Then
                    Select Case oQuestion.QuestionType
                        ' LIST and FLOAT questions already hold a float value, so it is returned
                        ' directly without parsing the string form.
                        Case QuestionTypes.LIST, QuestionTypes.FLOAT
                            Return oQuestion.CurrentFloatValue
                        Case Else
                            Dim sValue As String = oQuestion.CurrentStringValue
                            ' Any other question type is parsed from its string value. For example
                            ' "12.5" gives 12.5, while "" or "abc" falls through to -1.
                            If Len(sValue) > 0 AndAlso IsNumeric(sValue) Then
                                Return CSng(sValue)
                            End If
                    End Select
                End If
            End If
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Runs a single query for rules matching the settings' type, group, dimension and minimum
    ''' ratings, then filters the rows by size in code. The returned collection keeps the SQL sort
    ''' order, so its first item is the best-ranked match. The result is empty, not Nothing, when
    ''' nothing matches.
    ''' </summary>
    Public Shared Function LookupRatingRecords(ByVal CurrentRatingSettings As RatingRuleLookupSettings) As RatingRuleCollection
        Dim ba As New System.Text.StringBuilder
        Dim oDataSet As DataSet
        Dim oRatingRules As DataTable
        Dim oRatingRuleCollection As New RatingRuleCollection
        Dim oRatingRule As RatingRule
        With CurrentRatingSettings
            ' Uses implicit joins in the WHERE clause, so a rule row whose group or type ID has no
            ' matching row is dropped.
            ba.Append("SELECT RatingRules.*, RatingGroups.RatingGroupName, RatingTypes.RatingTypeName, RatingTypes.DimensionType FROM RatingRules, RatingGroups, RatingTypes")
            ba.Append(" WHERE ")
            ba.Append("RatingRules.RatingGroupID = RatingGroups.RatingGroupID")
            ba.Append(" AND ")
            ba.Append("RatingRules.RatingTypeID = RatingTypes.RatingTypeID")
            ba.Append(" AND ")
            ' Embedded quotes are doubled so a name such as O'Neil becomes 'O''Neil' and stays
            ' inside the SQL literal.
            ba.Append("RatingTypes.RatingTypeName = '" & Replace(.RatingType, "'", "''") & "'")
            ba.Append(" AND ")
            ba.Append("RatingGroups.RatingGroupName = '" & Replace(.RatingGroupName, "'", "''") & "'")
            ba.Append(" AND ")
            ba.Append("RatingTypes.DimensionType = " & CStr(.DimensionType))
            ba.Append(" AND ")
            ' The Single minimums are cut to whole numbers by CInt, which rounds half to even. A
            ' minimum of 2.5 becomes 2 and 3.5 becomes 4, so fractional thresholds do not act
            ' exactly as given.
            ba.Append("RatingRules.OverallRating >= " & CInt(.MinimumOverallRating))
            ba.Append(" AND ")
            ba.Append("RatingRules.PositiveValue >= " & CInt(.MinimumPositiveRating))
            ba.Append(" AND ")
            ba.Append("RatingRules.NegativeValue >= " & CInt(.MinimumNegativeRating))

            ba.Append(" ORDER BY ")
            ' The comparison type picks the sort keys. The Negative/Positive variants put
            ' OverallRating first and use the other two values only to break ties.
            Select Case CurrentRatingSettings.RatingComparisonType
                Case RatingComparisonType.NegativeOnly
                    ba.Append(" RatingRules.NegativeValue DESC, RatingRules.PositiveValue DESC")
                Case RatingComparisonType.PositiveOnly
                    ba.Append("RatingRules.PositiveValue DESC, RatingRules.NegativeValue  DESC")
                Case RatingComparisonType.NegativePositive
                    ba.Append("RatingRules.OverallRating DESC, RatingRules.NegativeValue DESC, RatingRules.PositiveValue DESC")
                Case RatingComparisonType.PositiveNegative
                    ba.Append("RatingRules.OverallRating DESC,RatingRules.PositiveValue DESC, RatingRules.NegativeValue  DESC")
                ' Any unlisted comparison type sorts the same way as NegativeOnly.
                Case Else
                    ba.Append(" RatingRules.NegativeValue DESC, RatingRules.PositiveValue DESC")
            End Select

            ' Without a SourceWindow there is no library to query, so an empty collection is
            ' returned even though the SQL was built.
            If .SourceWindow IsNot Nothing Then
                Dim oLibrary As New PKDataAccess(.SourceWindow.LibraryObject)
                oDataSet = oLibrary.ExecuteQuery(ba.ToString)
                If oDataSet IsNot Nothing AndAlso oDataSet.Tables.Count > 0 Then
                    oRatingRules = oDataSet.Tables(0)
                    For Each oRow As DataRow In oRatingRules.Rows
                        ' Each rule is built with the library, so a rule with a requirement group
                        ' also loads its requirements and rating type here, one lookup per row
                        ' unless it is cached.
                        oRatingRule = New RatingRule(oRow, .SourceWindow.LibraryObject)
                        ' A unit fits when its width and height both lie within the rule's
                        ' inclusive bounds. For example, a rule with widths 24 to 48 accepts a
                        ' unit 30 wide. A rule whose MaxWidth or MaxHeight column is null loads as
                        ' 0 and so only accepts a unit of size 0 or less.
                        If oRatingRule.MaxWidth >= .UnitWidth AndAlso oRatingRule.MaxHeight >= .UnitHeight AndAlso oRatingRule.MinWidth <= .UnitWidth AndAlso oRatingRule.MinHeight <= .UnitHeight Then
                            oRatingRuleCollection.Add(oRatingRule)
                        End If
                    Next oRow
                End If
            End If
        End With
        Return oRatingRuleCollection
    End Function
    ''' <summary>
    ''' Takes the rating group name from the "DP Rule ID" answer in the "Unit Type" group. Returns
    ''' an empty string when any link in that chain is missing.
    ''' </summary>
    Public Shared Function GetRatingGroupName(ByVal SourceWindow As AWindow) As String
        If SourceWindow IsNot Nothing Then
            Dim oQuestionGroup As QuestionGroup = SourceWindow.QuestionGroups("Unit Type")
            If oQuestionGroup IsNot Nothing Then
                Dim oQuestion As Question = oQuestionGroup.Questions("DP Rule ID")
                If oQuestion IsNot Nothing Then Return oQuestion.CurrentStringValue
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Takes the rating type name from the "Rating Type" answer in the "Unit Type" group. Returns
    ''' an empty string when the group or question is absent.
    ''' </summary>
    Public Shared Function GetRatingType(ByVal SourceWindow As AWindow) As String
        If SourceWindow IsNot Nothing Then
            Dim oQuestionGroup As QuestionGroup = SourceWindow.QuestionGroups("Unit Type")
            If oQuestionGroup IsNot Nothing Then
                Dim oQuestion As Question = oQuestionGroup.Questions("Rating Type")
                If oQuestion IsNot Nothing Then Return oQuestion.CurrentStringValue
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Collects every question named by the requirement from the window and, recursively, from all
    ''' its sub-units. Results come in depth-first order, with a window's own match placed before
    ''' those of its children.
    ''' </summary>
    Public Shared Function FindRatingRequirementQuestion(ByVal SourceWindow As AWindow, ByVal RuleRequirement As RatingRuleRequirement) As QuestionList
        Dim oQuestion As Question
        Dim oQuestionGroup As QuestionGroup
        Dim oQuestionList As New QuestionList
        If SourceWindow IsNot Nothing Then
            ' A blank group or question name skips only this window's own check. The walk still
            ' descends into the sub-units, where the same blank names also find nothing.
            If Len(RuleRequirement.QuestionGroupName) > 0 Then
                oQuestionGroup = SourceWindow.QuestionGroups(RuleRequirement.QuestionGroupName)
                If oQuestionGroup IsNot Nothing Then
                    If Len(RuleRequirement.QuestionName) > 0 Then
                        oQuestion = oQuestionGroup.Questions(RuleRequirement.QuestionName)
                        If oQuestion IsNot Nothing Then
                            oQuestionList.Add(oQuestion)
                        End If
                    End If
                End If
            End If
            ' Recursion stops at windows with no sub-units. Each level returns a new list that is
            ' merged into this one.
            For Each oChildUnit As AWindow In SourceWindow.SubUnits
                oQuestionList.AddRange(FindRatingRequirementQuestion(oChildUnit, RuleRequirement))
            Next oChildUnit
        End If
        Return oQuestionList
    End Function
    ''' <summary>
    ''' Reports whether the question's current answer equals the requirement's AnswerName. Only
    ''' RequiredQuestion and RuleRequirement affect the result, and RequiredQuestion must not be
    ''' Nothing because its type is read first.
    ''' </summary>
    Public Shared Function IsRatingRequirementApplied(ByVal SourceWindow As AWindow, ByVal RatingRule As RatingRule, ByVal RuleRequirement As RatingRuleRequirement, ByVal RequiredQuestion As Question) As Boolean
        ' Starts as a match, so any question type not listed below counts as satisfied.
        Dim bIsAnswerMatch As Boolean = True
        Select Case RequiredQuestion.QuestionType
            ' Float answers are compared as exact Single values. A stored 2.5 matches "2.5", but a
            ' computed 2.4999 does not.
            Case QuestionTypes.FLOAT
                ' CSng throws InvalidCastException when AnswerName is not numeric text.
                If RequiredQuestion.CurrentFloatValue <> CSng(RuleRequirement.AnswerName) Then bIsAnswerMatch = False
            ' Text answers must equal AnswerName exactly, with no trimming.
            Case QuestionTypes.TEXT
                If RequiredQuestion.CurrentStringValue <> RuleRequirement.AnswerName Then bIsAnswerMatch = False
            ' List and lookup questions match on the selected answer's BackendName. With no answer
            ' selected, the requirement is not met.
            Case QuestionTypes.LIST, QuestionTypes.LOOKUP
                If RequiredQuestion.CurrentAnswer IsNot Nothing Then
                    If RequiredQuestion.CurrentAnswer.BackendName <> RuleRequirement.AnswerName Then bIsAnswerMatch = False
                Else
                    bIsAnswerMatch = False
                End If
        End Select
        Return bIsAnswerMatch
    End Function
    ''' <summary>
    ''' Lists the rating types used by a rating group. DISTINCT runs over the type ID, type name and
    ''' group name together. Each row then yields a RatingType loaded again by its trimmed name.
    ''' </summary>
    Public Shared Function LookupUniqueRatingTypes(ByVal RuleName As String, ByVal oLibrary As AVSALibrary) As RatingTypeCollection
        Dim sSQL As String
        Dim CurrentLibrary As New PKDataAccess(oLibrary)
        Dim RatingTypes As RatingTypeCollection = New RatingTypeCollection
        Dim dSet As DataSet
        sSQL = "SELECT DISTINCT RatingRules.RatingTypeID, RatingTypes.RatingTypeName, RatingGroups.RatingGroupName " & _
            "FROM RatingRules, RatingTypes, RatingGroups " & _
            "WHERE RatingTypes.RatingTypeId = RatingRules.RatingTypeID " & _
            "AND RatingRules.RatingGroupID = RatingGroups.RatingGroupID " & _
            "AND RatingGroups.RatingGroupName = '" & Replace(RuleName, "'", "''") & "'"
        dSet = CurrentLibrary.ExecuteQuery(sSQL)
        If dSet IsNot Nothing AndAlso dSet.Tables.Count > 0 Then
            For Each dRow As DataRow In dSet.Tables(0).Rows
                ' Each constructor call runs a separate RatingTypes lookup by name, which is
                ' served from the PropertyBag cache once a name has been seen.
                RatingTypes.Add(New RatingType(dRow.Item("RatingTypeName").ToString.Trim, oLibrary))
            Next dRow
        End If
        Return RatingTypes
    End Function
End Class

''' <summary>
''' Describes a rating type: its name, lookup type, comparison type and dimension type, loaded from
''' one RatingTypes row by name, by ID, or from a supplied row.
''' </summary>
Public Class RatingType
    Private _sRatingType As String
    Private _eLookupType As RatingLookupType
    Private _eComparisonType As RatingComparisonType
    Private _sRatingTypeDescription As String
    Private _eDimensionType As RatingDimensionType

    Public Property RatingType() As String
        Get
            Return _sRatingType
        End Get
        Set(ByVal value As String)
            _sRatingType = value
        End Set
    End Property
    Public Property LookupType() As RatingLookupType
        Get
            Return _eLookupType
        End Get
        Set(ByVal value As RatingLookupType)
            _eLookupType = value
        End Set
    End Property
    Public Property ComparisonType() As RatingComparisonType
        Get
            Return _eComparisonType
        End Get
        Set(ByVal value As RatingComparisonType)
            _eComparisonType = value
        End Set
    End Property
    Public Property DimensionType() As RatingDimensionType
        Get
            Return _eDimensionType
        End Get
        Set(ByVal value As RatingDimensionType)
            _eDimensionType = value
        End Set
    End Property
    ''' <summary>
    ''' Leaves every field at its default: Nothing for strings and 0 for enums.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The constructors differ only in where the library comes from and whether the type is looked
    ''' up by name, by ID or read from a row. A failed lookup leaves the object at its defaults
    ''' rather than throwing.
    ''' </summary>
    Public Sub New(ByVal aRatingType As String, ByVal oLibrary As AVSAPKLibrary)
        LookupRatingTypeData(aRatingType, oLibrary.LibraryObject)
    End Sub
    Public Sub New(ByVal aRatingType As String, ByVal oLibrary As AVSALibrary)
        LookupRatingTypeData(aRatingType, oLibrary)
    End Sub
    Public Sub New(ByVal aRatingTypeID As Integer, ByVal oLibrary As AVSALibrary)
        LookupRatingTypeData(aRatingTypeID, oLibrary)
    End Sub
    Public Sub New(ByVal RatingTypeRecord As DataRow)
        LoadRatingTypeData(RatingTypeRecord)
    End Sub
    ''' <summary>
    ''' Loads the first RatingTypes row whose name matches and returns True, or False when no row is
    ''' found. Query results are cached in the library's PropertyBag, so a name is queried at most
    ''' once per library while its entry stays there.
    ''' </summary>
    Public Function LookupRatingTypeData(ByVal aRatingType As String, ByVal oLibrary As AVSALibrary) As Boolean
        Dim oParadigmData As New PKDataAccess(oLibrary)
        Dim sQuery As String
        Dim oDataSet As DataSet
        Dim oDataTable As DataTable = Nothing

        ' The full SQL text is the cache key. That ties the entry to this exact name spelling and
        ' escaping, and keeps it apart from the by-ID query in the other overload.
        sQuery = "SELECT * FROM RatingTypes WHERE RatingTypeName = '" & Replace(aRatingType, "'", "''") & "'"
        If oLibrary.PropertyBag.ContainsKey(sQuery) Then
            Dim oObject As Object = oLibrary.PropertyBag.Item(sQuery)
            If oObject IsNot Nothing Then
                oDataTable = CType(oObject, DataTable)
            End If
        Else
            oDataSet = oParadigmData.ExecuteQuery(sQuery)
            If oDataSet IsNot Nothing AndAlso oDataSet.Tables.Count > 0 Then
                oDataTable = oDataSet.Tables(0)
                ' Only a returned table is cached. A failed query is retried on the next call,
                ' while an empty table is cached and keeps returning False.
                oLibrary.PropertyBag.Add(sQuery, oDataTable)
            End If
        End If
        If oDataTable IsNot Nothing Then
            ' The loop exits on the first row, so when duplicate names exist only the first row's
            ' data is used.
            For Each oRow As DataRow In oDataTable.Rows
                LoadRatingTypeData(oRow)
                Return True
            Next oRow
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same caching and first-row rule as the name overload, but keyed on the ID query. For
    ''' example, ID 7 builds "SELECT * FROM RatingTypes WHERE RatingTypeID = 7".
    ''' </summary>
    Public Function LookupRatingTypeData(ByVal aRatingType As Integer, ByVal oLibrary As AVSALibrary) As Boolean
        Dim oParadigmData As New PKDataAccess(oLibrary)
        Dim sQuery As String
        Dim oDataSet As DataSet
        Dim oDataTable As DataTable = Nothing

        sQuery = "SELECT * FROM RatingTypes WHERE RatingTypeID = " & CStr(aRatingType) & ""
        If oLibrary.PropertyBag.ContainsKey(sQuery) Then
            Dim oObject As Object = oLibrary.PropertyBag.Item(sQuery)
            If oObject IsNot Nothing Then
                oDataTable = CType(oObject, DataTable)
            End If
        Else
            oDataSet = oParadigmData.ExecuteQuery(sQuery)
            If oDataSet IsNot Nothing AndAlso oDataSet.Tables.Count > 0 Then
                oDataTable = oDataSet.Tables(0)
                oLibrary.PropertyBag.Add(sQuery, oDataTable)
            End If
        End If
        If oDataTable IsNot Nothing Then
            For Each oRow As DataRow In oDataTable.Rows
                LoadRatingTypeData(oRow)
                Return True
            Next oRow
        End If
        Return False
    End Function
    ''' <summary>
    ''' Copies one row's columns into the fields. Missing or null columns become "" for strings and
    ''' 0 for the enum-backed fields. A Nothing row leaves the object unchanged.
    ''' </summary>
    Public Function LoadRatingTypeData(ByVal RatingTypeRecord As DataRow) As Boolean
        If RatingTypeRecord IsNot Nothing Then
            With RatingTypeRecord
                _sRatingType = ConvertToString(RatingTypeRecord, "RatingTypeName")
                ' Numeric columns are read as Single and rounded to Integer before the enum cast.
                ' A stored 2 maps to the enum member with value 2, and an empty column maps to
                ' value 0.
                _eLookupType = CType(CInt(ConvertToNumber(RatingTypeRecord, "LookupType")), RatingLookupType)
                _eComparisonType = CType(CInt(ConvertToNumber(RatingTypeRecord, "RatingComparisonType")), RatingComparisonType)
                _sRatingTypeDescription = ConvertToString(RatingTypeRecord, "RatingDescription")
                _eDimensionType = CType(CInt(ConvertToNumber(RatingTypeRecord, "DimensionType")), RatingDimensionType)
            End With
        End If
    End Function
    ''' <summary>
    ''' Returns the column as trimmed text, or "" when the column is absent from the table or holds
    ''' DBNull.
    ''' </summary>
    Private Function ConvertToString(ByVal dRow As DataRow, ByVal ColName As String) As String
        If dRow.Table.Columns.Contains(ColName) AndAlso Not IsNothing(dRow.Item(ColName)) AndAlso Not dRow.Item(ColName) Is DBNull.Value Then
            Return dRow.Item(ColName.ToString).ToString.Trim
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Converts the column text with CSng. Empty text returns Nothing, which as a Single is 0, and
    ''' non-numeric text makes CSng throw.
    ''' </summary>
    Private Function ConvertToNumber(ByVal dRow As DataRow, ByVal ColName As String) As Single
        Dim sData As String
        sData = ConvertToString(dRow, ColName)
        If Len(sData) > 0 Then
            Return CSng(sData)
        Else
            Return Nothing
        End If
    End Function
End Class
''' <summary>
''' Maps rating group IDs to group names, filled from database rows.
''' </summary>
Public Class RatingGroups
    Inherits Dictionary(Of Integer, String)

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' A Nothing array gives an empty dictionary. Each row is added in array order.
    ''' </summary>
    Public Sub New(ByVal RatingGroupRecords As DataRow())
        MyBase.New()
        If RatingGroupRecords IsNot Nothing Then
            For Each dRow As DataRow In RatingGroupRecords
                AddRatingGroup(dRow)
            Next dRow
        End If
    End Sub
    ''' <summary>
    ''' Reads the row's ID and name. A row without an ID gets key 0, and a repeated key makes
    ''' Dictionary.Add throw, so two such rows cannot both be added.
    ''' </summary>
    Public Sub AddRatingGroup(ByVal oRatingGroupRecord As DataRow)
        If oRatingGroupRecord IsNot Nothing Then
            Dim iKey As Integer = CInt(ConvertToNumber(oRatingGroupRecord, "RatingGroupID"))
            Dim sGroupName As String = ConvertToString(oRatingGroupRecord, "RatingGroupname")
            Me.Add(iKey, sGroupName)
        End If
    End Sub
    Private Function ConvertToString(ByVal dRow As DataRow, ByVal ColName As String) As String
        If dRow.Table.Columns.Contains(ColName) AndAlso Not IsNothing(dRow.Item(ColName)) AndAlso Not dRow.Item(ColName) Is DBNull.Value Then
            Return dRow.Item(ColName.ToString).ToString.Trim
        End If
        Return ""
    End Function
    Private Function ConvertToNumber(ByVal dRow As DataRow, ByVal ColName As String) As Single
        Dim sData As String
        sData = ConvertToString(dRow, ColName)
        If Len(sData) > 0 Then
            Return CSng(sData)
        Else
            Return Nothing
        End If
    End Function
End Class

Partial Public Class RatingRule
    ''' <summary>
    ''' Holds one RatingRules row: its group and type IDs, three rating values, size bounds and
    ''' description. It also links to its requirements and its rating type, which are loaded through
    ''' the library held in _oPKLibrary.
    ''' </summary>
    Private _iRatingGroupID As Integer
    Private _iRatingTypeID As Integer
    Private _oRatingType As RatingType
    Private _fPositiveRatingValue As Single
    Private _fNegativeRatingValue As Single
    Private _fOverallRatingValue As Single
    Private _eDimensionType As RatingDimensionType
    Private _iRatingRequirementGroupID As Integer
    Private _alRatingRuleRequirements As RatingRuleRequirementCollection
    Private _oPKLibrary As AVSALibrary
    ''' <summary>
    ''' The four size bounds are public fields read directly by LookupRatingRecords. A null column
    ''' loads as 0.
    ''' </summary>
    Public MinWidth As Single
    Public MaxWidth As Single
    Public MinHeight As Single
    Public MaxHeight As Single
    Private _fRequirementWeight As Single
    Private _sDescriptionText As String
    Public Property RatingGroupID() As Integer
        Get
            Return _iRatingGroupID
        End Get
        Set(ByVal value As Integer)
            _iRatingGroupID = value
        End Set
    End Property
    Public Property RatingTypeID() As Integer
        Get
            Return _iRatingTypeID
        End Get
        Set(ByVal value As Integer)
            _iRatingTypeID = value
        End Set
    End Property
    ''' <summary>
    ''' Loads the rating type by ID on first read through _oPKLibrary. That library is only set by
    ''' the constructors that take one, so rules built from a bare row have none to load with.
    ''' </summary>
    Public Property oRatingType() As RatingType
        Get
            If _oRatingType Is Nothing Then _oRatingType = New RatingType(_iRatingTypeID, _oPKLibrary)
            Return _oRatingType
        End Get
        Set(ByVal value As RatingType)
            _oRatingType = value
        End Set
    End Property
    Public Property OverallRatingValue() As Single
        Get
            Return _fOverallRatingValue
        End Get
        Set(ByVal value As Single)
            _fOverallRatingValue = value
        End Set
    End Property
    Public Property PositiveRatingValue() As Single
        Get
            Return _fPositiveRatingValue
        End Get
        Set(ByVal value As Single)
            _fPositiveRatingValue = value
        End Set
    End Property
    Public Property NegativeRatingValue() As Single
        Get
            Return _fNegativeRatingValue
        End Get
        Set(ByVal value As Single)
            _fNegativeRatingValue = value
        End Set
    End Property
    Public Property DimensionType() As RatingDimensionType
        Get
            Return _eDimensionType
        End Get
        Set(ByVal value As RatingDimensionType)
            _eDimensionType = value
        End Set
    End Property
    Public Property RatingRequirementGroupID() As Integer
        Get
            Return _iRatingRequirementGroupID
        End Get
        Set(ByVal value As Integer)
            _iRatingRequirementGroupID = value
        End Set
    End Property
    ''' <summary>
    ''' Created on first read, so callers get an empty collection instead of Nothing before any
    ''' requirements are loaded.
    ''' </summary>
    Public Property RatingRuleRequirements() As RatingRuleRequirementCollection
        Get
            If _alRatingRuleRequirements Is Nothing Then
                _alRatingRuleRequirements = New RatingRuleRequirementCollection
            End If
            Return _alRatingRuleRequirements
        End Get
        Set(ByVal value As RatingRuleRequirementCollection)
            _alRatingRuleRequirements = value
        End Set
    End Property
    ''' <summary>
    ''' Filled from the Weight column of the requirement group while requirements load. It stays 0
    ''' for rules with no requirement group.
    ''' </summary>
    Public Property RequirementWeight() As Single
        Get
            Return _fRequirementWeight
        End Get
        Set(ByVal value As Single)
            _fRequirementWeight = value
        End Set
    End Property
    Public Property DescriptionText() As String
        Get
            Return _sDescriptionText
        End Get
        Set(ByVal value As String)
            _sDescriptionText = value
        End Set
    End Property
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Reads the row only. No library is stored, and no requirements or rating type are loaded.
    ''' </summary>
    Public Sub New(ByVal RatingRuleRecord As DataRow)
        LoadDataRow(RatingRuleRecord)
    End Sub
    Public Sub New(ByVal RatingRuleRecord As DataRow, ByVal oLibrary As AVSAPKLibrary)
        Initialize(RatingRuleRecord, oLibrary.LibraryObject)
    End Sub
    Public Sub New(ByVal RatingRuleRecord As DataRow, ByVal oLibrary As AVSALibrary)
        Initialize(RatingRuleRecord, oLibrary)
    End Sub
    ''' <summary>
    ''' Reads the row first, because the requirement group ID and rating type ID used below come
    ''' from it.
    ''' </summary>
    Private Sub Initialize(ByVal RatingRuleRecord As DataRow, ByVal oLibrary As AVSALibrary)
        LoadDataRow(RatingRuleRecord)
        _oPKLibrary = oLibrary
        ' Requirements and the rating type are loaded eagerly only for rules with a positive
        ' requirement group ID. Other rules load their type lazily on first use and keep the
        ' default DimensionType.
        If _iRatingRequirementGroupID > 0 Then
            LoadRatingRuleRequirements(oLibrary)
            _oRatingType = New RatingType(_iRatingTypeID, oLibrary)
            ' DimensionType comes from the loaded rating type, not from the rule row, even though
            ' LookupRatingRecords selects a DimensionType column.
            _eDimensionType = _oRatingType.DimensionType
        End If
    End Sub
    ''' <summary>
    ''' Copies the row's columns into the fields and returns True, or returns False for a Nothing
    ''' row. Absent or null numbers become 0 and IDs are rounded to Integer.
    ''' </summary>
    Public Function LoadDataRow(ByVal oRatingruleRecord As DataRow) As Boolean
        If oRatingruleRecord IsNot Nothing Then
            With oRatingruleRecord
                _iRatingGroupID = CInt(ConvertToNumber(oRatingruleRecord, "RatingGroupID"))
                _iRatingTypeID = CInt(ConvertToNumber(oRatingruleRecord, "RatingTypeID"))
                _fOverallRatingValue = ConvertToNumber(oRatingruleRecord, "OverallRating")
                _fPositiveRatingValue = ConvertToNumber(oRatingruleRecord, "PositiveValue")
                _fNegativeRatingValue = ConvertToNumber(oRatingruleRecord, "NegativeValue")
                MinWidth = ConvertToNumber(oRatingruleRecord, "MinWidth")
                MaxWidth = ConvertToNumber(oRatingruleRecord, "MaxWidth")
                MinHeight = ConvertToNumber(oRatingruleRecord, "MinHeight")
                MaxHeight = ConvertToNumber(oRatingruleRecord, "MaxHeight")
                _iRatingRequirementGroupID = CInt(ConvertToNumber(oRatingruleRecord, "RatingRequirementGroupID"))
                _sDescriptionText = ConvertToString(oRatingruleRecord, "DescriptionText")
            End With
            Return True
        End If
        Return False
    End Function
    Public Sub LoadRatingRuleRequirements(ByVal oLibrary As AVSAPKLibrary)
        LoadRatingRuleRequirements(oLibrary.LibraryObject)
    End Sub
    ''' <summary>
    ''' Joins the requirement rows to their group to get each requirement plus the group weight.
    ''' Results are cached in the library's PropertyBag under the query text, which includes the
    ''' group ID.
    ''' </summary>
    Public Sub LoadRatingRuleRequirements(ByVal oLibrary As AVSALibrary)
        If oLibrary IsNot Nothing Then
            Dim oParadigmData As New PKDataAccess(oLibrary)
            Dim oDataTable As DataTable = Nothing
            ' Rows are appended to whatever the collection already holds, and it is not cleared
            ' first, so each call adds the rows again.
            If _alRatingRuleRequirements Is Nothing Then _alRatingRuleRequirements = New RatingRuleRequirementCollection
            Dim sQuery As String = "select rr.*, rg.weight from ratingRuleRequirements as rr, RatingRequirementGroups as rg"
            sQuery &= " WHERE rr.ratingRequirementGroupID = rg.ratingRequirementGroupID and rg.RatingRequirementGroupID = " & _iRatingRequirementGroupID
            ' A cached entry is reused even when other rules share the same requirement group, so
            ' they all read one shared DataTable.
            If oLibrary.PropertyBag.ContainsKey(sQuery) Then
                Dim oObject As Object = oLibrary.PropertyBag.Item(sQuery)
                If oObject IsNot Nothing Then oDataTable = CType(oObject, DataTable)
            Else
                Dim oDataSet As DataSet = oParadigmData.ExecuteQuery(sQuery)
                If oDataSet IsNot Nothing AndAlso oDataSet.Tables.Count > 0 Then
                    oDataTable = oDataSet.Tables(0)
                    oLibrary.PropertyBag.Add(sQuery, oDataTable)
                End If
            End If
            If oDataTable IsNot Nothing Then
                ' Every row carries the same group weight from the join. The last row sets
                ' RequirementWeight, and an empty result leaves it unchanged.
                For Each dRow As DataRow In oDataTable.Rows
                    _alRatingRuleRequirements.Add(New RatingRuleRequirement(dRow))
                    _fRequirementWeight = ConvertToNumber(dRow, "Weight")
                Next dRow
            End If
        End If
    End Sub
    Private Function ConvertToString(ByVal dRow As DataRow, ByVal ColName As String) As String
        If dRow.Table.Columns.Contains(ColName) AndAlso Not IsNothing(dRow.Item(ColName)) AndAlso Not dRow.Item(ColName) Is DBNull.Value Then
            Return dRow.Item(ColName.ToString).ToString.Trim
        End If
        Return ""
    End Function
    Private Function ConvertToNumber(ByVal dRow As DataRow, ByVal ColName As String) As Single
        Dim sData As String
        sData = ConvertToString(dRow, ColName)
        If Len(sData) > 0 Then
            Return CSng(sData)
        Else
            Return Nothing
        End If
    End Function
End Class
''' <summary>
''' One condition of a rating rule: a question group, a question and the answer it must have, all
''' given by backend names, plus a list to hold the matching questions found in a window.
''' </summary>
Public Class RatingRuleRequirement
    Private _iRatingRequirementGroupID As Integer
    Private _sQuestionGroup As String
    Private _sQuestion As String
    Private _sAnswer As String
    Private _alQuestions As QuestionList

    Public Property RatingRequirementGroupID() As Integer
        Get
            Return _iRatingRequirementGroupID
        End Get
        Set(ByVal value As Integer)
            _iRatingRequirementGroupID = value
        End Set
    End Property
    Public Property QuestionGroupName() As String
        Get
            Return _sQuestionGroup
        End Get
        Set(ByVal value As String)
            _sQuestionGroup = value
        End Set
    End Property
    Public Property AnswerName() As String
        Get
            Return _sAnswer
        End Get
        Set(ByVal value As String)
            _sAnswer = value
        End Set
    End Property
    Public Property QuestionName() As String
        Get
            Return _sQuestion
        End Get
        Set(ByVal value As String)
            _sQuestion = value
        End Set
    End Property
    ''' <summary>
    ''' Created on first read, so callers can add found questions without checking for Nothing.
    ''' </summary>
    Public Property Questions() As QuestionList
        Get
            If _alQuestions Is Nothing Then _alQuestions = New QuestionList
            Return _alQuestions
        End Get
        Set(ByVal value As QuestionList)
            _alQuestions = value
        End Set
    End Property

    Public Sub New()

    End Sub
    Public Sub New(ByVal oRatingRuleRecord As DataRow)
        LoadDataRow(oRatingRuleRecord)
    End Sub
    ''' <summary>
    ''' Reads the group ID and the three backend names from the row. Absent or null columns become 0
    ''' or "", and a Nothing row leaves the fields unchanged.
    ''' </summary>
    Public Function LoadDataRow(ByVal oRatingRuleRecord As DataRow) As Boolean
        If oRatingRuleRecord IsNot Nothing Then
            With oRatingRuleRecord
                _iRatingRequirementGroupID = CInt(ConvertToNumber(oRatingRuleRecord, "RatingRequirementGroupID"))
                _sQuestionGroup = ConvertToString(oRatingRuleRecord, "QuestionGroupBackendName")
                _sQuestion = ConvertToString(oRatingRuleRecord, "QuestionBackendName")
                _sAnswer = ConvertToString(oRatingRuleRecord, "AnswerBackendName")
            End With
        End If
    End Function
    Private Function ConvertToString(ByVal dRow As DataRow, ByVal ColName As String) As String
        If dRow.Table.Columns.Contains(ColName) AndAlso Not IsNothing(dRow.Item(ColName)) AndAlso Not dRow.Item(ColName) Is DBNull.Value Then
            Return dRow.Item(ColName.ToString).ToString.Trim
        End If
        Return ""
    End Function
    Private Function ConvertToNumber(ByVal dRow As DataRow, ByVal ColName As String) As Single
        Dim sData As String
        sData = ConvertToString(dRow, ColName)
        If Len(sData) > 0 Then
            Return CSng(sData)
        Else
            Return Nothing
        End If
    End Function
End Class

''' <summary>
''' Input for LookupRatingRecords. Its text, dimension and minimum fields become SQL filters, and
''' UnitWidth and UnitHeight are checked in code against each rule's size bounds.
''' </summary>
Public Class RatingRuleLookupSettings
    Public RatingGroupName As String
    Public RatingType As String
    Public DimensionType As RatingDimensionType
    Public RatingLookupType As RatingLookupType
    Public RatingComparisonType As RatingComparisonType
    Public UnitWidth As Single
    Public UnitHeight As Single
    ''' <summary>
    ''' The three minimums are compared inclusively against the rule's values, after being rounded
    ''' to whole numbers.
    ''' </summary>
    Public MinimumOverallRating As Single
    Public MinimumPositiveRating As Single
    Public MinimumNegativeRating As Single
    ''' <summary>
    ''' Supplies the library used for the query. Leaving it Nothing yields an empty result.
    ''' </summary>
    Public SourceWindow As AWindow
    Public Sub New()

    End Sub
End Class
