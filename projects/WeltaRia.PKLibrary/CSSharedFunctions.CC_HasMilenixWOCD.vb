' Shared Boolean predicates that each take a Window and answer one configuration, pricing or
' authorization question about it, returning False when the window is Nothing. Most read answers
' through GetQuestionCurrentBackEndValue by group and question name and compare them with fixed
' backend strings, or defer to other CC_ and Determine helpers on the same class. Several walk the
' structure: up the ParentWindow chain to the topmost window, along the parent windowset's
' multi-wide list, or through mull groups. Authorization checks read the user's SecurityXML,
' client groupings, or an attribute lookup keyed by user name. The class declares no fields, and
' the predicates need no particular call order.
Imports TormeVex
Imports ZALDETIA.DataAccessLibrary
Imports ZALDETIA.FormsLibrary
Imports WeltaRia
Imports WeltaRia.REBuilderLibrary
Imports WeltaRia.CustomMethods
Imports WeltaRia.CustomMethods.VisibilityLogic
Imports WeltaRia.PKLibrary.ComponentMaskHelpers
Imports System.Text.RegularExpressions

'Note: DON"T DELETE THIS COMMENT ! If the partial class declaration of "Public Partial Class CSSharedFunctions : Inherits VSAPKLibrary" is the
'only partial class declaration, then DON'T Put a namespace immediately above the declaration


Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary
    ''' <summary>
    ''' The Window Opening Control Device answer counts as present when it is neither empty nor
    ''' "No", so any named device returns True.
    ''' </summary>
    Public Shared Function CC_HasMilenixWOCD(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim answervalue As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Opening Control Device", True, "")
            If answervalue <> "" And answervalue <> "No" Then Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' The result comes entirely from DetermineResetAllowed; for Nothing there is no Return, so the
    ''' function ends with the Boolean default False.
    ''' </summary>
    Public Shared Function CC_ResetAllowed(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Return DetermineResetAllowed(oWindow)
        End If
    End Function


    ''' <summary>
    ''' bShippingLoose is never assigned, so the result is False unless the window's common has at
    ''' least one windowset, in which case DetermineifJambsApplied's result is converted with CBool
    ''' and returned.
    ''' </summary>
    Public Shared Function CC_AreJambsShippingLoose(ByVal oWindow As WeltaRia.Window) As Boolean
        Dim bShippingLoose As Boolean
        If Not oWindow Is Nothing Then
            Dim oCommon As VSACommon
            oCommon = oWindow.ParentCommon
            If oCommon.WindowSets.Count > 0 Then
                Return CBool(DetermineifJambsApplied(oWindow))
            End If
        End If
        Return bShippingLoose
    End Function


    ''' <summary>
    ''' Returns True for any window that is not Nothing; the window's contents are not inspected.
    ''' </summary>
    Public Shared Function CC_RunTransomProfiles(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' The three DHS comparisons share CompareDHS2DH and differ only in the mode string: "Overall"
    ''' here, "Width" and "Height" below.
    ''' </summary>
    Public Shared Function CC_IsDHStudioSameSizeAsDH(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bSameSize As Boolean = CompareDHS2DH(oWindow, "Overall")
            Return bSameSize
        End If
        Return False
    End Function


    Public Shared Function CC_IsDHSWidthExactMatchAsDH(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bSameSize As Boolean
            bSameSize = CompareDHS2DH(oWindow, "Width")
            Return bSameSize
        End If
        Return False
    End Function


    Public Shared Function CC_IsDHSHeightExactMatchAsDH(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bSameSize As Boolean = CompareDHS2DH(oWindow, "Height")
            Return bSameSize
        End If
        Return False
    End Function


    ''' <summary>
    ''' The result is read from bMWCPricing after the call, which passes it as the third argument;
    ''' the local starts False.
    ''' </summary>
    Public Shared Function CC_MultiWideCasementPricing(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow.ParentWindowset Is Nothing Then
                Dim bMWCPricing As Boolean
                GetMultWideCasementPricing(oWindow.ParentWindowset, oWindow, bMWCPricing)
                Return bMWCPricing
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' The multi-wide list is built for the window's windowset and compared by reference, so True
    ''' only when this exact Window object sits at index 0.
    ''' </summary>
    Public Shared Function CC_IsFirstOfMultiWideCS(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow.ParentWindowset Is Nothing Then
                Dim oWindowList As WindowList
                oWindowList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)
                If (oWindowList(0) Is oWindow) Then Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Same list as CC_IsFirstOfMultiWideCS, but the element tested is the one at Count - 1.
    ''' </summary>
    Public Shared Function CC_IsLastOfMultiWideCS(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow.ParentWindowset Is Nothing Then
                Dim oWindowList As WindowList
                oWindowList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)
                If (oWindowList.Item(oWindowList.Count - 1) Is oWindow) Then Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' A window counts as venting when its Unit/Hinging answer is anything other than "S"; the loop
    ''' stops at the first one, so oFirstVentingCS stays Nothing when every window is "S" and the
    ''' method returns False.
    ''' </summary>
    Public Shared Function CC_IsFirstVentingOfMultiWideCS(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oWindowList As WindowList
            Dim oFirstVentingCS As Window
            oWindowList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)
            oFirstVentingCS = Nothing
            For Each osubCS As Window In oWindowList
                If Not GetQuestionCurrentBackEndValue(osubCS, "Unit", "Hinging", True, "") = "S" Then
                    oFirstVentingCS = osubCS
                    Exit For
                End If
            Next
            If oWindow Is oFirstVentingCS Then Return True
        End If
        Return False
    End Function


    Public Shared Function CC_IsLastVentingOfMultiWideCS(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oWindowList As WindowList
            Dim oLastVentingCS As Window
            oWindowList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)
            oLastVentingCS = Nothing
            ' The target position comes from the "ReturnNumberVentingCSMultiWide" custom value
            ' rather than from the length of the list built here.
            Dim oReturnNumberVentingCSMultiWide As Object = CustomValue("ReturnNumberVentingCSMultiWide", oWindow.ParentCommon, oWindow)
            Dim numVentingCS As Single = 0
            ' Venting windows are counted in list order and the one whose count equals the custom
            ' value is kept; e.g. hinging S, L, S, R with a value of 2 selects the R window, while
            ' a value above the venting count leaves oLastVentingCS Nothing.
            For Each osubCS As Window In oWindowList
                If Not GetQuestionCurrentBackEndValue(osubCS, "Unit", "Hinging", True, "") = "S" Then
                    numVentingCS += 1
                    If (numVentingCS = oReturnNumberVentingCSMultiWide) Then
                        oLastVentingCS = osubCS
                    End If
                End If
            Next
            If oWindow Is oLastVentingCS Then Return True
        End If
        Return False
    End Function
    Public Shared Function CC_Is30Width(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim frameWidth As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
            ' These are substring tests on the whole nominal size, so a match in either dimension
            ' counts: "2-6x4-0" matches "2-6", and "4-0x3-0" matches "3-0". "1-0" also matches any
            ' text containing "1-10".
            If frameWidth.Contains("1-0") _
                Or frameWidth.Contains("1-10") _
                Or frameWidth.Contains("1-2") _
                Or frameWidth.Contains("1-3") _
                Or frameWidth.Contains("1-4") _
                Or frameWidth.Contains("1-6") _
                Or frameWidth.Contains("1-8") _
                Or frameWidth.Contains("2-0") _
                Or frameWidth.Contains("2-10") _
                Or frameWidth.Contains("2-2") _
                Or frameWidth.Contains("2-4") _
                Or frameWidth.Contains("2-6") _
                Or frameWidth.Contains("2-8") _
                Or frameWidth.Contains("3-0") _
                Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsBowBay(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bIsBaybow As Boolean
            Dim isFixed As Boolean
            Dim isCasement As Boolean
            Dim isDoubleHungBay As Boolean
            Dim isSingleHungBay As Boolean
            Dim oParentWindow As Window
            oParentWindow = oWindow
            ' Climbs ParentWindow links to the topmost window, so the bay and bow checks run on
            ' the top of the hierarchy whatever level oWindow sits at.
            While Not oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            isDoubleHungBay = CC_IsDoubleHungBay(oParentWindow)
            isSingleHungBay = CC_IsSingleHungBay(oParentWindow)
            ' The flags named isFixed and isCasement hold the casement-bay and casement-bow
            ' results; any one of the four being True makes the window a bay or bow.
            isFixed = CC_IsCasementBay(oParentWindow)
            isCasement = CC_IsCasementBow(oParentWindow)
            bIsBaybow = (isFixed Or isCasement Or isDoubleHungBay Or isSingleHungBay)
            If bIsBaybow Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_CommonContainsMullflag(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)
            Dim oCommon As VSACommon
            oCommon = oWindow.ParentCommon
            ' More than one windowset in the common returns True at once, before any mull is
            ' examined.
            If oCommon.WindowSets.Count > 1 Then Return True
            For Each oMull As Mull In oCommon.Mulls
                ' The neutral mull value depends on material: 0.5 for vinyl and 0 otherwise. E.g.
                ' a vinyl common with mull values 0.5 and 0.75 returns True on the second mull,
                ' while all 0.5 returns False.
                If (bIsVinyl And oMull.Value <> 0.5) Or (Not bIsVinyl And oMull.Value <> 0.0F) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Public Shared Function CC_SMGContainsMullflag(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim SMG As MullHelpers.SubMullGroup
            SMG = MullHelpers.GetSMGFromWindow(oWindow)
            If Not SMG Is Nothing Then
                ' The distinct parent windowsets of the group's windows are collected, compared by
                ' reference, so two windows from the same windowset count once.
                If SMG.WIDs.Count > 0 Then
                    Dim WSIDs As New Generic.List(Of Windowset)
                    For Each wid As AWindow In SMG.WIDs
                        Dim UniqueWID As Boolean = True
                        For Each WSID As AWindowset In WSIDs
                            If WSID Is wid.ParentWindowset Then
                                UniqueWID = False
                                Exit For
                            End If
                        Next
                        If UniqueWID Then
                            WSIDs.Add(wid.ParentWindowset)
                        End If
                    Next
                    ' Windows spread over two or more windowsets are flagged without looking at
                    ' the mulls.
                    If WSIDs.Count > 1 Then
                        Return True
                    End If
                    ' Factory-applied mulls flag at once; dealer-applied mulls flag unless their
                    ' selected option is "Standard Mull", and a missing option also flags. Other
                    ' mull types are skipped.
                    For Each oMull As Mull In SMG.Mulls
                        If oMull.MullType = MullTypes.FactoryApplied Then
                            Return True
                        ElseIf oMull.MullType = MullTypes.DealerApplied Then
                            If oMull.SelectedMullOption Is Nothing OrElse oMull.SelectedMullOption.BackendName <> "Standard Mull" Then
                                Return True
                            End If
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_Is706AvailableHP(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            ' The size table applies only to Ultra units whose model is "Crank Out" or "Match
            ' Crank Out Profile" and whose frame type lacks "Direct Set"; anything else returns
            ' False, even with the electronic operator hardware.
            If CC_IsUltra(oWindow) Then
                Dim model As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                Dim frametype As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
                Dim hardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True, "")
                If (model = "Crank Out" Or model = "Match Crank Out Profile") And Not frametype.Contains("Direct Set") Then
                    ' Width and height are rounded to the nearest 1/64 (0.015625) before
                    ' comparing, so e.g. 71.995 becomes 72.0 and passes the first tier.
                    Dim narrowerFrameWidth As Single = GeneralMath.Round(oWindow.Width, 1 / 64, GeneralMath.RoundDirection.Nearest)
                    Dim narrowerFrameHeight As Single = GeneralMath.Round(oWindow.Height, 1 / 64, GeneralMath.RoundDirection.Nearest)
                    Dim result As String = "NO"
                    ' Tiers are checked widest first and any one met gives YES: 50 x 66 fails the
                    ' 72, 60 and 52 width tiers but meets 48 x 66, while 27 x 80 is below the 28
                    ' width tier and short of the 90 height the 26 tier needs, so it stays NO.
                    If narrowerFrameWidth >= 72.0 Then
                        result = "YES"
                    ElseIf narrowerFrameWidth >= 60.0 And narrowerFrameHeight >= 54.0 Then
                        result = "YES"
                    ElseIf narrowerFrameWidth >= 52.0 And narrowerFrameHeight >= 60.0 Then
                        result = "YES"
                    ElseIf narrowerFrameWidth >= 48.0 And narrowerFrameHeight >= 66.0 Then
                        result = "YES"
                    ElseIf narrowerFrameWidth >= 28.0 And narrowerFrameHeight >= 72.0 Then
                        result = "YES"
                    ElseIf narrowerFrameWidth >= 26.0 And narrowerFrameHeight >= 90.0 Then
                        result = "YES"
                    End If

                    ' This hardware forces YES regardless of size, but only inside the model and
                    ' frame-type gate above.
                    If hardware = "Marvel Electronic Operator w/ Euro Hinges" Then
                        result = "YES"
                    End If

                    If result = "YES" Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_IsStandardSizeBay(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Const bayBow As String = "Bay"
            ' Bay and bow share DetermineIfStandardSizeBayBow and are told apart only by this
            ' constant; the width checks below use DetermineIfStandardWidthBayBow the same way.
            Return DetermineIfStandardSizeBayBow(oWindow, bayBow)
        End If
        Return False
    End Function

    Public Shared Function CC_IsStandardSizeBow(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Const bayBow As String = "Bow"
            Return DetermineIfStandardSizeBayBow(oWindow, bayBow)
        End If
        Return False
    End Function

    Public Shared Function CC_IsStandardWidthBay(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Const bayBow As String = "Bay"
            Return DetermineIfStandardWidthBayBow(oWindow, bayBow)
        End If
        Return False
    End Function

    Public Shared Function CC_IsStandardWidthBow(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Const bayBow As String = "Bow"
            Return DetermineIfStandardWidthBayBow(oWindow, bayBow)
        End If
        Return False
    End Function

    Public Shared Function CC_IsEPGlass(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bTripleGlass As Boolean
            Dim solargain As String
            ' When the Glass answer is "Other", the specific choice is read from the Other Glass
            ' question instead.
            Dim strtempResult As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")
            If strtempResult = "Other" Then
                strtempResult = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Other Glass", True, "")
            End If
            bTripleGlass = CC_IsTripleGlazed(oWindow)
            solargain = strtempResult
            ' VB's And binds tighter than Or, so each "Solar ... Low-E" option qualifies only when
            ' triple glazed, while the H-K surface #2/#5 combinations qualify at any glazing.
            If (solargain = "Solar Gain Low-E" And bTripleGlass = True _
            Or solargain = "H-K LoE 240 surface #2/LoE 180 surface #5" _
            Or solargain = "H-K LoE 240 surface #2/Non-H-K LoE surface #5" _
            Or solargain = "Solar Low-E" And bTripleGlass = True _
            Or solargain = "H-K LoE 270 surface #2/Non-H-K LoE surface #5" _
            Or solargain = "Solar Control Low-E" And bTripleGlass = True _
            Or solargain = "H-K LoE 366 surface #2/Non-H-K LoE surface #5" _
            Or solargain = "Non-H-K LoE surface #2/LoE 180 surface #5" _
            Or solargain = "Solar Advanced Control Low-E" And bTripleGlass = True _
            Or solargain = "H-K LoE 340 surface #2/Non-H-K LoE surface #5" _
            Or solargain = "Solar Increased Control Low-E" And bTripleGlass = True _
            ) _
                Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsSpecialTemperPrice(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim isTempered As Object
            Dim bUltra As Boolean
            ' The nominal size must equal one of the listed strings exactly, unlike the substring
            ' tests in CC_Is30Width.
            Dim frameWidth As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
            isTempered = GetQuestionCurrentBackEndValue(oWindow.SubUnits.Item(0), "Glass", "Glass Type", True, "")    'This uses (0)  but might not be consistent depending on the configuration of the unit (e.g. TG)  
            ' The flag named bUltra holds the CC_IsVistaLuxe result; True requires it to be False,
            ' a listed size, and a glass type of "Clear".
            bUltra = CC_IsVistaLuxe(oWindow)
            If bUltra = False _
AndAlso ((frameWidth = "1-8 (N-Series)x5-6" _
Or frameWidth = "1-8 (N-Series)x6-0" _
Or frameWidth = "3-0 (E-Series)x5-6" _
Or frameWidth = "3-0 (E-Series)x6-0" _
Or frameWidth = "2-0 (W-Series)x5-6" _
Or frameWidth = "2-0 (W-Series)x6-0" _
Or frameWidth = "2-6 (X-Series)x5-6" _
Or frameWidth = "2-6 (X-Series)x6-0" _
Or frameWidth = "6-0 (W3/E2-Series)x1-8" _
Or frameWidth = "6-0 (W3/E2-Series)x2-0" _
Or frameWidth = "6-0 (W3/E2-Series)x2-6") _
And isTempered = "Clear") Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsFenTechForgentCardinalGlass(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bTripleGlass As Boolean = False
            Dim oParentWindow As Window
            oParentWindow = oWindow
            ' Climbs to the topmost window so the Forgent, FenTech and door checks and the glass
            ' sub-unit search all start from the whole unit.
            While Not oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            ' Glass sub-units are gathered only when the unit is both Forgent and FenTech; each is
            ' then checked for the listed glass types, any type containing "Lami", or a pattern
            ' containing "Frosted Matte" or equal to "Custom".
            If CC_IsForgent(oParentWindow) And CC_IsFenTechUnit(oParentWindow) Then
                Dim oWindowList As New WindowList
                For Each oAWindow As Window In CommonConstants.FindSubUnits(oParentWindow, CASUnitTypes.Glass)
                    oWindowList.Add(oAWindow)
                Next
                For Each osubWindow As Window In oWindowList
                    Dim glasstype As String = GetQuestionCurrentBackEndValue(osubWindow, "Glass", "Glass Type", True, "")
                    Dim glassPattern As String = GetQuestionCurrentBackEndValue(osubWindow, "Glass", "Glass Pattern", True, "")
                    Select Case glasstype
                        Case "Green", _
                       "1/4"" Solar Cool Bronze", _
                       "1/4"" Solar Cool Grey", _
                       "1/4"" Graylite 14", _
                        "Custom"
                            ' The flag is only ever set to True and never reset, so one qualifying
                            ' sub-unit is enough.
                            bTripleGlass = True
                        Case Else
                    End Select
                    If glasstype.Contains("Lami") Then bTripleGlass = True
                    If glassPattern.Contains("Frosted Matte") Or glassPattern = "Custom" Then bTripleGlass = True
                Next
            End If
            ' These door checks run whether or not the unit is Forgent: a FenTech sliding door
            ' with hinging "SDLT", a FenTech sliding door transom, or a Teutonic sidelite or
            ' transom also returns True.
            Dim framing As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Hinging", True, "")
            If CC_IsFenTechUnit(oParentWindow) Then
                If (CC_IsFSCSlidingDoor(oParentWindow) And framing = "SDLT") _
                Or CC_IsFSCSlidingDoorTransom(oParentWindow) _
                    Then bTripleGlass = True
            End If
            If CC_IsFenTechUnit(oParentWindow) Then
                If (CC_IsTeutonicSlidingDoorSidelite(oParentWindow) Or CC_IsTeutonicSlidingDoorTransom(oParentWindow)) Then bTripleGlass = True
            End If
            Return bTripleGlass
        End If
        Return False
    End Function

    Public Shared Function CC_IsWithPreserveNoNeatDefault(ByVal oWindow As WeltaRia.Window) As Boolean
        ' Null checks are chained with AndAlso so clientInfo and Groupings are read only when
        ' their parents exist; True when any grouping has integration ID "PWN".
        If Not oWindow Is Nothing AndAlso Not oWindow.clientInfo Is Nothing AndAlso Not oWindow.clientInfo.Groupings Is Nothing Then
            For Each cg As ClientGrouping In oWindow.clientInfo.Groupings
                If cg.IntegrationID = "PWN" Then Return True
            Next
        End If
        Return False
    End Function

    Public Shared Function CC_Old2011PricingUser(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim tempResult As String
            ' Only an exact Catalog answer of "2011" counts.
            tempResult = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Catalog", False, "")
            If (tempResult = "2011") Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsImpactAuthorized(ByVal oWindow As WeltaRia.Window) As Boolean
        ' Any window that is not Nothing is authorized.
        If Not oWindow Is Nothing Then Return True
        Return False
    End Function

    Public Shared Function CC_IsPhase2(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bIsPhase2 As Boolean = False
            If Not oWindow.UserObject Is Nothing Then
                ' True only when the attribute lookup returns the string "True"; the user name is
                ' lowercased and the internal-options authorization is passed in string form. With
                ' no user object the result is False.
                If CommonConstants.PK_LookupAttribute(oWindow, "283", "IsPhase2", oWindow.UserObject.UserName.ToLower, CStr(IsUserAuthorized_InternalOptions(oWindow.UserObject))) = "True" Then bIsPhase2 = True
            End If
            Return bIsPhase2
        End If
        Return False
    End Function

    Public Shared Function CC_IsOpenForComponentTesting(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bISVinyl As Boolean

            bISVinyl = CC_IsVinyl(oWindow)

            ' Non-vinyl windows return True; vinyl ones fall through to False.
            If Not bISVinyl Then Return True

        End If
        Return False
    End Function

    Public Shared Function CC_IsWorkFlowDevelopment(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bIsWorkFlowDevelopment As Boolean = False
            ' The lookup is consulted only when the data access PKVersion is negative; for zero or
            ' positive versions this returns False for every user.
            If oWindow.DataAccess.PKVersion < 0 Then
                If Not oWindow.UserObject Is Nothing Then
                    If CommonConstants.PK_LookupAttribute(oWindow, "283", "IsWorkFlowDevelopment", oWindow.UserObject.UserName.ToLower, CStr(IsUserAuthorized_InternalOptions(oWindow.UserObject))) = "True" Then bIsWorkFlowDevelopment = True
                End If
            End If
            Return bIsWorkFlowDevelopment
        End If
        Return False
    End Function

    Public Shared Function CC_IsAuthComponentBackOrder(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bret As Boolean = False
            If CC_IsInternal(oWindow) Then
                ' SecurityXML is searched as plain text, so any occurrence of the setting name
                ' counts; this check and the next also require CC_IsInternal.
                If Not oWindow.LibraryObject Is Nothing AndAlso Not oWindow.LibraryObject.UserObject Is Nothing AndAlso oWindow.LibraryObject.UserObject.SecurityXML IsNot Nothing AndAlso oWindow.LibraryObject.UserObject.SecurityXML.Contains("Milenix_ComponentBackOrder") Then
                    bret = True
                End If
            End If
            Return bret
        End If
        Return False
    End Function

    Public Shared Function CC_IsAuthPerformanceInfoOverride(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bret As Boolean = False
            If CC_IsInternal(oWindow) Then
                If Not oWindow.LibraryObject Is Nothing AndAlso Not oWindow.LibraryObject.UserObject Is Nothing AndAlso oWindow.LibraryObject.UserObject.SecurityXML IsNot Nothing AndAlso oWindow.LibraryObject.UserObject.SecurityXML.Contains("Milenix_PerformanceInfoOverride") Then
                    bret = True
                End If
            End If
            Return bret
        End If
        Return False
    End Function

    Public Shared Function CC_IsAuth58FlatBar(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            ' Authorization comes from the "58FLATBAR" client grouping.
            If IsUserAuthorized_ClientGrouping(oWindow.clientInfo, "58FLATBAR") Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsAuthNoCharge(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            ' OrElse skips the security-setting check for internal users, who are always allowed.
            If CC_IsInternal(oWindow) OrElse IsUserAuthorized_SecuritySetting(oWindow.UserObject, "Milenix_CanViewInternalOptions_NoCharge") Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsCGImyQ(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            ' Matching is by substring on the windowset name; every name accepted by
            ' CC_IsCGImyQPanelOnly also contains "myQ Pet Door" or "myQ Pet Portal" and so passes
            ' here too.
            If Not oWindow.ParentWindowset Is Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("myQ Pet Door") Or oWindow.ParentWindowset.Name.Contains("myQ Pet Portal")) Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsCGImyQPanelOnly(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow.ParentWindowset Is Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("myQ Pet Door Panel Only") Or oWindow.ParentWindowset.Name.Contains("myQ Pet Portal Panel Only")) Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsInspire(ByVal owindow As Window) As Boolean
        If Not owindow Is Nothing Then
            ' Decided by the web configurator context of the window's group; CC_IsVendo below
            ' tests the Vendo context the same way.
            Dim oAWindowGroup As AWindowGroup = owindow.GetWindowGroup
            If oAWindowGroup.WebContext = WebConfiguratorContext.Inspire Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsVendo(ByVal owindow As Window) As Boolean
        If Not owindow Is Nothing Then
            Dim oAWindowGroup As AWindowGroup = owindow.GetWindowGroup
            If oAWindowGroup.WebContext = WebConfiguratorContext.Vendo Then Return True
        End If
        Return False
    End Function

    Public Shared Function CC_IsOverrideForgentLimits(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bret As Boolean = False
            ' Unlike the other SecurityXML checks, no CC_IsInternal requirement applies here.
            If Not oWindow.LibraryObject Is Nothing AndAlso Not oWindow.LibraryObject.UserObject Is Nothing AndAlso oWindow.LibraryObject.UserObject.SecurityXML IsNot Nothing AndAlso oWindow.LibraryObject.UserObject.SecurityXML.Contains("Milenix_OverrideForgentLimits") Then
                bret = True
            End If
            Return bret
        End If
        Return False
    End Function

End Class
