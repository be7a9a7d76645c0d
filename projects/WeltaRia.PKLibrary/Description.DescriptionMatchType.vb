' Supplies the Description partial class with private record types for question/answer rows and
' question groups, comparers that give those records a multi-key order, and two description
' routines. GetLeadtime_ComponentParts reads answers from the first window of a VSACommon and, by
' category, builds a lead time from glass, screen, pick-part, extrusion or weatherstrip values,
' several of them looked up in BOM data tables or lead-time codes. Desc_GrilleBarLayout starts
' from the inherited grille layout text and appends extra grille options as a comma-separated
' list. The two routines share no state and each works only from its arguments and the lookups it
' calls.
Imports WeltaRia
Partial Public Class Description
    Inherits PKLibrary.NonCS_Description

#Region "Private Declarations"
    ''' <summary>
    ''' Members carry explicit values 0, 1 and 2, so their integer form counts up from one-way.
    ''' </summary>
    Private Enum DescriptionMatchType
        OneWay = 0
        TwoWay = 1
        ThreeWay = 2
    End Enum
    ''' <summary>
    ''' One question/answer row; every string field defaults to an empty string rather than Nothing,
    ''' so the comparer below starts from empty text for any field that was never set.
    ''' </summary>
    Private Class clsDescrQAInfoMilenix
        Public WindowIdentifier As String = ""
        Public ID1 As String = ""
        Public QuestionText As String = ""
        Public AnswerText As String = ""
        Public GroupName As String = ""
        Public SubUnitName As String = ""
        Public QASequence As String = ""
        Public Question As Question = Nothing
        Public MatchingRecords As String = ""
    End Class
    ''' <summary>
    ''' The group sequence is kept as a string so it may hold either a number or text; the group
    ''' comparer handles both.
    ''' </summary>
    Private Class clsDescrGroupInfoMilenix
        Public GroupName As String = ""
        Public GroupSequence As String = ""
    End Class

    ''' <summary>
    ''' Orders rows by GroupName, then WindowIdentifier, SubUnitName, QASequence, QuestionText,
    ''' AnswerText and finally ID1, moving to the next key only on a tie; every key is compared
    ''' case-insensitively except a QASequence pair that is numeric on both sides.
    ''' </summary>
    Private Class clsSortDescrQAInfoMilenix
        Implements Generic.IComparer(Of clsDescrQAInfoMilenix)
        Public Function Compare(ByVal QAInfo1 As clsDescrQAInfoMilenix, ByVal QAInfo2 As clsDescrQAInfoMilenix) _
            As Integer Implements Generic.IComparer(Of clsDescrQAInfoMilenix).Compare
            Dim iRC As Integer = 0
            'Sort on Group Name
            iRC = New CaseInsensitiveComparer().Compare(QAInfo1.GroupName, QAInfo2.GroupName)
            If iRC = 0 Then
                'Then sort on Window Identifier
                iRC = New CaseInsensitiveComparer().Compare(QAInfo1.WindowIdentifier, QAInfo2.WindowIdentifier)
                If iRC = 0 Then
                    'Then sort on SubUnitName
                    iRC = New CaseInsensitiveComparer().Compare(QAInfo1.SubUnitName, QAInfo2.SubUnitName)
                    If iRC = 0 Then
                        'Sort on Question Sequence
                        'First see if numeric and then compare
                        If (IsNumeric(QAInfo1.QASequence) And IsNumeric(QAInfo2.QASequence)) Then
                            ' Both sequences are compared as Single so that "9" sorts before "10";
                            ' a string compare would place "10" first. If either conversion
                            ' throws, the case-insensitive string compare is used instead.
                            Try
                                If CSng(QAInfo1.QASequence) < CSng(QAInfo2.QASequence) Then
                                    iRC = -1
                                ElseIf CSng(QAInfo1.QASequence) > CSng(QAInfo2.QASequence) Then
                                    iRC = 1
                                Else
                                    iRC = 0
                                End If
                            Catch
                                iRC = New CaseInsensitiveComparer().Compare(QAInfo1.QASequence, QAInfo2.QASequence)
                            End Try
                        Else
                            'Do a string sort
                            iRC = New CaseInsensitiveComparer().Compare(QAInfo1.QASequence, QAInfo2.QASequence)
                        End If

                        ' Only rows with equal sequences fall through to question text, answer
                        ' text and ID1.
                        If iRC = 0 Then
                            'Sort on Question Text
                            iRC = New CaseInsensitiveComparer().Compare(QAInfo1.QuestionText, QAInfo2.QuestionText)
                            If iRC = 0 Then
                                'Sort on Answer Text
                                iRC = New CaseInsensitiveComparer().Compare(QAInfo1.AnswerText, QAInfo2.AnswerText)
                                If iRC = 0 Then
                                    'Sort on First ID
                                    iRC = New CaseInsensitiveComparer().Compare(QAInfo1.ID1, QAInfo2.ID1)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Return iRC
        End Function ' Compare
    End Class ' clsSortDescrQAInfoMilenix
    ''' <summary>
    ''' Orders groups by GroupSequence first and uses GroupName only to break ties, e.g. sequences
    ''' "2" and "10" give -1 before names are looked at.
    ''' </summary>
    Private Class clsSortDescrGroupInfoMilenix
        Implements Generic.IComparer(Of clsDescrGroupInfoMilenix)
        Public Function Compare(ByVal GroupInfo1 As clsDescrGroupInfoMilenix, ByVal GroupInfo2 As clsDescrGroupInfoMilenix) _
            As Integer Implements Generic.IComparer(Of clsDescrGroupInfoMilenix).Compare
            Dim iOut As Integer = 0

            'Sort on Group Sequence if types are numeric
            If IsNumeric(GroupInfo1.GroupSequence) And IsNumeric(GroupInfo2.GroupSequence) Then
                ' Numeric comparison only when both sequences pass IsNumeric; a conversion failure
                ' falls back to the string compare.
                Try
                    If CSng(GroupInfo1.GroupSequence) < CSng(GroupInfo2.GroupSequence) Then
                        iOut = -1
                    ElseIf CSng(GroupInfo1.GroupSequence) > CSng(GroupInfo2.GroupSequence) Then
                        iOut = 1
                    Else
                        iOut = 0
                    End If
                Catch
                    iOut = New CaseInsensitiveComparer().Compare(GroupInfo1.GroupSequence, GroupInfo2.GroupSequence)
                End Try
            Else
                ' When either sequence is not numeric, e.g. "A" against "3", both are compared as
                ' text, so numeric and text sequences are ordered by the culture's character
                ' order.
                iOut = New CaseInsensitiveComparer().Compare(GroupInfo1.GroupSequence, GroupInfo2.GroupSequence)
            End If

            If iOut = 0 Then
                'Sort on Group
                iOut = New CaseInsensitiveComparer().Compare(GroupInfo1.GroupName, GroupInfo2.GroupName)
            End If

            Return iOut
        End Function ' Compare
    End Class ' clsSortDescrGroupInfoMilenix
#End Region

#Region "Description Functions in General Order"
    ''' <summary>
    ''' Returns 0 when the source has no windows, its first window is Nothing, or the category
    ''' matches no case; otherwise only the first window's answers are used.
    ''' </summary>
    Private Function GetLeadtime_ComponentParts(ByVal SourceCommon As VSACommon, ByVal strCategory As String) As Integer
        Dim LeadTime As Integer = 0
        Dim Window As AWindow = Nothing
        If (CType(SourceCommon.Windows, ArrayList).Count > 0) AndAlso (Not SourceCommon.Windows.Item(0) Is Nothing) Then
            Window = SourceCommon.Windows(0)
        End If
        If Not Window Is Nothing Then
            Select Case strCategory
                Case "Glass"
                    Dim TotalTime As Integer = 0
                    Dim GridTime As Integer = 2
                    Dim TempTime As Object = 0
                    Dim TempGlass As AWindow
                    ' Takes the largest purchase lead time among the glass subassemblies, not
                    ' their sum, then adds the fixed grid time; e.g. subassemblies at 3 and 5 give
                    ' 5 + 2 = 7.
                    For Each TempGlass In CSSharedFunctions.GetGlassSubAssemblies(Window)
                        TempTime = CSSharedFunctions.GetGlassLeadtimeValue(Window, TempGlass, "PurchaseLeadtime")
                        If TempTime > TotalTime Then
                            TotalTime = TempTime
                        End If
                    Next TempGlass
                    LeadTime = TotalTime + GridTime

                Case "Screen"
                    ' Screen lead time is the screen's own value plus one for the dock.
                    Dim intExtension As Integer = GetScreenLeadtimeValue(Window)
                    Dim intDock As Integer = 1
                    LeadTime = intExtension + intDock


                Case "Aluminum Extrusion"
                    '*** Based on the extrusion vendor ***
                    Dim strCompProfile As String = GetQuestionCurrentBackEndValue(Window, "Extrusion Component Parts", "Component Profile")
                    Dim strColor As String = GetQuestionCurrentBackEndValue(Window, "Extrusion Component Parts", "Color")
                    Dim strLength As String = GetQuestionCurrentBackEndValue(Window, "Extrusion Component Parts", "Length")
                    Dim dblLength As Single = 0
                    ' A length answer containing "Specify" means the typed Cut Length is used, but
                    ' only if that group and question exist and the question is visible; otherwise
                    ' the length stays 0.
                    If strLength.Contains("Specify") Then
                        If Not Window.QuestionGroups("Extrusion Component Parts") Is Nothing Then
                            If Not Window.QuestionGroups("Extrusion Component Parts").Questions("Cut Length") Is Nothing Then
                                If Window.QuestionGroups("Extrusion Component Parts").Questions("Cut Length").Visible = True Then
                                    dblLength = Window.QuestionGroups("Extrusion Component Parts").Questions("Cut Length").CurrentFloatValue
                                End If
                            End If
                        End If
                    Else
                        If IsNumeric(strLength) Then
                            dblLength = CSng(strLength)
                        End If
                        ' When the Frac2Num result is numeric it overrides the plain parse above,
                        ' so fractional answers still yield a length.
                        If IsNumeric(Frac2Num(strLength)) Then
                            dblLength = CSng(Frac2Num(strLength))
                        End If
                    End If
                    Dim strPart As String = ""
                    ' Keeps the code of the row with the smallest Length; the first row is always
                    ' taken because the split length starts at 0, e.g. rows of 144 and 96 leave
                    ' the 96 row's code.
                    Dim dtParts As DataTable = BOM_GetPaintedExtrusionPartNumber(CType(Me, VSAPKLibrary).LibraryObject, strCompProfile, strColor, dblLength)
                    Dim dblSplitLength As Single = 0
                    If Not dtParts Is Nothing Then
                        For Each dr As DataRow In dtParts.Rows
                            If Not dr Is Nothing Then
                                If (dblSplitLength = 0) Or (dr.Item("Length") < dblSplitLength) Then
                                    strPart = dr.Item("Code")
                                    dblSplitLength = dr.Item("Length")
                                End If
                            End If
                        Next
                    End If
                    Dim strPlanner As String = ""
                    ' The planner is read only for a found part; if several rows come back, the
                    ' last one's planner wins.
                    If strPart <> "" Then
                        dtParts = BOM_GetFieldsFromItemMasters(CType(Me, VSAPKLibrary).LibraryObject, strPart, New String() {"Planner"})
                        If Not dtParts Is Nothing Then
                            For Each dr As DataRow In dtParts.Rows
                                If Not dr Is Nothing Then
                                    If Not dr.Item("Planner") Is Nothing Then
                                        strPlanner = dr.Item("Planner").ToString
                                    End If
                                End If
                            Next
                            dtParts.Dispose()
                        End If
                    End If
                    ' No matching part, or a planner starting with "PTO", selects the
                    ' purchased-to-order lead-time code; any other planner selects the standard
                    ' aluminum extrusion code.
                    If (strPart = "") Or (strPlanner.StartsWith("PTO")) Then
                        LeadTime = CType(Me, VSAPKLibrary).DataAccess.GetLeadTimeCodeValue("Bradedor - Aluminum Extrusion Purchased To Order")
                    Else
                        LeadTime = CType(Me, VSAPKLibrary).DataAccess.GetLeadTimeCodeValue("Bradedor - Aluminum Extrusion")
                    End If

                Case "Pick Parts"
                    LeadTime = GetMilenixPartNumberLeadtimeValue(Window)

                ' Vinyl Extrusion reads the "Vinyl Extrusion Component Parts" group and
                ' Weatherstrip reads "Component Parts"; if the chosen group is missing, LeadTime
                ' stays 0.
                Case "Vinyl Extrusion", "Weatherstrip"
                    Dim compGroup As QuestionGroup = Nothing
                    If strCategory = "Aluminum Extrusion" Then
                        compGroup = Window.QuestionGroups("Extrusion Component Parts")
                    End If
                    If strCategory = "Vinyl Extrusion" Then
                        compGroup = Window.QuestionGroups("Vinyl Extrusion Component Parts")
                    End If
                    If strCategory = "Weatherstrip" Then
                        compGroup = Window.QuestionGroups("Component Parts")
                    End If

                    Dim partNumber As String = ""
                    Dim CompProfile As String = ""
                    Dim color As String = ""
                    Dim finishType As String = ""
                    Dim length As String = ""
                    Dim radius As String = ""
                    Dim cutLength As Single = 0

                    If Not compGroup Is Nothing Then
                        ' Only visible questions are read, and a later question overwrites an
                        ' earlier one, so whichever of "Length" or the cut-length questions comes
                        ' last sets cutLength. Component Profile keeps only the first
                        ' space-separated token, e.g. "V12 Sash Stop" gives "V12".
                        For Each Question As Question In compGroup.Questions.VisibleQuestions
                            Select Case Question.DisplayName
                                Case "Part Number"
                                    partNumber = Question.CurrentStringValue

                                Case "Component Profile", "Component Profile Entry"
                                    CompProfile = Split(Question.CurrentStringValue, " ")(0)

                                Case "Color"
                                    color = Question.CurrentStringValue

                                Case "Finish Type"
                                    finishType = Question.CurrentStringValue

                                Case "Length"
                                    length = Question.CurrentStringValue
                                    If length <> "Specify" AndAlso IsNumeric(length) Then
                                        cutLength = CSng(length)
                                    End If

                                Case "Specify Part Length (In Inches)", "Cut Length"
                                    cutLength = Question.CurrentFloatValue

                                Case "Radius"
                                    radius = Question.CurrentStringValue
                            End Select
                        Next
                        ' Without an explicit part number, the first painted extrusion row
                        ' supplies one; if none exists and no color was answered, the first
                        ' purchased part matching profile and length is used.
                        If partNumber = "" Then
                            Dim dtParts As DataTable = BOM_GetPaintedExtrusionPartNumber(CType(Me, VSAPKLibrary).LibraryObject, CompProfile, color, cutLength, 0)
                            If dtParts.Rows.Count > 0 Then
                                Dim dr As DataRow = dtParts.Rows(0)
                                partNumber = dr.Item("Code").ToString
                            ElseIf dtParts.Rows.Count = 0 And color = "" And (strCategory = "Vinyl Extrusion" Or strCategory = "Weatherstrip") Then
                                dtParts = BOM_GetPurchasedPartNumberByLength(CType(Me, VSAPKLibrary).LibraryObject, CompProfile, cutLength, 0)
                                If dtParts.Rows.Count > 0 Then
                                    Dim dr As DataRow = dtParts.Rows(0)
                                    partNumber = dr.Item("Code").ToString
                                End If
                            End If
                        End If
                        ' Vendor lead time starts at 2 and stays 2 if the item master returns no
                        ' row; a "PTO" planner takes the default vendor part's numeric LeadTime or
                        ' 2, and any other planner gives 1. With no part number these categories
                        ' get 1.
                        Dim CompVendorLeadtime As Integer = 2
                        If partNumber <> "" Then
                            Dim dt As DataTable = BOM_GetFieldsFromItemMasters(CType(Me, VSAPKLibrary).LibraryObject, partNumber, New String() {"Planner"})
                            If dt.Rows.Count > 0 Then
                                Dim dr As DataRow = dt.Rows(0)
                                If Not dr.Item("Planner") Is Nothing AndAlso dr.Item("Planner").ToString.StartsWith("PTO") Then
                                    Dim dtVendorPart As DataTable = BOM_GetDefaultVedorPartLocationFromItemMasters(CType(Me, VSAPKLibrary).LibraryObject, partNumber)
                                    Dim drVendorPart As DataRow = Nothing
                                    If dtVendorPart.Rows.Count > 0 Then drVendorPart = dtVendorPart.Rows(0)
                                    If Not drVendorPart Is Nothing AndAlso Not drVendorPart.Item("LeadTime") Is Nothing AndAlso Not IsDBNull(drVendorPart.Item("LeadTime")) AndAlso IsNumeric(drVendorPart.Item("LeadTime")) Then
                                        CompVendorLeadtime = CInt(drVendorPart.Item("LeadTime"))
                                    Else
                                        CompVendorLeadtime = 2
                                    End If
                                Else
                                    CompVendorLeadtime = 1
                                End If
                            End If
                        Else
                            If strCategory = "Aluminum Extrusion" Then
                                CompVendorLeadtime = GetPaintedAluminumExtrusionVendorLeadtimeValue(Window, color, finishType, "Purchased Leadtime")
                            Else
                                CompVendorLeadtime = 1
                            End If
                        End If
                        Dim ExtrusionVendorLeadTime As Integer
                        ' Only vinyl with finish "K-Kron2" adds two for the extrusion vendor.
                        If strCategory = "Vinyl Extrusion" And finishType = "K-Kron2" Then
                            ExtrusionVendorLeadTime = 2
                        Else
                            ExtrusionVendorLeadTime = 0
                        End If
                        Dim materialDeliveryDays As Integer = 1
                        ' Material delivery adds one only when the length answer is exactly
                        ' "Specify"; a fixed length, or no visible Length question (empty string),
                        ' adds nothing.
                        If length <> "Specify" Then
                            materialDeliveryDays = 0
                        End If
                        Dim custServiceDays As Integer = 1

                        ' Sum of the four parts, e.g. a PTO part with vendor lead time 5, length
                        ' "Specify" and K-Kron2 vinyl gives 5 + 1 + 1 + 2 = 9, while a non-PTO
                        ' weatherstrip of fixed length gives 1 + 0 + 1 + 0 = 2.
                        LeadTime = CompVendorLeadtime + materialDeliveryDays + custServiceDays + ExtrusionVendorLeadTime

                    End If
            End Select
        End If
        Return LeadTime
    End Function
    ''' ******************************************************************************
    ''' <summary>   Glass Bar layout for Stock Out  </summary>
    ''' <remarks>   
    ''' Overrides the NonCS function because Milenix decided that they want Grille Type </remarks>
    Public Overrides Function Desc_GrilleBarLayout(ByVal StandardBarLayout As String, ByVal oGlass As Glass, ByVal ow As Window, ByVal sourcecommon As VSACommon) As String
        ' Begins with the inherited layout text; when no glass is given, that text is returned
        ' unchanged.
        Dim OutputString As String = MyBase.Desc_GrilleBarLayout(StandardBarLayout, oGlass, ow, sourcecommon)

        If Not oGlass Is Nothing Then
            Dim Question As Question = oGlass.Questions("Bring Vertical Bars Through")
            If Not Question Is Nothing Then
                ' A question counts when it is visible or its common logic value is NotOnPath; any
                ' answer whose backend name is not "No" appends the question's display name, e.g.
                ' base "Colonial" becomes "Colonial, Bring Vertical Bars Through".
                If Question.Visible = True Or Question.CommonLogicValue = CommonLogicValues.NotOnPath Then
                    If Not Question.CurrentAnswer Is Nothing Then
                        If Not Question.CurrentAnswer.BackendName = "No" Then
                            ' The separator is added only after existing text, so an empty base
                            ' never gets a leading comma.
                            If Len(OutputString) > 0 Then OutputString = OutputString & ", "

                            OutputString = OutputString & Question.DisplayName
                        End If
                    End If
                End If
            End If
            ' Same rule for horizontal bars, appended after any vertical entry so the order in the
            ' output stays fixed.
            Question = oGlass.Questions("Bring Horizontal Bars Through")
            If Not Question Is Nothing Then
                If Question.Visible = True Or Question.CommonLogicValue = CommonLogicValues.NotOnPath Then
                    If Not Question.CurrentAnswer Is Nothing Then
                        If Not Question.CurrentAnswer.BackendName = "No" Then
                            If Len(OutputString) > 0 Then OutputString = OutputString & ", "

                            OutputString = OutputString & Question.DisplayName
                        End If
                    End If
                End If
            End If
            Question = oGlass.Questions("Grille Division Type")
            If Not Question Is Nothing Then
                If Question.Visible = True Or Question.CommonLogicValue = CommonLogicValues.NotOnPath Then
                    If Not Question.CurrentAnswer Is Nothing Then
                        ' Unlike the two bar questions, only the "Custom Specify" answer adds
                        ' text, and it uses the answer's display name rather than the question's.
                        Select Case Question.CurrentAnswer.BackendName
                            Case "Custom Specify"
                                If Len(OutputString) > 0 Then OutputString = OutputString & ", "

                                OutputString = OutputString & Question.CurrentAnswer.DisplayName
                            Case Else
                                'No other type of division is what MILENIX wants
                        End Select
                    End If
                End If
            End If

        End If
        ' The result is the base text followed by zero to three appended entries in vertical,
        ' horizontal, division order.
        Return OutputString
    End Function

#End Region

End Class
