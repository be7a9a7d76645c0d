#If Not TARGET_DB Then 'Access
imports System.Data.OleDb
Imports System.Data
Imports Microsoft.VisualBasic
Imports WeltaRia.Global.Global_AccessExtensionsMSAccess
#Else
Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.VisualBasic
Imports WeltaRia.Global.Global_AccessExtensionsMSSQL
#End If

Partial Public Class CalcLimitations
        Inherits GeneratedScript_CalcLimitations

        ''' <summary>
        ''' Adds at most one hard limitation per call, carrying the message of the first window that
        ''' fails. Later failures are not reported.
        ''' </summary>
        Private Sub ValidateQuoteNumberWindow(ByVal Common As WeltaRia.VSACommon, _
                                              ByVal strQuoteQuestionGroup As String, _
                                              ByVal strQuoteQuestion As String)
            '   This validates the quote question for the desired questiongroup and question based on eventvalue logic
            Dim addedWindowLimit As Boolean = False
            Dim hasError As Boolean = False
            Dim ques As WeltaRia.Question = Nothing
            Dim i As Integer = 0
            For i = 0 To Common.Windows.Count - 1 Step 1
                Dim err As String = ""

                '   SWS - 1388 - Part D
                '   Changing EventValue check to check Key-Door Panels field
                Dim bolIsKDoorPanels As Boolean = False
                bolIsKDoorPanels = CSSharedFunctions.CC_IsNewKDoorPanels(Common.Windows(i))
                Dim bolPerformValidation As Boolean = True
                ' For the vendor custom panel style quote question, only windows where
                ' CC_IsNewKDoorPanels is true are checked. Any other question is checked on every
                ' window.
                If Not bolIsKDoorPanels And _
                    strQuoteQuestionGroup = "Unit" And _
                    strQuoteQuestion = "Custom Panel Style Quote# from Vendor" Then
                    bolPerformValidation = False
                End If
                If bolPerformValidation Then
                    Dim qg As WeltaRia.QuestionGroup = Common.Windows(i).QuestionGroups.Item(strQuoteQuestionGroup)
                    If qg IsNot Nothing Then

                        Dim q As WeltaRia.Question = qg.Questions.Item(strQuoteQuestion)
                        ' Missing or hidden questions are not checked, so a quote number is
                        ' required only while the question is shown.
                        If q IsNot Nothing AndAlso q.Visible Then
                            Dim sQuoteNum As String = q.CurrentStringValue

                            If sQuoteNum = "" Then
                                err = "Quote# required for each " & strQuoteQuestion & " used."
                                ques = q
                            End If
                        End If
                    End If
                End If

                If err <> "" Then
                    hasError = True
                End If

                '   add limitation if we had error and not added limit to common
                If hasError And addedWindowLimit = False Then
                    '   no add if we add a hard limit
                    addedWindowLimit = True
                    Me.AddWindowLimitation_Hard(err, Common)
                End If
            Next i
        End Sub

        '   copy of quote validation
        Private Sub ValidateCustomProfileNumberWindow(ByVal common As WeltaRia.VSACommon, _
                                                      ByVal strCustomProfileQuestionGroup As String, _
                                                      ByVal strCustomProfileQuestion As String)
            '   This validates the Custom Profle Number for the desired questiongroup and question
            Dim addedWindowLimit As Boolean = False
            ' A null or empty value is not checked. A value that is given needs at least 4
            ' characters, all from 0-9 and upper-case A-Z without O, so lower-case letters fail.
            ' Only the first failing window is reported.
            Dim hasError As Boolean = False
            Dim ques As WeltaRia.Question = Nothing
            Dim i As Integer = 0
            For i = 0 To common.Windows.Count - 1 Step 1
                Dim err As String = ""

                Dim qg As WeltaRia.QuestionGroup = common.Windows(i).QuestionGroups.Item(strCustomProfileQuestionGroup)
                If qg IsNot Nothing Then

                    Dim q As WeltaRia.Question = qg.Questions.Item(strCustomProfileQuestion)
                    If q IsNot Nothing AndAlso q.Visible Then
                        Dim sCustomProfileNum As String = q.CurrentStringValue

                        If sCustomProfileNum IsNot Nothing Then
                            If sCustomProfileNum <> "" Then
                                If sCustomProfileNum.Length < 4 Then
                                    err = strCustomProfileQuestion & " must be 4 characters or greater."
                                Else
                                    'SWS-1003
                                    '   Remove O
                                    Dim strAcceptedVals As String = "1234567890ABCDEFGHIJKLMNPQRSTUVWXYZ"
                                    Dim v As String
                                    ' The scan stops at the first character outside the list, e.g.
                                    ' "12o4" fails on the lower-case o.
                                    For Each v In sCustomProfileNum
                                        If Not strAcceptedVals.Contains(v) Then
                                            err = "Only numbers 0-9 and letters A-Z (except O) are allowed in the " & strCustomProfileQuestion & " question."
                                            ques = q
                                            Exit For
                                        End If
                                    Next v
                                End If
                            End If
                        End If
                    End If
                End If

                If err <> "" Then
                    hasError = True
                End If

                '   add limitation if we had error and not added limit to common
                If hasError And addedWindowLimit = False Then
                    '   no add if we add a hard limit
                    addedWindowLimit = True
                    Me.AddWindowLimitation_Hard(err, common)
                End If
            Next i
        End Sub
        'SWS-561
        '   For wrapping Jamb Width A,wrapping jamb width D, Wrapping Jamb depth A
        Private Sub ValidateCustomProfileNumberWrapping(ByVal common As WeltaRia.VSACommon, _
                                                       ByVal strCustomProfileQuestionGroup As String, _
                                                       ByVal strCustomProfileQuestion As String)
            '   This validates the Custom Profle Number for the desired questiongroup and question
            Dim addedWrapLimit As Boolean = False
            ' Checks the one wrapping question group instead of each window, with the same rules
            ' as the window check. It adds at most one hard limitation.
            Dim hasError As Boolean = False
            Dim ques As WeltaRia.Question = Nothing
            Dim err As String = ""
            Dim qg As WeltaRia.QuestionGroup = common.WrappingQuestionGroups.Item(strCustomProfileQuestionGroup)
            If qg IsNot Nothing Then
                Dim q As WeltaRia.Question = qg.Questions.Item(strCustomProfileQuestion)
                If q IsNot Nothing AndAlso q.Visible Then
                    Dim sCustomProfileNum As String = q.CurrentStringValue

                    If sCustomProfileNum IsNot Nothing Then
                        If sCustomProfileNum <> "" Then
                            If sCustomProfileNum.Length < 4 Then
                                err = strCustomProfileQuestion & " must be 4 characters or greater."
                            Else
                                '   Remove O
                                Dim strAcceptedVals As String = "1234567890ABCDEFGHIJKLMNPQRSTUVWXYZ"
                                Dim v As String
                                For Each v In sCustomProfileNum
                                    If Not strAcceptedVals.Contains(v) Then
                                        err = "Only numbers 0-9 and letters A-Z (except O) are allowed in the " & strCustomProfileQuestion & " question."
                                        ques = q
                                        Exit For
                                    End If
                                Next v
                            End If
                        End If
                    End If
                End If
            End If
            If err <> "" Then
                hasError = True
            End If
            '   add limitation if we had error and not added limit to common
            If hasError And addedWrapLimit = False Then
                '   no add if we add a hard limit
                addedWrapLimit = True
                Me.AddWindowLimitation_Hard(err, common)
            End If
        End Sub

        '   Mod 1649
        '   860 - Grillapp
        Private Sub ValidateCustomProfileNumberGrilleApp(ByRef Common As WeltaRia.VSACommon, _
                                                         ByVal strCustomPDLProfileQuestion As String)
            '   This validates the PDL Profile for the desired questiongroup and question
            Dim addedWindowLimit As Boolean = False
            Dim hasError As Boolean = False
            Dim ques As WeltaRia.Question = Nothing
            Dim i As Integer = 0
            'CR-902 - If pkdtl is deleted due to any reason then a null object is left in common.windows
            For i = 0 To Common.Windows.Count - 1 Step 1
                ' Windows without a Grilleapp are skipped. The limitation step sits inside the
                ' non-empty branch here, but it still adds at most one hard limitation per call.
                If Common.Windows.Item(i).Grilleapp IsNot Nothing Then
                    Dim err As String = ""

                    Dim q As WeltaRia.Question = Common.Windows(i).Grilleapp.Questions.Item(strCustomPDLProfileQuestion)
                    If q IsNot Nothing AndAlso q.Visible Then
                        Dim sCustomProfileNum As String = q.CurrentStringValue

                        If sCustomProfileNum IsNot Nothing Then
                            If sCustomProfileNum <> "" Then
                                If sCustomProfileNum.Length < 4 Then
                                    err = strCustomPDLProfileQuestion & " must be 4 characters or greater."
                                Else
                                    'SWS-1003
                                    '   Remove O
                                    Dim strAcceptedVals As String = "1234567890ABCDEFGHIJKLMNPQRSTUVWXYZ"
                                    Dim v As String
                                    For Each v In sCustomProfileNum
                                        If Not strAcceptedVals.Contains(v) Then
                                            err = "Only numbers 0-9 and letters A-Z (except O) are allowed in the " & strCustomPDLProfileQuestion & " question."
                                            ques = q
                                            Exit For
                                        End If
                                    Next v
                                End If
                                If err <> "" Then
                                    hasError = True
                                End If

                                '   add limitation if we had error and not added limit to common
                                If hasError And addedWindowLimit = False Then
                                    '   no add if we add a hard limit
                                    addedWindowLimit = True
                                    Me.AddWindowLimitation_Hard(err, Common)
                                End If
                            End If
                        End If
                    End If
                End If
            Next i
        End Sub

        '   Validation for valid KolbecolorCode window
        Private Sub ValidateMilenixColorCodeWindow(ByVal Common As WeltaRia.VSACommon, _
                                                  ByVal strMilenixColorCodeQuestionGroup As String, _
                                                  ByVal strMilenixColorCodeQuestion As String)
            '   This validates the MilenixColCodeWin for the desired questiongroup and question
            Dim addedWindowLimit As Boolean = False
            Dim hasError As Boolean = False
            Dim ques As WeltaRia.Question = Nothing
            Dim i As Integer = 0
            For i = 0 To Common.Windows.Count - 1 Step 1
                Dim err As String = ""

                Dim qg As WeltaRia.QuestionGroup = Common.Windows(i).QuestionGroups.Item(strMilenixColorCodeQuestionGroup)
                If qg IsNot Nothing Then

                    Dim q As WeltaRia.Question = qg.Questions.Item(strMilenixColorCodeQuestion)
                    If q IsNot Nothing AndAlso q.Visible Then
                        Dim strMilenixColorCode As String = q.CurrentStringValue

                        If strMilenixColorCode IsNot Nothing Then
                            If strMilenixColorCode <> "" Then
                                If strMilenixColorCode.Length <> 6 Then
                                    err = "Must have a 6 character code for the " & strMilenixColorCodeQuestion & " question."
                                    ques = q
                                Else
                                    ' Z is left out of the list as well as O, in line with the A-Y
                                    ' wording of the message. The code must also be exactly 6
                                    ' characters. A null or empty value is not checked.
                                    Dim strAcceptedVals As String = "1234567890ABCDEFGHIJKLMNPQRSTUVWXY"

                                    Dim v As String
                                    For Each v In strMilenixColorCode
                                        If Not strAcceptedVals.Contains(v) Then
                                            err = "Only numbers 0-9 and letters A-Y (except O) are allowed in the " & strMilenixColorCodeQuestion & " question."
                                            ques = q
                                            Exit For
                                        End If
                                    Next v
                                End If
                            End If
                        End If
                    End If
                End If


                If err <> "" Then
                    hasError = True
                End If

                '   add limitation if we had error and not added limit to common
                If hasError And addedWindowLimit = False Then
                    '   no add if we add a hard limit
                    addedWindowLimit = True
                    Me.AddWindowLimitation_Hard(err, Common)
                End If
            Next i
        End Sub

        '   SWS-1449 - Part A
        '   Gets all mulled windows above
        '   does not change the windowlist, merely returns the constructed one
        '   good used for IsUnitContrasting
        ''' <summary>
        ''' Gets All Mulled Windows window in a unit above the given window
        ''' </summary>
        ''' <param name="oWindow"></param>
        ''' <param name="oWindowList"></param>
        ''' <remarks></remarks>
        Private Sub GetWindowsMulledAbove(ByVal oWindow As WeltaRia.AWindow, ByRef oWindowList As WeltaRia.WindowList)

            ' Walks upward through column mulls and regular mulls only, and appends every window
            ' above to oWindowList, which the caller owns. Any other mull type stops the walk.
            Dim bolFound As Boolean = False

            If oWindow IsNot Nothing Then

                If oWindow.TopMulls IsNot Nothing AndAlso _
                        oWindow.TopMull IsNot Nothing AndAlso _
                        (oWindow.TopMull.MullType = WeltaRia.MullTypes.eColumnMull Or _
                        oWindow.TopMull.MullType = WeltaRia.MullTypes.eMull) Then

                    Dim owindow_TopWindow As WeltaRia.AWindow
                    Dim i As Integer
                    For Each owindow_TopWindow In oWindow.TopMull.TopWindows
                        bolFound = False
                        If oWindowList IsNot Nothing Then
                            For i = 0 To oWindowList.Count - 1
                                ' Windows are matched by reference. A window already in the list
                                ' is neither added again nor walked again, so a window reached
                                ' through two mulls is visited once.
                                If owindow_TopWindow Is oWindowList.Item(i) Then
                                    bolFound = True
                                    Exit For
                                End If
                            Next
                        End If

                        If Not bolFound Then
                            oWindowList.Add(owindow_TopWindow)

                            If owindow_TopWindow.TopMulls IsNot Nothing AndAlso _
                                    owindow_TopWindow.TopMull IsNot Nothing AndAlso _
                                    (owindow_TopWindow.TopMull.MullType = WeltaRia.MullTypes.eColumnMull Or _
                                    owindow_TopWindow.TopMull.MullType = WeltaRia.MullTypes.eMull) Then
                                ' Recursing here also adds the windows above this one, so the list
                                ' ends up with every window stacked above, not only the direct
                                ' neighbours.
                                GetWindowsMulledAbove(owindow_TopWindow, oWindowList)
                            End If
                        End If
                    Next
                End If
            End If
        End Sub

        '   SWS-1164
        Private Sub DisplayMiscMessages(ByVal Common As WeltaRia.VSACommon)

            Dim bolUserIsAuthorizedForInternalOptions As Boolean

            bolUserIsAuthorizedForInternalOptions = CSSharedFunctions.IsUserAuthorized_InternalOptions(MyBase.UserObject)

            Dim bolDisplayedMsg As Boolean
            Dim bolUseMsg As Boolean
            Dim strMsg As String
            Dim strMsgUser As String = ""
            Dim strName As String

            '   limit to those in UserName list below
            If MyBase.UserObject IsNot Nothing Then
                strMsgUser = MyBase.UserObject.UserName.ToString
            End If
            bolDisplayedMsg = False
            bolUseMsg = False
            strMsg = ""

            ' The test message is added as a soft limitation at most once per call. It is added
            ' only for the users listed below, and only when some window passes CC_IsFenTechUnit.
            ' Once bolUseMsg is set it stays set for the later windows.
            For i = 0 To Common.Windows.Count - 1 Step 1

                If CSSharedFunctions.CC_IsFenTechUnit(Common.Windows(i)) Then
                    If strMsgUser = "jdoe" Or _
                            strMsgUser = "asmith" Or _
                            strMsgUser.Contains("bjones") Or _
                            strMsgUser.Contains("cwhite") Then
                        bolUseMsg = True
                        strMsg = "****Fentech Unit**** - Test Purposes Only"


                    End If

                End If


                If bolUseMsg And bolDisplayedMsg = False Then
                    '   only add once
                    bolDisplayedMsg = True
                    AddWindowLimitation_Soft(strMsg, Common)
                End If
            Next i
        End Sub

        '   GBS-178 - Testing Purpose to Check Window Part Number
        '   Developement Task# 283
        Private Sub DisplayMiscMessagesRob(ByVal Common As WeltaRia.VSACommon)

            '  This sub is used to test how part numbers will display for testing purposes
            '  A "Dev-TestOnly" attribute and program code in this sub make sure that only those on our permission list will see the part number
            '  This subroutine can be ignored by others. It will not effect or display for anyone.
            '  Programming this way will not slow down the regular program or alter it.

            Dim bolUserIsRob As Boolean = False
            Dim bolUserIsAuthorizedForInternalOptions As Boolean

            If MyBase.UserObject IsNot Nothing Then
                Dim strMsgUser As String = MyBase.UserObject.UserName
                bolUserIsAuthorizedForInternalOptions = CSSharedFunctions.IsUserAuthorized_InternalOptions(MyBase.UserObject)

                ' Goes on only when the "283" / "Dev-TestOnly" attribute lookup returns "True" for
                ' the lower-cased user name. With no user object the sub exits.
                If CommonConstants.PK_LookupAttribute(Common.Windows(0), "283", "Dev-TestOnly", strMsgUser.ToLower, bolUserIsAuthorizedForInternalOptions) = "True" Then
                    bolUserIsRob = True
                End If
            End If

            If Not bolUserIsRob Then
                Exit Sub
            End If

            Dim bolDisplayedMsg As Boolean
            Dim bolUseMsg As Boolean
            Dim strMsg As String

            bolDisplayedMsg = False
            bolUseMsg = False
            strMsg = ""

            For i = 0 To Common.Windows.Count - 1 Step 1

                bolUseMsg = True
                ' Builds one line covering all windows, added once as a soft limitation. Example:
                ' two windows give "A=P1 // B=P2 // (For Test Only)".
                strMsg = strMsg & Common.Windows(i).VisualIndicator & "=" & Common.Windows(i).ProductCode & " // "

                If i = Common.Windows.Count - 1 Then
                    strMsg = strMsg & "(For Test Only)"
                End If

            Next i

            If bolUseMsg And bolDisplayedMsg = False Then
                '   only add once
                bolDisplayedMsg = True
                AddWindowLimitation_Soft(strMsg, Common)
            End If

        End Sub

        ''' <summary>
        ''' Load or Retrieve MTRS Maximums for units of this ratingGroup, from our cache.  Only attempt the load once per selected rating group 
        ''' </summary>
        ''' <param name="window"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function LoadOrRetrieveMaxTestReportSizes(window As AWindow) As List(Of CSSharedFunctions.MaxRatingProperties)
            ' Results are cached per rating group name in the PropertyBag under "CS_MTRSs". The
            ' database is read once per name for as long as the cache holds it. An empty list is
            ' cached too, so a group with no rules is not queried again.
            Dim RatingGroupName As String = GetRatingGroupName(window)
            Dim cacheKey As String = RatingGroupName

            Dim testReportSizeCache As ZALDETIACacheGeneric(Of String, List(Of CSSharedFunctions.MaxRatingProperties)) = Me.PropertyBag("CS_MTRSs")
            If testReportSizeCache Is Nothing Then
                ' The cache is created on first use and shared by later calls through the
                ' PropertyBag.
                testReportSizeCache = New ZALDETIACacheGeneric(Of String, List(Of CSSharedFunctions.MaxRatingProperties))(5)
                Me.PropertyBag("CS_MTRSs") = testReportSizeCache
            End If
            Dim result As List(Of CSSharedFunctions.MaxRatingProperties) = testReportSizeCache.GetData(cacheKey)
            If result Is Nothing Then
                result = LoadMaxTestReportSizes(window.LibraryObject, RatingGroupName)
                testReportSizeCache.AddData(result, cacheKey)
            End If
            Return result
        End Function

        Private Function LoadMaxTestReportSizes(ByVal library As WeltaRia.AVSALibrary,
                                                ByVal ratingGroupName As String) As List(Of CSSharedFunctions.MaxRatingProperties)
            Dim dataAccess As PKDataAccess = New PKDataAccess(MyBase.LibraryObject)
            Dim dr As IDataReader

            Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
            Dim rgNames As String = ""

            If Len(ratingGroupName) > 0 Then
                Dim rgElements() As String = Nothing
                ' A name may hold several rating groups joined by "::". Each part is quoted for
                ' the IN list with embedded quotes doubled, e.g. "A::B's" gives 'A','B''s'.
                rgElements = Split(ratingGroupName, "::")

                If rgElements IsNot Nothing AndAlso rgElements.Length > 0 Then
                    For Each rg As String In rgElements
                        If rgNames.Length > 0 Then
                            rgNames &= ","
                        End If

                        rgNames &= "'" & rg.Replace("'", "''") & "'"
                    Next
                End If
            End If

            ' An empty IN list would be invalid SQL, so an empty name still produces one quoted
            ' entry and the query parses.
            If Len(rgNames) = 0 Then
                'Just make the string value so that there is no chance for exceptions if we do not have any ratingname
                rgNames = "''"
            End If

            ' Column order matters because the reader below reads by index. Column 2 is the group
            ' ID, 0 and 1 are the sizes, and 4 to 7 are the rating, DP and certification fields.
            ' Column 3 is never read.
            sb.Append("SELECT MaxWidth as maxwidth, MaxHeight as maxheight, RatingRequirementGroupID, 'Blank', " &
                      "OverallRating, PositiveValue, NegativeValue, ExtraField " &
                      "FROM RatingRules rr ")
            sb.Append("WHERE rr.RatingGroupID IN (SELECT rg.RatingGroupID FROM RatingGroups rg " &
                        "WHERE rg.RatingGroupName IN(" & rgNames & ")) ")
            ' Rows are sorted by group, then by width and height descending. The first row read
            ' for each group is therefore its largest box, and that row alone sets the rating, DP
            ' and certification values. Later rows of the same group only add size ranges.
            sb.Append(" ORDER BY RatingRequirementGroupID, MaxWidth Desc, MaxHeight desc")

            If library.DataAccess.DataAccessSQLConnectionType <> WeltaRia.Data.SQLConnectionType.MSAccess Then
                'String concatenation is not maintained when converting the sql-concatenation string of (+) to msaccess(&).
                'The conversion is not handled and does not work that way, so we handle what we need here
                sb.Replace("maxwidth & "" + "" & maxheight", "(convert(varchar(255),maxwidth,0) + '+' + convert(varchar(255),maxheight,0))")
            End If

            dr = dataAccess.ExecuteReader(sb.ToString)

            'If we walk through similar max rating combos, we can see all of the same requirements again and again
            '                 so we will load each rr permutation once and keep all its sizerangecombos
            Dim ResultsDictionary As System.Collections.Generic.Dictionary(Of Integer, CSSharedFunctions.MaxRatingProperties) = New Dictionary(Of Integer, CSSharedFunctions.MaxRatingProperties)
            Dim result As CSSharedFunctions.MaxRatingProperties
            Dim ResultSet As Boolean
            Dim ruleGroupID As Integer
            Dim sizeRange As CSSharedFunctions.SizeRange

            While dr.Read()
                result = New CSSharedFunctions.MaxRatingProperties
                ResultSet = False

                ' Rows without a RatingRequirementGroupID are dropped because that ID is the
                ' dictionary key. A null width or height keeps the property's default.
                If Not dr.IsDBNull(2) Then
                    'Need at least ruleGroupID to save a dictionary key

                    result.RatingRequirementGroupID = dr(2)
                    If Not dr.IsDBNull(0) Then
                        result.MaxWidth = dr(0)
                    End If
                    If Not dr.IsDBNull(1) Then
                        result.MaxHeight = dr(1)
                    End If
                    sizeRange = New CSSharedFunctions.SizeRange(result.MaxWidth, result.MaxHeight)
                    ruleGroupID = result.RatingRequirementGroupID

                    result.OverallRating = dr(4).ToString()
                    result.PositiveDP = dr(5).ToString()
                    result.NegativeDP = dr(6).ToString()
                    result.CertificationInfo = New CSSharedFunctions.CertificationInfoProperties(dr(7).ToString())

                    ' A new MaxRatingProperties is built for every row, but only the first one of
                    ' each group is stored. For later rows only the size range is kept.
                    If ResultsDictionary.ContainsKey(result.RatingRequirementGroupID) Then
                        'Add sizerange to current dictionae
                        ResultsDictionary(result.RatingRequirementGroupID).SizeRangeCombinations.Add(sizeRange)
                    Else
                        'Add the rating to the dictionary
                        result.SizeRangeCombinations.Add(sizeRange)
                        ResultsDictionary.Add(result.RatingRequirementGroupID, result)
                    End If
                End If
            End While

            dr.Close()

            ' When no rule was loaded this is skipped and the result is an empty list.
            If ResultsDictionary.Count > 0 Then
                'Now get all of the rating rule requirements for each of our results
                'We will apply these requirements when we evaluate the window
                sb = New System.Text.StringBuilder
                sb.Append("SELECT rrr.RatingRequirementGroupID, rrr.QuestionGroupBackendName, rrr.QuestionBackendName, rrr.AnswerBackendName FROM ratingRuleRequirements rrr WHERE ")
                sb.Append("rrr.RatingRequirementGroupID IN (")
                sb.Append(" SELECT rr.RatingRequirementGroupID FROM RatingRules rr WHERE ")
                sb.Append("rr.RatingGroupID IN (SELECT rg.RatingGroupID FROM RatingGroups rg WHERE rg.RatingGroupName IN (" & rgNames & ")) ")
                sb.Append(") ")
                sb.Append("ORDER BY ratingRequirementGroupID")

                dr = dataAccess.ExecuteReader(sb.ToString)

                If dr IsNot Nothing Then
                    Dim VisibleOnly As Boolean = False
                    Dim ruleReqGroupID As Integer = 0
                    Dim rrr As RatingRuleRequirement = Nothing
                    Dim maxRatingProp As CSSharedFunctions.MaxRatingProperties = Nothing

                    While dr.Read
                        If Not dr.IsDBNull(0) Then
                            ' Both queries filter on the same rating groups, so every group ID
                            ' returned here is already a key from the first query.
                            ruleReqGroupID = dr.Item(0)
                            rrr = New RatingRuleRequirement
                            rrr.QuestionGroupName = dr.GetString(1)
                            rrr.QuestionName = dr.GetString(2)
                            rrr.AnswerName = dr.GetString(3)
                            ResultsDictionary(ruleReqGroupID).Requirements.Add(rrr)
                        End If
                    End While

                    dr.Close()
                End If
            End If

            Return New List(Of CSSharedFunctions.MaxRatingProperties)(ResultsDictionary.Values)
        End Function

        ''' <summary>
        ''' Return the Maximum test report sizes that exist for the unit given the window
        ''' </summary>
        ''' <param name="window"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetMaxTestReportSizes(window As WeltaRia.AWindow) As CSSharedFunctions.MaxRatingProperties
            ' Returns the first rule whose requirements all hold for the window, or Nothing when
            ' none do.
            Dim ResultMaxRating As List(Of CSSharedFunctions.MaxRatingProperties) = Nothing

            'SWS-1491
            '   as a single maxrating may have multiple sizerange combinations which match sws values in a "or" manner
            '   but may eliminate results that don't really fit into the current size
            ResultMaxRating = GetMaxTestReportSizesList(window)

            ' The chosen rule's size ranges are sorted in place on the cached object. Later
            ' callers for the same rating group therefore also see them in descending order.
            If ResultMaxRating IsNot Nothing AndAlso _
                  ResultMaxRating.Count > 0 Then
                'SWS-1491
                '   Sort the sizerange combinations too in descending order by width, height so if A,B > C,D we report A,B
                ResultMaxRating(0).SizeRangeCombinations.Sort(New TestReportSort(RatingSortOrder.eDesc))
                Return ResultMaxRating(0)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Return the Maximum test report sizes that exist for the unit, given the window
        ''' </summary>
        ''' <param name="window"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetMaxTestReportSizesList(window As WeltaRia.AWindow) As List(Of CSSharedFunctions.MaxRatingProperties)

            Dim ResultMaxRating As List(Of CSSharedFunctions.MaxRatingProperties)
            ' Keeps every rule whose requirements hold, in the order of the loaded list; the
            ' caller above takes the first.
            Dim AllMaxesList As List(Of CSSharedFunctions.MaxRatingProperties) = LoadOrRetrieveMaxTestReportSizes(window)
            ResultMaxRating = New List(Of CSSharedFunctions.MaxRatingProperties)
            'loop through our test report sizes, checking the requirement matrix for each.
            'Take the first that has all requirements met
            For Each maxTRSize As CSSharedFunctions.MaxRatingProperties In AllMaxesList
                'Missing requirement in the set disqualifies us from abover size
                If CheckRatingRequirements(window, maxTRSize) Then
                    ResultMaxRating.Add(maxTRSize)
                End If
            Next


            Return ResultMaxRating

        End Function

        ''' <summary>
        ''' Check Rating Requirements List given a size max property
        ''' </summary>
        ''' <param name="window"></param>
        ''' <param name="MaxProperty"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CheckRatingRequirements(ByVal window As WeltaRia.AWindow, _
                                                 ByVal MaxProperty As CSSharedFunctions.MaxRatingProperties) As Boolean
            ' A rule with no requirements passes, and so does a call with a Nothing window or
            ' rule. A requirement fails when its question cannot be found, or when any question
            ' found for it does not apply. The first failure ends the check.
            Dim result As Boolean = True
            If window IsNot Nothing AndAlso _
                    MaxProperty IsNot Nothing Then

                'For each requirement in the list.  Break out of the set if any requirement isn't met.  for this result
                For Each RRR As RatingRuleRequirement In MaxProperty.Requirements
                    Dim questions As WeltaRia.QuestionList = FindRatingRequirementQuestion(window, RRR)

                    If questions IsNot Nothing Then
                        For Each ques As WeltaRia.Question In questions
                            ' Each check is given a new, empty RatingRule.
                            If Not IsRatingRequirementApplied(window, New RatingRule(), RRR, ques) Then
                                result = False
                                Exit For
                            End If
                        Next
                    Else
                        'This is just a result of a case where the start with question didn't load.
                        result = False
                    End If

                    If Not result Then
                        'break out of this result, the next one may work
                        Exit For
                    End If
                Next

            End If

            Return result
        End Function

        Public Overrides Sub SetUnansweredStopTypes(ByVal AllStopTypeQuestions As WeltaRia.QuestionList, ByVal oCommon As WeltaRia.AVSACommon)
            MyBase.SetUnansweredStopTypes(AllStopTypeQuestions, oCommon)
        End Sub

        'Mod 1351 Calculations
        Private Sub MaxTestReportLimitations(ByVal common As WeltaRia.AVSACommon)
            Dim bWindowWidthOver As Boolean = False
            Dim bWindowHeightOver As Boolean = False
            Dim bGlassHeightOver As Boolean = False

            Dim bLimsSet As Boolean = False
            Dim performance As String

            'Mod 1317
            Dim bIsDoubleHung As Boolean
            Dim bIsSingleHung As Boolean

            '   fix sense to consider called sizes as the sensed sizes
            Dim FlipDims As Boolean

            For i = 0 To common.Windows.Count - 1 Step 1
                'Mod 1317
                bGlassHeightOver = False
                bIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(common.Windows(i))
                bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(common.Windows(i))
                performance = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Performance", "Performance", True, "")

                ' Units with no performance value, or rated Not Rated or Not DP Rated, skip the
                ' certified size checks. Standard Performance, Non-Impact and Commercial
                ' Performance skip them too.
                If Not (performance.Contains("Not Rated") Or _
                        performance.Contains("Not DP Rated") Or _
                        performance = "") Then
                    If Not (performance = "Standard Performance") And _
                       Not (performance = "Non-Impact") And Not (performance = "Commercial Performance") Then

                        Dim MaxBSWidth As Single = 0.0
                        Dim MaxBSHeight As Single = 0.0
                        Dim MaxGlassHeight As Single = 0.0 'DHGSH
                        Dim WindowWidth As Single = 0.0
                        Dim WindowHeight As Single = 0.0

                        Dim maxRating As CSSharedFunctions.MaxRatingProperties = Nothing
                        Dim ResultSize As CSSharedFunctions.SizeRange = Nothing
                        Dim bIsOverallMax As Boolean = True
                        FlipDims = CSSharedFunctions.CC_IsFlipDims(common.Windows(i))
                        MaxBSWidth = _
                            CSSharedFunctions.CustomValue("MaxTestReportBSWidth", _
                                                          common, _
                                                          common.Windows(i))
                        MaxBSHeight = _
                            CSSharedFunctions.CustomValue("MaxTestReportBSHeight", _
                                                          common, _
                                                          common.Windows(i))

                        ' Maximums and unit sizes are all rounded to 1/64 steps (0.015625 = 1/64)
                        ' before they are compared, so they meet on the same grid.
                        MaxBSWidth = SharedLibrary.MathHelpers.Round(MaxBSWidth, 0.015625)
                        MaxBSHeight = SharedLibrary.MathHelpers.Round(MaxBSHeight, 0.015625)
                        WindowWidth = SharedLibrary.MathHelpers.Round(common.Windows(i).Width, 0.015625)
                        WindowHeight = SharedLibrary.MathHelpers.Round(common.Windows(i).Height, 0.015625)
                        ' A maximum of zero means no limit for that dimension, so its comparison
                        ' never flags.
                        If Not FlipDims Then
                            If WindowWidth > MaxBSWidth And MaxBSWidth <> 0.0 Then
                                bWindowWidthOver = True
                            End If
                            If WindowHeight > MaxBSHeight And MaxBSHeight <> 0.0 Then
                                bWindowHeightOver = True
                            End If
                        Else
                            Dim bX_bsWidthOver As Boolean = False
                            Dim bX_bsHeightOver As Boolean = False
                            Dim bY_bsWidthOver As Boolean = False
                            Dim bY_bsHeightOver As Boolean = False

                            If WindowWidth > MaxBSWidth And MaxBSWidth <> 0.0 Then
                                bX_bsWidthOver = True
                            End If
                            If WindowHeight > MaxBSHeight And MaxBSHeight <> 0.0 Then
                                bX_bsHeightOver = True
                            End If
                            If WindowWidth > MaxBSHeight And MaxBSHeight <> 0.0 Then
                                bY_bsWidthOver = True
                            End If
                            If WindowHeight > MaxBSWidth And MaxBSWidth <> 0.0 Then
                                bY_bsHeightOver = True
                            End If

                            ' With flipped dimensions the unit passes if it fits the box either
                            ' way round. X is the box as given and Y is the box turned. A
                            ' dimension fails only when it is over in both orientations. The mixed
                            ' checks below fail both dimensions when no single orientation fits.
                            ' Example with a 36 x 60 box: a 50 x 30 unit is over only in X width,
                            ' so it fits turned and nothing is flagged. A 40 x 40 unit is over in
                            ' X width and in Y height, so both flags are set.
                            If bX_bsWidthOver And bY_bsWidthOver Then
                                'Width Over for both widths is a fail
                                bWindowWidthOver = True
                            End If

                            If bX_bsHeightOver And bY_bsHeightOver Then
                                'Height Over for both heights is a fail
                                bWindowHeightOver = True
                            End If
                            'all of these are fails (x/y do not fail)
                            '       <= width                      OR      <= height 
                            'x_w_over AND x_w2_over  OR  x_h_over AND x_h2_over (mixed sizing)
                            'x_w_over AND x_h2_over
                            'x_h_over AND x_w2_over
                            '
                            If (bX_bsWidthOver And bX_bsHeightOver) Or _
                                (bY_bsWidthOver And bY_bsHeightOver) Or _
                                (bX_bsWidthOver And bY_bsHeightOver) Or _
                                (bY_bsWidthOver And bX_bsHeightOver) Then

                                bWindowWidthOver = True
                                bWindowHeightOver = True

                            End If
                        End If


                        'Figure out if this window is window LIMIT size
                        If bWindowWidthOver Or bWindowHeightOver Then
                            ' ResultSize holds the maximum box, not the unit size, plus flags for
                            ' which dimension is over. The limitation text below reports these
                            ' maximums.
                            ResultSize = New CSSharedFunctions.SizeRange(MaxBSWidth, MaxBSHeight)
                            ResultSize.WidthExceeded = bWindowWidthOver
                            ResultSize.HeightExceeded = bWindowHeightOver
                        Else
                            ' Reached only when neither flag is set, so ResultSize stays Nothing
                            ' and the box size message is skipped.
                            If Not bWindowWidthOver AndAlso Not bWindowHeightOver Then
                                bIsOverallMax = False 'no change necessary
                            End If
                        End If

                        'Mod 1317 - Double Hung MTR DHGSH
                        If bIsDoubleHung Or bIsSingleHung Then
                            'Double Hung Glass Height exception
                            MaxGlassHeight = CSSharedFunctions.CustomValue("MaxTestReportDHGSH", _
                                                                           common, _
                                                                           common.Windows(i))
                            ' A glass maximum of zero or less turns the glass height check off.
                            If MaxGlassHeight > 0.0 Then

                                ' Only the first two glass entries are compared; any further
                                ' entries are not checked.
                                If common.Windows(i).glass.Count > 0 Then 'Table 9 - for DH/SH units
                                    If common.Windows(i).glass(0).Height > MaxGlassHeight Then
                                        bGlassHeightOver = True
                                    End If

                                    If common.Windows(i).glass.Count > 1 AndAlso _
                                            common.Windows(i).glass(1).Height > MaxGlassHeight Then
                                        bGlassHeightOver = True
                                    End If
                                End If
                            End If
                        End If

                        'Mod 1351 - Max BS Width/Height exception
                        If bIsOverallMax AndAlso Not ResultSize Is Nothing Then
                            Dim IsWidthExceeded = ResultSize.WidthExceeded
                            Dim IsHeightExceeded = ResultSize.HeightExceeded

                            'Build unit size to the Max Bucksaw Width/height
                            Dim thisq As WeltaRia.Question = Nothing
                            Dim w As Single = ResultSize.width
                            Dim h As Single = ResultSize.Height
                            If IsWidthExceeded Or IsHeightExceeded Then
                                Dim strMaxWidth As String = CommonConstants.Num2Frac(w)
                                Dim strMaxHeight As String = CommonConstants.Num2Frac(h)

                                ' Only one box size limitation is added per call, however many
                                ' windows are over. Its sizes are the maximums of the first window
                                ' that trips it.
                                If Not bLimsSet Then
                                    bLimsSet = True
                                    'Mod 1351 - revamped limitation text
                                    '1365 changes to these limitations
                                    If Not FlipDims Then
                                        AddWindowLimitation_Hard("Unit is over maximum for certified unit : " & strMaxWidth & """ x " & strMaxHeight & _
                                                                """ box size.  Select Not-Rated to order units larger than certified units but still manufactured the same way.", _
                                                                common)
                                    Else
                                        ' Flipped units list the box both ways round because
                                        ' either orientation is accepted.
                                        AddWindowLimitation_Hard("Unit is over maximum for certified unit : " & strMaxWidth & """ x " & strMaxHeight & """ or " & strMaxHeight & """ x " & strMaxWidth & _
                                                                """ box size.  Select Not-Rated to order units larger than certified units but still manufactured the same way.", _
                                                                common)
                                    End If
                                End If

                            End If
                        End If

                        ' This message has no once-only guard, so it is added again for each
                        ' window that reaches here with the flag set.
                        If bGlassHeightOver Then
                            Dim strGH As String = CommonConstants.Num2Frac(MaxGlassHeight)
                            AddWindowLimitation_Hard("Unit is over maximum glass height for certified unit : " & strGH & """ " & _
                                                    " glass height.  Select Not-Rated to order units larger than certified units but still manufactured the same way.", common)
                        End If
                    End If
                End If
            Next i
        End Sub
    ' Ends MaxTestReportLimitations
End Class
