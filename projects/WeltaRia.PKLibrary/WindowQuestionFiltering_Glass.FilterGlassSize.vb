' Filters the glass-related questions of a window (Glass Size, Caming Color and the fiberglass
' glass questions) from its current unit answers, call dimensions and rows of the Attributes
' table. It also copies one question's answer between paired corner units. Each filter reads
' back-end answer values through CSSharedFunctions, maps the call width onto a lookup width, runs
' one or two Attributes queries through FillAttributeDataset, and then shows or hides answers and
' questions. Where two queries are chained, the first query's rows become an OR list in the second
' query's WHERE clause. Every filter ends by calling ValidateCurrentQuestion on the questions it
' touched, after its last visibility change, and answer and dimension values are passed through
' EscapeSqlLiteral before they are concatenated into query text.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports TormeVex.CommonConstants
Imports TormeVex.ProjectConstants
Imports TormeVex.LanguageRes
Imports WeltaRia
Imports WeltaRia.CommonDataLayer
Imports WeltaRia.PKLibrary.PKCalcs_Sizing_Mull
Imports ZALDETIA.Languages
Imports System.Data.SqlClient
Imports System.Environment

Partial Public Class WindowQuestionFiltering_Glass
    Inherits VSAPKLibrary

#Region "Glass Size question filter"
    ''' <summary>
    ''' Sets which Glass Size answers are visible. For fiberglass, or any sash material containing
    ''' "Steel", it resolves a lookup width and height and then takes one of three paths: the
    ''' bCgImyQ case, the new-panel case driven by group 359 rows, or a two-step lookup through
    ''' groups 143 and 144. A final rule for custom styles and astragal-only units applies to every
    ''' sash material.
    ''' </summary>
    Private Sub FilterGlassSize(ByVal SourceWindow As Window)

        ' Everything below works on this question, so the method stops at once when the Glass
        ' group has no Glass Size question.
        Dim GlassSize As Question = SourceWindow.QuestionGroups("Glass").Questions("Glass Size")
        If GlassSize Is Nothing Then Exit Sub
        'This function is to filter Glass Size question based on Frame Width and Height.

        Dim strWindowHeight As String = ""
        ' Both stay "" when the matching dimension or its current answer is missing, and that ""
        ' then flows into the lookups unchanged.
        Dim strWindowWidth As String = ""

        Dim curAns As Answer
        Dim strAns As String

        Dim PanelType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        Dim PanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
        Dim PanelKType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Type", True, "")
        Dim PanelwithGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel with Glass", True, "")
        Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim ComponentPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part Type", True, "")
        Dim Vintage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")

        ' IsNew and bCgImyQ choose the branch below; bCgImyQ is tested first, so it wins when both
        ' are True.
        Dim IsNew As Boolean = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
        Dim bCgImyQ As Boolean = CSSharedFunctions.CC_IsCGImyQ(SourceWindow)

        'Filtering for fiberglass and steel
        If PanelType = "Fiberglass" Or PanelType.Contains("Steel") Then
            Dim tDimension As Dimension
            tDimension = SourceWindow.Dimensions("Call Width")
            If tDimension IsNot Nothing AndAlso tDimension.CurrentAnswer IsNot Nothing Then
                strWindowWidth = tDimension.CurrentAnswer.DisplayName
            End If

            tDimension = SourceWindow.Dimensions("Call Height")
            If tDimension IsNot Nothing AndAlso tDimension.CurrentAnswer IsNot Nothing Then
                strWindowHeight = tDimension.CurrentAnswer.DisplayName
            End If

            ' Listed call widths are replaced by the narrower width the attribute rows are keyed
            ' on, so a "5-4" call width is looked up as "2-8"; any other width, including "", is
            ' used as it is.
            Select Case strWindowWidth
                Case "5-0"    'If call Width is 5-0 then use 2-6 width system
                    strWindowWidth = "2-6"
                Case "5-4"    'If call Width is 5-4 then use 2-8 width system
                    strWindowWidth = "2-8"
                Case "5-8"    'If call Width is 5-8 then use 2-10 width system
                    strWindowWidth = "2-10"
                Case "6-0"    'If call Width is 6-0 then use 3-0 width system
                    strWindowWidth = "3-0"
            End Select

            '-------------------------------------------------------------------------------------------------
            If strWindowHeight = "Custom" Then
                'Filtering glass size by custom heights
                Dim nTempSysHeight As Single = 999.0    'Initialize to big number
                ' For a "Custom" call height, the nearest standard height at or above the actual
                ' height replaces it. Each visible Call Height answer's HelpDescription is
                ' stripped of "BSH" and double quotes and read with Frac2Num; the smallest value
                ' not below SourceWindow.Height wins, with nTempSysHeight holding the best so far.
                ' For a height of 79.5 with answers reading 80 and 96, the 80 answer's display
                ' name is used; if none qualifies, or all are 999 or more, the height stays
                ' "Custom".
                For Each curAns In SourceWindow.Dimensions("Call Height").Answers
                    If curAns.Visible Then
                        strAns = curAns.HelpDescription
                        strAns = Replace(strAns, "BSH", "")
                        strAns = Replace(strAns, """", "")
                        If strAns <> "" _
                        AndAlso Frac2Num(strAns) >= SourceWindow.Height _
                        AndAlso Frac2Num(strAns) < nTempSysHeight _
                        Then
                            strWindowHeight = curAns.DisplayName
                            nTempSysHeight = Frac2Num(strAns)
                        End If
                    End If
                Next

            End If

            '--------------------------------------------------------------------------------------
            'Copy CC Product Engine's CGI-MyQ exception logic ---------------------------------------
            '--------------------------------------------------------------------------------------
            If bCgImyQ Then
                'Per email 8/12/2014:
                ' Go with Milenix recommendation. 
                ' Controls will need to adjust to allow 6-8 fixed, single and both doors as well as a 8-foot change to the 8-0.  The fix is again, display additional glass size of 21 11/16"x36" and "21 11/16""x52" for just the CGI MyQ Door type.  
                GlassSize.Visible = True
                ' The question is shown with every answer hidden, and only one answer is turned
                ' back on: the x 36 size for a 6-8 height and the x 52 size for 8-0. Any other
                ' height leaves the question visible with no visible answer.
                GlassSize.HideAllAnswers()
                If strWindowHeight = "6-8" Then
                    GlassSize.Answers.SetVisible(True, "Milenix Glass 21 11/16"" x 36""")
                ElseIf strWindowHeight = "8-0" Then
                    GlassSize.Answers.SetVisible(True, "Milenix Glass 21 11/16"" x 52""")
                End If

            ElseIf IsNew Then
                'Webstats 5585
                'New K Door
                Dim myDataSet As DataTable = Nothing
                Dim myAttribRow As DataRow = Nothing
                ' Rows of group 359 are matched by substring: Attr2 must contain both the width
                ' and the Panel Type value, Attr3 must contain the height and start with the Panel
                ' with Glass value, and AttrValue must start with the Panel Style value followed
                ' by "::". Only Attr3 is read back.
                Dim myFilterQuery As String = "SELECT Attr3 FROM Attributes WHERE "

                myFilterQuery &= "Attr2 like '%" & EscapeSqlLiteral(strWindowWidth) & "%'"
                myFilterQuery &= "AND Attr2 like '%" & EscapeSqlLiteral(PanelKType) & "%'"
                myFilterQuery &= "AND Attr3 like '%" & EscapeSqlLiteral(strWindowHeight) & "%'"
                myFilterQuery &= "AND Attr3 like '" & EscapeSqlLiteral(PanelwithGlass) & "%'"
                myFilterQuery &= "AND AttrValue like '" & EscapeSqlLiteral(PanelStyle) & "::%'"
                myFilterQuery &= " AND GroupID = 359"

                ' The loop below reads myDataSet.Rows directly, so it depends on
                ' FillAttributeDataset having filled the table passed in.
                FillAttributeDataset(myFilterQuery, myDataSet)

                Dim currAnswer As Answer
                Dim tempcurrentanswer As String
                Dim tstr() As String

                GlassSize.Visible = True
                GlassSize.HideAllAnswers()
                ' An answer becomes visible when any row's Attr3, split on "::", has a trimmed
                ' second part equal to the answer's back-end name; for "x :: B" the answer named B
                ' is shown. Rows without "::" are skipped by the UBound check, and each answer
                ' scans every row.
                For Each currAnswer In GlassSize.Answers
                    For Each myAttribRow In myDataSet.Rows
                        tempcurrentanswer = myAttribRow("Attr3").ToString
                        tstr = Split(tempcurrentanswer, "::")
                        If UBound(tstr) >= 1 AndAlso Microsoft.VisualBasic.Trim(tstr(1)) = currAnswer.BackendName Then
                            currAnswer.Visible = True
                        End If
                    Next

                Next

                'Issue 3237 -- Webstats 4899
                'Add CC logic
                If PanelStyle = "10 (Flush Glazed)" And strWindowWidth = "3-0" And strWindowHeight = "8-0" Then
                    ' These hides run after the attribute pass, so they override it for a flush
                    ' glazed 3-0 x 8-0 unit. Complete Unit and Sash Only always lose the 22 x 80
                    ' answer; Glass Only loses the 22 x 80 answer unless Vintage is "Pre-#619", in
                    ' which case it loses the 26 x 80 answer instead. Other unit types keep the
                    ' attribute result.
                    If UnitType = "Complete Unit" Or UnitType = "Sash Only" Then
                        GlassSize.Answers.SetVisible(False, "Milenix Glass 22"" x 80""")
                    ElseIf UnitType = "Glass Only" Then
                        'webstats 6518, New K/P Doors- Flush Glazed 2/0 x 8'0"
                        If Not Vintage = "Pre-#619" Then
                            GlassSize.Answers.SetVisible(False, "Milenix Glass 22"" x 80""")
                        Else
                            'Webstats6701: New K Doors - 2'0" x 8'0" - Glass Option
                            GlassSize.Answers.SetVisible(False, "Milenix Glass 26"" x 80""")
                        End If
                    End If
                End If
                'Issue 3237 -- Webstats 4899 End

                'Issue 3381
                '2'2" and 2'6" x 5'4" Clear Glass questions do not display correct
                If Not GlassSize Is Nothing AndAlso Not GlassSize.CurrentAnswer Is Nothing Then
                    'Convert from non-frenched to frenched clear glass option if any
                    If GlassSize.CurrentAnswerBackendName = "Clear Glass White Blinds 22"" x 36""" _
                    AndAlso Not GlassSize.Answers("Low-E Glass White Blinds 22"" x 36""") Is Nothing Then
                        ' A current clear-glass-with-blinds answer is switched to its Low-E
                        ' counterpart of the same colour and size, but only when that counterpart
                        ' exists in the answer list. Each check rereads CurrentAnswerBackendName,
                        ' so after one switch the later checks no longer match; tan 22 x 80 is not
                        ' among the pairs.
                        GlassSize.CurrentAnswer = GlassSize.Answers("Low-E Glass White Blinds 22"" x 36""")

                    End If
                    If GlassSize.CurrentAnswerBackendName = "Clear Glass Tan Blinds 22"" x 36""" _
                    AndAlso Not GlassSize.Answers("Low-E Glass Tan Blinds 22"" x 36""") Is Nothing Then
                        GlassSize.CurrentAnswer = GlassSize.Answers("Low-E Glass Tan Blinds 22"" x 36""")

                    End If

                    If GlassSize.CurrentAnswerBackendName = "Clear Glass White Blinds 22"" x 64""" _
                    AndAlso Not GlassSize.Answers("Low-E Glass White Blinds 22"" x 64""") Is Nothing Then
                        GlassSize.CurrentAnswer = GlassSize.Answers("Low-E Glass White Blinds 22"" x 64""")

                    End If

                    If GlassSize.CurrentAnswerBackendName = "Clear Glass Tan Blinds 22"" x 64""" _
                    AndAlso Not GlassSize.Answers("Low-E Glass Tan Blinds 22"" x 64""") Is Nothing Then
                        GlassSize.CurrentAnswer = GlassSize.Answers("Low-E Glass Tan Blinds 22"" x 64""")
                    End If

                    If GlassSize.CurrentAnswerBackendName = "Clear Glass White Blinds 22"" x 80""" _
                    AndAlso Not GlassSize.Answers("Low-E Glass White Blinds 22"" x 80""") Is Nothing Then
                        GlassSize.CurrentAnswer = GlassSize.Answers("Low-E Glass White Blinds 22"" x 80""")
                    End If

                End If
                'Issue 3381 - End

            Else
                'Issue 3378
                'If there is no existing attrib filter on current panel style for Glass Size, load all related glass size to glass size question 
                Dim strDesc0 As String
                Dim strDesc1 As String

                ' Group 143 rows that match width, height, sash material and panel style exactly
                ' supply IDs. The second query then collects the AttrValue of group 144 rows whose
                ' Attr1 equals any of those IDs, and these values name the Glass Size answers to
                ' show.
                strDesc0 = "SELECT ID FROM Attributes WHERE "
                strDesc0 += "Attr1 = '" & EscapeSqlLiteral(strWindowWidth) & "'"
                strDesc0 += " AND Attr2 = '" & EscapeSqlLiteral(strWindowHeight) & "'"
                strDesc0 += " AND Attr3 = '" & EscapeSqlLiteral(PanelType) & "'"
                strDesc0 += " AND AttrValue = '" & EscapeSqlLiteral(PanelStyle) & "'"
                strDesc0 += " AND GroupID = 143"

                Dim tDataSet0 As System.Data.DataTable = Nothing
                Dim tDataRow0 As System.Data.DataRow = Nothing

                FillAttributeDataset(strDesc0, tDataSet0)

                strDesc0 = "SELECT AttrValue FROM Attributes WHERE"
                strDesc0 += " GroupID = 144"

                strDesc0 += " AND ("

                ' bFirstRow0 both puts " OR" before every condition after the first and records
                ' that at least one ID was found. With no group 143 rows the second query never
                ' runs and the answers are left exactly as they were, with nothing hidden.
                Dim bFirstRow0 As Boolean = False
                For Each tDataRow0 In tDataSet0.Rows
                    If bFirstRow0 Then strDesc0 += " OR"
                    ' The ID is upper-cased and wrapped in braces, unless it already contains one,
                    ' so it matches the text stored in Attr1; an ID abc becomes {ABC}.
                    strDesc1 = Strings.UCase(tDataRow0.Item("ID").ToString)
                    If Not strDesc1.Contains("{") Then strDesc1 = "{" & strDesc1 & "}"
                    strDesc0 += " Attr1 = '" & strDesc1 & "' "
                    bFirstRow0 = True
                Next

                If bFirstRow0 Then
                    strDesc0 += ")"
                    ' tDataSet0 is reused for the second result; the first result has already been
                    ' fully read and nothing reads it afterward.
                    FillAttributeDataset(strDesc0, tDataSet0)
                    If Not tDataSet0 Is Nothing AndAlso tDataSet0.Rows.Count > 0 Then
                        ' Answers are hidden only when the second query returned rows, so an empty
                        ' result keeps the previous visibility.
                        GlassSize.HideAllAnswers()
                        For Each tDataRow0 In tDataSet0.Rows
                            ' A row whose AttrValue names no answer is skipped by the Nothing
                            ' check below.
                            Dim TempAnswer0 As Answer = GlassSize.Answers.Item(tDataRow0.Item("AttrValue"))

                            If Not TempAnswer0 Is Nothing Then
                                TempAnswer0.Visible = True
                            End If
                        Next
                        If GlassSize.GetVisibleAnswers.Count = 1 Then
                            GlassSize.Visible = True
                        ElseIf GlassSize.GetVisibleAnswers.Count > 0 Then
                            GlassSize.Visible = False
                        End If

                    End If
                End If

            End If
        End If

        'General Filteration
        '-------------------
        'Do not show Glass Size for the following conditions:
        '1) Custom Panel Style
        '2) Unit Type = Astragal Only
        '3) Unit Type = Stationary Astragal Only
        If PanelStyle.Contains("Custom") Or UnitType = "Astragal Only" Or UnitType = "Stationary Astragal Only" Then
            ' This rule runs for every sash material and after all branches, so it overrides any
            ' visibility set above; "Custom" is matched anywhere in the Panel Style value.
            GlassSize.Visible = False
        End If

        ' Called last so that validation sees the final visibility of the question and its
        ' answers.
        ValidateCurrentQuestion(GlassSize, Nothing)   'EE-565

    End Sub
#End Region

#Region "Caming Color Question Filter"
    ''' <summary>
    ''' Filters Caming Color from the sash material, panel style, call size and glass size, and then
    ''' from the Decorative Glass Design category when Panel With Glass is Decorative.
    ''' </summary>
    Private Sub FilterCamingColor(ByVal SourceWindow As Window)
        'Purpose: filter the caming color question based on Decorative category,
        '         and for fiberglass by the attribute lookup of the current size, panel style and glass size

        Dim PanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        ' PanelStyle here holds the Sash Material answer and PanelTypeName holds the Panel Style
        ' answer, the reverse of how PanelType and PanelStyle are used in FilterGlassSize.
        Dim PanelTypeName As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
        Dim PanelWithGlassSelection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel With Glass", True, "")
        Dim CurrentDecorative As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Decorative Glass Design", True, "")
        ' GlassSize is the current back-end value of the Glass Size question as a string, not the
        ' Question object; it keys the group 145 query and the Oxford patina rule.
        Dim GlassSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Size", True, "")
        Dim CurrentWidth As String = ""
        Dim CurrentHeight As String = ""

        Dim IsNew As Boolean = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)

        Dim CamingColor As Question = SourceWindow.QuestionGroups("Glass").Questions("Caming Color")

        If CamingColor Is Nothing Then Exit Sub

        ' Only fiberglass without the new-panel flag uses the attribute lookup; other sash
        ' materials go straight to the Decorative check.
        If PanelStyle = "Fiberglass" And Not IsNew Then
            CamingColor.HideAllAnswers()
            '-------------------------------------------------------------------------------------------------
            Dim tDimension As Dimension
            tDimension = SourceWindow.Dimensions("Call Width")
            If tDimension IsNot Nothing AndAlso tDimension.CurrentAnswer IsNot Nothing Then
                CurrentWidth = tDimension.CurrentAnswer.DisplayName
            End If

            tDimension = SourceWindow.Dimensions("Call Height")
            If tDimension IsNot Nothing AndAlso tDimension.CurrentAnswer IsNot Nothing Then
                CurrentHeight = tDimension.CurrentAnswer.DisplayName
            End If

            ' Unlike FilterGlassSize, "5-8" is not mapped here and is looked up as given.
            Select Case CurrentWidth
                Case "5-0"
                    CurrentWidth = "2-6"
                Case "5-4"
                    CurrentWidth = "2-8"
                Case "6-0"
                    CurrentWidth = "3-0"
            End Select

            '1/9/2013 fogbugz case: webstats 4147, filter for glass size based on glasstype

            Dim myDataSet As DataTable = Nothing
            Dim myAttribRow As DataRow = Nothing
            Dim currvalue As String = ""
            ' Group 143 rows matching width, height, sash material and panel style give fldDesc
            ' values whose part before "::" is the glass type.
            Dim myFilterQuery As String = "SELECT fldDesc FROM Attributes WHERE "

            myFilterQuery &= "Attr1 = '" & EscapeSqlLiteral(CurrentWidth) & "'"
            myFilterQuery &= " AND Attr2 = '" & EscapeSqlLiteral(CurrentHeight) & "'"
            myFilterQuery &= " AND Attr3 = '" & EscapeSqlLiteral(PanelStyle) & "'"
            myFilterQuery &= " AND AttrValue = '" & EscapeSqlLiteral(PanelTypeName) & "'"
            myFilterQuery &= " AND GroupID = 143"

            FillAttributeDataset(myFilterQuery, myDataSet)

            ' Group 145 rows are kept when Attr3 equals the current glass size and Attr2 equals
            ' any of those glass types; their AttrValue names the caming colours to show.
            myFilterQuery = "SELECT AttrValue FROM Attributes WHERE"
            myFilterQuery &= " GroupID = 145"
            myFilterQuery &= " AND Attr3 = '" & EscapeSqlLiteral(GlassSize) & "'"
            myFilterQuery &= " AND ("

            ' Same flag pattern as in FilterGlassSize: " OR" goes before every condition after the
            ' first, and with no group 143 rows the second query is skipped.
            Dim bFirstRow As Boolean = False
            Dim tattrs() As String
            For Each myAttribRow In myDataSet.Rows
                If bFirstRow Then myFilterQuery &= " OR"
                currvalue = myAttribRow("fldDesc").ToString
                tattrs = Split(currvalue, "::")
                ' For a fldDesc of "T :: x" the added condition is Attr2 = 'T'.
                myFilterQuery &= " Attr2 = '" & EscapeSqlLiteral(Microsoft.VisualBasic.Trim(tattrs(0))) & "' "
                bFirstRow = True
            Next

            If bFirstRow Then
                myFilterQuery &= ")"
                FillAttributeDataset(myFilterQuery, myDataSet)

                If Not myDataSet Is Nothing AndAlso myDataSet.Rows.Count > 0 Then
                    For Each myAttribRow In myDataSet.Rows
                        Dim tCurrAnswer As Answer = CamingColor.Answers.Item(myAttribRow("AttrValue"))

                        If Not tCurrAnswer Is Nothing Then
                            tCurrAnswer.Visible = True
                        End If
                    Next

                    ' The question is made visible only when some answer matched; otherwise its
                    ' visibility is left as it was.
                    If CamingColor.GetVisibleAnswers.Count > 0 Then
                        CamingColor.Visible = True
                    End If
                End If
            End If
        End If

        ' Each Decorative category allows a fixed set of colours, which are set after every answer
        ' is hidden. A category not listed below leaves every answer hidden while the question is
        ' still made visible. Any Panel With Glass value other than "Decorative" hides the
        ' question.
        If PanelWithGlassSelection = "Decorative" Then
            'First disable/hide all answers in caming color list
            CamingColor.HideAllAnswers()

            'Then filter caming color based on current decorative category
            If CurrentDecorative = "Capella" Or _
                CurrentDecorative = "Martiel" Or _
                CurrentDecorative = "Heartland" Then
                'If decorative category = Capella, Martiel or Heartland, caming color could be patina only
                CamingColor.Answers("Patina").Visible = True
            ElseIf CurrentDecorative = "Catalina" Then
                'If decorative category = Catalina, caming color could be bronze vein wrought iron only
                CamingColor.Answers("Bronze Vein Wrought Iron").Visible = True
            ElseIf CurrentDecorative = "Harrison" Then
                'If decorative category = Harrison, caming color could be brass, nickel, or patina
                CamingColor.Answers("Brass").Visible = True
                CamingColor.Answers("Nickel").Visible = True
                CamingColor.Answers("Patina").Visible = True
            ElseIf CurrentDecorative = "Monterey" Then
                'If decorative category = Monterey, caming color could be patina or satin nickel 
                CamingColor.Answers("Patina").Visible = True
                CamingColor.Answers("Satin Nickel").Visible = True
            ElseIf CurrentDecorative = "Oxford" Then
                ' If decorative category = Oxford, caming color could be brass, nickel, or patina,
                CamingColor.Answers("Brass").Visible = True
                CamingColor.Answers("Nickel").Visible = True
                CamingColor.Answers("Patina").Visible = True
                ' patina is only available in the listed glass sizes
                If GlassSize = "" _
                    Or GlassSize.Contains("22"" x 36""") _
                    Or GlassSize.Contains("22"" x 64""") _
                    Or GlassSize.Contains("8"" x 36""") _
                    Or GlassSize.Contains("7"" x 64""") _
                    Or GlassSize.Contains("7"" x 18 1/2""") _
                    Then
                    'do nothing
                Else
                    ' Patina is kept for Oxford only when no glass size is chosen or the size
                    ' contains one of the listed sizes. The test is a substring match, so an 18" x
                    ' 36" size also keeps patina because it contains 8" x 36", and 27" x 64"
                    ' passes through 7" x 64".
                    CamingColor.Answers("Patina").Visible = False
                End If
            ElseIf CurrentDecorative = "Regency" Then
                'If decorative category = Regency, caming color could be brass or satin nickel
                CamingColor.Answers("Brass").Visible = True
                CamingColor.Answers("Satin Nickel").Visible = True
            ElseIf CurrentDecorative = "Solitude" Then
                'If decorative category = Solitude, caming color could be nickel
                CamingColor.Answers("Nickel").Visible = True
            End If

            'Is caming color available?
            CamingColor.Visible = True
        Else
            'Caming color not available
            CamingColor.Visible = False
        End If ' Check whether PanelWithglass = Decorative


        ' Applies after both stages, so a custom panel style always hides the question; the match
        ' is on the substring "Custom Panel Style".
        If PanelTypeName.Contains("Custom Panel Style") Then CamingColor.Visible = False

        ' Validation runs after the last visibility change.
        ValidateCurrentQuestion(CamingColor, Nothing)   'EE-565
    End Sub
#End Region

#Region "Special Glass for Fiberglass Question Filter"
    ''' <summary>
    ''' For fiberglass units without either panel flag, hides the Glass, Glass Spacer, High
    ''' Altitude, Neat+ coating and Glass Type questions unless the group 143 rows for the current
    ''' size and style include one of two glass type names.
    ''' </summary>
    Private Sub FilterSpecialGlass(ByVal SourceWindow As AWindow)
        ' Purpose: for fiberglass only, hide the glass questions unless the glass type
        '          is Cardinal Glass or Flush Glazed for the current size and panel style
        Dim tCurrentUnit As Window = SourceWindow
        Dim IsNew As Boolean
        Dim bCgImyQ As Boolean

        ' Unit answers and dimensions come from the topmost window reached through ParentWindow,
        ' while Glass Type, IsNew and bCgImyQ are taken from SourceWindow itself.
        Do While Not tCurrentUnit.ParentWindow Is Nothing
            tCurrentUnit = tCurrentUnit.ParentWindow
        Loop

        Dim PanelType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(tCurrentUnit, "Unit", "Sash Material", True, "")
        Dim PanelStyle As String
        Dim Width As String = ""
        Dim Height As String = ""
        Dim myDimension As Dimension

        Dim FiberglassGlassGroup As QuestionGroup
        Dim blnNameFound As Boolean

        Dim Glass As Question
        Dim GlassType As Question
        Dim GlassSpacer As Question
        Dim HighAltitude As Question
        Dim NeatCoating As Question
        Dim curDataRow As DataRow
        Dim tDs As DataTable
        Dim myFilter As String
        Dim strName() As String

        IsNew = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)

        '---------------------------------------------------------------------------------------------------------
        bCgImyQ = CSSharedFunctions.CC_IsCGImyQ(SourceWindow)

        FiberglassGlassGroup = tCurrentUnit.QuestionGroups("Glass")
        ' Without a Glass group on the top window there is nothing to filter.
        If FiberglassGlassGroup Is Nothing Then Exit Sub

        'Issue 3237 -- Webstats 4899
        'Add CC logic
        If PanelType = "Fiberglass" And Not IsNew And Not bCgImyQ Then
            PanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(tCurrentUnit, "Unit", "Panel Style", True, "")
            Width = ""
            Height = ""

            Glass = tCurrentUnit.QuestionGroups("Glass").Questions("Glass")
            GlassSpacer = tCurrentUnit.QuestionGroups("Glass").Questions("Glass Spacer")
            HighAltitude = tCurrentUnit.QuestionGroups("Glass").Questions("High Altitude")
            NeatCoating = tCurrentUnit.QuestionGroups("Glass").Questions("Glass Preserve / Neat+ Coating")
            GlassType = SourceWindow.QuestionGroups("Glass").Questions("Glass Type")

            myDimension = tCurrentUnit.Dimensions("Call Width")
            If myDimension IsNot Nothing AndAlso myDimension.CurrentAnswer IsNot Nothing Then
                Width = myDimension.CurrentAnswer.DisplayName
            End If

            myDimension = tCurrentUnit.Dimensions("Call Height")
            If myDimension IsNot Nothing AndAlso myDimension.CurrentAnswer IsNot Nothing Then
                Height = myDimension.CurrentAnswer.DisplayName
            End If

            Select Case Width
                Case "5-0"    'If call Width is 5-0 then use 2-6 width system
                    Width = "2-6"
                Case "5-4"    'If call Width is 5-4 then use 2-8 width system
                    Width = "2-8"
                Case "6-0"    'If call Width is 6-0 then use 3-0 width system
                    Width = "3-0"
            End Select

            '1/9/2013 Fogbugz case: webstats 4147, not to display glass size based on glass type

            myFilter = "SELECT fldDesc FROM Attributes WHERE "
            ' Same group 143 query as in FilterCamingColor, matched on the sash material read from
            ' the top window.
            myFilter &= "Attr1 = '" & EscapeSqlLiteral(Width) & "'"
            myFilter &= " AND Attr2 = '" & EscapeSqlLiteral(Height) & "'"
            myFilter &= " AND Attr3 = '" & EscapeSqlLiteral(PanelType) & "'"
            myFilter &= " AND AttrValue = '" & EscapeSqlLiteral(PanelStyle) & "'"
            myFilter &= " AND GroupID = 143"

            FillAttributeDataset(myFilter, tDs)
            blnNameFound = False
            ' blnNameFound becomes True when any row's trimmed part before "::" is one of the two
            ' accepted names. The loop does not stop early, and a result with no rows leaves the
            ' flag False.
            For Each curDataRow In tDs.Rows
                Dim currAnswer As String = curDataRow("fldDesc").ToString
                'now I have to split the answer
                strName = Split(currAnswer, "::")
                If Microsoft.VisualBasic.Trim(strName(0)) = "Cardinal Glass" Or _
                    Microsoft.VisualBasic.Trim(strName(0)) = "Flush Glazed" Then
                    blnNameFound = True
                End If
            Next

            ' When a name was found, visibility is not changed here and stays as other code set
            ' it; a missing question is skipped.
            If Not blnNameFound Then
                If Not Glass Is Nothing Then Glass.Visible = False
                If Not GlassSpacer Is Nothing Then GlassSpacer.Visible = False
                If Not HighAltitude Is Nothing Then HighAltitude.Visible = False
                If Not NeatCoating Is Nothing Then NeatCoating.Visible = False
                If Not GlassType Is Nothing Then GlassType.Visible = False
            End If

            ' Validation runs whether or not the questions were hidden; ValidateCurrentQuestion
            ' receives Nothing for Glass, Glass Spacer and High Altitude, and SourceWindow for the
            ' other two.
            ValidateCurrentQuestion(Glass, Nothing) 'EE-565
            ValidateCurrentQuestion(GlassSpacer, Nothing) 'EE-565
            ValidateCurrentQuestion(HighAltitude, Nothing) 'EE-565
            ValidateCurrentQuestion(NeatCoating, SourceWindow) 'EE-565
            ValidateCurrentQuestion(GlassType, SourceWindow)
        End If ' Check if panel is fiberglass

    End Sub
#End Region

    ''' <summary>
    ''' Copies the current answer of one question from the right-hand corner unit to the same
    ''' question on the left-hand corner unit, then locks the left copy. The copy always goes right
    ''' to left, whichever side SourceWindow is on, and both ByRef names are only read.
    ''' </summary>
    Private Sub SyncCornerUnitQA(ByVal SourceWindow As AWindow, ByRef strQuestionGroupName As String, ByRef strQuestionName As String)
        '4/24/2013: fix for corner unit glass tab not updated: Glass Size, Caming Color, Caming Design, Caming Corresponding, Plexiguard, etc based on current custom code
        If SourceWindow.SubUnitType = Nothing Then
            ' Runs only for windows with no SubUnitType whose configuration equals
            ' ProductConfigurations.A.
            If SourceWindow.ProductConfiguration = ProductConfigurations.A Then

                Dim blnFoundMyPairedCornerUnit As Boolean
                Dim blnCornerOnLeftSide As Boolean
                Dim blnCornerOnRightSide As Boolean

                blnCornerOnLeftSide = CSSharedFunctions.CC_IsCornerOnLeftSide(SourceWindow)
                blnCornerOnRightSide = CSSharedFunctions.CC_IsCornerOnRightSide(SourceWindow)

                ' A window flagged for neither side is left alone.
                If blnCornerOnLeftSide Or blnCornerOnRightSide Then
                    Dim categoryQuestion As Question
                    Dim tCategoryGroup As QuestionGroup

                    Dim SideWindowRight As AWindow = Nothing
                    Dim SideWindowLeft As AWindow = Nothing

                    If blnCornerOnRightSide Then
                        SideWindowRight = SourceWindow
                        ' The partner is the first window in the same windowset flagged for the
                        ' opposite side; if none is found, the method returns without changing
                        ' anything.
                        For Each tWindow As AWindow In SourceWindow.ParentWindowset.Windows
                            If CSSharedFunctions.CC_IsCornerOnLeftSide(tWindow) Then
                                SideWindowLeft = tWindow
                                blnFoundMyPairedCornerUnit = True
                                Exit For
                            End If
                        Next
                        If Not blnFoundMyPairedCornerUnit Then Exit Sub
                    ElseIf blnCornerOnLeftSide Then
                        SideWindowLeft = SourceWindow
                        For Each tWindow As AWindow In SourceWindow.ParentWindowset.Windows
                            If CSSharedFunctions.CC_IsCornerOnRightSide(tWindow) Then
                                SideWindowRight = tWindow
                                blnFoundMyPairedCornerUnit = True
                                Exit For
                            End If
                        Next

                        If Not blnFoundMyPairedCornerUnit Then Exit Sub
                    End If

                    ' Both sides are set on every path that reaches here, because a missing
                    ' partner returns above.
                    If Not SideWindowRight Is Nothing And Not SideWindowLeft Is Nothing Then
                        tCategoryGroup = SideWindowLeft.QuestionGroups(strQuestionGroupName)
                        If Not tCategoryGroup Is Nothing Then
                            categoryQuestion = tCategoryGroup.Questions(strQuestionName)
                            If Not categoryQuestion Is Nothing Then
                                ' The right unit's back-end value is copied only when it is not ""
                                ' and the left question has an answer with that name; the left
                                ' question is then locked with CommonLock.Modeler. Otherwise the
                                ' left question keeps its answer and lock state.
                                Dim strCurrentAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SideWindowRight, strQuestionGroupName, strQuestionName, False, "")
                                If strCurrentAnswer <> "" Then
                                    If Not categoryQuestion.Answers.Item(strCurrentAnswer) Is Nothing Then
                                        categoryQuestion.SetCurrentAnswer(strCurrentAnswer)
                                        categoryQuestion.Locked = True
                                        categoryQuestion.CommonLocked = CommonLock.Modeler
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal, so 2'6 becomes
    ''' 2''6. Nothing is returned as Nothing, which &amp; concatenation then adds as "".
    ''' </summary>
    Private Shared Function EscapeSqlLiteral(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

End Class
