Imports WeltaRia
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.AVSALibrary
Imports WeltaRia.Common
Imports WeltaRia.Unit
Imports WeltaRia.Data
Imports WeltaRia.SearchCriteria
Imports WeltaRia.User

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Answers whose InfoLinkToolTipMessage equals this text exactly are treated as internal QA
    ''' answers by the defaulting methods below, so any change to the wording must match the text
    ''' set on those answers.
    ''' </summary>
    Public Const MilenixInternalQAMessage As String = "Selection only available for authorized Milenix Team Members"

#Region " JSON Handling logic "
    ''' <summary>
    ''' Depth-first search that checks the current dictionary before its children and visits
    ''' children in order, so the first match in document order wins. Strings, numbers and other
    ''' simple values are not searched. Returns Nothing when no dictionary matches.
    ''' </summary>
    Private Shared Function JSON_GetFirstNodeKeyValue(ByVal strKey As String, ByVal strValue As String, ByVal oJSON As Object) As Object
        ' Returns the first node with the given key/value in the given JSON object
        ' oJSON is expected to be the object with multiple nodes as read from a JSON string to an object

        If Not oJSON Is Nothing Then
            ' oJson is a nodeX type based on the string that was converted
            ' Which type of JSON item cast?
            If oJSON.GetType() Is GetType(Dictionary(Of String, Object)) Then
                ' oJSON is a dictionary, and at least one more level deep, so iterate over to node values
                If oJSON.ContainsKey(strKey) AndAlso oJSON(strKey) = strValue Then
                    ' The matching dictionary itself is returned, not the value, so callers can
                    ' read sibling keys such as QuoteNumber.
                    Return oJSON
                End If

                For Each json As KeyValuePair(Of String, Object) In oJSON
                    If Not json.Value Is Nothing Then
                        ' oJson is a nodeX type based on the string that was converted
                        ' Which type of JSON item cast?
                        If json.Value.GetType() Is GetType(Dictionary(Of String, Object)) OrElse json.Value.GetType() Is GetType(Object()) Then
                            ' Value is a type that we can evaluate.  (Simple JSON types are null, bool, int, float, datetime, string. Complex types are object and array)
                            ' Recurse until end of expression tree (last simple type), then bubble the value back up.
                            Dim oValueDictionary As Object = JSON_GetFirstNodeKeyValue(strKey, strValue, json.Value)

                            If Not oValueDictionary Is Nothing Then
                                Return oValueDictionary
                            End If
                        End If
                    End If
                Next
            ElseIf oJSON.GetType() Is GetType(Object()) Then
                ' Could be an Array of dictionaries.....
                For Each json As Object In oJSON
                    ' Array elements are searched in order; only dictionaries and nested arrays
                    ' are descended into.
                    If Not json Is Nothing AndAlso (json.GetType() Is GetType(Dictionary(Of String, Object)) OrElse json.GetType() Is GetType(Object())) Then
                        ' Value is a type that we can evaluate.  (Simple JSON types are null, bool, int, float, datetime, string. Complex types are object and array)
                        ' Recurse until end of expression tree (last simple type), then bubble the value back up.
                        Dim oValueDictionary As Object = JSON_GetFirstNodeKeyValue(strKey, strValue, json)

                        If Not oValueDictionary Is Nothing Then
                            Return oValueDictionary
                        End If
                    End If
                Next
            End If
        End If

        Return Nothing
    End Function
#End Region

#Region " API calls to Milenix portal "
    ''' <summary>
    ''' Returns Date.MinValue when the key is missing or its value does not parse as a date.
    ''' </summary>
    Private Shared Function API_GetServerDateTime(ByVal oLibrary As AVSALibrary, ByVal useUTC As Boolean) As DateTime
        Dim oSettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP_Custom()
        Dim strResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oSettings, "GET", "/Milenix/dataexport/ServerDateTime", String.Empty, False)

        ' useUTC selects ServerTimeUTC; otherwise the server's local time is read.
        Dim strKey As String = "ServerTimeLocalToServer"
        If useUTC Then
            strKey = "ServerTimeUTC"
        End If

        Dim oStringValue As Object = JSON_GetFirstValueByKey(strKey, strResponse)
        Dim dtmValue As DateTime = Date.MinValue
        ' TryParse sets dtmValue to Date.MinValue on failure, which is what callers receive.
        DateTime.TryParse(CStr(oStringValue), dtmValue)
        Return dtmValue
    End Function

    Private Shared Function API_GetQuoteID(ByVal oLibrary As AVSALibrary, ByVal strQuoteNumber As String) As String
        Dim oSettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        ' Single quotes are doubled so the quote number stays inside the OData string literal.
        Dim strResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oSettings, "GET", "/quotes?$select=*&$filter=QuoteNumber eq '" & Replace(strQuoteNumber, "'", "''") & "'&$count=true&$skip=0", String.Empty, True)

        Dim oQuoteID As Object = JSON_GetFirstValueByKey("Id", strResponse)
        ' Only a string Id is returned; a missing or non-string Id gives Nothing.
        If Not oQuoteID Is Nothing AndAlso oQuoteID.GetType() Is GetType(String) Then
            Return CType(oQuoteID, String)
        End If

        Return Nothing
    End Function

    Private Shared Function API_GetQuoteInfo(ByVal oLibrary As AVSALibrary, ByVal strQuoteNumber As String) As Object
        Dim oSettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        Dim strResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oSettings, "GET", "/quotes?$select=*&$filter=QuoteNumber eq '" & Replace(strQuoteNumber, "'", "''") & "'&$count=true&$skip=0", String.Empty, True)

        Return JSON_ConvertJSONtoObject(strResponse)
    End Function

    Private Shared Function API_GetQuoteRelationships(ByVal oLibrary As AVSALibrary, ByVal strQuoteID As String) As Object
        ' An empty ID returns Nothing without making a call.
        If String.IsNullOrEmpty(strQuoteID) Then
            Return Nothing
        End If

        Dim oSettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        Dim strResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oSettings, "GET", "/quotes/" & strQuoteID & "/relationships", String.Empty, True)

        Return JSON_ConvertJSONtoObject(strResponse)
    End Function

    Private Shared Function API_GetParentQuoteNumber(ByVal oLibrary As AVSALibrary, ByVal strQuoteID As String) As String
        If Not String.IsNullOrEmpty(strQuoteID) Then
            Dim oQuoteRelationships As Object = API_GetQuoteRelationships(oLibrary, strQuoteID)
            If Not oQuoteRelationships Is Nothing Then
                ' Finds the first node whose Relationship is "ParentQuote".
                Dim oParentQuote As Object = JSON_GetFirstNodeKeyValue("Relationship", "ParentQuote", oQuoteRelationships)
                Dim oQuoteNumber As Object = JSON_GetFirstValueByKey("QuoteNumber", oParentQuote)

                ' The parent's QuoteNumber is returned only when it is a string.
                If Not oQuoteNumber Is Nothing AndAlso oQuoteNumber.GetType() Is GetType(String) Then
                    Return CType(oQuoteNumber, String)
                End If
            End If
        End If

        Return Nothing
    End Function

    Private Shared Function API_GetParentQuoteInfo(ByVal oLibrary As AVSALibrary, ByVal strQuoteID As String) As Object
        If Not String.IsNullOrEmpty(strQuoteID) Then
            Dim oQuoteRelationships As Object = API_GetQuoteRelationships(oLibrary, strQuoteID)
            If Not oQuoteRelationships Is Nothing Then
                Dim oParentQuote As Object = JSON_GetFirstNodeKeyValue("Relationship", "ParentQuote", oQuoteRelationships)
                ' Only a dictionary node is returned, so callers can index it by key.
                If Not oParentQuote Is Nothing AndAlso oParentQuote.GetType() Is GetType(Dictionary(Of String, Object)) Then
                    Return oParentQuote
                End If
            End If
        End If

        Return Nothing
    End Function

    Private Shared Function API_GetQuoteLines(ByVal oLibrary As AVSALibrary, ByVal strQuoteID As String) As Object
        Dim oSettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        Dim strResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oSettings, "GET", "/quotes/" & strQuoteID & "/lines", String.Empty, True)

        Return JSON_ConvertJSONtoObject(strResponse)
    End Function

    Private Shared Function API_GetQuoteChildLines(ByVal oLibrary As AVSALibrary, ByVal strQuoteID As String) As Object
        Dim oSettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        Dim strResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oSettings, "GET", "/quotes/" & strQuoteID & "/childlines", String.Empty, True)

        Return JSON_ConvertJSONtoObject(strResponse)
    End Function

    Private Shared Function API_Milenix_GetQuoteChildLines(ByVal oLibrary As AVSALibrary, ByVal strQuoteID As String) As Object
        Dim oSettings As CustomWebAPISettings = GetMilenixSettings_API_MilenixReportsWCF()
        Dim strURL As String = "/GetQuoteChildLines?QuoteID=" & strQuoteID
        ' The Env parameter is sent in upper case, and only when an environment is configured.
        If Not String.IsNullOrEmpty(oSettings.Environment) Then
            strURL = strURL & "&Env=" & oSettings.Environment.ToUpper()
        End If

        Dim strResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oSettings, "GET", strURL, String.Empty, True)
        Return JSON_ConvertJSONtoObject(strResponse)
    End Function

    Private Shared Function API_GetChildLineDescriptions(ByVal oLibrary As AVSALibrary, ByVal strChildLineID As String) As Object
        Dim oSettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        Dim strResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oSettings, "GET", "/childlines/" & strChildLineID & "/descriptions", String.Empty, True)

        Return JSON_ConvertJSONtoObject(strResponse)
    End Function

    Private Shared Function API_Milenix_GetMacPacOrderData(ByVal oLibrary As AVSALibrary, ByVal strOrderNumber As String, ByVal iLineNumber As Integer) As Object
        '===> 10/28/2021
        Dim oSettings As CustomWebAPISettings = GetMilenixSettings_API_MilenixWCFService()

        'POST debug data
        'MacPacOrderDataRQ {
        '   "orderNumber": "868489"
        '   "lineNumber": 1,
        '   "connectionKey": ""
        '}

        Dim strJSON As String = "{"
        strJSON = strJSON & """orderNumber"""
        strJSON = strJSON & ":"
        strJSON = strJSON & """" & strOrderNumber & """"
        strJSON = strJSON & ","
        strJSON = strJSON & """lineNumber"""
        strJSON = strJSON & ":"
        strJSON = strJSON & CStr(iLineNumber)
        strJSON = strJSON & ","
        strJSON = strJSON & """connectionKey"""
        strJSON = strJSON & ":"
        strJSON = strJSON & """"""
        strJSON = strJSON & "}"

        Dim strResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oSettings, "POST", "/GetMacPacOrderData", strJSON, True)
        Return JSON_ConvertJSONtoObject(strResponse)
    End Function

    Private Shared Sub API_Testing(ByVal oLibrary As WeltaRia.AVSALibrary)
        Dim strQuoteID As String = API_GetQuoteID(oLibrary, "868489")
        Dim oParentQuoteInfo As Object = API_GetParentQuoteInfo(oLibrary, strQuoteID)
    End Sub
#End Region

#Region " Main Milenix shared logic "
    ''' <summary>
    ''' Returns (MaterialCost + OverheadCost) * iPartQuantity * the dimension price from pricing dim
    ''' 84. For example, material 10, overhead 0 and multiplier 0.25 give overhead 2.5 and a unit
    ''' cost of 12.5. Quantity 4 then gives 50, and a dimension price of 1.8 gives 90. It returns 0
    ''' when there is no window, no item row or a null MaterialCost.
    ''' </summary>
    Public Shared Function Pricing_GetComponentListPriceByCost(ByVal strCode As String, ByVal iPartQuantity As Integer, ByVal m_iPriceBookID As Integer, ByVal oWindow As WeltaRia.Window) As Single
        '=======================================================================================
        '
        ' Notes:  02/05/2015 Copy of method "Quoting_RebuildOptionAttributes_Direct", but for price
        '=======================================================================================

        Dim UnitCost As Single = 0
        Dim oReturnCode As PricingReturnCodes

        If oWindow IsNot Nothing Then
            Dim MaterialCost As Single = 0
            Dim OverheadCost As Single = 0
            Dim MatExtCost As Single = 0
            Dim OvhExtCost As Single = 0
            Dim MatExtPrice As Single = 0
            Dim OvhExtPrice As Single = 0
            Dim OvhMultiplier As Single = 0

            Dim attPathMat As String = "-"
            Dim attPathOvh As String = "-"
            Dim ds As DataTable = Nothing

            Dim strSQL As String = ""
            strSQL = "SELECT [MaterialCost], [OverheadCost] FROM [Milenix_ItemMasters]"
            strSQL = strSQL & " WHERE [Code] = " & "'" & EscapeForSQL(strCode) & "'"
            FillAttributeDataset(strSQL, ds, oWindow.LibraryObject)

            If ds IsNot Nothing AndAlso ds.Rows.Count > 0 AndAlso Not IsDBNull(ds.Rows(0).Item("MaterialCost")) Then
                MaterialCost = CSng(ds.Rows(0).Item("MaterialCost"))

                ' A null OverheadCost is treated as 0 without the attribute 351 lookup; only a
                ' stored 0 triggers the multiplier.
                If Not IsDBNull(ds.Rows(0).Item("OverheadCost")) Then
                    OverheadCost = CSng(ds.Rows(0).Item("OverheadCost"))

                    If OverheadCost = 0 Then
                        ' Look up the Overhead % from attribute 351
                        Dim strName As String = "OverheadMultiplier"
                        OvhMultiplier = CSng(CommonConstants.PK_LookupAttribute(oWindow, "351", strName, attPathMat, attPathOvh))
                        OverheadCost = MaterialCost * OvhMultiplier
                    End If
                End If

                UnitCost = MaterialCost + OverheadCost

                ' Unit costs of 999999 or more are not priced, and the function falls through to
                ' return 0.
                If UnitCost < 999999 Then
                    MatExtCost = UnitCost * iPartQuantity

                    ' Look up the dimension price
                    Dim DimPrice As Single = oWindow.DataAccess.LookupPricingDim("Cost", "84", 0, MatExtCost, oReturnCode, m_iPriceBookID)
                    ' Multiply the dimension price by the quantity of material.
                    MatExtPrice = MatExtCost * DimPrice

                    Return MatExtPrice
                End If
            End If
        End If

        ' Default
        Return 0
    End Function

#Region " Cost methods "


#End Region

#Region " Dynamic Defaulting business rules "
    ''' <summary>
    ''' Gives the Question overload a distinct name so callers holding a Question reach it directly.
    ''' </summary>
    Public Shared Function DynamicDefaulting_IsAnsweredByValid_Question(ByRef oQ As Question, ByVal SourceWindow As AWindow) As Boolean   ' D2551
        Return DynamicDefaulting_IsAnsweredByValid(oQ, SourceWindow)
    End Function
    ''' <summary>
    ''' Returns False when the question or the window is Nothing.
    ''' </summary>
    Public Shared Function DynamicDefaulting_IsAnsweredByValid(ByRef oQ As Question, ByVal SourceWindow As AWindow) As Boolean
        ' NOTE: overload for Q and D because subtypes cannot be passed ByRef as supertypes, so need to be typed before calling this method to avoid the compiler beefing
        If oQ IsNot Nothing AndAlso SourceWindow IsNot Nothing Then
            Return DynamicDefaulting_IsAnsweredByValid_FinalCheck(SourceWindow, oQ.AnsweredBy, oQ.CurrentAnswer, oQ.PreferredAnswer)
        End If
        Return False
    End Function
    Public Shared Function DynamicDefaulting_IsAnsweredByValid(ByRef oDim As Dimension, ByVal SourceWindow As AWindow) As Boolean
        ' NOTE: overload for Q and D because subtypes cannot be passed ByRef as supertypes, so need to be typed before calling this method to avoid the compiler beefing
        If oDim IsNot Nothing AndAlso SourceWindow IsNot Nothing Then
            Return DynamicDefaulting_IsAnsweredByValid_FinalCheck(SourceWindow, oDim.AnsweredBy, oDim.CurrentAnswer, oDim.PreferredAnswer)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Dynamic and User always count as valid, and NA and any other value never do. Preferred
    ''' counts only when a preferred value and a current answer both exist and they differ, so a
    ''' question already holding its preferred answer is not marked again.
    ''' </summary>
    Private Shared Function DynamicDefaulting_IsAnsweredByValid_FinalCheck(ByVal SourceWindow As AWindow, ByVal oAnswerBy As AnsweredBy, ByVal oCurrentAnswer As Answer, ByVal strPreferredAnswer As String) As Boolean
        Select Case oAnswerBy
            Case AnsweredBy.Dynamic     ' Q/D answered by other Q/D (or user) within the same Window
                ' Allough this may seem like a non-checki, because by design, the AnsweredBy = Dynamic requires the 
                ' Rule/Expression to be a CType(something, Answer) clause (PreferredAnswer will always be <> ""), it
                ' will serve as a 'programatically answered Q/D'...but since this is a minimal required build, I will 
                ' just return TRUE without any additional checks.
                Return True

            Case AnsweredBy.Preferred
                ' A Preferred question with no current answer, or an empty preferred value, is not
                ' valid.
                If strPreferredAnswer <> "" AndAlso oCurrentAnswer IsNot Nothing Then
                    If oCurrentAnswer.BackendName = strPreferredAnswer Then
                        Return False ' Already populated with desired preferred answer, so it is NOT marked again
                    End If

                    Return True
                End If

                Return False

            Case AnsweredBy.User    ' Q/D answered by the User
                Return True

            Case AnsweredBy.NA      ' AnswerBy NOT Set
                Return False

            Case Else
                Return False

        End Select
    End Function

    ''' <summary>
    ''' Gives the Question overload a distinct name so callers holding a Question reach it directly.
    ''' </summary>
    Public Shared Function DynamicDefaulting_IsDynamicDefaultingAllowed_Question(ByRef oQ As Question, ByVal SourceWindow As Window, ByVal iVersion As Integer) As Boolean   ' D2551
        Return DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, iVersion)
    End Function
    Public Shared Function DynamicDefaulting_IsDynamicDefaultingAllowed(ByRef oQ As Question, ByVal SourceWindow As AWindow, Optional ByVal iVersion As Integer = 0) As Boolean
        ' Hidden questions, and select questions with fewer than two visible answers, are never
        ' defaulted. Or and And do not short-circuit, so VisibleAnswerCount is called for every
        ' question type that reaches that term.
        If oQ Is Nothing OrElse SourceWindow Is Nothing OrElse Not oQ.Visible OrElse ((oQ.QuestionType = QuestionTypes.MultiSelect Or oQ.QuestionType = QuestionTypes.SingleSelect) And oQ.Answers.VisibleAnswerCount() < 2) Then Return False
        Return DynamicDefaulting_IsDynamicDefaultingAllowed_FinalCheck(SourceWindow, oQ.BackendName, oQ.AnsweredBy, oQ.CurrentAnswer, oQ.PreferredAnswer, iVersion)
    End Function
    Public Shared Function DynamicDefaulting_IsDynamicDefaultingAllowed(ByRef oDim As Dimension, ByVal SourceWindow As AWindow, Optional ByVal iVersion As Integer = 0) As Boolean
        If oDim Is Nothing OrElse SourceWindow Is Nothing OrElse Not oDim.Visible OrElse ((oDim.QuestionType = QuestionTypes.MultiSelect Or oDim.QuestionType = QuestionTypes.SingleSelect) And oDim.Answers.VisibleAnswerCount() < 2) Then Return False
        Return DynamicDefaulting_IsDynamicDefaultingAllowed_FinalCheck(SourceWindow, oDim.BackendName, oDim.AnsweredBy, oDim.CurrentAnswer, oDim.PreferredAnswer, iVersion)
    End Function
    ''' <summary>
    ''' Checks run in this order: the unit must have a ParentCommon, "Dynamic Defaulting Helper 2"
    ''' must be numeric and at least iVersion, and Preferred answers with a non-empty preferred
    ''' value must also match the PK version string. For example, helper 2 = "14" with iVersion 14
    ''' passes the version check, and "13" blocks defaulting.
    ''' </summary>
    Private Shared Function DynamicDefaulting_IsDynamicDefaultingAllowed_FinalCheck(ByVal SourceWindow As AWindow, ByVal strBackendName As String, ByVal oAnswerBy As AnsweredBy, ByVal oCurrentAnswer As Answer, ByVal strPreferredAnswer As String, ByVal iVersion As Integer) As Boolean
        ' NOTE: DO NOT USE THIS IF the UI is in STAR mode...engineering turns all Q/D's into rules as a matter of practice; use AnsweredByValid business rule instead as shown in the IsAnswerByValid function above
        ' In a Unit, the choices (INDIVIDUALLY) in this method can allow the Q/D to be dynamically answered by itself (Family defaults etc.), other Q/Ds in
        '   a rule, a Unit-level Q, or user.  For now, we recommend using ONLY the 'Unit-level Q' versioning mechanism.  Possible helper Q names to use are:
        ' UNIT scope attributes
        ' Q "Authorized entry into subwindow"
        '   ANSWERS:  YES/NO  (only checking for NO)
        ' Q "Family"  
        '   ANSWERS: Rst Awn List
        '            Rst Awn Tops
        '            Rst Awn sifes  (correct spelling)

        ' Windows that are in the same SubUnitType, will usually all share the same Member Key or KO Version Number
        ' As such, the 'Helper Question' MUST NOT be a WINDOW SCOPE attribute.  
        ' Also, make sure the KO Version helper question is numeric!!!!
        '
        ' 11/18/2009 we are now creating a DD specific question group under the Unit that will stoe the dynamic defaulting information
        '            "Dynamic Defaulting Helper" and "Dynamic Defaulting Helper 2".  These are to be AutoDefault, Dynamic question within the preassembly node.
        '            Dynamic Defaulting Helper is a global question that contains the one-off hidden questions that we discovered needed to be added.
        '            There will typically be one answer for this question and it will be the full PK version along with build info, used to spot DD needing to be redone 
        '            P.M. refers to this question as the DD-X question.
        '            Dynamic Defaulting Helper 2 contains the current KO release.  When DD-X is etc. The Dynamic Defaulting Helper 2 holds the same info as the prior 
        '            Dynamic Defaulting Helper question did, the current KO release.
        '
        ' REASONING: we need 2 questions here because Dynamic Defaulting Helper is a version question that needs to be answered everytime 
        '            no matter what, whether it is new or we are upgrading existing Q/Ds.  These hidden version questions will traditionally be answered
        '            by configurator and these will cause them to be seen as answered, since they will never be in STAR mode.  This will cause existing
        '            window dynamic defaulting not to happen,  Dynamic Defaulting Helper 2 was created to fix that.


        ' Check to see if DD is turned off for this window.  It will be unanswered if configurator has created this window for a unit prior to 11/18/2009, it is new 
        ' or we are purposely forcing dynamic defaulting to kick in.
        Dim oUnit As Window = CType(GetParentWindow(SourceWindow, SubUnitTypes.NA), Window)
        ' A window whose unit has no ParentCommon is never dynamically defaulted.
        If oUnit.ParentCommon Is Nothing Then Return False
        Dim strDDHelper2 As String = ""
        Dim oQG As QuestionGroup = oUnit.QuestionGroups.Item("Unit")
        If oQG IsNot Nothing Then
            Dim oQuestion As Question = oQG.Questions.Item("Dynamic Defaulting Helper 2")
            If oQuestion IsNot Nothing Then
                If oQuestion.CurrentStringValue <> "" Then strDDHelper2 = oQuestion.CurrentStringValue
            End If
        End If

        ' An empty helper 2 value turns dynamic defaulting off for this unit.
        If strDDHelper2 = "" Then Return False  'DD is turned off if dynamic defaulting helper 2 does not have a value.

        Dim iHelper2 As Integer = 0
        If IsNumeric(strDDHelper2) Then
            ' IsNumeric accepts decimals, and CInt rounds them to the nearest even whole number,
            ' so "14.5" becomes 14 and "14.6" becomes 15.
            iHelper2 = CInt(strDDHelper2)
        Else
            Return False
        End If

        If iHelper2 < iVersion Then Return False   'KO release must be the same as the DD code release.

        ' Only Preferred answers with a non-empty preferred value are held to the exact build
        ' match; Dynamic, User and other answers are allowed once the version check passes.
        If oAnswerBy = AnsweredBy.Preferred AndAlso strPreferredAnswer <> "" Then
            Dim strHelper As String = ""
            ' Dynamic Defaulting Helper must match the KO code release coming in.
            If oQG IsNot Nothing Then
                Dim oQuestion As Question = oQG.Questions.Item("Dynamic Defaulting Helper")
                If oQuestion IsNot Nothing Then
                    strHelper = oQuestion.CurrentStringValue
                End If
            End If

            ' A setting of "MILENIX 5.900::P17" with PKVersion 3 must match a helper value of
            ' "MILENIX 5.900::P17::3". A missing setting becomes "Unknown::3", which only matches
            ' a helper holding that exact text.
            Dim strDDSetting As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.PKVersion)   ' Format is "MILENIX 5.900::P17"
            If strDDSetting Is Nothing Then strDDSetting = "Unknown"
            strDDSetting = strDDSetting & "::" & CStr(SourceWindow.DataAccess.PKVersion)

            If strHelper <> strDDSetting Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Gives the Question overload a distinct name so callers holding a Question reach it directly.
    ''' </summary>
    Public Shared Sub DynamicDefaulting_SetDynamicDefault_Question(ByRef oQ As Question, ByVal strDefault As String)  ' D2551
        DynamicDefaulting_SetDynamicDefault(oQ, strDefault)
    End Sub
    ''' <summary>
    ''' An empty default does nothing. For select questions the order is: the visible answer named
    ''' by strDefault, then the visible answer named by DefaultAnswer, then the first visible
    ''' answer. Internal QA answers are passed over whenever a visible non-QA answer also exists.
    ''' </summary>
    Public Shared Sub DynamicDefaulting_SetDynamicDefault(ByRef oQ As Question, ByVal strDefault As String)
        If Not oQ Is Nothing Then
            If strDefault = "" Then Return
            Dim bAnswered As Boolean = False
            Select Case oQ.QuestionType
                Case WeltaRia.QuestionTypes.MultiSelect, WeltaRia.QuestionTypes.SingleSelect
                    Dim bQaVisible As Boolean = False
                    Dim bNotQAVisible As Boolean = False

                    ' Records whether QA and non-QA answers are both visible. Only when both are
                    ' visible is a QA answer refused, so a question offering only QA answers can
                    ' still be answered with one.
                    For Each oAnswer As Answer In oQ.GetVisibleAnswers()
                        If oAnswer.Visible Then
                            If oAnswer.InfoLinkToolTipMessage IsNot Nothing AndAlso oAnswer.InfoLinkToolTipMessage = MilenixInternalQAMessage Then
                                bQaVisible = True
                            Else
                                bNotQAVisible = True
                            End If
                        End If
                    Next

                    For Each oAnswer As Answer In oQ.Answers
                        If oAnswer.Visible AndAlso oAnswer.BackendName = strDefault Then

                            ' Exit For ends this search with bAnswered still False, so a matching
                            ' QA answer is not picked; the next stage runs instead.
                            If bQaVisible AndAlso _
                            bNotQAVisible AndAlso _
                            oAnswer.InfoLinkToolTipMessage IsNot Nothing AndAlso _
                            oAnswer.InfoLinkToolTipMessage = MilenixInternalQAMessage Then
                                ' Skip this answer if it is an internal QA answer and
                                ' a non-QA visible answer can be found instead.
                                Exit For
                            End If

                            oQ.CurrentAnswer = oAnswer

                            bAnswered = True
                            Exit For
                        End If
                    Next

                    If Not bAnswered Then
                        ' If the current option has a default answer to use, check it now
                        If oQ.DefaultAnswer <> "" Then
                            ' strDefault is ByVal, so the caller's value is not changed by this
                            ' reassignment.
                            strDefault = oQ.DefaultAnswer

                            For Each oAnswer As Answer In oQ.Answers
                                If oAnswer.Visible AndAlso oAnswer.BackendName = strDefault Then

                                    If bQaVisible AndAlso _
                                    bNotQAVisible AndAlso _
                                    oAnswer.InfoLinkToolTipMessage IsNot Nothing AndAlso _
                                    oAnswer.InfoLinkToolTipMessage = MilenixInternalQAMessage Then
                                        ' Skip this answer if it is an internal QA answer and
                                        ' a non-QA visible answer can be found instead.
                                        Exit For
                                    End If

                                    oQ.CurrentAnswer = oAnswer

                                    bAnswered = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If Not bAnswered Then
                        ' Don't try to answer by rule if the question is still unanswered.
                        ' Just point the answer to the first visible option.
                        For Each oAnswer As Answer In oQ.Answers
                            If oAnswer.Visible Then

                                ' Continue For moves on to the next visible answer here, so the
                                ' first visible non-QA answer is picked.
                                If bQaVisible AndAlso _
                                bNotQAVisible AndAlso _
                                oAnswer.InfoLinkToolTipMessage IsNot Nothing AndAlso _
                                oAnswer.InfoLinkToolTipMessage = MilenixInternalQAMessage Then
                                    ' Skip this answer if it is an internal QA answer and
                                    ' a non-QA visible answer can be found instead.
                                    Continue For
                                End If

                                oQ.CurrentAnswer = oAnswer

                                bAnswered = True
                                Exit For
                            End If
                        Next
                    End If

                Case WeltaRia.QuestionTypes.StringValue
                    oQ.CurrentStringValue = strDefault
                    bAnswered = True
                Case WeltaRia.QuestionTypes.NumericValue
                    oQ.CurrentFloatValue = CommonConstants.Frac2Num(strDefault)
                    bAnswered = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Unlike the Question overload, dimensions have no DefaultAnswer stage: after the exact match
    ''' fails, the first visible non-QA answer is used.
    ''' </summary>
    Public Shared Sub DynamicDefaulting_SetDynamicDefault(ByRef oDim As Dimension, ByVal strDefault As String)
        If Not oDim Is Nothing Then
            If strDefault = "" Then Return
            Dim bAnswered As Boolean = False
            Select Case oDim.QuestionType
                Case WeltaRia.QuestionTypes.MultiSelect, WeltaRia.QuestionTypes.SingleSelect

                    Dim bQaVisible As Boolean = False
                    Dim bNotQAVisible As Boolean = False

                    For Each oAnswer As Answer In oDim.Answers.GetVisibleAnswers()
                        If oAnswer.Visible Then
                            If oAnswer.InfoLinkToolTipMessage IsNot Nothing AndAlso oAnswer.InfoLinkToolTipMessage = MilenixInternalQAMessage Then
                                bQaVisible = True
                            Else
                                bNotQAVisible = True
                            End If
                        End If
                    Next

                    For Each oAnswer As Answer In oDim.Answers
                        If oAnswer.Visible AndAlso oAnswer.BackendName = strDefault Then

                            If bQaVisible AndAlso _
                            bNotQAVisible AndAlso _
                            oAnswer.InfoLinkToolTipMessage IsNot Nothing AndAlso _
                            oAnswer.InfoLinkToolTipMessage = MilenixInternalQAMessage Then
                                ' Skip this answer if it is an internal QA answer and
                                ' a non-QA visible answer can be found instead.
                                Exit For
                            End If

                            oDim.CurrentAnswer = oAnswer

                            bAnswered = True
                            Exit For
                        End If
                    Next

                    If Not bAnswered Then
                        ' Don't try to answer by rule if the question is still unanswered.
                        ' Just point the answer to the first visible option.
                        For Each oAnswer As Answer In oDim.Answers
                            If oAnswer.Visible Then

                                If bQaVisible AndAlso _
                                bNotQAVisible AndAlso _
                                oAnswer.InfoLinkToolTipMessage IsNot Nothing AndAlso _
                                oAnswer.InfoLinkToolTipMessage = MilenixInternalQAMessage Then
                                    ' Skip this answer if it is an internal QA answer and
                                    ' a non-QA visible answer can be found instead.
                                    Continue For
                                End If

                                oDim.CurrentAnswer = oAnswer

                                bAnswered = True
                                Exit For
                            End If
                        Next
                    End If

                ' StringValue dimensions are left unchanged.
                Case WeltaRia.QuestionTypes.StringValue

                Case WeltaRia.QuestionTypes.NumericValue
                    oDim.Value = CommonConstants.Frac2Num(strDefault)
                    bAnswered = True

            End Select
        End If
    End Sub
#End Region

#Region " Translate business rules "
    ''' <summary>
    ''' Translation runs only when "Translate Helper" holds a number lower than iVersion. For
    ''' example, 13 with iVersion 14 translates and 14 does not. A missing, empty or non-numeric
    ''' helper means no translation.
    ''' </summary>
    Public Shared Function QATranslate_IsTranslateAllowed(ByVal SourceWindow As AWindow, Optional ByVal iVersion As Integer = 0) As Boolean
        ' 11/17/2009 we are now creating a Translation specific question group under the Unit that will stoe the translate version information  "Translate Helper".
        ' It is a string value, non-hidden however, the default value will be hidden.  The first time the user runs a translate he will answer it, for an existing order
        ' Eng. will answer it with a previous version number, 13 (hidden).  Configurator will answer it with the latest PK code version, 101 (E,Q,I),
        ' P.M. will answer it with the lastest code release KO version number for the Milenix code.  ie. in 900 1000, P.M. will answer this with 14.
        ' We will add a window event to the order and window copy events that will clear out this question so that the translate will run on every copy of an order.
        ' 11/19/09 Note - The window copy event no longer clears this at Milenix's request.  The Window Re-order/copy tool will clear this automatically even after the
        '                 answering of this question by this DLL in STAR/STARE mode, however, it will not in non-star mode when this DLL answers the question
        '                 automatically.
        Dim bTranslate As Boolean = False
        ' The helper question is read from the unit's "Unit" group, not from SourceWindow itself.
        Dim oUnit As Window = CType(GetParentWindow(SourceWindow, SubUnitTypes.NA), Window)
        Dim oQG As QuestionGroup = oUnit.QuestionGroups.Item("Unit")
        If oQG IsNot Nothing Then
            Dim oQuestion As Question = oQG.Questions.Item("Translate Helper")
            If oQuestion IsNot Nothing AndAlso oQuestion.CurrentStringValue <> "" AndAlso IsNumeric(oQuestion.CurrentStringValue) Then
                Dim iHelper As Integer = CInt(oQuestion.CurrentStringValue)
                If iHelper < iVersion Then bTranslate = True
            End If
        End If

        Return bTranslate
    End Function
#End Region

#Region " 5/25/2016 Milenix PK system tweaks "
    ''' <summary>
    ''' Forwards to the four-argument overload with a new empty list as the last argument.
    ''' </summary>
    Public Shared Sub ValidateInternalAnswers(ByVal SourceWindow As AWindow, ByRef oQuestion As Question, ByVal InternalAnswersBackendNames As List(Of String))
        ValidateInternalAnswers(SourceWindow, oQuestion, InternalAnswersBackendNames, New List(Of String))
    End Sub
#End Region


#End Region

#Region " Temp EpicReports code "

#End Region

#Region " Temp shared code "
#End Region

#Region " Named Security support "

#End Region

#Region " Unique Text properties - getter/setter methods "

#End Region

#Region " Window equivalency testing "

#End Region

End Class
