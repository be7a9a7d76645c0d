' Filters the answers of two service questions on a window, Replacement Component Part Type and
' Replacement Component Part, down to what fits the unit being serviced. Each filter reads the
' source window's Unit answers, finds the mull group or unit those answers point to in the parent
' window group, and tests each candidate answer against that unit's windows. A part type is kept
' when FilterComponentPartTypeAnswers finds at least one Replacement Component Part answer that
' would survive for it. In most cases that check reuses FilterReplacementComponentPartAnswers,
' which the part filter calls directly. Both filters get group names from
' FilterComponentPart_GetGroupName and rows from the Attributes table with GroupID 292.
#Region "Imports"

Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Data

Imports ZALDETIA.Widgets
Imports WeltaRia
Imports TormeVex

#End Region

Partial Public Class WindowQuestionFiltering_Service
    Inherits WeltaRia.VSAPKLibrary

#Region "Class-Level Variables"

	''''''''' *** Class-Level Variables *** '''''''''
	' NONE

#End Region

#Region "Methods"

	''''''''' *** Methods *** '''''''''

	Private Sub FilterReplacementComponentPartType(ByVal SourceWindow As AWindow, ByRef oReplacementComponentPartType As Question)

        If oReplacementComponentPartType Is Nothing Then Exit Sub

        ' Despite its name, this holds the For Which Mull Group answer. It is read later with CInt
        ' as a 1-based count of distinct sub mull groups, so any non-empty value must be numeric.
        Dim strUnitType As String = _
            GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "For Which Mull Group")
        Dim strReplacementItem As String = _
            GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item")
        Dim strComponentPartType As String = _
            GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part Type")
        Dim IsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
        Dim IsVivante As Boolean = CC_IsVivante(SourceWindow)
        Dim IsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)

        Dim bIsInternal As Boolean = CC_IsUserOnDevServer(SourceWindow)
        Dim IsVinyl As Boolean = CC_IsVinyl(SourceWindow)

        ' The question is changed only for field service when the Replacement Item is a component
        ' part kit or parts. In every other case its visibility and answers are left exactly as
        ' they were.
        If CC_IsFieldService(SourceWindow) And _
        (strReplacementItem = "Component Part Kit" Or strReplacementItem = "Parts") Then
            oReplacementComponentPartType.Visible = True
            oReplacementComponentPartType.ShowAllAnswers()

            ' For Vivante, every answer is hidden and only PDL Kit is shown again, if it exists.
            ' When PDL Kit is missing, the list is empty at this point.
            If IsVivante Then
                'Filter out all answers except PDL Kit
                oReplacementComponentPartType.HideAllAnswers()
                If oReplacementComponentPartType.Answers("PDL Kit") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("PDL Kit").Visible = True
            End If

            ' This runs after the Vivante step, so for internal non-vinyl users these answers are
            ' shown again even when the unit is Vivante. Each lookup is guarded so that names
            ' missing from the answer list are skipped.
            If Not IsVinyl And bIsInternal Then
                If oReplacementComponentPartType.Answers("Door Handle Sets") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Door Handle Sets").Visible = True
                If oReplacementComponentPartType.Answers("Door Hinges") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Door Hinges").Visible = True
                If oReplacementComponentPartType.Answers("Door Locking Hardware") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Door Locking Hardware").Visible = True
                If oReplacementComponentPartType.Answers("Door Strikes") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Door Strikes").Visible = True
                If oReplacementComponentPartType.Answers("Window Operating Hardware") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Window Operating Hardware").Visible = True
                If oReplacementComponentPartType.Answers("Door Weatherstrip") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Door Weatherstrip").Visible = True
                If oReplacementComponentPartType.Answers("Window Weatherstrip") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Window Weatherstrip").Visible = True
                If oReplacementComponentPartType.Answers("Wood Part") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Wood Part").Visible = True
                If oReplacementComponentPartType.Answers("Other Part") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Other Part").Visible = True
                If oReplacementComponentPartType.Answers("Paint/Stain") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Paint/Stain").Visible = True
                If oReplacementComponentPartType.Answers("Aluminum Extrusion") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Aluminum Extrusion").Visible = True
                If oReplacementComponentPartType.Answers("Screen") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Screen").Visible = True
                If oReplacementComponentPartType.Answers("Glass") IsNot Nothing Then _
                    oReplacementComponentPartType.Answers("Glass").Visible = True
            End If

            ' An empty mull group choice returns here, which also skips the LockServiceQuestions
            ' call at the end.
            If strUnitType = "" Then Exit Sub

            'If The original Component Part Replacement Item was Parts, and the Component Part Type was not selected
            '		then assume that parts of all types can be used to replace the original parts
            Dim bDone As Boolean = False
            Dim UnitCount As Object
            ' WList gathers the windows of every sub mull group already counted. A mull group
            ' whose first window belongs to one of those windows is not counted a second time.
            Dim WList As WindowList
            WList = New WindowList
            UnitCount = 0
            Dim MullGroup As MullWindowGroups
            Dim SMG As MullHelpers.SubMullGroup
            Dim isAdded As Boolean

            ' Example: groups G1, G2 and G3, where G2's first window is in G1's sub mull group. G1
            ' makes UnitCount 1, G2 adds nothing, and G3 makes it 2, so a choice of "2" picks G3.
            ' Because the count does not change on a skipped group, a skipped group can never
            ' match.
            For Each MullGroup In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups
                SMG = MullHelpers.GetSMGFromWindow(MullGroup.Windows(0))
                isAdded = False
                For Each oW As AWindow In WList
                    If oW Is MullGroup.Windows(0) Then isAdded = True
                Next

                If Not isAdded Then
                    UnitCount += 1
                    WList.AddRange(SMG.WIDs)
                End If

                ' The loop stops after the first match, so later groups that were already counted
                ' are not checked again. Each pass only hides answers and never shows them.
                If UnitCount = CInt(strUnitType) Then
                    ' An answer stays visible only if at least one window of the chosen sub mull
                    ' group accepts it. This pass only hides answers, so answers hidden by the
                    ' earlier steps stay hidden.
                    For Each oA As Answer In oReplacementComponentPartType.Answers
                        Dim bFound As Boolean = False
                        For Each w As Window In SMG.WIDs
                            If FilterComponentPartTypeAnswers(w, SMG, oA.BackendName) Then
                                bFound = True
                            End If
                            If bFound Then Exit For
                        Next
                        If Not bFound Then
                            oA.Visible = False
                        End If
                    Next
                    bDone = True
                End If
                If bDone Then Exit For

            Next
            ' The question is locked even when no mull group reached the chosen count and nothing
            ' was filtered.
            LockServiceQuestions(SourceWindow, "Unit", oReplacementComponentPartType.BackendName)


        End If


	End Sub

	''' <summary>
	''' Returns True when the candidate part type can serve window oW. A window whose own Component
	''' Part Type is answered must match it exactly. Otherwise the type must pass the extension jamb
	''' check, where it applies, and at least one Replacement Component Part answer must be
	''' available for it. When the function reaches its end without a Return, VB returns the default
	''' False.
	''' </summary>
	Private Function FilterComponentPartTypeAnswers(ByRef oW As AWindow, ByRef oSMG As MullHelpers.SubMullGroup, ByVal strReplacementComponentPartType As String) As Boolean
		' Check to see if the ReplacementComponentPartType question's answer's applicable option group contains the current answer
        Dim SourceComponentPartType As String = _
            GetQuestionCurrentBackEndValue(oW, "Unit", "Component Part Type")
        ' An answered Component Part Type on the window decides the result alone, and none of the
        ' lookups below run.
        If SourceComponentPartType <> "" Then
            If SourceComponentPartType = strReplacementComponentPartType Then
                Return True
            Else
                Return False
            End If
        End If

        ' Only Extension Jambs has code here. Every other listed type, and any type not listed,
        ' falls straight through to the group lookup.
        Select Case strReplacementComponentPartType
            Case "Hardware"
            Case "Exterior Casing/Accessories"
            Case "Interior Casing/Accessories"
            Case "Extension Jambs"
                'Make sure the window's jamb size will work with the extension jamb size
                Dim oC As VSAWrapping = CType(oW.ParentWrapping, VSAWrapping)
                Dim JambSize As String = ""
                Dim ExtJambSize As String = ""
                If oC IsNot Nothing Then
                    JambSize = GetQuestionCurrentBackEndValue(oC, "Casing-Jambs-Trim", "Jamb Base", False)
                    ExtJambSize = GetQuestionCurrentBackEndValue(oC, "Casing-Jambs-Trim", "Jamb Depth", True)
                End If
                ' If either jamb value is empty, the type is rejected. Otherwise both values pass
                ' through Frac2Num, and the jamb depth must be strictly larger than the jamb base,
                ' so equal values are also rejected.
                If Not (JambSize = "" Or ExtJambSize = "") Then
                    Dim nJambSize As Single = CommonConstants.Frac2Num(JambSize)
                    Dim nExtJambSize As Single = CommonConstants.Frac2Num(ExtJambSize)
                    If Not (nExtJambSize > nJambSize) Then
                        Return False 'The extension jambs are not large enough for the window's jambs
                    End If
                Else
                    Return False
                End If
            Case "Weatherstrip"
            Case "Glazing Bead"
            Case "Saddle Only"
            Case "Door Handle Sets"
            Case "Door Hinges"
            Case "Door Locking Hardware"
            Case "Door Strikes"
            Case "Window Operating Hardware"
            Case "Door Weatherstrip"
            Case "Window Weatherstrip"
            Case "Wood Part"
            Case "Other Part"
        End Select

        Dim bFound As Boolean = False
        ' The same parameter array is used for both calls. Only its fourth element changes, from
        ' "" to "Service", so group and group2 are the two answers of
        ' FilterComponentPart_GetGroupName.
        Dim paramters As Object() = New Object() {oW, oSMG, strReplacementComponentPartType, ""}
        Dim group As String = LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", _
                                                                      "FilterComponentPart_GetGroupName", paramters)
        paramters(3) = "Service"
        Dim group2 As String = LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", _
                                                                       "FilterComponentPart_GetGroupName", paramters)
        Dim TargetQuestion As Question = oW.QuestionGroups("Unit").Questions("Replacement Component Part")
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Unit Type")
        Dim strSubUnitType As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Sub Unit Type")
        Dim strComponentPart As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Component Part")
        Dim strUT As Object = strReplacementComponentPartType
        Dim strSUT As Object = strSubUnitType

        ' For stand-alone component parts, both group names are forced to the fixed window or door
        ' path, and sub unit type and component part become "-". This always sends the code into
        ' the CONFIG/COMPONENTS branch below.
        If CC_IsStandAloneComponentParts(oW) Then
            If CC_IsWindow(oW) Then
                group = "CONFIG/COMPONENTS/WINDOW"
                group2 = group
                strSubUnitType = "-"
                strComponentPart = "-"
            Else
                group = "CONFIG/COMPONENTS/DOOR"
                group2 = group
                strSubUnitType = "-"
                strComponentPart = "-"
            End If
        End If

        ' Leaving here returns the default False, so a missing group or target question rejects
        ' the type.
        If group = "" Or TargetQuestion Is Nothing Then Exit Function

        Dim SQL As String
        ' Single quotes are doubled before the values are placed inside the quoted SQL literals.
        SQL = "SELECT Attr3, AttrValue FROM Attributes WHERE "
        SQL &= "Attr1 = '" & Replace(group, "'", "''") & "'"
        SQL &= " AND Attr2 = '" & Replace(strReplacementComponentPartType, "'", "''") & "'"
        SQL &= " AND GroupID = 292"

        Dim ListDataTable As DataTable = Nothing
        Dim dr As DataRow = Nothing
        FillAttributeDataset(SQL, ListDataTable)
        ' Group names without the CONFIG/COMPONENTS/ prefix test the Replacement Component Part
        ' answers against the loaded rows. Prefixed names use the attribute 292 lookup instead.
        If Not group2.Contains("CONFIG/COMPONENTS/") Then
            For Each oA As Answer In TargetQuestion.Answers
                If FilterReplacementComponentPartAnswers _
                    (oW, ListDataTable, dr, oA, group2, strUnitType, strSubUnitType, strComponentPart) Then
                    bFound = True
                    Exit For
                End If
            Next
        Else
            ' The lookup uses group2, the candidate type and "-" as the sub unit. A result of
            ' "True" counts as a match.
            strSUT = "-"
            Dim pk200Value As String
            For Each oA As Answer In TargetQuestion.Answers
                pk200Value = CommonConstants.PK_LookupAttribute(oW, "292", _
                                                           group2, strUT, strSUT)
                If pk200Value = "True" Then
                    bFound = True
                    Exit For
                End If
            Next


        End If

        ' When nothing matched, the function ends without a Return and so yields False.
        If bFound Then Return True


    End Function

	''' <summary>
	''' The filter runs only when the chosen mull group, unit, replacement part type and the source
	''' window's own short designation are all present. It acts on the first window whose short
	''' designation equals that of the chosen unit.
	''' </summary>
	Private Sub FilterReplacementComponentPart(ByVal SourceWindow As AWindow, ByRef oReplacementComponentPart As Question)
		' Narrow down the available replacement component parts based on what is selected in the
		' Unit Type, Component Part Type and Replacement Item questions.

        If oReplacementComponentPart Is Nothing Then Exit Sub

        Dim strUnitType As String = _
            GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strSubUnitType As String = _
            GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")
        Dim strComponentPartType As String = _
            GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part Type")
        Dim strComponentPart As String = _
            GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part")
        Dim strReplacementItem As String = _
            GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item")
        Dim strReplacementComponentPartType As String = _
            GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Component Part Type")
        Dim strMullGroup As String = _
            GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "For Which Mull Group")
        Dim strUnit As String = _
            GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "For Which Unit")
        Dim IsStandAloneComponentPart As Boolean = CC_IsStandAloneComponentParts(SourceWindow)
        Dim IsByPartNumber As Boolean = CC_IsByPartNumber(SourceWindow)

        ' Stand-alone component parts and by-part-number entries leave the question untouched.
        If IsStandAloneComponentPart Or IsByPartNumber Then Exit Sub

        ' Example: mull group "3" with unit "2" gives "3.2". Mull group "3" with no unit gives
        ' "3.", which becomes "3.1".
        Dim strSourceUnitDesignation As String = strMullGroup & "." & strUnit
        If strSourceUnitDesignation.EndsWith(".") Then strSourceUnitDesignation &= "1" ' For stand-alone
        Dim strWorkOrderNumber As String = CustomString("ReturnUnitDesignation_Short", Nothing, SourceWindow)

        Dim bDone As Boolean = False
        ' Here strWorkOrderNumber is the source window's own designation. Inside the loop it is
        ' reused for each candidate window's designation.
        If Not strSourceUnitDesignation.Contains(".") Or strSourceUnitDesignation = "" Or _
           strWorkOrderNumber = "" Or strMullGroup = "" Or strReplacementComponentPartType = "" Then Exit Sub

        ' Every window in every mull group of the parent window group is scanned until its
        ' ReturnUnitDesignation_Short equals the target designation.
        For Each MullGroup As MullWindowGroups In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups
            For Each W As Window In MullGroup.Windows
                strWorkOrderNumber = CustomString("ReturnUnitDesignation_Short", Nothing, W)
                If strSourceUnitDesignation = strWorkOrderNumber Then
                    bDone = True
                    'Using the Component Part work unit, figure out the proper group for the new component part type that
                    'has already been selected for this unit
                    Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(CType(W, AWindow))
                    Dim paramters As Object() = New Object() {W, SMG, strReplacementComponentPartType, ""}
                    Dim group As String = CType(LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", _
                                                                                        "FilterComponentPart_GetGroupName", paramters), String)
                    paramters(3) = "Service"
                    Dim group2 As String = CType(LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", _
                                                                                         "FilterComponentPart_GetGroupName", paramters), String)
                    ' bDone is already True at this point, so leaving the inner loop also ends the
                    ' outer loop, and the question is left unchanged.
                    If group = "" Then
                        Exit For
                    End If
                    'Unhide answers provided the targetquestion is actually hidden
                    oReplacementComponentPart.Visible = True
                    ' All answers are hidden first and then only the passing ones are shown, so
                    ' answers left visible by an earlier run do not carry over.
                    oReplacementComponentPart.HideAllAnswers()

                    'Obtain the list of possible answers for the given new component part type
                    Dim SQL As String
                    SQL = "SELECT Attr3, AttrValue FROM Attributes WHERE "
                    SQL &= "Attr1 = '" & Replace(group, "'", "''") & "'"
                    SQL &= " AND Attr2 = '" & Replace(strReplacementComponentPartType, "'", "''") & "'"
                    SQL &= " AND GroupID = 292"

                    Dim ListDataTable As DataTable = Nothing
                    Dim dr As DataRow = Nothing
                    FillAttributeDataset(SQL, ListDataTable)

                    For Each oA As Answer In oReplacementComponentPart.Answers
                        Dim bOK As Boolean = FilterReplacementComponentPartAnswers _
                            (W, ListDataTable, dr, oA, group2, strUnitType, strSubUnitType, strComponentPart)
                        If bOK Then
                            oA.Visible = True
                        End If
                    Next

                    ' The question is locked only when at least one answer passed. Otherwise the
                    ' whole question is hidden.
                    If oReplacementComponentPart.VisibleAnswerCount > 0 Then
                        LockServiceQuestions(SourceWindow, "Unit", oReplacementComponentPart.BackendName)

                    Else
                        oReplacementComponentPart.Visible = False
                    End If
                    Exit For
                End If
            Next
            If bDone Then Exit For
        Next

    End Sub

    ''' <summary>
    ''' Returns True when answer oA fits window oW. The decision comes from the loaded Attributes
    ''' rows for the answer, and then from attribute 291 availability for the unit type. The oDR
    ''' argument only serves as the loop variable, so its incoming value is ignored.
    ''' </summary>
    Private Function FilterReplacementComponentPartAnswers _
        (ByVal oW As AWindow, ByVal oDT As DataTable, ByVal oDR As DataRow, ByRef oA As Answer, _
         ByVal strGroup As String, ByVal strUnitType As String, ByVal strSubUnitType As String, ByVal strComponentPart As String) As Boolean
        Dim bOK As Boolean = False
        'Check to see if the answer's backend value is found in the data table provided
        'If the start of the backend value line is the same as the answer, then it was found
        If strComponentPart = oA.BackendName Then
            ' The part already chosen as Component Part is always accepted, and both the table
            ' check and the 291 check are skipped.
            bOK = True
        ElseIf True Then
            ' Only rows whose Attr3 equals the answer's backend name count. A row passes when its
            ' AttrValue is "True", or when it is an option group expression that fully matches.
            ' Rows with any other value are ignored.
            For Each oDR In oDT.Rows
                If oDR("Attr3").ToString = oA.BackendName Then
                    Dim strOptionGroup As String = oDR("AttrValue").ToString
                    If strOptionGroup = "True" Then
                        bOK = True
                        Exit For
                    ElseIf strOptionGroup.Contains("::") Then
                        ' Expressions are joined by "{}", and each one is Section::Question or
                        ' Section::Question::Value. Example: "Unit::Q1::A{}Casing-Jambs-Trim::Q2"
                        ' has a 3-part term and a 2-part term, and every term must match.
                        Dim oGroups() As String = Split(strOptionGroup, "{}")
                        Dim bEntireGroupMatch As Boolean = True
                        For Each strGroupExpression As String In oGroups
                            Dim oValues() As String = Split(strGroupExpression, "::")
                            ' A 2-part term needs a non-empty answer. A 3-part term needs a
                            ' non-empty answer equal to its third value. Any other part count
                            ' fails the whole group.
                            If oValues.Length = 2 Or oValues.Length = 3 Then
                                Dim strValue As String = ""
                                If oValues(0) = "Casing-Jambs-Trim" Then
                                    ' Terms for the Casing-Jambs-Trim section read their answer
                                    ' from the window's parent wrapping, not from the window
                                    ' itself.
                                    Dim oC As VSAWrapping = CType(oW.ParentWrapping, VSAWrapping)
                                    strValue = _
                                        GetQuestionCurrentBackEndValue(oC, oValues(0), oValues(1), True)
                                Else
                                    strValue = GetQuestionCurrentBackEndValue(oW, oValues(0), oValues(1), True)
                                End If
                                If strValue <> "" Then
                                    Dim strValueAvailable As String
                                    ' When attribute 293 reports "True" for the current answer,
                                    ' the value is cleared and treated as unset. In that case both
                                    ' 2-part and 3-part terms fail.
                                    strValueAvailable = CommonConstants.PK_LookupAttribute(oW, "293", strValue, oValues(0), oValues(1))
                                    If strValueAvailable = "True" Then
                                        strValue = ""
                                    End If
                                End If
                                If oValues.Length = 2 And strValue = "" Then
                                    ' Write a routine if the answer was not selected, then we can always filter it out
                                    ' Otherwise continue
                                    bEntireGroupMatch = False
                                ElseIf oValues.Length = 3 And Not strValue = "" Then
                                    ' Write a routine in case the Backend Value for a specific answer choice is present
                                    ' also it needs to compare to the third value of the options list
                                    If strValue <> oValues(2) Then
                                        bEntireGroupMatch = False
                                    End If
                                ElseIf Not oValues.Length = 2 Then
                                    ' If the expression is neither 2 or 3, no match and filter the answer out
                                    bEntireGroupMatch = False
                                End If
                            Else
                                bEntireGroupMatch = False
                            End If
                        Next
                        If bEntireGroupMatch Then
                            bOK = True
                            Exit For
                        End If
                    End If
                End If
            Next

            ' If all answer groups are successfully by the current iteration of the of the question's answer's option groups
            ' this answer will be available in the new question

            If bOK And strUnitType <> "Complete Unit" Then
                'Now filter by Component Part or Sub Unit Type.
                Dim Key As String = "-"
                ' The key is the component part for component part kits, and the sub unit type for
                ' other unit types. It falls back to "-" when that value is empty.
                If strUnitType = "Component Part Kit" And strComponentPart <> "" Then
                    Key = strComponentPart
                ElseIf strUnitType <> "Component Part Kit" And strSubUnitType <> "" Then
                    Key = strSubUnitType
                End If
                ' The wildcard is tried first, then the specific key. Example: unit type
                ' "Component Part Kit" with component part "X" tries "Component Part Kit::*Any*"
                ' and then "Component Part Kit::X". The answer survives only if either lookup
                ' returns "True".
                Dim pk200Value As String = _
                    CommonConstants.PK_LookupAttribute(oW, _
                                                       "291", _
                                                       strGroup, oA.BackendName, strUnitType & "::*Any*")
                If pk200Value <> "True" Then
                    pk200Value = CommonConstants.PK_LookupAttribute(oW, _
                                                                    "291", _
                                                                    strGroup, oA.BackendName, _
                                                                    strUnitType & "::" & Key)
                End If
                If pk200Value <> "True" Then bOK = False
                'Unit Type, plus Sub Unit Type, plus Unit Item
                'Unit Type, plus Unit Item

            End If
        End If

        ' The result is False when no row matched, when the 291 lookups failed, or when the
        ' current component part is not this answer and nothing else accepted it.
        Return bOK

    End Function

#End Region

End Class
