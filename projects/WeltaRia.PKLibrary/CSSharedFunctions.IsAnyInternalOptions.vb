' Answers two questions about a configured unit: whether any visible selection in its windows,
' mulls or grille settings carries the internal help icon path in MilenixInternalQAIconURL, and
' which category code to store on Common. IsAnyInternalOptions walks its sources in a fixed order
' and returns True at the first hit, so a later source is read only when every earlier one found
' nothing. SetCommonCategoryCode reads backend answer values from the first window of Common and
' picks one category through a chain of checks whose order sets precedence. It writes the result
' to Common.CategoryCode as its last step.
Imports TormeVex
Imports System.Collections.Generic

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary
    ''' <summary>
    ''' Compared with = and &lt;&gt; against InfoLinkIconURL and HelpImage values, so a path whose
    ''' text differs in any way does not count as internal.
    ''' </summary>
    Public Const MilenixInternalQAIconURL As String = "QA\Milenix\Images\General\InternalIcon.jpg"


    ''' <summary>
    ''' Checks if all options on either the 1st questiongroup or layout qtns or
    ''' dimensions contain internal help icons.
    ''' </summary>
    ''' <param name="Common">The common we are checking you</param>
    ''' <param name="oWindow">The window to use for the check.</param>
    ''' <returns>true if there's at least one option with internal help icon in 
    ''' the 1st questiongroup or layout qtns or dimensions.</returns>
    Private Shared Function IsAnyInternalOptions(ByVal Common As VSACommon, ByVal oWindow As AWindow) As Boolean

        ' Groups to check for options containing internal help icon.
        '     - first question group (W1)
        '     - layout questions     
        '     - dimensions          
        '     - 2nd, 3rd questiongroup, groups, dimensions, groups
        '     - mulls
        ' If there's at least one option containing internal help icon, return true
        Dim oWrapping As AVSAWrapping
        ' The wrapping may be Nothing; then only the first question group check is skipped, and
        ' the later sources are still examined.
        oWrapping = oWindow.ParentWrapping()

        'first question group
        If oWrapping IsNot Nothing Then
            ' Is compares object identity, so the wrapping's question groups are checked only when
            ' oWindow is the very first window held by Common.
            If oWindow Is Common.Windows.Item(0) Then
                For Each oQG As QuestionGroup In oWrapping.QuestionGroups
                    For Each oQuestion As Question In oQG.Questions
                        ' AndAlso makes the Nothing test on CurrentAnswer run before its members
                        ' are read; the question must be visible, have at least one visible
                        ' answer, and have a visible current answer with the internal icon.
                        If oQuestion.Visible AndAlso oQuestion.VisibleAnswerCount > 0 AndAlso Not oQuestion.CurrentAnswer Is Nothing AndAlso
                         oQuestion.CurrentAnswer.Visible AndAlso oQuestion.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oQuestion.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then
                            ' A question counts only if its current answer is internal and at
                            ' least one visible answer is not; e.g. visible answers A (internal,
                            ' current) and B (no icon) set the flag on B and return True, while A
                            ' and B both internal leave the flag False and move on.
                            Dim hasNoInternalAnswer As Boolean = False
                            For Each ans As Answer In oQuestion.GetVisibleAnswers()
                                If ans.InfoLinkIconURL Is Nothing OrElse ans.InfoLinkIconURL <> MilenixInternalQAIconURL Then
                                    hasNoInternalAnswer = True
                                    Exit For
                                End If
                            Next
                            If hasNoInternalAnswer Then
                                Return True
                            Else
                                ' The answer loop has already ended here, so Continue For moves
                                ' the question loop to its next question.
                                Continue For
                            End If
                        End If
                    Next
                Next
            End If
        End If

        'layout qtns and dimensions
        Dim oWindowset As Windowset = oWindow.ParentWindowset
        ' With no windowset, both the layout question and the dimension checks are skipped.
        If oWindowset IsNot Nothing Then
            For Each oQuestion As Question In oWindowset.LayoutQuestions
                ' Layout questions use a looser rule than question groups: an internal current
                ' answer alone returns True, with no scan of the other answers.
                If oQuestion.Visible AndAlso oQuestion.VisibleAnswerCount > 0 AndAlso Not oQuestion.CurrentAnswer Is Nothing AndAlso
                oQuestion.CurrentAnswer.Visible AndAlso oQuestion.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oQuestion.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then
                    Return True
                End If
            Next

            ' Dimensions have no visible answer count test; a visible dimension whose visible
            ' current answer is internal is enough.
            For Each oDimension As Dimension In oWindowset.Dimensions
                If oDimension.Visible AndAlso Not oDimension.CurrentAnswer Is Nothing AndAlso
                oDimension.CurrentAnswer.Visible AndAlso oDimension.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oDimension.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then
                    Return True
                End If
            Next
        End If

        'mulls for this unit
        Dim allMullsList As MullList = New MullList
        ' Gathering all four sides into one list fixes the check order as left, right, top, then
        ' bottom mulls.
        allMullsList.AddRange(oWindow.LeftMulls)
        allMullsList.AddRange(oWindow.RightMulls)
        allMullsList.AddRange(oWindow.TopMulls)
        allMullsList.AddRange(oWindow.BottomMulls)

        For Each tMull As Mull In allMullsList
            ' For the mull itself the icon is read from the selected option's HelpImage rather
            ' than from an InfoLinkIconURL.
            If Not tMull.SelectedMullOption Is Nothing AndAlso _
            tMull.SelectedMullOption.Visible AndAlso tMull.SelectedMullOption.HelpImage IsNot Nothing AndAlso tMull.SelectedMullOption.HelpImage = MilenixInternalQAIconURL Then
                Return True
            Else
                ' The selected option's questions follow the same rule as question group
                ' questions: internal current answer plus at least one non-internal visible
                ' answer.
                If Not tMull.SelectedMullOption Is Nothing Then 'if no option is selected, it will go the next mull
                    For Each oQuestion As ExtensibleMullQuestion In tMull.QuestionsForSelectedOption
                        If oQuestion.Visible AndAlso oQuestion.VisibleAnswerCount > 0 AndAlso Not oQuestion.CurrentAnswer Is Nothing AndAlso
                        oQuestion.CurrentAnswer.Visible AndAlso oQuestion.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oQuestion.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then
                            Dim hasNoInternalAnswer As Boolean = False
                            For Each ans As ExtensibleMullAnswer In oQuestion.GetVisibleAnswers()
                                If ans.InfoLinkIconURL Is Nothing OrElse ans.InfoLinkIconURL <> MilenixInternalQAIconURL Then
                                    hasNoInternalAnswer = True
                                    Exit For
                                End If
                            Next
                            If hasNoInternalAnswer Then
                                Return True
                            Else
                                Continue For
                            End If
                        End If
                    Next
                End If
            End If
        Next

        'second, third and all questiongroup
        Dim unitWindows As List(Of AWindow) = CommonConstants.FindSubUnits(oWindow, "")
        ' Each window returned by FindSubUnits gets the question group rule and then the dimension
        ' rule used above, in that order, before the next window is read.
        For Each oWin As AWindow In unitWindows
            For Each oQG As QuestionGroup In oWin.QuestionGroups
                For Each oQuestion As Question In oQG.Questions
                    If oQuestion.Visible AndAlso oQuestion.VisibleAnswerCount > 0 AndAlso Not oQuestion.CurrentAnswer Is Nothing AndAlso
                    oQuestion.CurrentAnswer.Visible AndAlso oQuestion.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oQuestion.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then
                        Dim hasNoInternalAnswer As Boolean = False
                        For Each ans As Answer In oQuestion.GetVisibleAnswers()
                            If ans.InfoLinkIconURL Is Nothing OrElse ans.InfoLinkIconURL <> MilenixInternalQAIconURL Then
                                hasNoInternalAnswer = True
                                Exit For
                            End If
                        Next
                        If hasNoInternalAnswer Then
                            Return True
                        Else
                            Continue For
                        End If
                    End If
                Next
            Next
            '2nd, 3rd,... dimensions

            For Each oDimension As Dimension In oWin.Dimensions
                If oDimension.Visible AndAlso Not oDimension.CurrentAnswer Is Nothing AndAlso
                oDimension.CurrentAnswer.Visible AndAlso oDimension.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oDimension.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then
                    Return True
                End If
            Next

        Next

        'grille patterns
        Dim oGApp As AGrilleApp = oWindow.Grilleapp
        Dim oGPattern As AGrillePattern = oWindow.Grillepattern
        Dim oQGrille As GrilleQuestionGroup = oWindow.GrilleQuestionGroup
        ' All three grille objects must be present; if any is Nothing the whole grille section is
        ' skipped.
        If Not oGApp Is Nothing AndAlso Not oGPattern Is Nothing AndAlso Not oQGrille Is Nothing Then

            Dim qGrille As GrilleQuestion = oQGrille.GrilleTypeQuestion
            ' The grille type and grille pattern questions are judged by their own icon only, with
            ' no visibility or current answer test.
            If Not qGrille Is Nothing AndAlso Not qGrille.InfoLinkIconURL Is Nothing AndAlso qGrille.InfoLinkIconURL = MilenixInternalQAIconURL Then
                Return True
            End If

            Dim qGrillePattern As GrilleQuestion = oQGrille.GrillePatternQuestion
            If Not qGrillePattern Is Nothing AndAlso Not qGrillePattern.InfoLinkIconURL Is Nothing AndAlso qGrillePattern.InfoLinkIconURL = MilenixInternalQAIconURL Then
                Return True
            End If

            ' Grille app questions use the same rule as question group questions.
            For Each oQuestion As Question In oGApp.Questions
                If oQuestion.Visible AndAlso oQuestion.VisibleAnswerCount > 0 AndAlso Not oQuestion.CurrentAnswer Is Nothing AndAlso
                    oQuestion.CurrentAnswer.Visible AndAlso oQuestion.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oQuestion.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then
                    Dim hasNoInternalAnswer As Boolean = False
                    For Each ans As Answer In oQuestion.GetVisibleAnswers()
                        If ans.InfoLinkIconURL Is Nothing OrElse ans.InfoLinkIconURL <> MilenixInternalQAIconURL Then
                            hasNoInternalAnswer = True
                            Exit For
                        End If
                    Next
                    If hasNoInternalAnswer Then
                        Return True
                    Else
                        Continue For
                    End If
                End If
            Next
        End If

        ' Reached only when no source matched, which includes the case where every source was
        ' absent or empty.
        Return False
    End Function

    ''' <summary>
    ''' Always ends by assigning Common.CategoryCode, empty string included, so a value left from an
    ''' earlier call is replaced on every run that completes.
    ''' </summary>
    Public Shared Sub SetCommonCategoryCode(ByVal Common As VSACommon)

        ' Starts empty, so any branch or Select case that assigns nothing leaves the category as
        ' an empty string.
        Dim strCommonCategoryCode As String = ""
        Dim strCommonProductCode As String
        Dim strCommonComponentPartCode As String
        Dim strCommonComponentPartTypeCode As String

        Dim QMullHardWare As ExtensibleMullQuestion
        Dim QMullCovers As ExtensibleMullQuestion
        Dim QMullStiffener As ExtensibleMullQuestion
        Dim sMullStiffener As String

        Dim sResponse As String
        Dim oMull As Mull
        ' The sub mull group of the first window is used only by the Mull Kit case below.
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows.Item(0))

        strCommonProductCode = ""

        ' Field service units take their product code from the Replacement Item answer; all others
        ' use Unit Type.
        If CC_IsFieldService(Common.Windows.Item(0)) Then
            strCommonProductCode = GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Unit", "Replacement Item", True, "")
        Else
            strCommonProductCode = GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Unit", "Unit Type", True, "")
        End If

        strCommonComponentPartTypeCode = GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Unit", "Component Part", True, "")
        ' This value drives the Component Part Kit select below; when the Component Part Type
        ' answer is empty it falls back to Replacement Component Part Type.
        strCommonComponentPartCode = GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Unit", "Component Part Type", True, "")

        If strCommonComponentPartCode = "" Then
            strCommonComponentPartCode = GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Unit", "Replacement Component Part Type", True, "")
        End If

        ' Stand-alone glass forces the product code to Glass Only, which the Select below maps to
        ' an empty category; the order loose clause excludes glass, so glass reaches that Select
        ' unless an earlier check matched.
        If CC_IsStandAloneComponentPartsGlass(Common.Windows.Item(0)) Then strCommonProductCode = "Glass Only" 'glass
        sResponse = GetQuestionCurrentBackEndValue(Common.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit", True, "")

        ' The display unit check outranks every later check; any answer other than No, empty or
        ' Display Unit Only counts, e.g. Yes gives Display Unit.
        If Not sResponse = "No" And Not sResponse = "" And Not sResponse = "Display Unit Only" Then
            strCommonCategoryCode = "Display Unit"
        ElseIf CC_IsOtherMilenixItem(Common.Windows.Item(0)) Or CC_IsCustomUnit(Common.Windows.Item(0)) Then
            strCommonCategoryCode = "Other Milenix Item"
        ElseIf CC_IsStandAloneComponentPartsAluminumExtrusion(Common.Windows.Item(0)) Then
            ' Leaves the category empty and ends the chain, so the wood, vinyl and later checks
            ' are never reached for aluminum extrusions.
            strCommonCategoryCode = ""

        ElseIf CC_IsStandAloneComponentPartsWoodPart(Common.Windows.Item(0)) Then
            strCommonCategoryCode = "Wood Parts"

        ElseIf CC_IsStandAloneComponentPartsVinylExtrusion(Common.Windows.Item(0)) Then
            strCommonCategoryCode = "Vinyl Parts"

        ElseIf CC_IsLinealBulkParts(Common.Windows.Item(0)) Then
            strCommonCategoryCode = "Lineal Bulk Item"

        ElseIf CC_IsEvoOperatorKit(Common.Windows.Item(0)) Then
            strCommonCategoryCode = "Order Loose"
        ElseIf CC_IsOtherMilenixPart(Common.Windows.Item(0)) Or CC_IsByPartNumber(Common.Windows.Item(0)) Or CC_IsSpecialOrderItem(Common.Windows.Item(0)) Or CC_IsStandAloneComponentPartsPaintStain(Common.Windows.Item(0)) Or CC_IsPartsOnly(Common.Windows.Item(0)) Or (CC_IsStandAloneComponentParts(Common.Windows.Item(0)) And Not (CC_IsStandAloneComponentPartsGlass(Common.Windows.Item(0)) Or CC_IsStandAloneComponentPartsScreen(Common.Windows.Item(0)))) Then
            strCommonCategoryCode = "Order Loose"


            'WO#64975 --START
            Dim strActualPartOwner As String = "UNKNOWN"
            Dim strPartNumber As String = ""
            Dim DataTable_ItemMasterRecords As System.Data.DataTable

            ' Each level is tested for Nothing before the next is read; the part number is taken
            ' only from a visible Part Number question with a non-empty value.
            If Not Common.Windows.Item(0).QuestionGroups.Item("Component Parts") Is Nothing Then
                If Not Common.Windows.Item(0).QuestionGroups.Item("Component Parts").Questions.Item("Part Number") Is Nothing Then

                    If Common.Windows.Item(0).QuestionGroups.Item("Component Parts").Questions.Item("Part Number").Visible = True Then
                        If Common.Windows.Item(0).QuestionGroups.Item("Component Parts").Questions.Item("Part Number").CurrentStringValue <> "" Then
                            strPartNumber = Common.Windows.Item(0).QuestionGroups.Item("Component Parts").Questions.Item("Part Number").CurrentStringValue

                        End If
                    End If
                End If
            End If

            If strPartNumber <> "" Then
                'Get the OWNER for this part. 
                DataTable_ItemMasterRecords = BOM_GetFieldsFromItemMasters(Common.Windows.Item(0).LibraryObject, strPartNumber, New String() {"OwnerName"})
                If Not DataTable_ItemMasterRecords Is Nothing Then
                    For Each DataRow_ItemMasterRecord As System.Data.DataRow In DataTable_ItemMasterRecords.Rows
                        ' The first row whose OwnerName is neither Nothing, DBNull nor empty wins;
                        ' later rows are not read.
                        If Not DataRow_ItemMasterRecord Is Nothing AndAlso Not DataRow_ItemMasterRecord.Item("OwnerName") Is Nothing AndAlso Not IsDBNull(DataRow_ItemMasterRecord.Item("OwnerName")) Then
                            If DataRow_ItemMasterRecord.Item("OwnerName").Length > 0 Then
                                strActualPartOwner = DataRow_ItemMasterRecord.Item("OwnerName")
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
            ' A found owner name replaces Order Loose as the category; an owner literally named
            ' UNKNOWN cannot be told apart from no owner and leaves Order Loose.
            If strActualPartOwner <> "UNKNOWN" Then
                strCommonCategoryCode = strActualPartOwner
            End If
            'WO#64975 -- END

        Else
            ' Product codes not listed in this Select leave the category empty.
            Select Case strCommonProductCode

                Case "Frame Only", "Sash Only"
                    strCommonCategoryCode = ""

                Case "Mull Kit"
                    ' The first mull whose kit answer is Specify and that reaches a Yes answer
                    ' ends the loop: stiffener Yes exits with an empty category, stiffener
                    ' hardware Yes gives Mull Hardware, cover Yes exits empty; mulls with no such
                    ' Yes pass on to the next.
                    For Each oMull In oSMG.Mulls

                        QMullHardWare = oMull.QuestionsForSelectedOption().Item("Include Mull Kit For This Mull")
                        If Not QMullHardWare Is Nothing AndAlso QMullHardWare.Visible Then
                            If Not QMullHardWare.CurrentAnswer Is Nothing AndAlso QMullHardWare.CurrentAnswer.Visible Then
                                If QMullHardWare.CurrentAnswerBackendName = "Specify" Then

                                    sMullStiffener = ""
                                    QMullStiffener = oMull.QuestionsForSelectedOption().Item("Include Steel Stiffener")
                                    If Not QMullStiffener Is Nothing AndAlso QMullStiffener.Visible Then
                                        If Not QMullStiffener.CurrentAnswer Is Nothing AndAlso QMullStiffener.CurrentAnswer.Visible Then
                                            If QMullStiffener.CurrentAnswerBackendName = "Yes" Then
                                                Exit For
                                            End If
                                        End If
                                    End If

                                    ' QMullHardWare is reused here for the stiffener hardware
                                    ' question, so the kit question's reference is no longer held.
                                    QMullHardWare = oMull.QuestionsForSelectedOption().Item("Include Steel Stiffener Hardware")
                                    If Not QMullHardWare Is Nothing AndAlso QMullHardWare.Visible Then
                                        If Not QMullHardWare.CurrentAnswer Is Nothing AndAlso QMullHardWare.CurrentAnswer.Visible Then
                                            If QMullHardWare.CurrentAnswerBackendName = "Yes" Then
                                                strCommonCategoryCode = "Mull Hardware"

                                                Exit For
                                            End If
                                        End If
                                    End If

                                    QMullCovers = oMull.QuestionsForSelectedOption().Item("Include Mull Casing/Cover")
                                    If Not QMullCovers Is Nothing AndAlso QMullCovers.Visible Then
                                        If Not QMullCovers.CurrentAnswer Is Nothing AndAlso QMullCovers.CurrentAnswer.Visible Then
                                            If QMullCovers.CurrentAnswerBackendName = "Yes" Then
                                                Exit For
                                            End If
                                        End If
                                    End If


                                End If
                            End If
                        End If
                    Next
                Case "Screen Only"
                    strCommonCategoryCode = "Screens"

                Case "Glass Only" 'glass
                    strCommonCategoryCode = "" 'changed from Glass to '' per 19669

                Case "Grille Only"
                    strCommonCategoryCode = "Wood Grilles"

                Case "Combination Only"
                    strCommonCategoryCode = "Combinations"

                Case "Jambliner Only"
                    strCommonCategoryCode = ""

                Case "Head / Sill Track Only"
                    strCommonCategoryCode = "Accessories"

                Case "Astragal Only"
                    'this is part of mull kit
                    strCommonCategoryCode = ""
                Case "Parts Only"
                    strCommonCategoryCode = "Box Hardware"
                Case "Component Part Kit"

                    ' Chooses by the part code read from Component Part Type or its replacement
                    ' fallback; part codes not listed leave the category empty.
                    Select Case strCommonComponentPartCode

                        Case "Glazing Bead", "Extension Jambs", "Stops", "Operator Cover", "Stops/Operator Cover"
                            strCommonCategoryCode = "Wood Parts"

                        Case "Saddle Only"
                            strCommonCategoryCode = "Accessories"

                        Case "PDL Kit"
                            strCommonCategoryCode = "Accessories"

                        Case "Exterior Casing/Accessories", "Interior Casing/Accessories", "ADA Ramp Kit"
                            strCommonCategoryCode = "Accessories"


                        Case "Weatherstrip"
                            strCommonCategoryCode = "Weatherstrip"

                        Case "Other Component", "Hardware"
                            strCommonCategoryCode = "Box Hardware"

                    End Select

            End Select

        End If

        ' The one write to Common on every path, whether a branch set a category or left it empty.
        Common.CategoryCode = strCommonCategoryCode

    End Sub

End Class
