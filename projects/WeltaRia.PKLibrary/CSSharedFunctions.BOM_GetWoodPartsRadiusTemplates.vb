' Queries wood-part, colour-code and machine tables through the library's attribute dataset
' helper, and reshapes each result into a table named "Results" with a fixed column list. It also
' builds web API settings and makes OAuth-authenticated JSON calls. The BOM_ query functions share
' one pattern: build SQL, fill a table, copy it, optionally convert or rename columns, then
' project the columns through a DataView. The API path runs from one of the
' GetMilenixSettings_API_ builders into API_Base_MakeOAuthWebAPICall, which gets a bearer token
' from API_Base_GetCustomWebAPIOAuthToken and reads "access_token" with the JSON helpers. Tokens
' and API responses are cached in oLibrary.PropertyBag, so calls that share an oLibrary share
' those cached values.
Imports WeltaRia.VSALibrary
Imports WeltaRia.MilenixPK
Imports System.Web.Script.Serialization

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Wood Parts Entity Functions"

    ''' <summary>
    ''' Returns the radius template rows for one profile with display-style column names. Profile is
    ''' matched with SQL LIKE, so without wildcards it acts as an equality test, and a % supplied by
    ''' the caller widens the match.
    ''' </summary>
    Public Shared Function BOM_GetWoodPartsRadiusTemplates(oLibrary As AVSALibrary, Profile As String) As DataTable
        Try
            Dim sbSQL As New System.Text.StringBuilder
            sbSQL.Append(" SELECT Profile, TemplateLetter, CutstockTemplate, OverallTemplateWidth, OverallTemplateThickness")
            sbSQL.Append(" FROM Milenix_SP_WoodParts_RadiusTemplates")
            ' The profile text goes through EscapeForSQL before it is placed inside the quoted
            ' literal, because the value is joined into the statement text rather than passed as a
            ' parameter.
            sbSQL.Append(String.Format(" WHERE Profile LIKE '{0}'", EscapeForSQL(Profile)))

            Dim resultsDataTable As DataTable = Nothing
            ' resultsDataTable starts as Nothing and must be assigned by FillAttributeDataset; if
            ' it stays Nothing, the Copy below throws and the Catch wraps that error.
            FillAttributeDataset(sbSQL.ToString, resultsDataTable, oLibrary)

            ' Work on a copy so the conversions and renames leave the table produced by the fill
            ' helper untouched.
            Dim DataTable_Results As DataTable = resultsDataTable.Copy
            For i = DataTable_Results.Rows.Count - 1 To 0 Step -1
                ' Profile and CutstockTemplate are passed through the Lookup conversion and the
                ' result is written back into the same column, so the column must accept the
                ' converted value.
                DataTable_Results.Rows(i)("Profile") = BOM_Convert_SharePointMultiChoiceAndLookup(DataTable_Results.Rows(i)("Profile"), "Lookup")
                DataTable_Results.Rows(i)("CutstockTemplate") = BOM_Convert_SharePointMultiChoiceAndLookup(DataTable_Results.Rows(i)("CutstockTemplate"), "Lookup")
            Next i
            ' Renames must happen before the projection because SortColumns uses the new names; a
            ' name that does not exist makes ToTable throw.
            DataTable_Results.Columns("TemplateLetter").ColumnName = "Template Letter"
            DataTable_Results.Columns("CutstockTemplate").ColumnName = "Cutstock Template"
            DataTable_Results.Columns("OverallTemplateWidth").ColumnName = "Overall Template Width"
            DataTable_Results.Columns("OverallTemplateThickness").ColumnName = "Overall Template Thickness"

            ' Despite its name, this array fixes the set and order of output columns; Profile is
            ' left out, so the result carries only the four template columns.
            Dim SortColumns As String() = New String() {"Template Letter", "Cutstock Template", "Overall Template Width", "Overall Template Thickness"}
            Dim sDataViewFilter As String = ""
            Dim sDataViewSort As String = ""
            ' With an empty filter and an empty sort, the view keeps every current row in table
            ' order, so it serves only as a column projection.
            Dim dvTemp As New DataView(DataTable_Results, sDataViewFilter, sDataViewSort, DataViewRowState.CurrentRows)
            ' ToTable with distinct False keeps duplicate rows; for example, two identical rows
            ' (A, X, 10, 2) both survive, and the new table is named "Results".
            Return dvTemp.ToTable("Results", False, SortColumns)
        Catch ex As Exception
            ' Any failure, including a missing column, is rethrown as the error
            ' GenerateStandardPKError builds from this method and the original exception.
            Throw GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod(), ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns splice direction and offset rows for a profile; the SQL reads the whole table, and
    ''' the profile match is applied in memory after conversion.
    ''' </summary>
    Public Shared Function BOM_GetWoodProfileSplicingOffsets(oLibrary As AVSALibrary, Profile As String) As DataTable
        Try
            Dim sbSQL As New System.Text.StringBuilder
            sbSQL.Append(" SELECT Profile, SpliceDirection, Offset")
            sbSQL.Append(" FROM Milenix_SP_WoodParts_WoodProfileSplicingOffsets")

            Dim resultsDataTable As DataTable = Nothing
            FillAttributeDataset(sbSQL.ToString, resultsDataTable, oLibrary)

            Dim DataTable_Results As DataTable = resultsDataTable.Copy
            For i = DataTable_Results.Rows.Count - 1 To 0 Step -1
                ' Profile is converted before filtering, so the DataView compares against the
                ' converted text and not the raw stored value.
                DataTable_Results.Rows(i)("Profile") = BOM_Convert_SharePointMultiChoiceAndLookup(DataTable_Results.Rows(i)("Profile"), "Lookup")
            Next i
            DataTable_Results.Columns("SpliceDirection").ColumnName = "Splice Direction"

            Dim SortColumns As String() = New String() {"Profile", "Splice Direction", "Offset"}
            ' The filter is a DataColumn expression, so single quotes are doubled for that syntax,
            ' turning O'Neil into [Profile] = 'O''Neil'. A Nothing Profile becomes '' and matches
            ' only rows whose converted Profile is empty.
            Dim sDataViewFilter As String = $"[Profile] = '{If(Profile, "").Replace("'", "''")}'"
            Dim sDataViewSort As String = ""
            Dim dvTemp As New DataView(DataTable_Results, sDataViewFilter, sDataViewSort, DataViewRowState.CurrentRows)
            ' Unlike the other queries, Profile is kept in the output, followed by Splice
            ' Direction and Offset.
            Return dvTemp.ToTable("Results", False, SortColumns)
        Catch ex As Exception
            Throw GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod(), ex)
        End Try
    End Function

    ''' <summary>
    ''' Looks up a colour for one finish type, by code or by colour name, and returns one row per
    ''' vendor link, with the vendor name column renamed to VendorName.
    ''' </summary>
    Public Shared Function BOM_GetMilenixColorCodeInfo(oLibrary As AVSALibrary, FinishType As String, ColorOrCode As String, bLookupAsCode As Boolean) As DataTable
        Try
            Dim sbSQL As New System.Text.StringBuilder
            sbSQL.Append(" SELECT C.MilenixColorCode, C.Color, C.Abbreviation, CV.VendorColorCode, V.Name, V.VendorNumber")
            sbSQL.Append(" FROM Milenix_ColorCodes C")
            ' The inner joins drop colours with no vendor link and links whose vendor row is
            ' missing, and a colour with two vendors yields two rows.
            sbSQL.Append(" JOIN Milenix_ColorCode_Vendor CV")
            sbSQL.Append(" ON C.ID = CV.ColorCodeID")
            sbSQL.Append(" JOIN Milenix_Vendors V")
            sbSQL.Append(" ON CV.VendorID = V.VendorID")
            sbSQL.AppendFormat(" WHERE CV.FinishType = '{0}'", EscapeForSQL(FinishType))

            ' bLookupAsCode chooses which column ColorOrCode is matched against: True uses
            ' MilenixColorCode and False uses Color. Both use LIKE, so wildcards in the input
            ' widen the match.
            If bLookupAsCode = True Then
                sbSQL.AppendFormat(" AND C.MilenixColorCode LIKE '{0}'", EscapeForSQL(ColorOrCode))
            Else
                sbSQL.AppendFormat(" AND C.Color LIKE '{0}'", EscapeForSQL(ColorOrCode))
            End If

            Dim resultsDataTable As DataTable = Nothing
            FillAttributeDataset(sbSQL.ToString, resultsDataTable, oLibrary)

            Dim DataTable_Results As DataTable = resultsDataTable.Copy
            ' Renamed because the output column list uses VendorName; leaving the column as Name
            ' would make ToTable throw.
            DataTable_Results.Columns("Name").ColumnName = "VendorName"

            Dim SortColumns As String() = New String() {"MilenixColorCode", "Color", "Abbreviation", "VendorColorCode", "VendorName", "VendorNumber"}
            Dim sDataViewFilter As String = ""
            Dim sDataViewSort As String = ""
            Dim dvTemp As New DataView(DataTable_Results, sDataViewFilter, sDataViewSort, DataViewRowState.CurrentRows)
            Return dvTemp.ToTable("Results", False, SortColumns)
        Catch ex As Exception
            Throw GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod(), ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the colour name and abbreviation for a code without any vendor join, so a code with
    ''' no vendor links still returns a row.
    ''' </summary>
    Public Shared Function BOM_GetMilenixColorCodeInfo_ColorByCode(oLibrary As AVSALibrary, Code As String) As DataTable
        Try
            Dim sbSQL As New System.Text.StringBuilder
            sbSQL.Append(" SELECT C.Color, C.Abbreviation")
            sbSQL.Append(" FROM Milenix_ColorCodes C")
            sbSQL.AppendFormat(" WHERE C.MilenixColorCode LIKE '{0}'", EscapeForSQL(Code))

            Dim resultsDataTable As DataTable = Nothing
            FillAttributeDataset(sbSQL.ToString, resultsDataTable, oLibrary)

            Dim DataTable_Results As DataTable = resultsDataTable.Copy

            Dim SortColumns As String() = New String() {"Color", "Abbreviation"}
            Dim sDataViewFilter As String = ""
            Dim sDataViewSort As String = ""
            Dim dvTemp As New DataView(DataTable_Results, sDataViewFilter, sDataViewSort, DataViewRowState.CurrentRows)
            Return dvTemp.ToTable("Results", False, SortColumns)
        Catch ex As Exception
            Throw GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod(), ex)
        End Try
    End Function

    ''' <summary>
    ''' Finds the workcenter linked to a metal cutting machine; the aliases WorkcenterID and
    ''' WorkcenterName are the names the output column list expects.
    ''' </summary>
    Public Shared Function BOM_GetMetalCuttingMachineInfo(oLibrary As AVSALibrary, MachineName As String) As DataTable
        Try
            Dim sbSQL As New System.Text.StringBuilder
            sbSQL.Append(" SELECT W.ID as [WorkcenterID], W.Name as [WorkcenterName]")
            sbSQL.Append(" FROM Milenix_SP_MilenixMetalCuttingMachines M")
            sbSQL.Append(" JOIN Milenix_Workstations W")
            sbSQL.Append(" ON M.WorkcenterNumber = W.ID")
            ' MachineName has no table alias, so it must resolve to a single column across the
            ' joined tables.
            sbSQL.AppendFormat(" WHERE MachineName LIKE '{0}'", EscapeForSQL(MachineName))

            Dim resultsDataTable As DataTable = Nothing
            FillAttributeDataset(sbSQL.ToString, resultsDataTable, oLibrary)

            Dim DataTable_Results As DataTable = resultsDataTable.Copy

            Dim SortColumns As String() = New String() {"WorkcenterID", "WorkcenterName"}
            Dim sDataViewFilter As String = ""
            Dim sDataViewSort As String = ""
            Dim dvTemp As New DataView(DataTable_Results, sDataViewFilter, sDataViewSort, DataViewRowState.CurrentRows)
            Return dvTemp.ToTable("Results", False, SortColumns)
        Catch ex As Exception
            Throw GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod(), ex)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Builds a link by appending a file path to the dashboard base URL setting, adding a slash
    ''' only when the path lacks a leading one; base B with "docs/a.pdf" or with "/docs/a.pdf" both
    ''' give "B/docs/a.pdf".
    ''' </summary>
    Public Shared Function GetInfoLinkURL(strFullFileName As String) As String
        Dim strURL As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixDashboardBaseURL)
        ' When the setting is Nothing the function returns Nothing; otherwise strFullFileName must
        ' not be Nothing, since StartsWith is called on it.
        If Not strURL Is Nothing Then
            If Not strFullFileName.StartsWith("/") Then
                strURL &= "/"
            End If
            Return strURL & strFullFileName
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Each of these builders fills the same seven CustomWebAPISettings fields from settings keyed
    ''' for one service. They differ only in the keys they read, and the object they return is what
    ''' the API_Base_ functions consume.
    ''' </summary>
    Public Shared Function GetMilenixSettings_API_FENMEROWebCP() As CustomWebAPISettings
        Dim oCustomWebAPISettings As New CustomWebAPISettings
        oCustomWebAPISettings.URL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIBaseURL_FENMEROWebCP)
        oCustomWebAPISettings.TokenURL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPITokenURL_FENMEROWebCP)
        oCustomWebAPISettings.GrantType = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIGrantType_FENMEROWebCP)
        oCustomWebAPISettings.SystemKey = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPISystemKey_FENMEROWebCP)
        oCustomWebAPISettings.UserID = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIUserID_FENMEROWebCP)
        oCustomWebAPISettings.Password = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIPassword_FENMEROWebCP)
        oCustomWebAPISettings.Environment = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIEnvironment_FENMEROWebCP)

        Return oCustomWebAPISettings
    End Function
    ''' <summary>
    ''' Same shape as the builder above, reading the _Custom keys so the custom endpoint can have
    ''' its own URL, token URL and credentials.
    ''' </summary>
    Public Shared Function GetMilenixSettings_API_FENMEROWebCP_Custom() As CustomWebAPISettings
        Dim oCustomWebAPISettings As New CustomWebAPISettings
        oCustomWebAPISettings.URL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIBaseURL_FENMEROWebCP_Custom)
        oCustomWebAPISettings.TokenURL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPITokenURL_FENMEROWebCP_Custom)
        oCustomWebAPISettings.GrantType = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIGrantType_FENMEROWebCP_Custom)
        oCustomWebAPISettings.SystemKey = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPISystemKey_FENMEROWebCP_Custom)
        oCustomWebAPISettings.UserID = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIUserID_FENMEROWebCP_Custom)
        oCustomWebAPISettings.Password = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIPassword_FENMEROWebCP_Custom)
        oCustomWebAPISettings.Environment = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIEnvironment_FENMEROWebCP_Custom)

        Return oCustomWebAPISettings
    End Function

    Public Shared Function GetMilenixSettings_API_MilenixWCFService() As CustomWebAPISettings
        Dim oCustomWebAPISettings As New CustomWebAPISettings
        oCustomWebAPISettings.URL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIBaseURL_MilenixWCFService)
        oCustomWebAPISettings.TokenURL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPITokenURL_MilenixWCFService)
        oCustomWebAPISettings.GrantType = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIGrantType_MilenixWCFService)
        oCustomWebAPISettings.SystemKey = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPISystemKey_MilenixWCFService)
        oCustomWebAPISettings.UserID = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIUserID_MilenixWCFService)
        oCustomWebAPISettings.Password = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIPassword_MilenixWCFService)
        oCustomWebAPISettings.Environment = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIEnvironment_MilenixWCFService)

        Return oCustomWebAPISettings
    End Function

    Public Shared Function GetMilenixSettings_API_MilenixReportsWCF() As CustomWebAPISettings
        Dim oCustomWebAPISettings As New CustomWebAPISettings
        oCustomWebAPISettings.URL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIBaseURL_MilenixReportsWCF)
        oCustomWebAPISettings.TokenURL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPITokenURL_MilenixReportsWCF)
        oCustomWebAPISettings.GrantType = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIGrantType_MilenixReportsWCF)
        oCustomWebAPISettings.SystemKey = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPISystemKey_MilenixReportsWCF)
        oCustomWebAPISettings.UserID = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIUserID_MilenixReportsWCF)
        oCustomWebAPISettings.Password = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIPassword_MilenixReportsWCF)
        oCustomWebAPISettings.Environment = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixAPIEnvironment_MilenixReportsWCF)

        Return oCustomWebAPISettings
    End Function
    ''' <summary>
    ''' Allows you to configure the URL used for an Authorization token.
    ''' Returns NULL on any error with the formating of the data sent to the API.
    ''' </summary>
    ''' <param name="oLibrary">PK Library.</param>
    ''' <param name="oCustomWebAPISettings">Object to give the API call data.</param>
    ''' <param name="fromCache">Set to TRUE to get a cached copy of the Token.</param>
    ''' <returns>JSON string.</returns>
    Private Shared Function API_Base_GetCustomWebAPIOAuthToken(ByVal oLibrary As AVSALibrary, ByVal oCustomWebAPISettings As CustomWebAPISettings, Optional ByVal fromCache As Boolean = True) As String
        ' strResponse ends as the bearer token or Nothing. The cache key is "OAuthTokenCache_"
        ' plus TokenURL, so settings that share a token URL share one cached token.
        Dim strResponse As String = Nothing
        ' Without a token URL no token can be requested, and the calling API function then
        ' proceeds without an Authorization header.
        If String.IsNullOrEmpty(oCustomWebAPISettings.TokenURL) Then
            Return Nothing
        End If
        ' Passing fromCache False skips the lookup and forces a new request, whose result then
        ' replaces the cached entry.
        If fromCache = True Then
            strResponse = FindProperty(oLibrary.PropertyBag, "OAuthTokenCache_" & oCustomWebAPISettings.TokenURL)
        End If
        If String.IsNullOrEmpty(strResponse) Then
            ' Form fields are appended only when set, each prefixed with "&"; for example, UserID
            ' "a b" with GrantType password gives "&username=a%20b&grant_type=password". Only
            ' username and password go through Uri.EscapeDataString.
            Dim strPostdata As String = ""
            If Not String.IsNullOrEmpty(oCustomWebAPISettings.UserID) Then
                strPostdata &= "&username=" & Uri.EscapeDataString(oCustomWebAPISettings.UserID)
            End If
            If Not String.IsNullOrEmpty(oCustomWebAPISettings.Password) Then
                strPostdata &= "&password=" & Uri.EscapeDataString(oCustomWebAPISettings.Password)
            End If
            If Not String.IsNullOrEmpty(oCustomWebAPISettings.GrantType) Then
                strPostdata &= "&grant_type=" & oCustomWebAPISettings.GrantType
            End If
            If Not String.IsNullOrEmpty(oCustomWebAPISettings.SystemKey) Then
                strPostdata &= "&system_key=" & oCustomWebAPISettings.SystemKey
            End If

            ' ContentLength must equal the UTF-8 byte count rather than the character count, so it
            ' is taken from the encoded payload.
            Dim stringPayload As Byte() = System.Text.Encoding.UTF8.GetBytes(strPostdata)
            Dim oWebRequest As System.Net.WebRequest = System.Net.WebRequest.Create(oCustomWebAPISettings.TokenURL)
            oWebRequest.Method = "POST"
            oWebRequest.ContentLength = stringPayload.Length
            oWebRequest.ContentType = "application/x-www-form-urlencoded"
            ' A failure to open or write the request stream returns Nothing instead of throwing,
            ' so the caller simply gets no token.
            Try
                Using requestWriter As IO.Stream = oWebRequest.GetRequestStream()
                    requestWriter.Write(stringPayload, 0, stringPayload.Length)
                End Using
            Catch ex As Exception
                Return Nothing
            End Try

            Dim webResponse As System.Net.WebResponse = Nothing
            Try
                ' GetResponse throws for error status codes as well as for network failures; both
                ' end in Nothing, and the Finally still closes any response that was received.
                webResponse = oWebRequest.GetResponse
                Using stream As IO.Stream = webResponse.GetResponseStream
                    Dim responseStreamReader As New IO.StreamReader(stream)
                    Dim strJSON As String = responseStreamReader.ReadToEnd

                    ' Only access_token is kept. The search looks through nested objects and
                    ' arrays, and TryCast makes a non-string value count as not found.
                    Dim strValue As String = TryCast(JSON_GetFirstValueByKey("access_token", strJSON), String)
                    If Not strValue Is Nothing Then
                        strResponse = strValue
                    End If
                End Using
            Catch ex As Exception
                Return Nothing
            Finally
                If Not webResponse Is Nothing Then
                    webResponse.Close()
                End If
            End Try
        End If

        ' This also runs for a token that came from the cache, storing the same value again under
        ' the same key.
        If Not String.IsNullOrEmpty(strResponse) Then
            AddToPropertyBag(oLibrary.PropertyBag, "OAuthTokenCache_" & oCustomWebAPISettings.TokenURL, strResponse)
        End If
        Return strResponse
    End Function

    ''' <summary>
    ''' Forms a call to our APIs for OAuth based logins.
    ''' Returns NULL on any error with the formating of the data sent to the API.
    ''' </summary>
    ''' <param name="oLibrary">PK Library.</param>
    ''' <param name="oCustomWebAPISettings">Object to give the API call data.</param>
    ''' <param name="requestMethod">Commonly GET, POST, PUT.</param>
    ''' <param name="endpointSpecification">Specified endpoint on API. Base domain will come from oCustomWebAPISettings.</param>
    ''' <param name="inputData">JSON String to send to the API.</param>
    ''' <param name="fromCache">Set to TRUE to get a cached copy of the WebAPI result.</param>
    ''' <returns>JSON string.</returns>
    Private Shared Function API_Base_MakeOAuthWebAPICall(ByVal oLibrary As AVSALibrary, ByVal oCustomWebAPISettings As CustomWebAPISettings, ByVal requestMethod As String, ByVal endpointSpecification As String, ByVal inputData As String, Optional ByVal fromCache As Boolean = True) As String
        ' Without a base URL nothing is sent and Nothing is returned.
        If String.IsNullOrEmpty(oCustomWebAPISettings.URL) Then
            Return Nothing
        End If
        Dim request As System.Net.HttpWebRequest
        Dim strResponse As String = Nothing
        Dim response As System.Net.HttpWebResponse = Nothing
        Dim reader As IO.StreamReader
        ' inputData is encoded once and used for both attempts; it must not be Nothing, since
        ' GetBytes would throw outside any Try.
        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(inputData)
        Dim requestStream As IO.Stream = Nothing
        Dim strAPIToken As String
        Dim photoRequestUri As Uri
        ' The cache key combines the full endpoint, method and body; for example, base B, endpoint
        ' "/orders", GET and body "" give "B/orders:GET:". Identical calls on the same oLibrary
        ' then return the stored text without contacting the server.
        Dim strCacheKey As String = oCustomWebAPISettings.URL & endpointSpecification & ":" & requestMethod & ":" & inputData
        Dim objData As String

        'Get from the cache if possbile.
        If fromCache = True Then
            objData = FindProperty(oLibrary.PropertyBag, strCacheKey)
            If Not objData Is Nothing AndAlso objData <> "" Then
                Return objData
            End If
        End If

        ' The token comes from the cache when possible; an empty token leaves the request without
        ' an Authorization header rather than stopping the call.
        strAPIToken = API_Base_GetCustomWebAPIOAuthToken(oLibrary, oCustomWebAPISettings, True)
        photoRequestUri = New Uri(oCustomWebAPISettings.URL & endpointSpecification)
        request = DirectCast(System.Net.WebRequest.Create(photoRequestUri), System.Net.HttpWebRequest)
        If Not String.IsNullOrEmpty(strAPIToken) Then
            request.Headers("Authorization") = "Bearer " & strAPIToken
        End If
        request.Accept = "application/json"
        request.Method = requestMethod
        ' Only POST and PUT carry the JSON body; other methods send no body even when inputData is
        ' set, though inputData is still part of the cache key.
        If requestMethod = "POST" Or requestMethod = "PUT" Then
            Try
                request.ContentType = "application/json"
                request.ContentLength = data.Length
                requestStream = request.GetRequestStream
                requestStream.Write(data, 0, data.Length)
            Catch ex As Exception
                Return Nothing
            Finally
                If Not requestStream Is Nothing Then
                    requestStream.Close()
                End If
            End Try
        End If
        Try
            ' A failure here returns Nothing, and the Finally closes the response if one was
            ' received.
            response = DirectCast(request.GetResponse(), System.Net.HttpWebResponse)
            reader = New IO.StreamReader(response.GetResponseStream)
            strResponse = reader.ReadToEnd
        Catch ex As Exception
            Return Nothing
        Finally
            If Not response Is Nothing Then
                response.Close()
            End If
        End Try

        'When you don't have an authToken you get a 401 error.
        If strResponse.Contains("Authorization has been denied for this request.") Then
            ' A reply containing the denial text triggers one retry. A fresh token is requested
            ' with fromCache False, which also replaces the cached token, and a new request object
            ' is built because a sent HttpWebRequest cannot be reused. There is no further retry
            ' if the second reply is also denied.
            strAPIToken = API_Base_GetCustomWebAPIOAuthToken(oLibrary, oCustomWebAPISettings, False)
            request = DirectCast(System.Net.WebRequest.Create(photoRequestUri), System.Net.HttpWebRequest)
            If Not String.IsNullOrEmpty(strAPIToken) Then
                request.Headers("Authorization") = "Bearer " & strAPIToken
            End If
            request.Accept = "application/json"
            request.Method = requestMethod
            If requestMethod = "POST" Or requestMethod = "PUT" Then
                Try
                    request.ContentType = "application/json"
                    request.ContentLength = data.Length
                    requestStream = request.GetRequestStream
                    requestStream.Write(data, 0, data.Length)
                Catch ex As Exception
                    Return Nothing
                Finally
                    If Not requestStream Is Nothing Then
                        requestStream.Close()
                    End If
                End Try
            End If
            Try
                response = DirectCast(request.GetResponse(), System.Net.HttpWebResponse)
                reader = New IO.StreamReader(response.GetResponseStream)
                strResponse = reader.ReadToEnd
            Catch ex As Exception
                Return Nothing
            Finally
                If Not response Is Nothing Then
                    response.Close()
                End If
            End Try
        End If
        ' Empty replies are not stored either, so the next call with the same key goes back to the
        ' server.
        If Not String.IsNullOrEmpty(strResponse) Then
            If strResponse.Contains("Authorization has been denied for this request.") = False Then
                'No reason to save this if it is not what we are looking for.
                AddToPropertyBag(oLibrary.PropertyBag, strCacheKey, strResponse)
            End If
        End If

        Return strResponse
    End Function

#Region "JSON Functions"
    ''' <summary>
    ''' Deserializes with JavaScriptSerializer into Dictionary(Of String, Object) for objects,
    ''' Object() for arrays, or a primitive value. Empty input, or text that is not valid JSON such
    ''' as a plain error message, yields Nothing instead of an exception.
    ''' </summary>
    Private Shared Function JSON_ConvertJSONtoObject(strInput As String) As Object
        If Not String.IsNullOrEmpty(strInput) Then
            Try
                Dim serializer As New JavaScriptSerializer
                Dim oTransaction As Object = serializer.Deserialize(Of Object)(strInput)
                Return oTransaction
            Catch
                'Usage case: {"OrderNumber": "20T10005 - 2",    "LineItems": [{"LineNumber": 1,    "Details": "Test Item 2", "RetailPrice": 150,  "Quantity": 2}]}
                'This the way "some" systems will return an error:  'Failed to process order. Invalid order.'
            End Try
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Parses the text first, so unparseable input falls through to the object overload as Nothing
    ''' and returns Nothing.
    ''' </summary>
    Private Shared Function JSON_GetFirstValueByKey(strKey As String, strJSON As String) As Object
        Dim oJSON As Object = JSON_ConvertJSONtoObject(strJSON)
        Return JSON_GetFirstValueByKey(strKey, oJSON)
    End Function
    ''' <summary>
    ''' Searches depth first: a dictionary's own key is checked before any child, then child
    ''' dictionaries and arrays are searched in enumeration order and the first non-Nothing hit
    ''' wins. For {"data":{"access_token":"t"}}, the top level lacks the key, so the search goes
    ''' into data and returns "t". A key present with a null value returns Nothing at once.
    ''' ContainsKey, Item and the For Each rely on late binding because oJSON is typed Object.
    ''' </summary>
    Private Shared Function JSON_GetFirstValueByKey(strKey As String, oJSON As Object) As Object
        Dim strReturn As Object
        If Not oJSON Is Nothing Then
            If oJSON.GetType Is GetType(Dictionary(Of String, Object)) Then
                If oJSON.ContainsKey(strKey) Then
                    strReturn = oJSON.Item(strKey)
                    Return strReturn
                End If
                For Each oEntry As KeyValuePair(Of String, Object) In oJSON
                    If Not oEntry.Value Is Nothing Then
                        If oEntry.Value.GetType Is GetType(Dictionary(Of String, Object)) OrElse oEntry.Value.GetType Is GetType(Object()) Then
                            Dim Resp As Object = JSON_GetFirstValueByKey(strKey, oEntry.Value)
                            If Not Resp Is Nothing Then
                                Return Resp
                            End If
                        End If
                    End If
                Next
            ElseIf oJSON.GetType Is GetType(Object()) Then
                ' Arrays are scanned element by element and primitive elements are skipped, so a
                ' key can only be found inside an object.
                For Each oEntry As Object In oJSON
                    If Not oEntry Is Nothing AndAlso (oEntry.GetType Is GetType(Dictionary(Of String, Object)) OrElse oEntry.GetType Is GetType(Object())) Then
                        Dim Resp As Object = JSON_GetFirstValueByKey(strKey, oEntry)
                        If Not Resp Is Nothing Then
                            Return Resp
                        End If
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Parses the text and hands the key, value and parsed object to the object overload.
    ''' </summary>
    Private Shared Function JSON_GetFirstNodeKeyValue(strKey As String, strValue As String, strJSON As String) As Object
        Dim oJSON As Object = JSON_ConvertJSONtoObject(strJSON)
        Return JSON_GetFirstNodeKeyValue(strKey, strValue, oJSON)
    End Function

#End Region

End Class
