' Builds one pipe-delimited string of Question=Answer pairs from an EDIDictionary, after applying
' override rules from attribute lookups that can add, remove or rename questions and answers. The
' Gather methods walk windowsets, windows and their sub units, dimensions, grille data, wrapping
' groups and mulls. They turn each question into an EDIItem through the overridable BuildEDIItem
' overloads and add it to one dictionary passed down by reference. Before each section a matching
' Add...BeginIdentifier hook is called; these do nothing in this class, so a derived class can
' insert header items there. EDIString_CreateEDIString only reads the dictionary, so the gather
' methods must fill it first. The private Get Values helpers copy remake, original order number
' and room location answers onto the common object, and the room location lands in
' CommentRoomField, which the wrapping gather reads.
Imports System.Text
Imports TormeVex
Imports ZALDETIA.DataAccessInterface.DataAccess

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "Constants"

    ''' <summary>
    ''' Every action name is wrapped in commas, including a leading and a trailing one, so a search
    ''' for a comma-wrapped name such as ",ORDER," can match only a whole entry and never a fragment
    ''' like ",ORD,".
    ''' </summary>
    Protected Const TABLE_ACTION_ALL_TABLE_ACTIONS As String = ",CUSTOMACTION,DISPLAYTYPE,ITEMPREFIX," & _
                                                               "ITEMSUFFIX,KEYPREFIX,KEYSUFFIX,KEYVALUEDISPLAY," & _
                                                               "KEYDISPLAY,VALUEDISPLAY,ORDER,VALUEPREFIX,VALUESUFFIX," & _
                                                               "VISIBLE,HEADERVISIBLE,HEADERTEXT," & _
                                                               "HEADERCHARACTERS,COMBINEDUPLICATESEGMENTS," & _
                                                               "SHOWPREFIXONSINGLESEGMENT,LINEFEEDSBETWEENSEGMENTS," & _
                                                               "SEGMENTPREFIX,TOKENREPLACEMENT,DELIMITER,ENDOFLINE,SHOWBLANKVALUE," & _
                                                               "REPORTASDECIMAL,ROUNDVALUES,ROUNDINGTOLERANCE," & _
                                                               "CONVERTPARSABLEITEMTOFRACTION,"

#End Region

#Region "EDI"

    ''' <summary>
    ''' Loads the seven override tables once per call, then walks QAValues in its enumeration order,
    ''' letting EDIString_MassageQAValues decide visibility and rename each item before it is
    ''' written. Only items left visible are written, as Name=Answer joined by "|": two visible
    ''' items Width=36 and Color=White give "Width=36|Color=White", and an empty or fully hidden
    ''' dictionary gives "". Names and answers are appended without escaping.
    ''' </summary>
    Public Overridable Function EDIString_CreateEDIString(ByRef QAValues As EDIDictionary) As String
        Dim strEDIString As New StringBuilder
        Dim OverrideValues As New EDIOverrides

        ' Each table is read with TryGetValue, keyed by group name, question lookup key or
        ' question-answer lookup key depending on the rule, and holds the override text as its
        ' value.
        OverrideValues.RemoveQuestionGroups = DataAccess.LookupAttributesByAttr1And2("RemoveQuestionGroup", "-", 0)
        OverrideValues.RenameQuestion = DataAccess.LookupAttributesByAttr1And2("RenameQuestion", "-", 0)
        OverrideValues.RenameQuestionAnswer = DataAccess.LookupAttributesByAttr1And2("RenameQuestionAnswer", "-", 0)
        OverrideValues.RemoveQuestion = DataAccess.LookupAttributesByAttr1And2("RemoveQuestion", "-", 0)
        OverrideValues.RemoveQuestionAnswer = DataAccess.LookupAttributesByAttr1And2("RemoveQuestionAnswer", "-", 0)
        OverrideValues.AddQuestionGroups = DataAccess.LookupAttributesByAttr1And2("AddQuestionGroup", "-", 0)
        OverrideValues.AddQuestion = DataAccess.LookupAttributesByAttr1And2("AddQuestion", "-", 0)

        For Each kvp As KeyValuePair(Of String, EDIItem) In QAValues
            Dim CurrItem As EDIItem = kvp.Value

            EDIString_MassageQAValues(OverrideValues, CurrItem)

            If CurrItem.EDIShowItem Then
                ' Checking the builder length puts the separator only between segments, so there
                ' is never a leading or trailing "|" and hidden items leave no empty segment.
                If strEDIString.Length > 0 Then
                    strEDIString.Append("|")
                End If
                strEDIString.Append(CurrItem.EDIQuestionName)
                strEDIString.Append("=")
                strEDIString.Append(CurrItem.EDIAnswerValue)
            End If
        Next


        Return strEDIString.ToString
    End Function

    ''' <summary>
    ''' Rules run in a fixed order, and the first rule that decides visibility ends the method. A
    ''' hidden item can be turned on only by an add-group or add-question rule, and is then returned
    ''' unchanged, so remove and rename rules never apply to it. A visible item is checked against
    ''' remove-group, remove-question and remove-answer in that order; if none hides it, the answer
    ''' rename and then the question rename are applied. Flag values count only when they equal
    ''' "true" ignoring case, so "True" or "TRUE" act while "yes" or "1" do not.
    ''' </summary>
    Public Overridable Sub EDIString_MassageQAValues(ByVal OverrideValues As EDIOverrides, ByRef Item As EDIItem)
        Dim strEDINEwLngName, strEDINewAnsName As String
        Dim strOverrideValue As String
        Dim strArray() As String
        'Group first: If this thing is already not going to be shown, let's see if there is an override value that says we need to show it
        'If it's already going to be shown, let's skip all of the logic

        If Not Item.EDIShowItem Then
            strOverrideValue = ""
            ' On a missing key TryGetValue leaves Nothing in the out variable, but AndAlso stops
            ' before ToLower is reached, so the rule is simply skipped. The group rule is tried
            ' before the question rule.
            If OverrideValues.AddQuestionGroups.TryGetValue(Item.QuestionGroupName, strOverrideValue) AndAlso strOverrideValue.ToLower = "true" Then
                Item.EDIShowItem = True
                Exit Sub
            End If

            strOverrideValue = ""
            If OverrideValues.AddQuestion.TryGetValue(Item.QuestionLookupKey, strOverrideValue) AndAlso strOverrideValue.ToLower = "true" Then
                Item.EDIShowItem = True
                Exit Sub
            End If

            'If we are here, we've hit last possible chance we have to change the show status of the question. We've changed the status to True during the above,
            'but if this status is still false, we may as securely skip to the next item in the QA List
            If Not Item.EDIShowItem Then
                ' Reaching this point means neither add rule matched, so the item stays hidden and
                ' the remove and rename rules are skipped.
                Exit Sub
            End If
        End If

        'Group first: check for the removal of a group
        strOverrideValue = ""
        ' Removal is checked from widest to narrowest: group name, then question key, then
        ' question-answer key.
        If OverrideValues.RemoveQuestionGroups.TryGetValue(Item.QuestionGroupName, strOverrideValue) AndAlso strOverrideValue.ToLower = "true" Then
            Item.EDIShowItem = False
            Exit Sub
        End If

        'Remove individual question
        strOverrideValue = ""
        If OverrideValues.RemoveQuestion.TryGetValue(Item.QuestionLookupKey, strOverrideValue) AndAlso strOverrideValue.ToLower = "true" Then
            Item.EDIShowItem = False
            Exit Sub
        End If

        'Remove individual answer
        strOverrideValue = ""
        If OverrideValues.RemoveQuestionAnswer.TryGetValue(Item.QuestionAnswerLookupKey, strOverrideValue) AndAlso strOverrideValue.ToLower = "true" Then
            Item.EDIShowItem = False
            Exit Sub
        End If

        'Change an answer and its associated question: We have a delimeter ("::" right now) between the name change and answer - this is because a question name change
        'is optional.
        'If the delimeter is not contained in the string, we're done - the answer isn't being changed
        'If the delimeter is contained in the string, and the string starts with a delimiter, we have an answer override only
        'If the delimeter is contained in the string, we have a question name change, and an answer name change
        strOverrideValue = ""
        ' The value is split on "::". "Color::White" renames the question to Color and the answer
        ' to White, "::White" changes only the answer, and "Color::" renames the question and sets
        ' the answer to "". A value without "::" gives one element (UBound 0), and one with two
        ' separators gives UBound 2; both leave the item unchanged. An empty value is skipped
        ' before splitting.
        If OverrideValues.RenameQuestionAnswer.TryGetValue(Item.QuestionAnswerLookupKey, strOverrideValue) AndAlso Not strOverrideValue = "" Then
            'We have an override value.
            strArray = Split(strOverrideValue, "::")
            If UBound(strArray) = 1 Then
                'We have the separator. Break this up accordingly, and apply the changes
                strEDINEwLngName = strArray(0)
                strEDINewAnsName = strArray(1)

                'If name is not empty, we change the question's name
                If Not strEDINEwLngName = "" Then
                    Item.EDIQuestionName = strEDINEwLngName
                End If

                'Change the answer's name
                Item.EDIAnswerValue = strEDINewAnsName

            End If
        End If

        'Change just a question name
        strEDINEwLngName = ""
        ' Applied last, so a question rename keyed by QuestionLookupKey takes precedence over a
        ' question name set by the "::" form above; an empty value leaves the name alone.
        If OverrideValues.RenameQuestion.TryGetValue(Item.QuestionLookupKey, strEDINEwLngName) AndAlso Not strEDINEwLngName = "" Then
            Item.EDIQuestionName = strEDINEwLngName
        End If

    End Sub

    ''' <summary>
    ''' Adds two product-level items, Series and product type, whose answers are replaced by what
    ''' Desc_OverrideValues returns for the SeriesDisplay and ProductTypeDisplay rules. A sub unit
    ''' (any nonzero SubUnitType) exits before anything is added.
    ''' </summary>
    Public Overridable Sub EDIString_GatherWindowProperties(ByVal Window As Window, ByVal common As AVSACommon, ByRef QAValues As EDIDictionary)
        'Properties
        Dim NewItemAddOnDesc As New clsDescriptionGroup(common, "7", Me)
        Dim strName As String
        Dim NewItem As EDIItem

        'Window Properties section now refers to Product and sub units. So if this is not a product do not process.
        If Window.SubUnitType <> 0 Then Exit Sub

        ' This description group is set up only as context handed to Desc_OverrideValues for the
        ' two lookups below.
        NewItemAddOnDesc.HeaderBackEndName = PRODUCT_SECTION_NAME
        NewItemAddOnDesc.RemoveDuplicates = False

        NewItemAddOnDesc.LocationPrefix = "Row"

        'Series Display
        NewItem = EDIString_BuildEDIItem("Window Properties", "Series", "Series", "Series", True, Window.SeriesName, Window.SeriesName)
        strName = Desc_OverrideValues("SeriesDisplay", NewItem.AnswerValue, NewItemAddOnDesc, CType(common, VSACommon), Nothing)
        ' Only AnswerValue takes the overridden text; the answer display passed to BuildEDIItem
        ' keeps the raw series name.
        NewItem.AnswerValue = strName
        QAValues.Add(NewItem.Key, NewItem)

        'Product Type Display
        NewItem = EDIString_BuildEDIItem("Window Properties", PRODUCT_SECTION_NAME, PRODUCT_SECTION_NAME, PRODUCT_SECTION_NAME, True, Window.ProductType.ToString, Window.ProductType.ToString)
        strName = Desc_OverrideValues("ProductTypeDisplay", NewItem.AnswerValue, NewItemAddOnDesc, CType(common, VSACommon), Nothing)
        NewItem.AnswerValue = strName
        QAValues.Add(NewItem.Key, NewItem)

    End Sub

    ''' <summary>
    ''' Visits each top-level window, fires the window begin hook with its index, then gathers that
    ''' window's items recursively.
    ''' </summary>
    Public Overridable Sub EDIString_GatherWindowQA(ByVal Common As AVSACommon, ByRef QAValues As EDIDictionary)
        'Iterate through the top level windows
        For wndCount As Integer = 0 To Common.Windows.Count - 1
            Dim CurrWindow As AWindow = Common.Windows(wndCount)
            Dim currindex As Integer = wndCount

            ' When the window's own windowset has a different count from Common.Windows, the loop
            ' index is not its position in that set, so the window is found by reference. Example:
            ' Common holds 5 windows and the fourth (wndCount 3) belongs to a set of 2 where it is
            ' second, giving index 1. If no match is found, wndCount is kept.
            If CurrWindow.ParentWindowset.Windows.Count <> Common.Windows.Count Then
                ' Loop thru windows to see if you can get proper window index
                For lcv2 As Integer = 0 To CurrWindow.ParentWindowset.Windows.Count - 1
                    Dim wnd As AWindow = CurrWindow.ParentWindowset.Windows(lcv2)

                    If CurrWindow Is wnd Then
                        currindex = lcv2
                        Exit For
                    End If

                Next
            End If

            EDIString_AddWindowBeginIdentifier(CurrWindow, currindex, QAValues)

            EDIString_GatherWindowQA(CurrWindow, Common, QAValues)
        Next wndCount

    End Sub

    ''' <summary>
    ''' Gathers one window and recurses into its sub units. For a sub unit, the sub unit hook fires
    ''' first and SubUnitName becomes the prefix of its question items; a product uses an empty
    ''' prefix. Sections follow a fixed order: properties (filled only for products), dimensions,
    ''' questions, then all sub unit items, and last the grille items.
    ''' </summary>
    Public Overridable Sub EDIString_GatherWindowQA(ByVal Window As Window, ByVal Common As AVSACommon, ByRef QAValues As EDIDictionary)
        Dim NewItem As EDIItem
        Dim VSAQuestion As Question
        Dim productQA As New EDIDictionary
        Dim VSAQGroup As QuestionGroup
        Dim SubUnitArray As SubUnitList
        Dim SubUnit As AWindow
        Dim productName As String = ""
        Dim wasProduct As Boolean = True

        If Window.SubUnitType <> 0 Then
            productName = Window.SubUnitName
            wasProduct = False
            EDIString_AddSubUnitBeginIdentifier(CType(Window, AWindow), QAValues)

        End If

        EDIString_AddWindowPropertyBeginIdentifier(CType(Window, AWindow), QAValues)
        'Window properties
        EDIString_GatherWindowProperties(Window, Common, QAValues)

        EDIString_AddWindowDimensionBeginIdentifier(CType(Window, AWindow), QAValues)
        EDIString_GatherDimensionQA(Window.Dimensions, WINDOW_DIMENSIONS_SECTION_NAME, QAValues)

        EDIString_AddWindowQuestionBeginIdentifier(CType(Window, AWindow), QAValues)
        ' Every question of every group is added in group order, with productName as the item
        ' prefix.
        For Each VSAQGroup In Window.QuestionGroups
            For Each VSAQuestion In VSAQGroup.Questions
                NewItem = EDIString_BuildEDIItem(VSAQuestion, VSAQGroup.BackendName, productName)
                QAValues.Add(NewItem.Key, NewItem)
            Next
        Next


        'Check sub units
        SubUnitArray = Window.SubUnits

        For Each SubUnit In SubUnitArray
            EDIString_GatherWindowQA(CType(SubUnit, Window), Common, QAValues)
        Next

        ' wasProduct is False only when this call handles a sub unit, so grille items are gathered
        ' once per product, after all of its sub unit items, and not again for each sub unit.
        If wasProduct Then
            EDIString_GatherGrilleQA(CType(Window, Window), QAValues)
        End If


    End Sub


#Region "Grille"

    Public Overridable Sub EDIString_GatherGrillePatternQA(ByVal GlassObj As Glass, ByVal WindowObj As Window, ByRef QAValues As EDIDictionary)
        Dim NewItem As EDIItem

        EDIString_AddGrillePatternBeginIdentifier(GlassObj, QAValues)

        ' Each glass question becomes an item under the fixed group "Grille Pattern Questions",
        ' after the pattern hook for that glass.
        For Each q As Question In GlassObj.Questions
            NewItem = Me.EDIString_BuildEDIItem(q, "Grille Pattern Questions")
            QAValues.Add(NewItem.Key, NewItem)
        Next

    End Sub

    'Changed for Grille
    Public Overridable Sub EDIString_GatherGrilleQA(ByVal Window As AWindow, ByRef QAValues As EDIDictionary)
        Dim NewItem As EDIItem
        Dim GrilleFirstQG As GrilleQuestionGroup

        ' GrilleQuestionGroup is used without a Nothing check, so the window must have one before
        ' this is called. Grille items follow in order: grille questions, then grille app
        ' questions when Grilleapp is set, then pattern questions for each glass.
        GrilleFirstQG = Window.GrilleQuestionGroup

        EDIString_AddGrilleQuestionsBeginIdentifier(GrilleFirstQG, QAValues)

        For Each q As GrilleQuestion In GrilleFirstQG.GrilleQuestions
            ' Grille questions get an empty prefix and carry the window into the EDIItem.
            NewItem = Me.EDIString_BuildEDIItem(q, "Grille Questions", CType(Window, Window), "")
            QAValues.Add(NewItem.Key, NewItem)
        Next

        'LineProduct QA
        If Not Window.Grilleapp Is Nothing Then
            EDIString_GatherGrilleAppQA(Window.Grilleapp, QAValues)
        End If
        Dim g As Glass
        For Each g In Window.glass
            Me.EDIString_GatherGrillePatternQA(g, Window, QAValues)
        Next
    End Sub

    Public Overridable Sub EDIString_GatherGrilleAppQA(ByVal GrilleApp As AGrilleApp, ByRef QAValues As EDIDictionary)
        Dim newItem As EDIItem
        EDIString_AddGrilleAppBeginIdentifier(GrilleApp, QAValues)

        ' Grille app questions go under the fixed group "Grille App Questions" with no prefix,
        ' after the grille app hook.
        For Each q As Question In GrilleApp.Questions
            newItem = Me.EDIString_BuildEDIItem(q, "Grille App Questions")
            QAValues.Add(newItem.Key, newItem)
        Next

    End Sub
#End Region


    ''' <summary>
    ''' Each BuildEDIItem overload wraps one EDIItem constructor; because they are overridable, a
    ''' derived class can change how items are built for every gather method at once.
    ''' </summary>
    Public Overridable Function EDIString_BuildEDIItem(ByVal Quest As Question, ByVal QGName As String, Optional ByVal Prefix As String = "") As EDIItem
        Dim NewItem As New EDIItem(Quest, QGName, Prefix)
        Return NewItem

    End Function

    Public Overridable Function EDIString_BuildEDIItem(ByVal GrilleQ As GrilleQuestion, ByVal QGName As String, ByVal window As Window, Optional ByVal Prefix As String = "") As EDIItem
        Dim NewItem As New EDIItem(GrilleQ, QGName, window, Prefix)
        Return NewItem

    End Function

    Public Overridable Function EDIString_BuildEDIItem(ByVal Dimen As Dimension, ByVal QGName As String, Optional ByVal Prefix As String = "") As EDIItem
        Dim NewItem As New EDIItem(Dimen, QGName, Prefix)
        Return NewItem
    End Function

    Public Overridable Function EDIString_BuildEDIItem(ByVal MullQ As ExtensibleMullQuestion, ByVal QGName As String, Optional ByVal Prefix As String = "") As EDIItem
        Dim NewItem As New EDIItem(MullQ, QGName, Prefix)
        Return NewItem

    End Function

    ''' <summary>
    ''' Shorthand that reuses the question name as the backend name and leaves both display texts
    ''' empty: ("Mull", "Width", True, "36") gives name Width, backend Width, display "", answer 36
    ''' and answer display "".
    ''' </summary>
    Public Overridable Function EDIString_BuildEDIItem(ByVal QGName As String, ByVal QName As String, ByVal QVisibility As Boolean, ByVal QAnswer As String, Optional ByVal Prefix As String = "") As EDIItem
        Dim NewItem As EDIItem

        NewItem = Me.EDIString_BuildEDIItem(QGName, QName, QName, "", QVisibility, QAnswer, "", Prefix)
        Return NewItem
    End Function

    Public Overridable Function EDIString_BuildEDIItem(ByVal QGName As String, ByVal QName As String, ByVal QBackend As String, ByVal QDisplay As String, ByVal QVisibility As Boolean, ByVal QAnswer As String, ByVal QAnswerDisplay As String, Optional ByVal Prefix As String = "") As EDIItem
        Dim NewItem As EDIItem
        NewItem = New EDIItem(QGName, QName, QBackend, QDisplay, QVisibility, QAnswer, QAnswerDisplay, Prefix)
        Return NewItem
    End Function

    ''' <summary>
    ''' For each windowset, fires its begin hook, then gathers its layout questions and dimensions.
    ''' </summary>
    Public Overridable Sub EDIString_GatherWindowSetQA(ByVal Common As AVSACommon, ByRef QAValues As EDIDictionary)
        For Each WndSet As AWindowset In Common.WindowSets
            EDIString_AddWindowSetBeginIdentifier(WndSet, QAValues)

            EDIString_GatherWindowSetQA(WndSet, QAValues)
        Next

    End Sub

    Public Overridable Sub EDIString_GatherWindowSetQA(ByVal WindowSet As AWindowset, ByRef QAValues As EDIDictionary)
        Dim NewItem As EDIItem
        ' Layout questions come before dimensions, each section after its own hook; the dimensions
        ' share the fixed group "WindowSet Dimensions".
        EDIString_AddWindowSetLayoutQuestionBeginIdentifier(WindowSet, QAValues)

        For Each q As Question In WindowSet.LayoutQuestions
            NewItem = Me.EDIString_BuildEDIItem(q, "Layout Questions")
            QAValues.Add(NewItem.Key, NewItem)
        Next

        EDIString_AddWindowSetDimensionBeginIdentifier(WindowSet, QAValues)
        EDIString_GatherDimensionQA(WindowSet.Dimensions, "WindowSet Dimensions", QAValues)

    End Sub

    'CR-570
    Public Overridable Sub EDIString_GatherDimensionQA(ByVal DimList As DimensionList, ByVal QGName As String, ByRef QAValues As EDIDictionary)
        Dim NewItem As EDIItem

        ' Each dimension becomes one item under the caller's group name with no prefix; window
        ' dimensions and windowset dimensions both come through here.
        For Each d As Dimension In DimList
            NewItem = Me.EDIString_BuildEDIItem(d, QGName)
            QAValues.Add(NewItem.Key, NewItem)
        Next

    End Sub

    Public Overridable Sub EDIString_GatherWrappingQA(ByVal Common As AVSACommon, ByRef QAValues As EDIDictionary)
        Dim NewItem As EDIItem
        Dim VSAQuestion As Question
        Dim VSAQGroup As QuestionGroup

        EDIString_AddWrappingBeginIdentifier(Common, QAValues)

        For Each VSAQGroup In Common.WrappingQuestionGroups
            For Each VSAQuestion In VSAQGroup.Questions
                NewItem = EDIString_BuildEDIItem(VSAQuestion, VSAQGroup.BackendName)
                QAValues.Add(NewItem.Key, NewItem)
            Next
        Next

        ' The Comment/Room item is added only when CommentRoomFieldEdited is set, and uses
        ' CommentRoomField as both answer and answer display.
        If Common.CommentRoomFieldEdited Then
            NewItem = EDIString_BuildEDIItem("CommentRoom Question", "Comment/Room", "Comment/Room", "Comment/Room", True, Common.CommentRoomField, Common.CommentRoomField, "")

            QAValues.Add(NewItem.Key, NewItem)
        End If
    End Sub

    Public Overridable Sub EDIString_GatherMullQA(ByVal Common As AVSACommon, ByRef QAValues As EDIDictionary)
        Dim myQA = New EDIDictionary

        ' For each mull, fires its begin hook, then adds its items.
        For Each oMull As Mull In Common.Mulls
            EDIString_AddMullBeginIdentifier(oMull, QAValues)

            EDIString_GatherMullQA(oMull, Common, QAValues)
        Next

    End Sub

    Public Overridable Sub EDIString_GatherMullQA(ByVal oMull As Mull, ByVal Common As AVSACommon, ByRef QAValues As EDIDictionary)
        ' Each mull yields a type item, a value item, an option item only when an option is
        ' selected, then one item per question of the selected option, all under group "Mull".
        Dim NewItem As EDIItem
        Dim ExtMQuestion As ExtensibleMullQuestion

        'Changes done to pass the mull value instead of double the value for a special and allowamount mull.
        NewItem = EDIString_BuildEDIItem("Mull", ITEM_DISPLAY_MULL_TYPE, ITEM_DISPLAY_MULL_TYPE, ITEM_DISPLAY_MULL_TYPE, True, oMull.MullType.ToString, "")
        QAValues.Add(NewItem.Key, NewItem)

        NewItem = EDIString_BuildEDIItem("Mull", ITEM_DISPLAY_MULL_VALUE, ITEM_DISPLAY_MULL_VALUE, ITEM_DISPLAY_MULL_VALUE, True, "", "")
        ' A chosen answer's backend name wins; otherwise the numeric value is formatted with "G9"
        ' and the invariant culture, so it has at most nine significant digits and a "." decimal
        ' separator on any machine, e.g. 12.5 becomes "12.5".
        If oMull.CurrentAnswer Is Nothing Then
            NewItem.AnswerValue = oMull.Value.ToString("G9", System.Globalization.CultureInfo.InvariantCulture)
        Else
            NewItem.AnswerValue = oMull.CurrentAnswer.BackendName
        End If
        QAValues.Add(NewItem.Key, NewItem)

        If Not oMull.SelectedMullOption Is Nothing Then
            NewItem = EDIString_BuildEDIItem("Mull", ITEM_DISPLAY_MULL_OPTION, ITEM_DISPLAY_MULL_OPTION, ITEM_DISPLAY_MULL_OPTION, True, oMull.SelectedMullOption.BackendName, "")
            QAValues.Add(NewItem.Key, NewItem)
        End If

        For Each ExtMQuestion In oMull.QuestionsForSelectedOption
            NewItem = EDIString_BuildEDIItem(ExtMQuestion, "Mull")
            QAValues.Add(NewItem.Key, NewItem)
        Next

    End Sub

#Region "Add Head Items"

    ''' <summary>
    ''' The begin-identifier hooks are empty, so by default no header items are added; a derived
    ''' class can override any of them to put items into QAValues at the point where the matching
    ''' section starts.
    ''' </summary>
    Public Overridable Sub EDIString_AddWindowSetBeginIdentifier(ByVal Windowset As AWindowset, ByRef QAValues As EDIDictionary)

    End Sub

    Public Overridable Sub EDIString_AddWindowSetLayoutQuestionBeginIdentifier(ByVal Windowset As AWindowset, ByRef QAValues As EDIDictionary)

    End Sub

    Public Overridable Sub EDIString_AddWindowSetDimensionBeginIdentifier(ByVal Windowset As AWindowset, ByRef QAValues As EDIDictionary)

    End Sub

    ''' <summary>
    ''' Index is the window's position within its own windowset as worked out by the caller, which
    ''' is not always its position in Common.Windows.
    ''' </summary>
    Public Overridable Sub EDIString_AddWindowBeginIdentifier(ByVal Window As AWindow, ByVal Index As Integer, ByRef QAValues As EDIDictionary)

    End Sub

    Public Overridable Sub EDIString_AddWindowQuestionBeginIdentifier(ByVal Window As AWindow, ByRef QAValues As EDIDictionary)

    End Sub

    Public Overridable Sub EDIString_AddWindowPropertyBeginIdentifier(ByVal Window As AWindow, ByRef QAValues As EDIDictionary)

    End Sub

    Public Overridable Sub EDIString_AddWindowDimensionBeginIdentifier(ByVal Window As AWindow, ByRef QAValues As EDIDictionary)

    End Sub

    Public Overridable Sub EDIString_AddSubUnitBeginIdentifier(ByVal Window As AWindow, ByRef QAValues As EDIDictionary)

    End Sub

    Public Overridable Sub EDIString_AddGrilleAppBeginIdentifier(ByVal GrilleApp As AGrilleApp, ByRef QAValues As EDIDictionary)

    End Sub

    Public Overridable Sub EDIString_AddGrillePatternBeginIdentifier(ByVal Glass As Glass, ByRef QAValues As EDIDictionary)

    End Sub

    Public Overridable Sub EDIString_AddGrilleQuestionsBeginIdentifier(ByVal GrilleQuestionGroup As GrilleQuestionGroup, ByRef QAValues As EDIDictionary)

    End Sub

    Public Overridable Sub EDIString_AddWrappingBeginIdentifier(ByVal Common As AVSACommon, ByRef QAValues As EDIDictionary)

    End Sub

    Public Overridable Sub EDIString_AddMullBeginIdentifier(ByVal Mull As Mull, ByRef QAValues As EDIDictionary)

    End Sub

#End Region

#End Region


#Region "Get Values"

    ''' <summary>
    ''' Scans every window, and wherever a Remake_StdPK group exists copies its answers onto the
    ''' common object. IsRemake becomes True only for "yes" in any case ("Yes", "YES") and False for
    ''' any other answer. There is no early exit, so a later window with the group overwrites values
    ''' taken from an earlier one.
    ''' </summary>
    Private Sub GetRemakeAndOrigOrderNumberAnswers(ByVal sourceCommon As AVSACommon)
        'Find the remake question in the screening window and populate
        'the CheckOutData's IsRemake property accordingly
        Dim sourceWindow As AWindow
        Dim remakeQG As QuestionGroup
        Dim remakeQ As Question
        Dim origOrderNumberQ As Question

        For Each sourceWindow In sourceCommon.Windows
            remakeQG = sourceWindow.QuestionGroups("Remake_StdPK")

            If Not remakeQG Is Nothing Then
                remakeQ = remakeQG.Questions("Remake_StdPK")
                origOrderNumberQ = remakeQG.Questions("OriginalOrderNumber_StdPK")

                If Not remakeQ Is Nothing Then
                    sourceCommon.IsRemake = If(remakeQ.CurrentStringValue.ToLower = "yes", True, False)
                End If
                If Not origOrderNumberQ Is Nothing Then
                    sourceCommon.OriginalOrderNumber = origOrderNumberQ.CurrentStringValue
                End If
            End If
        Next
    End Sub

    'Note that this only gets called on the scrn window
    Private Sub GetRoomLocationAnswer(ByVal sourceCommon As AVSACommon)
        ' Groups are scanned in order within each window. A visible Custom_RoomLocation_StdPK
        ' answer is taken, and Exit For leaves only that window's group loop, so later windows are
        ' still scanned. Otherwise a RoomLocation_StdPK answer is taken with no visibility check.
        ' Later finds overwrite earlier ones, so a later window can replace even a custom answer.
        Dim CustomRoomLoc As Question
        Dim StdRoomLoc As Question

        'Get the started in question set
        Dim wnd As AWindow

        For Each wnd In sourceCommon.Windows
            For Each qg As QuestionGroup In wnd.QuestionGroups
                If Not qg Is Nothing Then
                    CustomRoomLoc = qg.Questions("Custom_RoomLocation_StdPK")

                    'Is it a question and is it visible
                    If Not CustomRoomLoc Is Nothing AndAlso CustomRoomLoc.Visible Then
                        sourceCommon.CommentRoomField = CustomRoomLoc.CurrentStringValue
                        Exit For
                    Else 'We didn't have a custom room location question, so test for the standard room location question...
                        StdRoomLoc = qg.Questions("RoomLocation_StdPK")

                        'Is it a question
                        If Not StdRoomLoc Is Nothing Then
                            sourceCommon.CommentRoomField = StdRoomLoc.CurrentStringValue
                        End If
                    End If
                End If
            Next
        Next

    End Sub

#End Region

#Region "Classes"

    Partial Class Description

#Region "Member Variables"
        Private m_bIsLineItemDescription As Boolean
        Private m_lstSections As DescriptionSectionList
        Private m_bIsFullDescription As Boolean
        Private m_lstRestrictedUnits As List(Of AWindow)
        Private m_lstRestrictedWindowsets As List(Of AWindowset)
        Private m_lstRestrictedWrappings As List(Of AVSAWrapping)
        Private m_iLineFeedsBetweenSections As Integer

        Private m_lstOverallTable As List(Of PKDataAccess.AttributeRecord)
        Private m_lstSectionTable As List(Of PKDataAccess.AttributeRecord)
        Private m_lstItemsTable As List(Of PKDataAccess.AttributeRecord)
        Private m_lstConditionsTable As List(Of PKDataAccess.AttributeRecord)
        Private m_bShowSectionHeaders As Boolean
        Private m_bAllEndLines As Boolean
        Private m_sSectionDelimeter As String
        Private m_iLineLimit As Integer
#End Region

#Region "Properties"
        Public Property Name() As String
            Get
                Return m_sName
            End Get
            Set(ByVal Value As String)
                m_sName = Value
            End Set

        End Property

        Public Property Text() As String
            Get
                Return m_sText
            End Get
            Set(ByVal Value As String)
                m_sText = Value
            End Set
        End Property
        Public Property IsLineItemDescription() As Boolean
            Get
                Return m_bIsLineItemDescription
            End Get
            Set(ByVal Value As Boolean)
                m_bIsLineItemDescription = Value

            End Set
        End Property

        ''' <summary>
        ''' Read-only, so the full-description flag can only be changed from inside Description.
        ''' </summary>
        Public ReadOnly Property IsFullDescription() As Boolean
            Get
                Return m_bIsFullDescription
            End Get
        End Property

        ''' <summary>
        ''' The restricted lists are stored and returned by reference, so a caller that changes a
        ''' list it passed in or got back changes what Description holds.
        ''' </summary>
        Public Property RestrictedUnits() As List(Of AWindow)
            Get
                Return m_lstRestrictedUnits
            End Get
            Set(ByVal Value As List(Of AWindow))
                m_lstRestrictedUnits = Value
            End Set
        End Property
        Public Property RestrictedWindowsets() As List(Of AWindowset)
            Get
                Return m_lstRestrictedWindowsets
            End Get
            Set(ByVal Value As List(Of AWindowset))
                m_lstRestrictedWindowsets = Value
            End Set
        End Property
        Public Property RestrictedWrappings() As List(Of AVSAWrapping)
            Get
                Return m_lstRestrictedWrappings
            End Get
            Set(ByVal Value As List(Of AVSAWrapping))
                m_lstRestrictedWrappings = Value
            End Set
        End Property

#End Region
    End Class
#End Region

End Class
