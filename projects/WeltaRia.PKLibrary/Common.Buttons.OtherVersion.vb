' Another version of members of CommonConstants that its built pieces also hold: those are built, these are not (see README).
Partial Public Class CommonConstants

    ''' <summary>
    ''' The dictionary keys are these member names (via ToString), not their numbers. Renaming a
    ''' member changes its key, and GetMilenixPKSetting then finds only what was stored under
    ''' the new name. The numbers matter only to the Enum.IsDefined check in
    ''' GetMilenixPKSetting.
    ''' </summary>
    Public Enum MilenixPKSetting
        ''' <summary>
        ''' The numbers have gaps (3, 6, 9, 44 to 49 and others), so a cast such as CType(3,
        ''' MilenixPKSetting) is not a defined member and GetMilenixPKSetting returns Nothing for
        ''' it. Members may be renumbered freely as long as no caller stores or casts the raw
        ''' numbers, because lookups go through the member name.
        ''' </summary>
        SystemName = 0
        ''' <summary>
        ''' The seven LocalConnectionString_* members are filled from ConnectionSetting elements
        ''' whose keys start with Current_, Test_ or Live_. Each is stored only when its element has
        ''' both Server and Database attributes.
        ''' </summary>
        LocalConnectionString_SharePoint = 1
        LocalConnectionString_ProQuote = 2
        LocalConnectionString_ProQuote_FENMERO = 4
        LocalConnectionString_Test_ProQuote = 5
        LocalConnectionString_Test_ProQuote_FENMERO = 7
        LocalConnectionString_Live_ProQuote = 8
        LocalConnectionString_Live_ProQuote_FENMERO = 10
        ''' <summary>
        ''' These three come from the Credential element named by the SharePointPK application's
        ''' CredentialKey. That credential is separate from the GeneralPK credential used in the
        ''' connection strings.
        ''' </summary>
        SharePointWebservice_UserID = 11
        SharePointWebservice_Password = 12
        SharePointWebservice_Domain = 13
        ''' <summary>
        ''' Each list group follows the same pattern: SiteURL, then ListName, then ViewName. Each
        ''' one is stored only when the one before it was found, so a ViewName never exists without
        ''' its ListName and SiteURL.
        ''' </summary>
        FinishedPartTemplates_SiteURL = 14
        FinishedPartTemplates_ListName = 15
        FinishedPartTemplates_ViewName = 16
        SpecialOrderHardware_SiteURL = 17
        SpecialOrderHardware_ListName = 18
        SpecialOrderHardware_ViewName = 19
        CutstockTemplateParts_SiteURL = 20
        CutstockTemplateParts_ListName = 21
        CutstockTemplateParts_ViewName = 22
        MilenixExtrusionTemplates_SiteURL = 23
        MilenixExtrusionTemplates_ListName = 24
        MilenixExtrusionTemplates_ViewName = 25
        MilenixExtrusionMillParts_SiteURL = 26
        MilenixExtrusionMillParts_ListName = 27
        MilenixExtrusionMillParts_ViewName = 28
        WoodPartsProfiles_SiteURL = 29
        WoodPartsProfiles_ListName = 30
        WoodPartsProfiles_ViewName = 31
        WarehousePicklistProfiles_SiteURL = 32
        WarehousePicklistProfiles_ListName = 33
        WarehousePicklistProfiles_ViewName = 34
        WoodPartsProfilesJointedToSize_SiteURL = 35
        WoodPartsProfilesJointedToSize_ListName = 36
        WoodPartsProfilesJointedToSize_ViewName = 37
        WoodPartsRadiusTemplates_SiteURL = 38
        WoodPartsRadiusTemplates_ListName = 39
        WoodPartsRadiusTemplates_ViewName = 40
        CutstockTemplateInstructions_SiteURL = 41
        CutstockTemplateInstructions_ListName = 42
        CutstockTemplateInstructions_ViewName = 43
        ''' <summary>
        ''' Each API group uses a block of ten numbers starting at a multiple of ten. URL is at +0,
        ''' then TokenURL, SystemKey, GrantType, UserID, Password and Environment at +6. All seven
        ''' attributes come from one APISetting element plus its credential.
        ''' </summary>
        API_FENMEROWebCP_URL = 50
        API_FENMEROWebCP_TokenURL = 51
        API_FENMEROWebCP_SystemKey = 52
        API_FENMEROWebCP_GrantType = 53
        API_FENMEROWebCP_UserID = 54
        API_FENMEROWebCP_Password = 55
        API_FENMEROWebCP_Environment = 56
        ''' <summary>
        ''' The _Custom group is read from its own APISetting element (Key
        ''' 'API_FENMEROWebCP_Custom'). It does not fall back to the plain API_FENMEROWebCP values
        ''' when an attribute is absent.
        ''' </summary>
        API_FENMEROWebCP_Custom_URL = 60
        API_FENMEROWebCP_Custom_TokenURL = 61
        API_FENMEROWebCP_Custom_SystemKey = 62
        API_FENMEROWebCP_Custom_GrantType = 63
        API_FENMEROWebCP_Custom_UserID = 64
        API_FENMEROWebCP_Custom_Password = 65
        API_FENMEROWebCP_Custom_Environment = 66
        API_MilenixWCFService_URL = 70
        API_MilenixWCFService_TokenURL = 71
        API_MilenixWCFService_SystemKey = 72
        API_MilenixWCFService_GrantType = 73
        API_MilenixWCFService_UserID = 74
        API_MilenixWCFService_Password = 75
        API_MilenixWCFService_Environment = 76
        API_MilenixReportsWCF_URL = 80
        API_MilenixReportsWCF_TokenURL = 81
        API_MilenixReportsWCF_SystemKey = 82
        API_MilenixReportsWCF_GrantType = 83
        API_MilenixReportsWCF_UserID = 84
        API_MilenixReportsWCF_Password = 85
        API_MilenixReportsWCF_Environment = 86
        ''' <summary>
        ''' InfoLinkURL is read from the GeneralPK application's config element, the same element
        ''' that supplies the connection-string credential key.
        ''' </summary>
        InfoLinkURL = 100
    End Enum

    ''' <summary>
    ''' Built once by its initializer when the class's shared fields are initialized. It stays
    ''' Nothing when the file is absent or unreadable, and then every GetMilenixPKSetting call
    ''' returns Nothing. It is declared above the shared SqlConnection fields, so it is filled
    ''' before SqlConnectionInitialize reads it.
    ''' </summary>
    Protected Shared MilenixPKSettings As Generic.Dictionary(Of String, String) = MilenixPKSettings_Initialize()

    ''' <summary>
    ''' Reads MilenixSettings.config.enc and returns a name-to-value dictionary keyed by
    ''' MilenixPKSetting names. Returns Nothing when the file is missing or any step throws.
    ''' Returns an empty dictionary when the decrypted text is empty. A missing XML node or
    ''' attribute only leaves that key out; it is not an error.
    ''' </summary>
    Protected Shared Function MilenixPKSettings_Initialize() As Generic.Dictionary(Of String, String)
        ' During the field initializer the field is still Nothing, so the first call always reads
        ' the file. Any later call returns the cached dictionary as it is, so changes made to the
        ' file after the type was initialized are not picked up.
        If MilenixPKSettings IsNot Nothing Then Return MilenixPKSettings

        ' does the encrypted config file exist? if so, get all the required stuff
        Dim returnSettings As New Generic.Dictionary(Of String, String)
        ' The settings file sits above the "\configurators\" folder when the assembly lives
        ' under one. Otherwise it sits beside the assembly. Example:
        ' "C:\App\Configurators\PK\Lib.dll" gives "C:\App\MilenixSettings.config.enc", and
        ' "C:\App\Bin\Lib.dll" gives "C:\App\Bin\MilenixSettings.config.enc".
        Dim encConfigFilePath As String = Reflection.Assembly.GetExecutingAssembly().Location
        ' The search runs on a lower-cased copy, so "\Configurators\" and "\CONFIGURATORS\" match
        ' alike. When the segment appears more than once, the last one wins:
        ' "C:\A\Configurators\B\Configurators\Lib.dll" cuts at the second and gives
        ' "C:\A\Configurators\B". The index found in the copy is then used on the original string.
        Dim iFoundAt As Integer = encConfigFilePath.ToLower.LastIndexOf("\configurators\")
        If iFoundAt = -1 Then
            ' With no configurators segment, the cut falls at the last backslash, which drops only
            ' the assembly's file name.
            iFoundAt = encConfigFilePath.LastIndexOf("\")
        End If
        ' A location with no backslash at all is kept whole. For example "Lib.dll" becomes
        ' "Lib.dll\MilenixSettings.config.enc".
        If iFoundAt = -1 Then iFoundAt = encConfigFilePath.Length
        encConfigFilePath = encConfigFilePath.Substring(0, iFoundAt)
        encConfigFilePath = encConfigFilePath + "\MilenixSettings.config.enc"
        ' When the file is absent, decryption is never attempted and control goes straight to the
        ' final Return Nothing.
        If My.Computer.FileSystem.FileExists(encConfigFilePath) Then
            Try
                ' Any exception from the encryption object, such as an unreadable or undecryptable
                ' file, lands in the Catch below, and the function then returns Nothing rather
                ' than a partial dictionary.
                Dim dEncryption As New TormeVex.Security.Encryption
                ' The decrypted result is turned into text with ToString before parsing, so
                ' LoadXml always receives a String.
                Dim strConfig As String = dEncryption.Decrypt(encConfigFilePath).ToString
                Dim xmlNode As System.Xml.XmlNode
                Dim xmlNode2 As System.Xml.XmlNode
                If strConfig.Length > 0 Then
                    Dim xmlDoc As New System.Xml.XmlDocument
                    ' Malformed XML makes LoadXml throw. The Catch then discards everything, so
                    ' one bad file yields Nothing, not an empty dictionary.
                    xmlDoc.LoadXml(strConfig)

                    xmlNode = Nothing
                    xmlNode2 = Nothing
                    ' strConnection is reused below for every connection string. Each block
                    ' assigns it fresh before adding, so a value from an earlier block never leaks
                    ' into a later key.
                    Dim strConnection As String = String.Empty

                    ' get the system name
                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/GlobalSettings/config/@SystemName")
                    ' SystemName is an attribute of GlobalSettings/config, not of an application
                    ' element. The XPath selects the attribute node itself, so xmlNode.Value is
                    ' the attribute text.
                    If xmlNode IsNot Nothing Then
                        strConnection = xmlNode.Value
                        returnSettings.Add(MilenixPKSetting.SystemName.ToString, strConnection)
                    End If

                    ' get the InfoLinkURL
                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='GeneralPK']/config/@InfoLinkURL")
                    ' Only the first matching attribute is used, since SelectSingleNode returns
                    ' one node even if several GeneralPK applications exist.
                    If xmlNode IsNot Nothing Then
                        returnSettings.Add(MilenixPKSetting.InfoLinkURL.ToString, xmlNode.Value)
                    End If

                    'get the credential
                    Dim strCredSHA As String = ""
                    ' The credential is found in two hops: GeneralPK's config has a CredentialKey,
                    ' which names a Credential element under CONFIGURATION/Credentials. For
                    ' example, CredentialKey="C1" selects Credential[@Key='C1']. This must run
                    ' before the connection-string blocks, since they all append strCredSHA.
                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='GeneralPK']/config/@CredentialKey")
                    If xmlNode IsNot Nothing Then
                        ' The key is pasted into the XPath between single quotes. A key containing
                        ' a single quote makes the expression invalid, SelectSingleNode throws,
                        ' and the Catch makes the whole function return Nothing.
                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode.Value & "']")
                        If xmlNode IsNot Nothing Then
                            ' TrustedConnection is checked first and compared case-insensitively,
                            ' so "TRUE" or "True" both select integrated security and any
                            ' UserID/Password on the same element are ignored. Any other value,
                            ' such as "yes", falls through to the uid/password branch.
                            If xmlNode.Attributes("TrustedConnection") IsNot Nothing AndAlso xmlNode.Attributes("TrustedConnection").Value.ToLower = "true" Then
                                strCredSHA = ";Integrated Security = True"
                            Else
                                ' Both UserID and Password must be present. If only one is, or the
                                ' credential element is missing, strCredSHA stays empty and every
                                ' connection string is built without credentials, e.g. "Data
                                ' Source=SQL1;Initial Catalog=PQ".
                                If xmlNode.Attributes("UserID") IsNot Nothing AndAlso
                                            xmlNode.Attributes("Password") IsNot Nothing Then
                                    ' Example: UserID="u", Password="p" gives ";uid=u;password=p".
                                    ' The leading semicolon lets it be appended directly after the
                                    ' Initial Catalog part.
                                    strCredSHA = ";uid=" + xmlNode.Attributes("UserID").Value + ";password=" + xmlNode.Attributes("Password").Value
                                End If
                            End If
                        End If
                    End If


                    '=== Connection Strings ============================================
                    '    LocalConnectionString_SharePoint
                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Current_SharePoint']")
                    ' Each connection string needs both Server and Database. Example:
                    ' Server="SQL1", Database="PQ", UserID="u", Password="p" gives "Data
                    ' Source=SQL1;Initial Catalog=PQ;uid=u;password=p". The ProQuote settings
                    ' are read from the *_Milenix keys and the FENMERO settings from the *_FENMERO
                    ' keys.
                    If xmlNode IsNot Nothing AndAlso
                            xmlNode.Attributes("Server") IsNot Nothing AndAlso
                            xmlNode.Attributes("Database") IsNot Nothing Then
                        ' With a trusted credential the same element gives "Data
                        ' Source=SQL1;Initial Catalog=PQ;Integrated Security = True". If Server or
                        ' Database is missing, the key is left out entirely, and the matching
                        ' shared SqlConnection later gets no data source.
                        strConnection = "Data Source=" + xmlNode.Attributes("Server").Value + ";Initial Catalog=" + xmlNode.Attributes("Database").Value + strCredSHA
                        returnSettings.Add(MilenixPKSetting.LocalConnectionString_SharePoint.ToString, strConnection)
                    End If
                    '    LocalConnectionString_ProQuote
                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Current_Milenix']")
                    ' Every connection block appends the same strCredSHA, so all seven connection
                    ' strings share the GeneralPK credential. A ConnectionSetting element cannot
                    ' carry its own credential here.
                    If xmlNode IsNot Nothing AndAlso
                            xmlNode.Attributes("Server") IsNot Nothing AndAlso
                            xmlNode.Attributes("Database") IsNot Nothing Then
                        strConnection = "Data Source=" + xmlNode.Attributes("Server").Value + ";Initial Catalog=" + xmlNode.Attributes("Database").Value + strCredSHA
                        returnSettings.Add(MilenixPKSetting.LocalConnectionString_ProQuote.ToString, strConnection)
                    End If
                    '    LocalConnectionString_ProQuote_FENMERO
                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Current_FENMERO']")
                    ' The FENMERO elements use the same Server/Database attributes and the same
                    ' credential suffix as the Milenix ones; only the ConnectionSetting key
                    ' differs.
                    If xmlNode IsNot Nothing AndAlso
                            xmlNode.Attributes("Server") IsNot Nothing AndAlso
                            xmlNode.Attributes("Database") IsNot Nothing Then
                        strConnection = "Data Source=" + xmlNode.Attributes("Server").Value + ";Initial Catalog=" + xmlNode.Attributes("Database").Value + strCredSHA
                        returnSettings.Add(MilenixPKSetting.LocalConnectionString_ProQuote_FENMERO.ToString, strConnection)
                    End If
                    '    LocalConnectionString_Test_ProQuote
                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Test_Milenix']")
                    ' Test_* and Live_* elements are read regardless of which one is in use. Which
                    ' key a caller picks is decided outside this method, through the enum member
                    ' it passes to GetMilenixPKSetting.
                    If xmlNode IsNot Nothing AndAlso
                            xmlNode.Attributes("Server") IsNot Nothing AndAlso
                            xmlNode.Attributes("Database") IsNot Nothing Then
                        strConnection = "Data Source=" + xmlNode.Attributes("Server").Value + ";Initial Catalog=" + xmlNode.Attributes("Database").Value + strCredSHA
                        returnSettings.Add(MilenixPKSetting.LocalConnectionString_Test_ProQuote.ToString, strConnection)
                    End If
                    '    LocalConnectionString_Test_ProQuote_FENMERO
                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Test_FENMERO']")
                    ' A missing Test_FENMERO element leaves
                    ' LocalConnectionString_Test_ProQuote_FENMERO absent, and the matching shared
                    ' connection is still created with only the Application Name part.
                    If xmlNode IsNot Nothing AndAlso
                            xmlNode.Attributes("Server") IsNot Nothing AndAlso
                            xmlNode.Attributes("Database") IsNot Nothing Then
                        strConnection = "Data Source=" + xmlNode.Attributes("Server").Value + ";Initial Catalog=" + xmlNode.Attributes("Database").Value + strCredSHA
                        returnSettings.Add(MilenixPKSetting.LocalConnectionString_Test_ProQuote_FENMERO.ToString, strConnection)
                    End If
                    '    LocalConnectionString_Live_ProQuote
                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Live_Milenix']")
                    ' Live_Milenix maps to LocalConnectionString_Live_ProQuote.
                    If xmlNode IsNot Nothing AndAlso
                            xmlNode.Attributes("Server") IsNot Nothing AndAlso
                            xmlNode.Attributes("Database") IsNot Nothing Then
                        strConnection = "Data Source=" + xmlNode.Attributes("Server").Value + ";Initial Catalog=" + xmlNode.Attributes("Database").Value + strCredSHA
                        returnSettings.Add(MilenixPKSetting.LocalConnectionString_Live_ProQuote.ToString, strConnection)
                    End If
                    '    LocalConnectionString_Live_ProQuote_FENMERO
                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Live_FENMERO']")
                    ' Live_FENMERO maps to LocalConnectionString_Live_ProQuote_FENMERO. This is
                    ' the last of the connection strings built with strCredSHA.
                    If xmlNode IsNot Nothing AndAlso
                            xmlNode.Attributes("Server") IsNot Nothing AndAlso
                            xmlNode.Attributes("Database") IsNot Nothing Then
                        strConnection = "Data Source=" + xmlNode.Attributes("Server").Value + ";Initial Catalog=" + xmlNode.Attributes("Database").Value + strCredSHA
                        returnSettings.Add(MilenixPKSetting.LocalConnectionString_Live_ProQuote_FENMERO.ToString, strConnection)
                    End If

                    '=== Sharepoint Web Services ============================================
                    '    SharePointWebservice_UserID
                    '    SharePointWebservice_Password
                    '    SharePointWebservice_Domain
                    Dim xmlNode3 As System.Xml.XmlNode
                    ' xmlNode3 holds the key-bearing node here and is reused below for each
                    ' APISetting element. Each use reassigns it before reading, so values do not
                    ' carry over between sections.
                    xmlNode3 = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/config/@CredentialKey")
                    If xmlNode3 IsNot Nothing Then
                        ' This credential lookup reads UserID, Password and Domain directly and
                        ' ignores TrustedConnection. The same Credential element could therefore
                        ' serve both as a trusted SQL credential and as a web-service credential.
                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode3.Value & "']")
                        If xmlNode IsNot Nothing Then
                            ' Password is stored only inside the UserID check, so a credential
                            ' with a Password but no UserID yields neither key.
                            If xmlNode.Attributes("UserID") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.SharePointWebservice_UserID.ToString, xmlNode.Attributes("UserID").Value)
                                If xmlNode.Attributes("Password") IsNot Nothing Then returnSettings.Add(MilenixPKSetting.SharePointWebservice_Password.ToString, xmlNode.Attributes("Password").Value)
                            End If
                            ' Domain is checked outside the UserID branch, so
                            ' SharePointWebservice_Domain can be present even when UserID and
                            ' Password are not.
                            If xmlNode.Attributes("Domain") IsNot Nothing Then returnSettings.Add(MilenixPKSetting.SharePointWebservice_Domain.ToString, xmlNode.Attributes("Domain").Value)
                        End If
                    End If

                    '=== Urls and Lists ==================================================
                    '    FinishedPartTemplates_SiteURL
                    '    FinishedPartTemplates_ListName
                    '    FinishedPartTemplates_ViewName
                    xmlNode2 = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='FinishedPartTemplates']")
                    ' All three key attributes must be present on the application's List element
                    ' before any lookup starts. One missing ViewKey therefore also loses SiteURL
                    ' and ListName. Example: SiteKey="S1", ListKey="L1", ViewKey="V1" leads to
                    ' Site S1, its List L1 and that list's View V1.
                    If xmlNode2 IsNot Nothing AndAlso
                            xmlNode2.Attributes("SiteKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ListKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ViewKey") IsNot Nothing Then
                        ' Sites are looked up from the document root under
                        ' CONFIGURATION/SharePointSites, so several application lists can point at
                        ' one shared Site element.
                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlNode2.Attributes("SiteKey").Value & "']")
                        If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.FinishedPartTemplates_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                            ' This XPath is relative to the Site node just found, so list keys
                            ' only need to be unique within one site, and a ListKey that exists
                            ' under a different site is not found.
                            xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlNode2.Attributes("ListKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.FinishedPartTemplates_ListName.ToString, xmlNode.Attributes("Name").Value)
                                ' Views are searched under the matched list only. The value stored
                                ' as ViewName is the View element's ID attribute, not a name. For
                                ' example, View Key="V1" with ID="v9" stores "v9".
                                xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlNode2.Attributes("ViewKey").Value & "']")
                                If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.FinishedPartTemplates_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                End If
                            End If
                        End If
                    End If

                    '    SpecialOrderHardware_SiteURL
                    '    SpecialOrderHardware_ListName
                    '    SpecialOrderHardware_ViewName
                    xmlNode2 = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='SpecialOrderHardware']")
                    ' Same three-step chain as FinishedPartTemplates. A SiteKey naming no Site
                    ' element, or a Site without Url, yields none of the three
                    ' SpecialOrderHardware keys.
                    If xmlNode2 IsNot Nothing AndAlso
                            xmlNode2.Attributes("SiteKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ListKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ViewKey") IsNot Nothing Then

                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlNode2.Attributes("SiteKey").Value & "']")
                        If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.SpecialOrderHardware_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                            xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlNode2.Attributes("ListKey").Value & "']")
                            ' A list found without a Name attribute stops the chain here, leaving
                            ' SpecialOrderHardware_SiteURL stored but ListName and ViewName
                            ' absent.
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.SpecialOrderHardware_ListName.ToString, xmlNode.Attributes("Name").Value)
                                xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlNode2.Attributes("ViewKey").Value & "']")
                                If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.SpecialOrderHardware_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                End If
                            End If
                        End If
                    End If

                    '    CutstockTemplateParts_SiteURL
                    '    CutstockTemplateParts_ListName
                    '    CutstockTemplateParts_ViewName
                    xmlNode2 = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='CutstockTemplateParts']")
                    ' Partial results are kept. If the Site and List are found but ViewKey matches
                    ' no View, CutstockTemplateParts_SiteURL and _ListName are stored and
                    ' _ViewName is not.
                    If xmlNode2 IsNot Nothing AndAlso
                            xmlNode2.Attributes("SiteKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ListKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ViewKey") IsNot Nothing Then

                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlNode2.Attributes("SiteKey").Value & "']")
                        If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.CutstockTemplateParts_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                            xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlNode2.Attributes("ListKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.CutstockTemplateParts_ListName.ToString, xmlNode.Attributes("Name").Value)
                                xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlNode2.Attributes("ViewKey").Value & "']")
                                If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.CutstockTemplateParts_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                End If
                            End If
                        End If
                    End If

                    '    CutstockTemplateInstructions_SiteURL
                    '    CutstockTemplateInstructions_ListName
                    '    CutstockTemplateInstructions_ViewName
                    xmlNode2 = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='CutstockTemplateInstructions']")
                    ' CutstockTemplateInstructions is read here, before the extrusion lists,
                    ' although its enum numbers (41 to 43) come last. The dictionary ignores
                    ' insertion order, so this order has no effect on lookups.
                    If xmlNode2 IsNot Nothing AndAlso
                            xmlNode2.Attributes("SiteKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ListKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ViewKey") IsNot Nothing Then

                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlNode2.Attributes("SiteKey").Value & "']")
                        If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.CutstockTemplateInstructions_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                            xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlNode2.Attributes("ListKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.CutstockTemplateInstructions_ListName.ToString, xmlNode.Attributes("Name").Value)
                                xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlNode2.Attributes("ViewKey").Value & "']")
                                If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.CutstockTemplateInstructions_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                End If
                            End If
                        End If
                    End If

                    '    MilenixExtrusionTemplates_SiteURL
                    '    MilenixExtrusionTemplates_ListName
                    '    MilenixExtrusionTemplates_ViewName
                    xmlNode2 = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='MilenixExtrusionTemplates']")
                    ' Same chain for MilenixExtrusionTemplates. Its site and list keys are
                    ' resolved independently of the other lists, even when they share a SiteKey.
                    If xmlNode2 IsNot Nothing AndAlso
                            xmlNode2.Attributes("SiteKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ListKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ViewKey") IsNot Nothing Then

                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlNode2.Attributes("SiteKey").Value & "']")
                        If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.MilenixExtrusionTemplates_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                            xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlNode2.Attributes("ListKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.MilenixExtrusionTemplates_ListName.ToString, xmlNode.Attributes("Name").Value)
                                xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlNode2.Attributes("ViewKey").Value & "']")
                                If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.MilenixExtrusionTemplates_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                End If
                            End If
                        End If
                    End If

                    '    MilenixExtrusionMillParts_SiteURL
                    '    MilenixExtrusionMillParts_ListName
                    '    MilenixExtrusionMillParts_ViewName
                    xmlNode2 = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='MilenixExtrusionMillParts']")
                    ' Same chain for MilenixExtrusionMillParts. Each list block reassigns xmlNode2
                    ' and xmlNode at its start, so a failed earlier block cannot affect this one.
                    If xmlNode2 IsNot Nothing AndAlso
                            xmlNode2.Attributes("SiteKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ListKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ViewKey") IsNot Nothing Then

                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlNode2.Attributes("SiteKey").Value & "']")
                        If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.MilenixExtrusionMillParts_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                            xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlNode2.Attributes("ListKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.MilenixExtrusionMillParts_ListName.ToString, xmlNode.Attributes("Name").Value)
                                xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlNode2.Attributes("ViewKey").Value & "']")
                                If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.MilenixExtrusionMillParts_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                End If
                            End If
                        End If
                    End If

                    '    WoodPartsProfiles_SiteURL
                    '    WoodPartsProfiles_ListName
                    '    WoodPartsProfiles_ViewName
                    xmlNode2 = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='WoodPartsProfiles']")
                    ' Same chain for WoodPartsProfiles. The JointedToSize variant further down has
                    ' its own List element and keys and never reads these values.
                    If xmlNode2 IsNot Nothing AndAlso
                        xmlNode2.Attributes("SiteKey") IsNot Nothing AndAlso
                        xmlNode2.Attributes("ListKey") IsNot Nothing AndAlso
                        xmlNode2.Attributes("ViewKey") IsNot Nothing Then

                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlNode2.Attributes("SiteKey").Value & "']")
                        If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.WoodPartsProfiles_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                            xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlNode2.Attributes("ListKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.WoodPartsProfiles_ListName.ToString, xmlNode.Attributes("Name").Value)
                                xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlNode2.Attributes("ViewKey").Value & "']")
                                If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.WoodPartsProfiles_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                End If
                            End If
                        End If
                    End If

                    '    WarehousePicklistProfiles_SiteURL
                    '    WarehousePicklistProfiles_ListName
                    '    WarehousePicklistProfiles_ViewName
                    xmlNode2 = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='WarehousePicklistProfiles']")
                    ' Same chain for WarehousePicklistProfiles. Its ViewName stores the View's ID
                    ' attribute, as in every list block.
                    If xmlNode2 IsNot Nothing AndAlso
                            xmlNode2.Attributes("SiteKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ListKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ViewKey") IsNot Nothing Then

                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlNode2.Attributes("SiteKey").Value & "']")
                        If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.WarehousePicklistProfiles_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                            xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlNode2.Attributes("ListKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.WarehousePicklistProfiles_ListName.ToString, xmlNode.Attributes("Name").Value)
                                xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlNode2.Attributes("ViewKey").Value & "']")
                                If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.WarehousePicklistProfiles_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                End If
                            End If
                        End If
                    End If

                    '    WoodPartsProfilesJointedToSize_SiteURL
                    '    WoodPartsProfilesJointedToSize_ListName
                    '    WoodPartsProfilesJointedToSize_ViewName
                    xmlNode2 = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='WoodPartsProfilesJointedToSize']")
                    ' Same chain for WoodPartsProfilesJointedToSize. Its List Key must match
                    ' exactly, since XPath attribute comparison is case-sensitive.
                    If xmlNode2 IsNot Nothing AndAlso
                            xmlNode2.Attributes("SiteKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ListKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ViewKey") IsNot Nothing Then

                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlNode2.Attributes("SiteKey").Value & "']")
                        If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.WoodPartsProfilesJointedToSize_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                            xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlNode2.Attributes("ListKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.WoodPartsProfilesJointedToSize_ListName.ToString, xmlNode.Attributes("Name").Value)
                                xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlNode2.Attributes("ViewKey").Value & "']")
                                If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.WoodPartsProfilesJointedToSize_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                End If
                            End If
                        End If
                    End If

                    '    WoodPartsRadiusTemplates_SiteURL
                    '    WoodPartsRadiusTemplates_ListName
                    '    WoodPartsRadiusTemplates_ViewName
                    xmlNode2 = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='WoodPartsRadiusTemplates']")
                    ' Same chain for WoodPartsRadiusTemplates, the last list block. After it, only
                    ' API settings remain.
                    If xmlNode2 IsNot Nothing AndAlso
                            xmlNode2.Attributes("SiteKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ListKey") IsNot Nothing AndAlso
                            xmlNode2.Attributes("ViewKey") IsNot Nothing Then

                        xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlNode2.Attributes("SiteKey").Value & "']")
                        If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.WoodPartsRadiusTemplates_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                            xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlNode2.Attributes("ListKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.WoodPartsRadiusTemplates_ListName.ToString, xmlNode.Attributes("Name").Value)
                                xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlNode2.Attributes("ViewKey").Value & "']")
                                If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.WoodPartsRadiusTemplates_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                End If
                            End If
                        End If
                    End If

                    '=== API_FENMEROWebCP Web Services ============================================
                    '    API_FENMEROWebCP_URL()
                    '    API_FENMEROWebCP_TokenURL()
                    '    API_FENMEROWebCP_SystemKey()
                    '    API_FENMEROWebCP_GrantType()
                    '    API_FENMEROWebCP_Environment()
                    '    API_FENMEROWebCP_UserID()
                    '    API_FENMEROWebCP_Password()
                    xmlNode3 = xmlDoc.SelectSingleNode("CONFIGURATION/APISettings/APISetting[@Key='API_FENMEROWebCP']")
                    ' Each attribute of the APISetting element is stored on its own, so a missing
                    ' TokenUrl leaves only that key out. The XML attribute is "TokenUrl" and
                    ' "Url", while the enum members end in TokenURL and URL.
                    If xmlNode3 IsNot Nothing Then
                        If xmlNode3.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_URL.ToString, xmlNode3.Attributes("Url").Value)
                        End If
                        If xmlNode3.Attributes("TokenUrl") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_TokenURL.ToString, xmlNode3.Attributes("TokenUrl").Value)
                        End If
                        If xmlNode3.Attributes("SystemKey") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_SystemKey.ToString, xmlNode3.Attributes("SystemKey").Value)
                        End If
                        If xmlNode3.Attributes("GrantType") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_GrantType.ToString, xmlNode3.Attributes("GrantType").Value)
                        End If
                        If xmlNode3.Attributes("Environment") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_Environment.ToString, xmlNode3.Attributes("Environment").Value)
                        End If
                        ' The API credential comes from the same Credentials section as the other
                        ' credentials. Only UserID and Password are read; TrustedConnection and
                        ' Domain play no part here.
                        If xmlNode3.Attributes("CredentialKey") IsNot Nothing Then
                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode3.Attributes("CredentialKey").Value & "']")
                            ' Password is stored only when UserID is also present, as in the
                            ' SharePoint credential block.
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("UserID") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_UserID.ToString, xmlNode.Attributes("UserID").Value)
                                If xmlNode.Attributes("Password") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_Password.ToString, xmlNode.Attributes("Password").Value)
                                End If
                            End If
                        End If
                    End If

                    '=== API_FENMEROWebCP_Custom Web Services ============================================
                    '    API_FENMEROWebCP_Custom_URL()
                    '    API_FENMEROWebCP_Custom_TokenURL()
                    '    API_FENMEROWebCP_Custom_SystemKey()
                    '    API_FENMEROWebCP_Custom_GrantType()
                    '    API_FENMEROWebCP_Custom_Environment()
                    '    API_FENMEROWebCP_Custom_UserID()
                    '    API_FENMEROWebCP_Custom_Password()
                    xmlNode3 = xmlDoc.SelectSingleNode("CONFIGURATION/APISettings/APISetting[@Key='API_FENMEROWebCP_Custom']")
                    ' Same per-attribute reading as the block above, but from the APISetting keyed
                    ' 'API_FENMEROWebCP_Custom' and into the _Custom keys.
                    If xmlNode3 IsNot Nothing Then
                        If xmlNode3.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_Custom_URL.ToString, xmlNode3.Attributes("Url").Value)
                        End If
                        If xmlNode3.Attributes("TokenUrl") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_Custom_TokenURL.ToString, xmlNode3.Attributes("TokenUrl").Value)
                        End If
                        If xmlNode3.Attributes("SystemKey") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_Custom_SystemKey.ToString, xmlNode3.Attributes("SystemKey").Value)
                        End If
                        If xmlNode3.Attributes("GrantType") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_Custom_GrantType.ToString, xmlNode3.Attributes("GrantType").Value)
                        End If
                        If xmlNode3.Attributes("Environment") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_Custom_Environment.ToString, xmlNode3.Attributes("Environment").Value)
                        End If
                        ' The _Custom group may name a different CredentialKey from the plain
                        ' group, so the two can authenticate as different users.
                        If xmlNode3.Attributes("CredentialKey") IsNot Nothing Then
                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode3.Attributes("CredentialKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("UserID") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_Custom_UserID.ToString, xmlNode.Attributes("UserID").Value)
                                If xmlNode.Attributes("Password") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.API_FENMEROWebCP_Custom_Password.ToString, xmlNode.Attributes("Password").Value)
                                End If
                            End If
                        End If
                    End If

                    '=== API_MilenixWCFService Web Services ============================================
                    '    API_MilenixWCFService_URL()
                    '    API_MilenixWCFService_TokenURL()
                    '    API_MilenixWCFService_SystemKey()
                    '    API_MilenixWCFService_GrantType()
                    '    API_MilenixWCFService_Environment()
                    '    API_MilenixWCFService_UserID()
                    '    API_MilenixWCFService_Password()
                    xmlNode3 = xmlDoc.SelectSingleNode("CONFIGURATION/APISettings/APISetting[@Key='API_MilenixWCFService']")
                    ' Same per-attribute reading for the API_MilenixWCFService element.
                    If xmlNode3 IsNot Nothing Then
                        If xmlNode3.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_MilenixWCFService_URL.ToString, xmlNode3.Attributes("Url").Value)
                        End If
                        If xmlNode3.Attributes("TokenUrl") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_MilenixWCFService_TokenURL.ToString, xmlNode3.Attributes("TokenUrl").Value)
                        End If
                        If xmlNode3.Attributes("SystemKey") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_MilenixWCFService_SystemKey.ToString, xmlNode3.Attributes("SystemKey").Value)
                        End If
                        If xmlNode3.Attributes("GrantType") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_MilenixWCFService_GrantType.ToString, xmlNode3.Attributes("GrantType").Value)
                        End If
                        If xmlNode3.Attributes("Environment") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_MilenixWCFService_Environment.ToString, xmlNode3.Attributes("Environment").Value)
                        End If
                        ' A CredentialKey naming no Credential element leaves UserID and Password
                        ' absent, while URL, TokenURL and the rest are still stored.
                        If xmlNode3.Attributes("CredentialKey") IsNot Nothing Then
                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode3.Attributes("CredentialKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("UserID") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.API_MilenixWCFService_UserID.ToString, xmlNode.Attributes("UserID").Value)
                                If xmlNode.Attributes("Password") IsNot Nothing Then
                                    returnSettings.Add(MilenixPKSetting.API_MilenixWCFService_Password.ToString, xmlNode.Attributes("Password").Value)
                                End If
                            End If
                        End If
                    End If

                    '=== API_MilenixReportsWCF Web Services ============================================
                    '    API_MilenixReportsWCF_URL()
                    '    API_MilenixReportsWCF_TokenURL()
                    '    API_MilenixReportsWCF_SystemKey()
                    '    API_MilenixReportsWCF_GrantType()
                    '    API_MilenixReportsWCF_Environment()
                    '    API_MilenixReportsWCF_UserID()
                    '    API_MilenixReportsWCF_Password()
                    xmlNode3 = xmlDoc.SelectSingleNode("CONFIGURATION/APISettings/APISetting[@Key='API_MilenixReportsWCF']")
                    ' Same per-attribute reading for the API_MilenixReportsWCF element, the last
                    ' section read from the file.
                    If xmlNode3 IsNot Nothing Then
                        If xmlNode3.Attributes("Url") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_MilenixReportsWCF_URL.ToString, xmlNode3.Attributes("Url").Value)
                        End If
                        If xmlNode3.Attributes("TokenUrl") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_MilenixReportsWCF_TokenURL.ToString, xmlNode3.Attributes("TokenUrl").Value)
                        End If
                        If xmlNode3.Attributes("SystemKey") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_MilenixReportsWCF_SystemKey.ToString, xmlNode3.Attributes("SystemKey").Value)
                        End If
                        If xmlNode3.Attributes("GrantType") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_MilenixReportsWCF_GrantType.ToString, xmlNode3.Attributes("GrantType").Value)
                        End If
                        If xmlNode3.Attributes("Environment") IsNot Nothing Then
                            returnSettings.Add(MilenixPKSetting.API_MilenixReportsWCF_Environment.ToString, xmlNode3.Attributes("Environment").Value)
                        End If
                        If xmlNode3.Attributes("CredentialKey") IsNot Nothing Then
                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode3.Attributes("CredentialKey").Value & "']")
                            If xmlNode IsNot Nothing AndAlso xmlNode.Attributes("UserID") IsNot Nothing Then
                                returnSettings.Add(MilenixPKSetting.API_MilenixReportsWCF_UserID.ToString, xmlNode.Attributes("UserID").Value)
                                ' Password is again stored only when UserID is present, written
                                ' here on one line.
                                If xmlNode.Attributes("Password") IsNot Nothing Then returnSettings.Add(MilenixPKSetting.API_MilenixReportsWCF_Password.ToString, xmlNode.Attributes("Password").Value)
                            End If
                        End If
                    End If
                End If
                ' Reached both after a full parse and when the decrypted text was empty. Because
                ' this Return is inside the Try, any exception before it skips it and the empty
                ' Catch lets control reach the final Return Nothing.
                Return returnSettings
            Catch ex As Exception
            End Try
        End If

        ' encrypted configuration file was not found or could not be read
        Return Nothing
    End Function

    ''' <summary>
    ''' One connection object per database is shared by every caller of this class. These
    ''' objects are created closed; MilenixSQLConnection_OpenIfClosed opens them.
    ''' </summary>
    Public Shared MilenixSqlConnection_SharePoint As SqlClient.SqlConnection = SqlConnectionInitialize(MilenixPKSetting.LocalConnectionString_SharePoint)

    ''' <summary>
    ''' Like the SharePoint connection, this one is created at type initialization even when its key
    ''' is missing. In that case GetMilenixPKSetting yields Nothing, and its ConnectionString holds
    ''' only the Application Name part.
    ''' </summary>
    Public Shared MilenixSqlConnection_ProQuote As SqlClient.SqlConnection = SqlConnectionInitialize(MilenixPKSetting.LocalConnectionString_ProQuote)

    ''' <summary>
    ''' Built from LocalConnectionString_ProQuote_FENMERO, which the settings reader fills from the
    ''' 'Current_FENMERO' element.
    ''' </summary>
    Public Shared MilenixSqlConnection_ProQuote_FENMERO As SqlClient.SqlConnection = SqlConnectionInitialize(MilenixPKSetting.LocalConnectionString_ProQuote_FENMERO)

    ''' <summary>
    ''' Built from LocalConnectionString_Test_ProQuote ('Test_Milenix' element).
    ''' </summary>
    Public Shared MilenixSqlConnection_Test_ProQuote As SqlClient.SqlConnection = SqlConnectionInitialize(MilenixPKSetting.LocalConnectionString_Test_ProQuote)

    ''' <summary>
    ''' Built from LocalConnectionString_Test_ProQuote_FENMERO ('Test_FENMERO' element).
    ''' </summary>
    Public Shared MilenixSqlConnection_Test_ProQuote_FENMERO As SqlClient.SqlConnection = SqlConnectionInitialize(MilenixPKSetting.LocalConnectionString_Test_ProQuote_FENMERO)

    ''' <summary>
    ''' Built from LocalConnectionString_Live_ProQuote ('Live_Milenix' element).
    ''' </summary>
    Public Shared MilenixSqlConnection_Live_ProQuote As SqlClient.SqlConnection = SqlConnectionInitialize(MilenixPKSetting.LocalConnectionString_Live_ProQuote)

    ''' <summary>
    ''' Built from LocalConnectionString_Live_ProQuote_FENMERO ('Live_FENMERO' element). It is the
    ''' last of these shared connections created through SqlConnectionInitialize.
    ''' </summary>
    Public Shared MilenixSqlConnection_Live_ProQuote_FENMERO As SqlClient.SqlConnection = SqlConnectionInitialize(MilenixPKSetting.LocalConnectionString_Live_ProQuote_FENMERO)

    ''' <summary>
    ''' These are Const, so their values are copied into calling assemblies at compile time.
    ''' Changing one here takes effect elsewhere only after those callers are recompiled.
    ''' </summary>
    Public Const SubUnitBreakoutsEnabled As Boolean = True

    Public Const BreakoutGlassSubUnits As Boolean = True

    Public Const BreakoutSashSubUnits As Boolean = False

    Public Const BreakoutSlabSubUnits As Boolean = False

    ''' <summary>
    ''' These IDs are strings, not integers, so callers compare or concatenate them as text.
    ''' </summary>
    Public Const Description_AttrTableID_OverallSettings As String = "7"

    Public Const Description_AttrTableID_GroupSettings As String = "8"

    Public Const Description_AttrTableID_OptionSettings As String = "9"

    Public Const TipToTipMeasurementsAvailable As Boolean = True

    Public Const UseStandardStopTypeLogic As Boolean = True

    ''' <summary>
    ''' Runs the named function through the window's library object, passing the fixed module
    ''' "CSSharedFunctions" and class "CustomCondition". A Nothing oWindow throws a
    ''' NullReferenceException on the first line, which is not caught here.
    ''' </summary>
    Public Shared Function CallCustomConditionLibrary(ByVal FunctionName As String, ByVal oWindow As WeltaRia.Window) As Boolean
        Dim oLibrary As WeltaRia.AVSALibrary = oWindow.LibraryObject
        Dim strModule As String = "CSSharedFunctions"
        Dim strClass As String = "CustomCondition"
        ' ParameterArray(1) declares an upper bound of 1, so the array has two slots. The callee
        ' receives FunctionName first and the window second, and that order must match what the
        ' called function expects.
        Dim ParameterArray(1) As Object
        ParameterArray(0) = FunctionName
        ParameterArray(1) = oWindow
        ' CBool turns a Nothing result into False. A result that cannot be converted, such as a
        ' non-boolean string, throws InvalidCastException to the caller.
        Return CBool(oLibrary.RunPKLibraryClassFunction(200, strModule, strClass, ParameterArray))
    End Function

    ''' <summary>
    ''' Same call path as CallCustomConditionLibrary, but with class "CustomValue" and the VSACommon
    ''' object inserted between the name and the window.
    ''' </summary>
    Public Shared Function CallCustomValueLibrary(ByVal FunctionName As String, ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oLibrary As WeltaRia.AVSALibrary = oWindow.LibraryObject
        Dim strModule As String = "CSSharedFunctions"
        Dim strClass As String = "CustomValue"
        ' Three slots (upper bound 2): FunctionName, oCommon, oWindow, in that order.
        Dim ParameterArray(2) As Object
        ParameterArray(0) = FunctionName
        ParameterArray(1) = oCommon
        ParameterArray(2) = oWindow
        ' CSng turns a Nothing result into 0. Numeric text such as "2.5" is converted using the
        ' current culture's rules.
        Return CSng(oLibrary.RunPKLibraryClassFunction(200, strModule, strClass, ParameterArray))
    End Function

    ''' <summary>
    ''' Same call path with class "CustomString". The arguments are passed in the same order as in
    ''' CallCustomValueLibrary.
    ''' </summary>
    Public Shared Function CallCustomStringLibrary(ByVal FunctionName As String, ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As String
        Dim oLibrary As WeltaRia.AVSALibrary = oWindow.LibraryObject
        Dim strModule As String = "CSSharedFunctions"
        Dim strClass As String = "CustomString"
        Dim ParameterArray(2) As Object
        ParameterArray(0) = FunctionName
        ParameterArray(1) = oCommon
        ParameterArray(2) = oWindow
        ' CStr keeps a Nothing result as Nothing rather than an empty string, so callers should
        ' allow for Nothing.
        Return CStr(oLibrary.RunPKLibraryClassFunction(200, strModule, strClass, ParameterArray))
    End Function



    ''' <summary>
    ''' Returns Nothing instead of throwing when the settings file was not loaded, the value is
    ''' not a defined MilenixPKSetting, or the key was never stored. An integer cast to the enum
    ''' that matches no member is caught by IsDefined.
    ''' </summary>
    Public Shared Function GetMilenixPKSetting(ByVal oMilenixPKSetting As MilenixPKSetting) As String
        ' The conditions are joined with AndAlso and checked in order. The null check stops
        ' ContainsKey from running on a Nothing dictionary, and IsDefined rejects undefined values
        ' before their ToString (which would give digits such as "3") is used as a key.
        If MilenixPKSettings IsNot Nothing AndAlso
                System.Enum.IsDefined(GetType(MilenixPKSetting), oMilenixPKSetting) AndAlso
                MilenixPKSettings.ContainsKey(oMilenixPKSetting.ToString) Then
            ' The key is the member name, e.g. "LocalConnectionString_ProQuote". A key stored
            ' under another spelling is never matched.
            Return MilenixPKSettings(oMilenixPKSetting.ToString)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Called only from the shared connection field initializers, so it runs once per connection
    ''' during type initialization and depends on MilenixPKSettings already being filled.
    ''' </summary>
    Private Shared Function SqlConnectionInitialize(ByVal MilenixPKSetting As MilenixPKSetting) As SqlClient.SqlConnection
        Dim oSQLCon As New SqlClient.SqlConnection()
        ' Example: a stored "Data Source=SQL1;Initial Catalog=PQ;uid=u;password=p" becomes
        ' "...;password=p;Application Name = PK2.SqlConnectionInitialize". When the setting is
        ' missing, VB's + treats the Nothing as an empty string, giving ";Application Name =
        ' PK2.SqlConnectionInitialize".
        oSQLCon.ConnectionString = GetMilenixPKSetting(MilenixPKSetting) + ";Application Name = PK2.SqlConnectionInitialize"
        Return oSQLCon
    End Function

    ''' <summary>
    ''' Opens a shared connection when needed, then stamps the session with strContextInfo through
    ''' SQL Server's CONTEXT_INFO. Every failure, including a failed Open, is swallowed, so callers
    ''' must check the connection's State themselves. A Nothing connection does nothing.
    ''' </summary>
    Public Shared Sub MilenixSQLConnection_OpenIfClosed(ByRef oSQLCon As SqlClient.SqlConnection, ByVal strContextInfo As String)
        If oSQLCon IsNot Nothing Then
            Try
                ' Only Closed and Broken trigger Open. A connection that is Connecting, Executing
                ' or Fetching is left as it is, and the context command below still runs on it.
                If oSQLCon.State = ConnectionState.Broken Or oSQLCon.State = ConnectionState.Closed Then
                    oSQLCon.Open()
                End If

                Dim oSqlCommand As New SqlClient.SqlCommand
                oSqlCommand.Connection = oSQLCon
                ' CONTEXT_INFO belongs to the session, so the value set here stays on that
                ' connection until the next call. Setting it on every call, even when the
                ' connection was already open, makes it reflect the most recent caller.
                oSqlCommand.CommandText = "DECLARE @bContext VARBINARY(128) = CAST(@ContextInfo AS VARBINARY(128)); SET CONTEXT_INFO @bContext"
                ' A Nothing context becomes an empty string. Because the parameter size is 128, a
                ' longer string is cut to its first 128 characters before the server's CAST to
                ' VARBINARY(128).
                oSqlCommand.Parameters.Add("@ContextInfo", SqlDbType.VarChar, 128).Value = If(strContextInfo, String.Empty)
                ' Runs even when the connection was already open. If Open failed above, this line
                ' is skipped, because the exception jumps straight to the Catch.
                oSqlCommand.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End If
    End Sub

End Class
