' Builds a common's line-item and extra-field descriptions and decides whether a description
' segment's mull condition holds. GenerateDescriptions collects description targets from attribute
' tables, renders each one and stores it on the common. MullLevelCheck gathers the mulls that
' belong to a segment's key and asks CheckMullInfo about each one, stopping at the first match;
' GetMullsForCommon supplies a common's own mulls. The remaining members format values, write
' debug XML, or are empty overridable hooks for child classes.
Imports WeltaRia
Imports System.Text

Partial Public Class NonCS_Description
  Inherits VSAPKLibrary
#Region "Functions meant to override by child classes"
  ''' <summary>
  ''' The segment's KeyType decides how Key is cast and which mulls are gathered. The result is True
  ''' as soon as any gathered mull satisfies Condition. A key that fails its cast, or a KeyType not
  ''' listed here, leaves the result False.
  ''' </summary>
  Private Function MullLevelCheck(ByVal SourceSegment As DescriptionSegment, ByVal Source As DescriptionSource, ByVal ConditionType As String, ByVal Condition As String) As Boolean
    Dim rtnValue As Boolean = False
    Select Case SourceSegment.KeyType
      Case SegmentKeyType.Common
        Dim SourceCommon As AVSACommon = TryCast(SourceSegment.Key, AVSACommon)
        If SourceCommon IsNot Nothing Then
          For Each M As Mull In GetMullsForCommon(SourceCommon)
            If CheckMullInfo(Condition, M) Then rtnValue = True : Exit For
          Next
        End If

      Case SegmentKeyType.Glass
        Dim SourceGlass As Glass = TryCast(SourceSegment.Key, Glass)
        If SourceGlass IsNot Nothing Then
          Dim FoundGlass As Boolean = False
          ' Only the first window whose glass list holds this glass is used, and only that
          ' window's four side lists are tested. A glass found in no window gives False.
          For Each ParentWindow As AWindow In Source.Windows
            If ParentWindow.glass.Contains(SourceGlass) Then
              FoundGlass = True
              Dim TargetMullList As New MullList
              If ParentWindow.TopMulls.Count > 0 Then TargetMullList.AddRange(ParentWindow.TopMulls)
              If ParentWindow.BottomMulls.Count > 0 Then TargetMullList.AddRange(ParentWindow.BottomMulls)
              If ParentWindow.LeftMulls.Count > 0 Then TargetMullList.AddRange(ParentWindow.LeftMulls)
              If ParentWindow.RightMulls.Count > 0 Then TargetMullList.AddRange(ParentWindow.RightMulls)
              For Each TargetMull As Mull In TargetMullList
                If CheckMullInfo(Condition, TargetMull) Then rtnValue = True : Exit For
              Next
            End If
            ' Stops at the first owning window whether or not its mulls matched, so later windows
            ' sharing the same glass are never examined.
            If FoundGlass Then Exit For
          Next
        End If

      Case SegmentKeyType.Mull
        Dim SourceMull As Mull = TryCast(SourceSegment.Key, Mull)
        If SourceMull IsNot Nothing Then
          rtnValue = CheckMullInfo(Condition, SourceMull)
        End If

      ' Text segments have no owning item, so every mull in the source is tested.
      Case SegmentKeyType.Text
        For Each M As Mull In Source.Mulls
          If CheckMullInfo(Condition, M) Then rtnValue = True : Exit For
        Next

      Case SegmentKeyType.Window
        Dim SourceWindow As AWindow = TryCast(SourceSegment.Key, AWindow)
        If SourceWindow IsNot Nothing Then
          Dim TargetMullList As New MullList
          If SourceWindow.TopMulls.Count > 0 Then TargetMullList.AddRange(SourceWindow.TopMulls)
          If SourceWindow.BottomMulls.Count > 0 Then TargetMullList.AddRange(SourceWindow.BottomMulls)
          If SourceWindow.LeftMulls.Count > 0 Then TargetMullList.AddRange(SourceWindow.LeftMulls)
          If SourceWindow.RightMulls.Count > 0 Then TargetMullList.AddRange(SourceWindow.RightMulls)
          For Each TargetMull As Mull In TargetMullList
            If CheckMullInfo(Condition, TargetMull) Then rtnValue = True : Exit For
          Next
        End If

      Case SegmentKeyType.Windowgroup
        Dim SourceWindowGroup As AWindowGroup = TryCast(SourceSegment.Key, AWindowGroup)
        If SourceWindowGroup IsNot Nothing Then
          For Each M As Mull In SourceWindowGroup.mulls
            If CheckMullInfo(Condition, M) Then rtnValue = True : Exit For
          Next
        End If

      Case SegmentKeyType.Windowset
        Dim SourceWindowSet As AWindowset = TryCast(SourceSegment.Key, AWindowset)
        If SourceWindowSet IsNot Nothing Then
          Dim TargetMullList As New MullList
          If SourceWindowSet.TopMulls.Count > 0 Then TargetMullList.AddRange(SourceWindowSet.TopMulls)
          If SourceWindowSet.BottomMulls.Count > 0 Then TargetMullList.AddRange(SourceWindowSet.BottomMulls)
          If SourceWindowSet.LeftMulls.Count > 0 Then TargetMullList.AddRange(SourceWindowSet.LeftMulls)
          If SourceWindowSet.RightMulls.Count > 0 Then TargetMullList.AddRange(SourceWindowSet.RightMulls)
          ' A window set contributes its own mulls as well as its four side lists. The test is an
          ' any-match, so a mull listed twice just gets tested twice and the result is unchanged.
          If SourceWindowSet.mulls.Count > 0 Then TargetMullList.AddRange(SourceWindowSet.mulls)
          For Each M As Mull In TargetMullList
            If CheckMullInfo(Condition, M) Then rtnValue = True : Exit For
          Next
        End If

      Case SegmentKeyType.Wrapping
        Dim SourceWrapping As AVSAWrapping = TryCast(SourceSegment.Key, AVSAWrapping)
        If SourceWrapping IsNot Nothing Then
          Dim TargetMullList As New MullList
          ' Side mulls of every window in the wrapping are pooled first, then tested in one pass.
          For Each W As AWindow In SourceWrapping.Windows
            If W.TopMulls.Count > 0 Then TargetMullList.AddRange(W.TopMulls)
            If W.BottomMulls.Count > 0 Then TargetMullList.AddRange(W.BottomMulls)
            If W.LeftMulls.Count > 0 Then TargetMullList.AddRange(W.LeftMulls)
            If W.RightMulls.Count > 0 Then TargetMullList.AddRange(W.RightMulls)
          Next
          For Each M As Mull In TargetMullList
            If CheckMullInfo(Condition, M) Then rtnValue = True : Exit For
          Next
        End If

    End Select

    Return rtnValue
  End Function
  ''' <summary>
  ''' MullInfo is either Kind::Value or Kind::QuestionName::Value; only the Kind part is upper-cased
  ''' before matching. Any other number of pieces, or an unrecognised kind, returns False.
  ''' </summary>
  Private Function CheckMullInfo(ByVal MullInfo As String, ByVal SourceMull As Mull) As Boolean
    Dim rtnValue As Boolean = False
    ' Empty pieces are dropped, so "A::::B" counts as two pieces, and the value being compared is
    ' never empty.
    Dim ConditionPieces As String() = MullInfo.Split(New String() {"::"}, StringSplitOptions.RemoveEmptyEntries)
    If ConditionPieces.Length = 2 Then
      Dim ConditionValue As String = ConditionPieces(1)
      Select Case ConditionPieces(0).ToUpper
        Case TABLE_CONDITION_CHECK_TYPE_MULL_TYPE
          ' The enum is compared by its ToString name, so the condition must spell the enum member
          ' name exactly.
          rtnValue = (SourceMull.MullType.ToString = ConditionValue)
        Case TABLE_CONDITION_CHECK_TYPE_MULL_OPTION
          Dim CurrentOption As MullOption = SourceMull.SelectedMullOption
          If CurrentOption IsNot Nothing Then
            rtnValue = (CurrentOption.BackendName = ConditionValue)
          End If
        Case TABLE_CONDITION_CHECK_TYPE_MULL_VALUE
          Dim CurrentAnswer As Answer = SourceMull.CurrentAnswer
          If CurrentAnswer IsNot Nothing Then
            rtnValue = (CurrentAnswer.BackendName = ConditionValue)
          End If
        Case TABLE_CONDITION_CHECK_TYPE_MULL_ORIENTATION
          rtnValue = (SourceMull.MullOrientation.ToString = ConditionValue)
      End Select
    ElseIf ConditionPieces.Length = 3 Then
      ' Question conditions only apply when the mull has a selected option, because the question
      ' is looked up among that option's questions.
      If ConditionPieces(0).ToUpper = TABLE_CONDITION_CHECK_TYPE_MULL_QUESTION Then
        Dim CurrentOption As MullOption = SourceMull.SelectedMullOption
        If CurrentOption IsNot Nothing Then
          Dim QuestionName As String = ConditionPieces(1)
          Dim ConditionValue As String = ConditionPieces(2)
          Dim TargetQuestion As ExtensibleMullQuestion = SourceMull.QuestionsForSelectedOption.Item(QuestionName)
          If TargetQuestion IsNot Nothing Then
            Dim QuestionValue As String = String.Empty
            ' Floats are compared as their ToString text, so a condition of "2" matches 2.0 but
            ' not a value stored as 2.5. Bool and mull questions compare the chosen answer's
            ' BackendName.
            Select Case TargetQuestion.QuestionType
              Case QuestionTypes.cslQuestTypFloat : QuestionValue = TargetQuestion.CurrentFloatValue.ToString
              Case QuestionTypes.cslQuestTypString : QuestionValue = TargetQuestion.CurrentStringValue
              Case QuestionTypes.cslQuestTypBool, QuestionTypes.cslQuestTypMull
                Dim CurrentAnswer As ExtensibleMullAnswer = TargetQuestion.CurrentAnswer
                If CurrentAnswer IsNot Nothing Then
                  QuestionValue = CurrentAnswer.BackendName
                End If
            End Select
            ' A question type not listed above leaves QuestionValue empty, and since
            ' ConditionValue is never empty such a question never matches.
            rtnValue = (QuestionValue = ConditionValue)
          End If
        End If
      End If
    End If
    Return rtnValue
  End Function
  ''' <summary>
  ''' Each description is printed before it is appended, and GeneratedDescriptions keeps the same
  ''' order as the input list.
  ''' </summary>
  Private Sub PrintDescriptions(ByVal Descriptions As DescriptionList, ByVal Source As DescriptionSource)
    For Each Desc As Description In Descriptions
      Desc.PrintDescription()
      Source.GeneratedDescriptions.Add(Desc)
    Next
  End Sub
  Public Overridable Sub SetRestrictedUnits(ByVal Desc As Description, ByVal Source As DescriptionSource)
  End Sub
  Public Overridable Sub CustomAction(ByVal FunctionName As String, ByVal Params As CustomDescriptionActionParam)
  End Sub
  ''' <summary>
  ''' Default for conditions that a child class does not handle: they evaluate as not met.
  ''' </summary>
  Public Overridable Function CustomCondition(ByVal FunctionName As String, ByVal Params As CustomDescriptionConditionParam) As Boolean
    Return False
  End Function
  Public Overridable Sub PrintDebugInfo(ByVal descriptions As DescriptionList, ByVal fileName As String)
    ' Debug XML is written only when PKVersion is negative. The path is AppPath and fileName
    ' concatenated with no separator added, and XmlWriter.Create replaces an existing file of that
    ' name.
    If DataAccess.PKVersion < 0 Then
      Dim xmlWriterSettings As New System.Xml.XmlWriterSettings
      xmlWriterSettings.NewLineOnAttributes = True
      xmlWriterSettings.Indent = True
      Dim xmlWriter As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(DataAccess.AppPath & fileName, xmlWriterSettings)

      xmlWriter.WriteStartElement("Descriptions")
      ' Count lets the XML be checked against the number of child entries each description writes
      ' below.
      xmlWriter.WriteAttributeString("Count", descriptions.Count.ToString)

      For Each desc As Description In descriptions
        desc.PrintDebugInfo(xmlWriter)
      Next

      xmlWriter.WriteEndElement()
      xmlWriter.Flush()
      xmlWriter.Close()
    End If
  End Sub
  Protected Overridable Sub ModifyDescriptionSource(ByRef Source As DescriptionSource, ByVal OriginalCommon As AVSACommon)
  End Sub
  Protected Overridable Sub ModifyDescriptionSource(ByRef Source As DescriptionSource, ByVal originalWindowGroup As AWindowGroup)
  End Sub
  ''' <summary>
  ''' The base version hands back the very list it was given, so callers get the names unchanged
  ''' unless a child class overrides this.
  ''' </summary>
  Protected Overridable Function GetOtherDescriptionsToCreate(ByVal source As DescriptionSource, descriptionNames As List(Of String)) As List(Of String)
    Return descriptionNames
  End Function
  ''' <summary>
  ''' Numbers separated by each replacement token are rewritten as fractions. For example, with
  ''' token "x", "24.5x36.25" splits into two numeric pieces, each converted separately, then
  ''' rejoined with "x".
  ''' </summary>
  Public Sub ConvertParsableItemToFraction(ByVal Section As DescriptionSection, ByVal Item As DescriptionItem)
    If Item IsNot Nothing AndAlso Section IsNot Nothing Then
      Dim ChunkKey As String
      Dim ChunkValue As String
      For Each ChunkKey In Section.TokenReplacements.Keys
        ' ValueDisplay is re-read for every token, so a token processed later sees the pieces
        ' already rewritten for earlier tokens.
        ChunkValue = Item.ValueDisplay
        If ChunkValue.Contains(ChunkKey) Then
          Dim ChunkPieces As String() = ChunkValue.Split(New String() {ChunkKey}, StringSplitOptions.None)
          Dim DecimalValue As Single
          Dim chunkPiecesindex As Integer
          For chunkPiecesindex = 0 To ChunkPieces.Length - 1
            ' A piece must parse as a whole number string; a piece like "24.5 in" is left as it
            ' is.
            If Single.TryParse(ChunkPieces(chunkPiecesindex), DecimalValue) Then
              Dim RoundingTolerance As Single = Item.RoundingTolerance
              ' VB's / is floating division, so the default tolerance is 0.0625, i.e. sixteenths.
              If RoundingTolerance <= 0 Then RoundingTolerance = 1 / 16
              ChunkPieces(chunkPiecesindex) = CommonLibrary.GeneralMath.ConvertDecimalToFraction(DecimalValue, RoundingTolerance, CommonLibrary.GeneralMath.RoundDirection.Nearest)
            End If
          Next
          Item.ValueDisplay = String.Join(ChunkKey, ChunkPieces)
        End If
      Next
    End If
  End Sub
  ''' <summary>
  ''' A mull shared between commons is credited to the earliest common in ParentCommon's order:
  ''' mulls of all commons before SourceCommon are gathered first and then excluded. WindowSets must
  ''' hold at least one item because Item(0) is read.
  ''' </summary>
  Public Shared Function GetMullsForCommon(ByVal SourceCommon As AVSACommon) As MullList
    Dim rtnMulls As New MullList

    For Each M As AVSACommon In SourceCommon.WindowSets.Item(0).ParentCommon
      ' Reaching SourceCommon ends the gathering, so only commons that come before it are
      ' excluded; if SourceCommon is absent, all commons in the collection are excluded.
      If M Is SourceCommon Then Exit For
      For Each W As AWindow In M.Windows
        rtnMulls.AddRangeUnique(W.LeftMulls)
        rtnMulls.AddRangeUnique(W.RightMulls)
        rtnMulls.AddRangeUnique(W.TopMulls)
        rtnMulls.AddRangeUnique(W.BottomMulls)
      Next
    Next

    'Now get the list of the mulls in the common, excluding the ones already in the list.
    Dim rtnLocalMulls As New MullList
    ' Per window the order is left, right, top, bottom, and AddUnique keeps a mull shared by two
    ' windows only once.
    For Each W As AWindow In SourceCommon.Windows
      For Each M As Mull In W.LeftMulls
        If rtnMulls.Contains(M) = False Then rtnLocalMulls.AddUnique(M)
      Next
      For Each M As Mull In W.RightMulls
        If rtnMulls.Contains(M) = False Then rtnLocalMulls.AddUnique(M)
      Next
      For Each M As Mull In W.TopMulls
        If rtnMulls.Contains(M) = False Then rtnLocalMulls.AddUnique(M)
      Next
      For Each M As Mull In W.BottomMulls
        If rtnMulls.Contains(M) = False Then rtnLocalMulls.AddUnique(M)
      Next
    Next
    Return rtnLocalMulls
  End Function

  Public Shared Function BreakSentenceCaseString(ByVal sText As String) As String
    'This function will parse through a string and if it encounters an uppercase letter
    'or a digit that follows a lowercase letter (Example: BottomLeft), it will insert a
    'space before it. Strings that are all uppercase (Example: TSO-2) are not affected.

    Dim ThisLetter As String
    ' sText must not be empty, because sText(0) is read before the loop.
    Dim PreviousLetter As String = sText(0) 'Set to the first char of the provided string, 
    'assuming the first letter of any string should not have a space before it
    Dim sNewText As New System.Text.StringBuilder(PreviousLetter) 'This string holds the final new text
    For WordBuilder = 1 To sText.Length - 1
      'Everything is read char by char from the original string passed to the function and added,
      'with or without an additional space, to the new string sNewText.
      ThisLetter = sText(WordBuilder)
      If "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789".Contains(ThisLetter) Then

        'A space is only added when the previous letter is not uppercase, so solid
        'uppercase runs (Example: UP) are left together.
        If PreviousLetter <> PreviousLetter.ToUpper Then
          sNewText.Append(" ")
        End If

      End If

      sNewText.Append(ThisLetter)

      'Redefine PreviousLetter to the letter just added to the new string
      PreviousLetter = ThisLetter
    Next

    Return sNewText.ToString

  End Function
  Public Sub GenerateEDI(ByVal SourceCommon As AVSACommon)
  End Sub
  ''' <summary>
  ''' ShortDescription, ExtraFields and KeysList are filled only when the common has windows. The
  ''' remake, original order number and room location answers are gathered in either case.
  ''' </summary>
  Public Overridable Sub GenerateDescriptions(ByVal SourceCommon As AVSACommon)
    StatusLogging.WriteSimpleLogMessage("<GenerateDescriptions>")

    'Reset the performance rating, in case this is being called from Window Logic.
    SetPerformanceRatings(SourceCommon)

    'Only build the descriptions when there are windows in the common.
    If SourceCommon.Windows.Count > 0 Then
      'Default the ShortDescription field to Nothing, because at times an "=" comparison 
      'to string in code will fail on an empty string.
      SourceCommon.ShortDescription = Nothing

      'Get the fields/tables to copy the description to.
      Dim targetDescriptions As New List(Of clsDescription)
      ' KeysList is replaced on every call, so keys from a previous common never carry over before
      ' BuildWindowKeysList fills it per window.
      KeysList = New Dictionary(Of AWindow, List(Of String))

      For Each W As AWindow In SourceCommon.Windows
        BuildWindowKeysList(W, SourceCommon, KeysList)
      Next
      'Main-Line/Line Item Description
      Dim CopyDescToString As String = SourceCommon.LookupAttribute("7", "CopyDescTo", "N/A", "N/A").Trim()
      'Add custom description(s)
      Dim customDescriptionsDictionary As IDictionary(Of String, String) _
          = DataAccess.LookupAttributesByAttr1And2("CustomDescription", "N/A", Convert.ToInt32("7"))
      ' The main target is added first, which makes it Item(0) for the fallback at the end of this
      ' method.
      targetDescriptions.Add(New clsDescription(CopyDescToString, customDescriptionsDictionary, SourceCommon))

      'Additional Description possible locations
      Dim additionalDescriptionsDictionary As IDictionary(Of String, String) _
          = DataAccess.LookupAttributesByAttr1And2("AdditionalDescription", "N/A", Convert.ToInt32("7"))
      Dim targetField As String
      Dim targetAttr As String
      For Each field As String In additionalDescriptionsDictionary.Keys
        Dim location As Integer
        ' Entries whose value is not an integer location are skipped.
        If Integer.TryParse(additionalDescriptionsDictionary(field), location) Then
          ' Each key is read as Field:Attr, using the first two colon-separated pieces.
          Dim Tokens() As String = field.Split(New String() {":"}, StringSplitOptions.RemoveEmptyEntries)
          targetField = Tokens(0).Trim()
          targetAttr = Tokens(1).Trim()

          Dim foundField As Boolean = False
          Dim fieldCounter As Integer = 0
          ' Keys naming the same field merge into one target. For example, "Notes:A"=1 and
          ' "Notes:B"=2 give a single Notes target with A set to "1" and B set to "2"; a field
          ' equal to CopyDescTo merges into the main target.
          While foundField = False And fieldCounter < targetDescriptions.Count
            Dim Desc As clsDescription = targetDescriptions(fieldCounter)
            If (Desc.StoreTo = targetField) Then
              Desc.SetAttrTable(targetAttr, location.ToString)
              foundField = True
            Else
              fieldCounter += 1
            End If
          End While

          If foundField = False Then
            Dim NewDesc As New clsDescription(targetField)
            NewDesc.SetAttrTable(targetAttr, location.ToString)
            targetDescriptions.Add(NewDesc)
          End If
        End If
      Next
      Dim AdditionalString As String
      For Each Desc As clsDescription In targetDescriptions
        AdditionalString = GetDescriptionText(Desc, SourceCommon)

        ' Only the line-item field goes to ShortDescription; every other target is added to
        ' ExtraFields under its StoreTo name.
        If Desc.StoreTo = LINE_ITEM_DESCRIPTION_FIELD_NAME Then
          SourceCommon.ShortDescription = AdditionalString
        Else
          SourceCommon.ExtraFields.Add(New TormeVex.NameValue.clsNameValue(Desc.StoreTo, AdditionalString))
        End If
      Next

      ' Custom descriptions are built in a second pass, after every target's text has been
      ' assigned.
      For Each Desc As clsDescription In targetDescriptions
        If Desc.CustomDescriptionList.Count > 0 Then
          Desc_BuildCustomDescriptions(SourceCommon, Desc)
        End If
      Next
      ' Len treats Nothing as length 0, so this fallback also covers the Nothing set above. It
      ' then uses the main target's FullLineItemDescription.
      If Len(SourceCommon.ShortDescription) = 0 Then
        SourceCommon.ShortDescription = targetDescriptions.Item(0).FullLineItemDescription
      End If
    End If

    StatusLogging.WriteSimpleLogMessage("Line Item Description", SourceCommon.ShortDescription)

    'Get Orig Order Number
    'Get Room Location Answer
    GetRemakeAndOrigOrderNumberAnswers(SourceCommon)
    GetRoomLocationAnswer(SourceCommon)
  End Sub
#End Region

End Class
