' Chooses one callout code string for a unit from the windows in oCommon, in three stages. First
' every window is tested with CC_IsMilenixProductRunningBOM: a partial match gives a mixed code,
' and no match leaves the result empty. When every window matches, windows are grouped through
' CreateCalloutWindowList, and a window already held in an earlier group does not start another.
' Several groups are reduced to boolean flags and one code is picked by series priority, while a
' single group is described by its first window's product tree name, series, model, operation,
' frame type, size and shape through one large Select Case.
#Region " Imports "

Imports System.Collections.Generic
Imports WeltaRia


#End Region


Partial Public Class Description
    Inherits NonCS_Description

#Region " Methods "
#Region " Extended Materials Callouts "
    ''' <summary>
    ''' Returns the callout code for the unit's windows, or an empty string when no rule matches. If
    ''' some windows pass CC_IsMilenixProductRunningBOM and some don't, the result is "MIXEDMULL!".
    ''' If all pass, the result is a series mull code (several groups) or a product code (one
    ''' group). If none pass, or the unit has no windows, the result stays empty.
    ''' </summary>
    Private Function PopulateLegacyCallouts_GetCategory5Callout(ByVal oCommon As AVSACommon) As String

        ' Added Sun 10/22/06
        ' This works by determining and counting windows with Series of Ultra, Heritage, or Armor. If ANY windows are from one of these series,
        ' related windowsets are "stacked". These stacks are evaluated as a unit, and the procedure returns the appropriate
        ' callout for the highest/worst type of window math found in any of the product series, and appropriate series-specific callout.
        ' 03-07-2011 Expanded to CC_IsMilenixProductRunningBOM to capture Vistaluxe windows
        Dim intALLMilenixCount As Integer = 0
        ' Tally all Milenix windows at unit level
        For Each xtWindow As AWindow In oCommon.Windows
            ' Counts windows for which CC_IsMilenixProductRunningBOM is true; the tally is
            ' compared with Windows.Count below, so it has to visit every window rather than stop
            ' at the first hit.
            If CSSharedFunctions.CC_IsMilenixProductRunningBOM(xtWindow) Then
                intALLMilenixCount += 1
            End If
        Next

        ' Stays empty unless a branch below assigns it; it is the value returned on every path
        ' except the early Return for the Parts series.
        Dim strC5 As String = ""

        ' Three outcomes come from the tally. Some but not all windows matching gives MIXEDMULL!,
        ' all matching goes on to grouping, and zero matches skips everything and returns the
        ' empty string; a unit with no windows has both counts 0 and lands there. Example: 3
        ' windows with 2 matching gives 2 <> 3, so MIXEDMULL!.
        If intALLMilenixCount > 0 AndAlso intALLMilenixCount <> oCommon.Windows.Count Then
            ' Mixed Product Mull
            strC5 = "MIXEDMULL!"
        ElseIf intALLMilenixCount > 0 Then
            'All Milenix product mull
            Dim oCompoundWindows As New System.Collections.Generic.List(Of WindowList)

            ' First, look for units that are NOT part of a compound structure
            Dim bCompound As Boolean
            ' Builds groups in window order. The first window always starts a group because the
            ' list is still empty; each later window starts a new group only if it is not already
            ' held in a group built so far. Example: with windows A, B, C where the group started
            ' from A already holds B, two groups result, one started from A and one from C.
            For Each xtWin As AWindow In oCommon.Windows
                ' Reset for each window so that a hit found for an earlier window does not carry
                ' over.
                bCompound = False
                For Each xtCWindows As WindowList In oCompoundWindows
                    For Each xtCWindow As AWindow In xtCWindows
                        ' Is compares object identity, so only the very same AWindow instance
                        ' counts as already grouped.
                        If xtCWindow Is xtWin Then
                            bCompound = True
                            ' Leaves only the loop over this group's windows; the outer loop still
                            ' visits the remaining groups, but bCompound stays True, so the
                            ' outcome is the same.
                            Exit For
                        End If
                    Next
                Next
                If Not bCompound Then
                    ' The starting window is passed with the "StandardFactoryMull" text; whatever
                    ' windows the returned list holds are the ones skipped on later passes of the
                    ' outer loop.
                    oCompoundWindows.Add(CreateCalloutWindowList(xtWin, "StandardFactoryMull"))
                End If
            Next

            ' The group count cannot be 0 here, because all windows matched with a count above
            ' zero and the first window always starts a group. More than one group goes to the
            ' flag-based mull codes, and exactly one goes to the per-product codes.
            If oCompoundWindows.Count > 1 Then
                ' More than one compound structure in the unit
                ' if all units are the same time, then standard callout
                ' if any are different, then visually we need to tell the face the 
                ' individual windows are really in different windowsets, and priotitize
                ' the highest series name

                Dim bHasArmor As Boolean = False
                ' Every flag is set when any window in any group has the property and is never
                ' cleared, so the result depends only on which properties occur, not on how many
                ' windows have them or in what order they appear.
                Dim bHasHeritage As Boolean = False
                Dim bHasUltra As Boolean = False
                Dim bHasVistaLuxe As Boolean = False
                Dim bHasCraftsman As Boolean = False
                Dim bHasKeeton As Boolean = False
                Dim bIsPocketMull As Boolean = False
                Dim bIsCasementBow As Boolean = False
                Dim bIsCasementBay As Boolean = False
                Dim bIsDoubleHungBay As Boolean = False
                Dim bIsSingleHungBay As Boolean = False

                For Each xtCWindows As WindowList In oCompoundWindows
                    For Each xtWin As AWindow In xtCWindows
                        ' The exact SeriesName text sets the series flag, and Classic Series sets
                        ' bHasArmor. A window with any other series text sets none of the four,
                        ' and if no window sets one, the priority chain below assigns nothing and
                        ' the result stays empty.
                        Select Case xtWin.SeriesName
                            Case "Ultra Series"
                                bHasUltra = True
                            Case "Heritage Series"
                                bHasHeritage = True
                            Case "Classic Series"
                                bHasArmor = True
                            Case "VistaLuxe Collection"
                                bHasVistaLuxe = True
                        End Select

                        ' 03-17-2010 Adding Kieton logic to DR Callouts
                        If CSSharedFunctions.GetQuestionCurrentBackEndValue(xtWin, "Unit", "Model") = "Craftsman" Then
                            ' Read from the Unit's Model question. It is paired with bHasKeeton
                            ' below, so a unit with both Craftsman and fiberglass or steel windows
                            ' gets neither the CR nor the DR mull code.
                            bHasCraftsman = True
                        End If

                        ' The same Sash Material question is read again in the single-group path,
                        ' where it decides the exterior swinging door codes.
                        Dim sMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(xtWin, "Unit", "Sash Material")
                        ' Or evaluates both operands, so Contains runs even when the material is
                        ' exactly Fiberglass; any material text containing Steel anywhere sets the
                        ' flag.
                        If sMaterial = "Fiberglass" Or sMaterial.Contains("Steel") Then
                            bHasKeeton = True
                        End If

                        ' Only the Ultra branch reads bIsPocketMull, so it has no effect on
                        ' Heritage, Classic or VistaLuxe units.
                        If CSSharedFunctions.CC_IsPocketWindow(xtWin) Then
                            bIsPocketMull = True
                        End If


                        ' The four shape checks feed the first three tests of each series branch,
                        ' which run in the order bow, casement bay, then double or single hung
                        ' bay. A unit with both a bow and a bay window therefore gets the bow
                        ' code.
                        If CSSharedFunctions.CC_IsCasementBow(xtWin) Then
                            bIsCasementBow = True
                        End If
                        If CSSharedFunctions.CC_IsCasementBay(xtWin) Then
                            bIsCasementBay = True
                        End If
                        If CSSharedFunctions.CC_IsDoubleHungBay(xtWin) Then
                            bIsDoubleHungBay = True
                        End If
                        If CSSharedFunctions.CC_IsSingleHungBay(xtWin) Then
                            bIsSingleHungBay = True
                        End If

                    Next
                Next

                ' Series priority is Ultra, then Heritage, then Classic (bHasArmor), then
                ' VistaLuxe, so one Ultra window anywhere gives the whole unit a U code. Example:
                ' groups holding Heritage and Ultra windows, with no bow, bay, Craftsman,
                ' fiberglass/steel or pocket window, give UMULL!.
                If bHasUltra Then
                    If bIsCasementBow Then
                        ' Casement Bows mull with other products can be anything, so we will hard code callouts for CSB
                        strC5 = "UCSBOW!" ' BOW!
                    ElseIf bIsCasementBay Then
                        strC5 = "UCSBAY!" ' BAY!
                    ElseIf bIsDoubleHungBay Or bIsSingleHungBay Then
                        strC5 = "UDHBAY!" ' BAY!
                    ElseIf bHasCraftsman And Not bHasKeeton Then
                        ' Reached only when no bow or bay applies. Craftsman and Keeton are
                        ' exclusive here: with both flags true, neither this test nor the next
                        ' passes, and the chain falls through to the pocket or plain mull code.
                        strC5 = "UCRMULL!"
                    ElseIf bHasKeeton And Not bHasCraftsman Then
                        strC5 = "UDRMULL!"
                    ElseIf bIsPocketMull Then
                        ' Only Ultra has a pocket mull code; the other series go straight from the
                        ' DR test to their plain mull code.
                        strC5 = "UPMULL!"
                    Else
                        strC5 = "UMULL!"
                    End If
                ElseIf bHasHeritage Then
                    If bIsCasementBow Then
                        ' Casement Bows mull with other products can be anything, so we will hard code callouts for CSB
                        strC5 = "WCSBOW!" ' BOW!
                    ElseIf bIsCasementBay Then
                        strC5 = "WCSBAY!" ' BAY!
                    ElseIf bIsDoubleHungBay Or bIsSingleHungBay Then
                        strC5 = "WDHBAY!" ' BAY!
                    ElseIf bHasCraftsman And Not bHasKeeton Then
                        ' Heritage and Classic share CRMULL!, KDRMULL! and MULL!; only their bow
                        ' and bay codes carry a series letter.
                        strC5 = "CRMULL!"
                    ElseIf bHasKeeton And Not bHasCraftsman Then
                        strC5 = "KDRMULL!"
                    Else
                        strC5 = "MULL!"
                    End If
                ElseIf bHasArmor Then
                    If bIsCasementBow Then
                        ' Casement Bows mull with other products can be anything, so we will hard code callouts for CSB
                        strC5 = "CCSBOW!" ' BOW!
                    ElseIf bIsCasementBay Then
                        strC5 = "CCSBAY!" ' BAY!
                    ElseIf bIsDoubleHungBay Or bIsSingleHungBay Then
                        strC5 = "CDHBAY!" ' BAY!
                    ElseIf bHasCraftsman And Not bHasKeeton Then
                        strC5 = "CRMULL!"
                    ElseIf bHasKeeton And Not bHasCraftsman Then
                        strC5 = "KDRMULL!"
                    Else
                        strC5 = "MULL!"
                    End If
                ElseIf bHasVistaLuxe Then
                    ' Reached only when no Ultra, Heritage or Classic window exists; VistaLuxe has
                    ' one mull code whatever the shape, model and material flags say.
                    strC5 = "VLMULL!"
                End If
            ElseIf oCompoundWindows.Count = 1 AndAlso oCompoundWindows(0).Count > 0 Then
                ' Single-Unit Mull/Picture Window
                Dim oSample As AWindow = oCompoundWindows.Item(0).Item(0)
                ' Only the first window of the single group is examined, and every value below
                ' comes from it, so the other windows in the group have no influence on the code.
                Dim sSeries As String = oSample.SeriesName
                Dim sCustomCallout As String

                Dim sLiteStyle As String
                Dim oFrameType As String
                Dim sModel As String
                Dim sSashMaterial As String
                Dim bIsRadiusHead As Boolean
                Dim sNominalSize As String
                ' Stays 0 unless the parent windowset has a Number of Panels Wide question. It is
                ' read only by the Advantage Series Swinging Door case, where 0 gives no code.
                Dim dblNumPanes As Single
                Dim eWTYpe As WindowTypes
                Dim eWSWType As WindowTypes
                ' True only when the parent windowset exists and holds exactly one window. It lets
                ' an operating awning or casement count like a picture unit in the Casement/Awning
                ' Transom case.
                Dim bIsStandAloneWindow As Boolean = False

                ' The product tree name selects the Select Case branch below, and for the Parts
                ' series it becomes the returned code itself.
                sCustomCallout = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oSample)
                ' The Operation answer serves as the lite style; only the door cases compare it,
                ' against Inswing and Outswing.
                sLiteStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSample, "Unit", "Operation")
                sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSample, "Unit", "Model")
                oFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSample, "Unit", "Frame Type")
                sSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSample, "Unit", "Sash Material")
                bIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oSample)

                ' Compared only with the exact text Oversized, in the picture, transom and
                ' swinging door transom cases; any other answer is handled as standard size.
                sNominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSample, "Unit", "Nominal Size", False)

                ' Both the windowset and the question are checked for Nothing before
                ' CurrentFloatValue is read, so a missing question leaves the pane count at 0.
                If Not oSample.ParentWindowset Is Nothing AndAlso Not oSample.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    dblNumPanes = oSample.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If

                ' The window's own shape drives every Stationary_Picture and
                ' Operating_Awning_Casement test below.
                eWTYpe = oSample.Shape

                eWSWType = eWTYpe
                If Not oSample.ParentWindowset Is Nothing Then
                    eWSWType = oSample.ParentWindowset.Shape
                    If oSample.ParentWindowset.Windows.Count = 1 Then bIsStandAloneWindow = True
                End If

                ' The Parts series returns at once and bypasses every series table. Example: a
                ' product tree name of "Casement Bay" is upper-cased to "CASEMENT BAY", its spaces
                ' are removed and "!" is added, giving CASEMENTBAY!.
                If sSeries = "Parts" Then
                    Return Replace(sCustomCallout.ToUpper, " ", "") & "!"

                Else
                    ' Each case maps the product tree name and series to one code. A product name
                    ' with no case, or a series the case does not list, leaves strC5 empty. Series
                    ' are compared as exact text, and most codes start with U for Ultra, W for
                    ' Heritage, C for Classic, and V or VL for VistaLuxe.
                    Select Case sCustomCallout
                        Case "Casement"
                            If sSeries = "Ultra Series" Then
                                strC5 = "UCS!" ' Not shown
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WCS!" ' Not shown
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "CCS!"  ' Not shown
                            ElseIf sSeries = "VistaLuxe Collection" Then
                                strC5 = "VLCS!"  ' Not shown
                            End If

                        ' Unlike the other series, the VistaLuxe awning code is VLA!.
                        Case "Awnings"
                            If sSeries = "Ultra Series" Then
                                strC5 = "UAW!" ' Not shown
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WAW!" ' Not shown
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "CAW!"  ' Not shown
                            ElseIf sSeries = "VistaLuxe Collection" Then
                                strC5 = "VLA!"  ' Not shown
                            End If

                        ' French casements have no VistaLuxe code, so a VistaLuxe unit with this
                        ' product name returns empty.
                        Case "French Casement"
                            If sSeries = "Ultra Series" Then
                                strC5 = "UFC!" ' NShown
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WFC!" ' Not shown
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "CFC!"  ' Not shown
                            End If

                        Case "Casement/Awning Picture"

                            If sSeries = "Ultra Series" Then
                                ' For picture units, Oversized chooses between the radius top and
                                ' transom codes by head shape, and any other size gives the
                                ' casement picture code. Example: Heritage, Oversized, radius head
                                ' gives WRT!, while Heritage at standard size gives WCSP! whatever
                                ' the head.
                                If sNominalSize = "Oversized" Then
                                    If bIsRadiusHead Then
                                        strC5 = "URT!"
                                    Else ' Normal
                                        strC5 = "UTR!"
                                    End If
                                Else
                                    strC5 = "UCSP!"
                                End If
                            ElseIf sSeries = "Heritage Series" Then
                                If sNominalSize = "Oversized" Then
                                    If bIsRadiusHead Then
                                        strC5 = "WRT!"
                                    Else ' Normal
                                        strC5 = "WTR!"
                                    End If
                                Else
                                    strC5 = "WCSP!"
                                End If
                            ElseIf sSeries = "Classic Series" Then
                                If sNominalSize = "Oversized" Then
                                    If bIsRadiusHead Then
                                        strC5 = "CRT!"
                                    Else ' Normal
                                        strC5 = "CTR!"
                                    End If
                                Else
                                    strC5 = "CCSP!"
                                End If
                            End If

                        Case "Casement/Awning Transom"
                            If sSeries = "Ultra Series" Then
                                ' The picture-style rule applies only when the frame type is Sash
                                ' Set and the window is either a stationary picture or an
                                ' operating awning/casement that stands alone in its windowset.
                                ' Otherwise size is ignored and the head shape alone chooses RT or
                                ' TR. Example: an operating casement in a two-window windowset
                                ' with a Sash Set frame gives URT! or UTR!, never UCSP!.
                                If (eWTYpe = WindowTypes.Stationary_Picture Or (eWTYpe = WindowTypes.Operating_Awning_Casement And bIsStandAloneWindow)) And oFrameType = "Sash Set" Then
                                    If sNominalSize = "Oversized" Then
                                        If bIsRadiusHead Then
                                            strC5 = "URT!"
                                        Else ' Normal
                                            strC5 = "UTR!"
                                        End If
                                    Else
                                        strC5 = "UCSP!"
                                    End If
                                Else
                                    If bIsRadiusHead Then
                                        strC5 = "URT!"
                                    Else ' Normal
                                        strC5 = "UTR!"
                                    End If
                                End If
                            ElseIf sSeries = "Heritage Series" Then
                                ' The same rule as the Ultra branch, returning W codes.
                                If (eWTYpe = WindowTypes.Stationary_Picture Or (eWTYpe = WindowTypes.Operating_Awning_Casement And bIsStandAloneWindow)) And oFrameType = "Sash Set" Then
                                    If sNominalSize = "Oversized" Then
                                        If bIsRadiusHead Then
                                            strC5 = "WRT!"
                                        Else ' Normal
                                            strC5 = "WTR!"
                                        End If
                                    Else
                                        strC5 = "WCSP!"
                                    End If
                                Else
                                    If bIsRadiusHead Then
                                        strC5 = "WRT!"
                                    Else ' Normal
                                        strC5 = "WTR!"
                                    End If

                                End If
                            ElseIf sSeries = "Classic Series" Then
                                If (eWTYpe = WindowTypes.Stationary_Picture Or (eWTYpe = WindowTypes.Operating_Awning_Casement And bIsStandAloneWindow)) And oFrameType = "Sash Set" Then
                                    If sNominalSize = "Oversized" Then
                                        If bIsRadiusHead Then
                                            strC5 = "CRT!"
                                        Else ' Normal
                                            strC5 = "CTR!"
                                        End If
                                    Else
                                        strC5 = "CCSP!"
                                    End If
                                Else
                                    If bIsRadiusHead Then
                                        strC5 = "CRT!"
                                    Else ' Normal
                                        strC5 = "CTR!"
                                    End If
                                End If
                            End If

                        ' Casement bays have codes for three series only; a VistaLuxe casement bay
                        ' returns empty.
                        Case "Casement Bay"

                            If sSeries = "Ultra Series" Then
                                strC5 = "UCSBAY!"
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WCSBAY!"
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "CCSBAY!"
                            End If

                        Case "Casement Bow"

                            If sSeries = "Ultra Series" Then
                                strC5 = "UCSBOW!"
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WCSBOW!"
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "CCSBOW!"
                            End If

                        Case "Inswing Casement"
                            If sSeries = "Ultra Series" Then
                                strC5 = "UICS!"
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WICS!"
                            End If

                        Case "Inswing French Casement"
                            If sSeries = "Ultra Series" Then
                                strC5 = "UIFC!"
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WIFC!"
                            End If

                        ' Single Hung shares the Double Hung codes. Here the model must match
                        ' exactly, while the studio and transom cases below accept any model text
                        ' that contains Magnum or Majesta.
                        Case "Double Hung", "Single Hung"

                            If sSeries = "Ultra Series" Then
                                Select Case sModel
                                    Case "Magnum"
                                        strC5 = "UMDH!"
                                    Case "Majesta"
                                        strC5 = "UMJDH!"
                                    Case Else
                                        strC5 = "UDH!"
                                End Select
                            ElseIf sSeries = "Heritage Series" Then
                                Select Case sModel
                                    ' Old World Classic is checked only for Heritage; an Ultra
                                    ' unit with that model falls through to UDH!.
                                    Case "Old World Classic"
                                        strC5 = "OWDH!"
                                    Case "Magnum"
                                        strC5 = "WMDH!"
                                    Case "Majesta"
                                        strC5 = "WMJDH!"
                                    Case Else
                                        strC5 = "WDH!"
                                End Select
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "CDH!"
                            End If

                        Case "Double/Single Hung Studio"
                            If sSeries = "Ultra Series" Then
                                If sModel.Contains("Magnum") Then
                                    strC5 = "UMDHS!"
                                ElseIf sModel.Contains("Majesta") Then
                                    strC5 = "UMJDHS!"
                                Else
                                    strC5 = "UDHS!"
                                End If
                            ElseIf sSeries = "Heritage Series" Then
                                If sModel.Contains("Magnum") Then
                                    strC5 = "WMDHS!"
                                ElseIf sModel.Contains("Majesta") Then
                                    strC5 = "WMJDHS!"
                                Else
                                    strC5 = "WDHS!"
                                End If
                            ElseIf sSeries = "Classic Series" Then
                                ' Classic has a single studio code whatever the model.
                                strC5 = "CDHS!"
                            End If

                        Case "Double/Single Hung Transom"
                            If sSeries = "Ultra Series" Then
                                If sModel.Contains("Magnum") Then
                                    ' A stationary picture in a Sash Set frame gets the
                                    ' model-specific transom code. Any other transom gets RT for a
                                    ' radius head or TR otherwise, regardless of model. Example:
                                    ' an Ultra Majesta stationary picture in Sash Set gives
                                    ' UMJDHT!, and the same model as a non-picture with a radius
                                    ' head gives URT!.
                                    If eWTYpe = WindowTypes.Stationary_Picture And oFrameType = "Sash Set" Then
                                        strC5 = "UMDHT!"
                                    ElseIf bIsRadiusHead Then
                                        strC5 = "URT!"
                                    Else
                                        strC5 = "UTR!"
                                    End If
                                ElseIf sModel.Contains("Majesta") Then
                                    If eWTYpe = WindowTypes.Stationary_Picture And oFrameType = "Sash Set" Then
                                        strC5 = "UMJDHT!"
                                    ElseIf bIsRadiusHead Then
                                        strC5 = "URT!"
                                    Else
                                        strC5 = "UTR!"
                                    End If
                                Else
                                    If eWTYpe = WindowTypes.Stationary_Picture And oFrameType = "Sash Set" Then
                                        strC5 = "UDHT!"
                                    ElseIf bIsRadiusHead Then
                                        strC5 = "URT!"
                                    Else
                                        strC5 = "UTR!"
                                    End If
                                End If
                            ElseIf sSeries = "Heritage Series" Then
                                If sModel.Contains("Magnum") Then
                                    If eWTYpe = WindowTypes.Stationary_Picture And oFrameType = "Sash Set" Then
                                        strC5 = "WMDHT!"
                                    ElseIf bIsRadiusHead Then
                                        strC5 = "WRT!"
                                    Else
                                        strC5 = "WTR!"
                                    End If
                                ElseIf sModel.Contains("Majesta") Then
                                    If eWTYpe = WindowTypes.Stationary_Picture And oFrameType = "Sash Set" Then
                                        strC5 = "WMJDHT!"
                                    ElseIf bIsRadiusHead Then
                                        strC5 = "WRT!"
                                    Else
                                        strC5 = "WTR!"
                                    End If
                                Else
                                    If eWTYpe = WindowTypes.Stationary_Picture And oFrameType = "Sash Set" Then
                                        strC5 = "WDHT!"
                                    ElseIf bIsRadiusHead Then
                                        strC5 = "WRT!"
                                    Else
                                        strC5 = "WTR!"
                                    End If
                                End If
                            ElseIf sSeries = "Classic Series" Then
                                If eWTYpe = WindowTypes.Stationary_Picture And oFrameType = "Sash Set" Then
                                    strC5 = "CDHT!"
                                ElseIf bIsRadiusHead Then
                                    strC5 = "CRT!"
                                Else
                                    strC5 = "CTR!"
                                End If
                            End If

                        ' In this single-group path, double and single hung bays return the
                        ' casement bay codes, whereas the multi-group branch above gives the same
                        ' shapes the separate DHBAY codes.
                        Case "Double Hung Bay", "Single Hung Bay"

                            If sSeries = "Ultra Series" Then
                                strC5 = "UCSBAY!"
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WCSBAY!"
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "CCSBAY!"
                            End If

                        Case "Single Sliding Window"

                            If sSeries = "Ultra Series" Then
                                strC5 = "USSL!"
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WSSL!"
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "CSSL!"
                            ElseIf sSeries = "VistaLuxe Collection" Then
                                strC5 = "VSSL!"
                            End If

                        Case "Sliders", "Double Sliding Window"

                            If sSeries = "Ultra Series" Then
                                strC5 = "USL!"
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WSL!"
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "CSL!"
                            ElseIf sSeries = "VistaLuxe Collection" Then
                                strC5 = "VSL!"
                            End If

                        Case "Triple Sliders", "Triple Sliding Window"

                            If sSeries = "Ultra Series" Then
                                strC5 = "UTSL!"
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WTSL!"
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "CTSL!"
                            ElseIf sSeries = "VistaLuxe Collection" Then
                                ' VistaLuxe triple and quad sliders return codes of the same
                                ' form as the other series.
                                strC5 = "VTSL!"
                            End If

                        Case "Quad Sliding Window"

                            If sSeries = "Ultra Series" Then
                                strC5 = "UQSL!"
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WQSL!"
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "CQSL!"
                            ElseIf sSeries = "VistaLuxe Collection" Then
                                strC5 = "VQSL!"
                            End If

                        ' The Heritage tilt-turn code MTT! has no series letter, and the picture
                        ' and transom variants exist only for Ultra.
                        Case "Tilt-Turn"

                            If sSeries = "Ultra Series" Then
                                strC5 = "UMTT!"
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "MTT!"
                            End If

                        Case "Tilt-Turn Picture"

                            If sSeries = "Ultra Series" Then
                                strC5 = "UMTTP!"
                            End If

                        Case "Tilt-Turn Transom"

                            If sSeries = "Ultra Series" Then
                                strC5 = "UMTTT!"
                            End If

                        Case "Exterior Swinging Door"

                            If sSeries = "Ultra Series" Then
                                ' Model is tested before material, so a Craftsman door made of
                                ' fiberglass or steel still gets the Craftsman code. The material
                                ' test is Fiberglass exactly or any text containing Steel, the
                                ' same test used for the multi-group flags.
                                If sModel = "Craftsman" Then
                                    strC5 = "UCR!"
                                ElseIf sSashMaterial = "Fiberglass" Or sSashMaterial.Contains("Steel") Then
                                    strC5 = "UKDR!"
                                Else
                                    strC5 = "UXD!"
                                End If

                            ElseIf sSeries = "Heritage Series" Then
                                ' Heritage adds an Inswing test after model and material, so
                                ' WXDTRD! goes only to inswing doors that are neither Craftsman
                                ' nor fiberglass or steel.
                                If sModel = "Craftsman" Then
                                    strC5 = "WCR!"
                                ElseIf sSashMaterial = "Fiberglass" Or sSashMaterial.Contains("Steel") Then
                                    strC5 = "KDR!"
                                ElseIf sLiteStyle = "Inswing" Then
                                    strC5 = "WXDTRD!"
                                Else
                                    strC5 = "WXD!"
                                End If

                            ElseIf sSeries = "Classic Series" Then
                                ' Classic and VistaLuxe ignore model and material and choose only
                                ' between Inswing and any other operation.
                                If sLiteStyle = "Inswing" Then
                                    strC5 = "CXDTRD!"
                                Else
                                    strC5 = "CXD!"
                                End If

                            ElseIf sSeries = "VistaLuxe Collection" Then
                                If sLiteStyle = "Inswing" Then
                                    strC5 = "VLI!"
                                Else
                                    strC5 = "VLX!"
                                End If
                            End If

                        Case "Commercial Swinging Door"

                            If sSeries = "Ultra Series" Then
                                strC5 = "UCD!"
                            ElseIf sSeries = "Heritage Series" Then
                                strC5 = "WCD!"
                            End If

                        Case "Swinging Door Transom"

                            If sSeries = "Ultra Series" Then
                                ' For a stationary picture transom in a Sash Set frame, Oversized
                                ' returns the plain transom code and any other size returns the
                                ' door transom code; head shape is checked only for the other
                                ' transoms. Example: Classic, stationary picture, Sash Set,
                                ' Oversized gives CTR!.
                                If eWTYpe = WindowTypes.Stationary_Picture And oFrameType = "Sash Set" Then
                                    If sNominalSize = "Oversized" Then
                                        strC5 = "UTR!"
                                    Else
                                        strC5 = "UXDT!"
                                    End If
                                ElseIf bIsRadiusHead Then
                                    strC5 = "URT!"
                                Else
                                    strC5 = "UTR!"
                                End If
                            ElseIf sSeries = "Heritage Series" Then
                                If eWTYpe = WindowTypes.Stationary_Picture And oFrameType = "Sash Set" Then
                                    If sNominalSize = "Oversized" Then
                                        strC5 = "WTR!"
                                    Else
                                        strC5 = "WXDT!"
                                    End If
                                ElseIf bIsRadiusHead Then
                                    strC5 = "WRT!"
                                Else
                                    strC5 = "WTR!"
                                End If
                            ElseIf sSeries = "Classic Series" Then
                                If eWTYpe = WindowTypes.Stationary_Picture And oFrameType = "Sash Set" Then
                                    If sNominalSize = "Oversized" Then
                                        strC5 = "CTR!"
                                    Else
                                        strC5 = "CXDT!"
                                    End If
                                ElseIf bIsRadiusHead Then
                                    strC5 = "CRT!"
                                Else
                                    strC5 = "CTR!"
                                End If
                                ' 04/27/2009 Added Vistaluxe logic
                            ElseIf sSeries = "VistaLuxe Collection" Then
                                ' VistaLuxe swinging door transoms choose by operation instead of
                                ' shape: Inswing gives VLIT!, Outswing gives VLXT!, and any other
                                ' text, an empty answer included, gives VLDS!.
                                If sLiteStyle = "Inswing" Then
                                    strC5 = "VLIT!"
                                ElseIf sLiteStyle = "Outswing" Then
                                    strC5 = "VLXT!"
                                Else ' Direct Set
                                    strC5 = "VLDS!"
                                End If
                            End If

                        Case "Sliding Door"

                            ' A sliding door gets a code only for the Garden-Aire or Ultra model;
                            ' any other model leaves the result empty whatever the series.
                            If sModel = "Garden-Aire" Or sModel = "Ultra" Then
                                If sSeries = "Ultra Series" Then
                                    strC5 = "UGA!"
                                ElseIf sSeries = "Heritage Series" Then
                                    strC5 = "WGA!"
                                ElseIf sSeries = "Classic Series" Then
                                    strC5 = "CGA!"
                                ElseIf sSeries = "VistaLuxe Collection" Then
                                    strC5 = "VGA!"
                                End If
                            End If

                        Case "Sliding Door Transom"

                            If sSeries = "Ultra Series" Then
                                ' TR is returned both for a stationary picture and for a head that
                                ' is not radius, so RT appears only when the shape is not
                                ' stationary picture and the head is radius.
                                If eWTYpe = WindowTypes.Stationary_Picture Then
                                    strC5 = "UTR!"
                                ElseIf bIsRadiusHead Then
                                    strC5 = "URT!"
                                Else
                                    strC5 = "UTR!"
                                End If
                            ElseIf sSeries = "Heritage Series" Then
                                If eWTYpe = WindowTypes.Stationary_Picture Then
                                    strC5 = "WTR!"
                                ElseIf bIsRadiusHead Then
                                    strC5 = "WRT!"
                                Else
                                    strC5 = "WTR!"
                                End If
                            ElseIf sSeries = "Classic Series" Then
                                If eWTYpe = WindowTypes.Stationary_Picture Then
                                    strC5 = "CTR!"
                                ElseIf bIsRadiusHead Then
                                    strC5 = "CRT!"
                                Else
                                    strC5 = "CTR!"
                                End If

                                ' 04/27/2009 Added Vistaluxe logic
                            ElseIf sSeries = "VistaLuxe Collection" Then
                                If eWTYpe = WindowTypes.Stationary_Picture Then
                                    strC5 = "VTR!"
                                ElseIf bIsRadiusHead Then
                                    strC5 = "VRT!"
                                Else
                                    strC5 = "VTR!"
                                End If
                            End If

                        Case "Lift and Slide Door"

                            If sSeries = "Ultra Series" Then
                                strC5 = "TSDOOR!"
                            End If


                        ' Models are matched exactly, as in the Double Hung case. The Heritage
                        ' sash kit codes carry no W prefix, and Classic shares DHSASHPR! with the
                        ' Heritage default.
                        Case "Sash Kits"

                            If sSeries = "Ultra Series" Then
                                Select Case sModel
                                    Case "Magnum"
                                        strC5 = "UMDHSASH!"
                                    Case "Majesta"
                                        strC5 = "UMJDHSASHPR!"
                                    Case Else
                                        strC5 = "UDHSASHPR!"
                                End Select
                            ElseIf sSeries = "Heritage Series" Then
                                Select Case sModel
                                    Case "Old World Classic"
                                        strC5 = "OWDHSASHPR!" ' Not shown Q205-03-13
                                    Case "Magnum"
                                        strC5 = "MDHSASH!"
                                    Case "Majesta"
                                        strC5 = "MJDHSASHPR!"
                                    Case Else
                                        strC5 = "DHSASHPR!"
                                End Select
                            ElseIf sSeries = "Classic Series" Then
                                strC5 = "DHSASHPR!"  ' Not shown Q205-03-13
                            End If

                        ' Pocket windows have an Ultra code only; every other series returns
                        ' empty.
                        Case "Pocket Window"
                            If sSeries = "Ultra Series" Then
                                strC5 = "UPDH!"
                            End If

                        Case "Folding Door"
                            ' The nested If operators work like an If/ElseIf chain: Ultra, then
                            ' Heritage, then VistaLuxe, with the empty string for any other
                            ' series, Classic included.
                            strC5 = (If(sSeries = "Ultra Series", "UFD!", (If(sSeries = "Heritage Series", "WFD!", (If(sSeries = "VistaLuxe Collection", "VFD!", ""))))))

                        Case "Folding Window"
                            strC5 = (If(sSeries = "Ultra Series", "UFW!", (If(sSeries = "Heritage Series", "WFW!", (If(sSeries = "VistaLuxe Collection", "VFW!", ""))))))

                        ' Multi slide doors have codes for Ultra and VistaLuxe only.
                        Case "Multi Slide Door"

                            If sSeries = "Ultra Series" Then
                                strC5 = "UMS!"  ' Not shown Q205-03-13
                            ElseIf sSeries = "VistaLuxe Collection" Then
                                strC5 = "VMS!"
                            End If


                        Case "Pivot Door"

                            If sSeries = "Ultra Series" Then
                                strC5 = "UPD!"
                            ElseIf sSeries = "VistaLuxe Collection" Then
                                strC5 = "VLPD!"
                            End If


                        ' Advantage Series swinging doors choose by the panel count read earlier.
                        ' 1 gives INTSW!, 2 gives INTPR!, and any other value, including 0 when
                        ' the question was missing, leaves the result empty; the Single must equal
                        ' 1 or 2 exactly.
                        Case "Swinging Door"
                            If sSeries = "Advantage Series" Then
                                If dblNumPanes = 1 Then ' Advantage Interior single
                                    strC5 = "INTSW!"
                                ElseIf dblNumPanes = 2 Then ' Advantage Interior pair
                                    strC5 = "INTPR!"
                                End If
                            End If

                        ' The remaining Advantage Series cases each map to one fixed code with no
                        ' further tests, and any other series returns empty.
                        Case "By-Pass Door"
                            If sSeries = "Advantage Series" Then
                                strC5 = "INTSL!"
                            End If

                        Case "Bifold Door"
                            If sSeries = "Advantage Series" Then
                                strC5 = "INTBF!"
                            End If

                        Case "Pocket Door"
                            If sSeries = "Advantage Series" Then
                                strC5 = "INTPK!"
                            End If

                        Case "Cased Opening"
                            If sSeries = "Advantage Series" Then
                                strC5 = "INTCO!"
                            End If

                        ' Both direct set product names share VLDS!, the same code the VistaLuxe
                        ' swinging door transom gives when its operation is neither Inswing nor
                        ' Outswing.
                        Case "Direct Set", "Direct Set Corner Units"
                            If sSeries = "VistaLuxe Collection" Then
                                strC5 = "VLDS!"
                            End If

                        ' The only VistaLuxe-specific catch-all code; other series with this
                        ' product name return empty.
                        Case "Other Milenix Item"
                            If sSeries = "VistaLuxe Collection" Then
                                strC5 = "OTHERKOLBEITEM!"
                            End If

                    End Select
                End If
            End If
        End If

        ' Every path except the Parts early return ends here. The result is empty when no branch
        ' assigned a code, for example with no matching windows, an empty single group, or several
        ' groups whose windows carry none of the four series names.
        Return strC5

    End Function


#End Region

#End Region
End Class
