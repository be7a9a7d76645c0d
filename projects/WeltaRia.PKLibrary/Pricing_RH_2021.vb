' Answers named pricing requests for a window by sending each request name to a pricing or length
' routine and returning that routine's Single result. CustomValue is the entry point. Each
' recognised name needs a non-null window, sets the caller's FunctionFound flag and returns the
' helper's value. Every casing, nosing and accessory name goes to CasingNosingPrice with a fixed
' label. The folding-door screen and multi-slide track-cover names pass a mode string to a shared
' helper instead. CustomMullValue, the mull counterpart, has an empty body, so it returns 0
' without changing its flag.
Imports WeltaRia.Window
Imports WeltaRia.VSACommon
Imports WeltaRia.AVSALibrary
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.AVSAPKLibrary
Imports WeltaRia.Opening
Imports WeltaRia.DBData

Partial Public Class Pricing_RH_2021
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' The result is the same for any argument, including Nothing. Every call returns 8 because
    ''' oLibrary is never read.
    ''' </summary>
    Private Function GetPriceBookID(ByVal oLibrary As WeltaRia.AVSALibrary) As Integer

        Dim nPriceBookID As Integer

        nPriceBookID = 8

        Return nPriceBookID

    End Function

    ''' <summary>
    ''' Dispatches on FunctionName, which must exactly match one of the Case strings. The return is
    ''' 0, the default for Single, in two cases: when no case matches, and when oWindow is Nothing.
    ''' In both cases FunctionFound keeps whatever value the caller passed in. FunctionFound is
    ''' Optional and starts as False. A caller that omits it cannot tell a genuine 0 price from an
    ''' unhandled name, so callers that need the distinction must pass a variable.
    ''' </summary>
    Public Function CustomValue(ByVal FunctionName As String, ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window, Optional ByRef FunctionFound As Boolean = False) As Single

        ' Only the first matching Case runs. A duplicated Case string would be unreachable, so
        ' each request name must appear once.
        Select Case FunctionName


            Case "ReturnRadiusCasingPrice"
                ' Null guard used by every case. With oWindow Nothing, the body is skipped and
                ' control leaves the Select. The function then ends and returns 0 rather than
                ' calling the helper. Example: "ReturnRadiusCasingPrice" with no window gives 0
                ' and FunctionFound stays False.
                If Not oWindow Is Nothing Then
                    ' Set only after the window check passes, so True tells the caller that a
                    ' handler actually ran for this name.
                    FunctionFound = True
                    ' Each Const lives only inside its If block. That lets every casing case
                    ' declare its own CASINGNAME without a name clash.
                    Const CASINGNAME As String = "Radius Casing"
                    ' The label is the only thing that varies across the casing-style cases.
                    ' CasingNosingPrice receives the same oCommon and oWindow each time, plus this
                    ' string, to choose what it prices. Example: "ReturnBackBandPrice" passes
                    ' "Back Band".
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnNoCasingPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "No Casing"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnExteriorCasingPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Exterior Casing"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnFourSidesCasingPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "4-Sides Casing"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnCasingBaseChargePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Casing Base Charge"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnBackBandPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Back Band"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            ' Its own label, "Radius Back Band", is distinct from "Back Band", so the two requests
            ' reach the shared helper with different strings.
            Case "ReturnRadiusBackBandPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Radius Back Band"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnCasingColorPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Casing Color"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            ' The sill items go through the same shared casing helper, each with its own label.
            Case "ReturnSillNosingPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Sill Nosing"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnSillHornsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Sill Horns"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnBackBevelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Back Bevel"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnAppliedAccessoryPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Applied Accessory"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            ' "Casing Loose" is one more label for the shared helper; its handling is no different
            ' from the other casing labels.
            Case "ReturnCasingLoosePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Casing Loose"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            ' Interior accessory variants are told apart only by their label strings.
            Case "ReturnRadiusInteriorAccessoryPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Radius Interior Accessory"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnInteriorAccessoryPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Interior Accessory"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnAppliedInteriorAccessoryPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Applied Interior Accessory"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnInteriorCasingPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Interior Casing"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If
            Case "ReturnInteriorCasingFinishPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Const CASINGNAME As String = "Interior Casing Finish"
                    Return CasingNosingPrice(oCommon, oWindow, CASINGNAME)
                End If

            ' From here on, each name maps to its own helper taking just oCommon and oWindow,
            ' except where a mode string is added.
            Case "ReturnInstallationClipsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return InstallationClipsPrice(oCommon, oWindow)
                End If

            Case "ReturnInteriorDoorCasingPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return InteriorDoorCasingPrice(oCommon, oWindow)
                End If

            ' The request name and the helper name differ here: "ReturnPerformancePrice" calls
            ' HPModPrice.
            Case "ReturnPerformancePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return HPModPrice(oCommon, oWindow)
                End If

            Case "ReturnHighPerformanceGlassPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return HPGlassPrice(oCommon, oWindow)
                End If

            Case "ReturnImpactPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ImpactPrice(oCommon, oWindow)
                End If

            Case "ReturnImpactGlassPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ImpactGlassPrice(oCommon, oWindow)
                End If

            Case "ReturnImpactRaisedPanelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ImpactRaisedPanelPrice(oCommon, oWindow)
                End If

            Case "ReturnSetUpInstallPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return SetUpInstallPrice(oCommon, oWindow)
                End If

            Case "ReturnSetUpFramePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return SetUpFramePrice(oCommon, oWindow)
                End If

            Case "ReturnPrepForInstallationPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return PrepForInstallationPrice(oCommon, oWindow)
                End If

            Case "ReturnStoolPrepPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return StoolPrepPrice(oCommon, oWindow)
                End If

            Case "ReturnBottomBevelPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return BottomBevelPrice(oCommon, oWindow)
                End If

            ' The folding-door frame and hardware requests map to FD-prefixed helpers.
            Case "ReturnFoldingDoorFramePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return FDFramePrice(oCommon, oWindow)
                End If

            Case "ReturnFoldingDoorHardwarePrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return FDHardwarePrice(oCommon, oWindow)
                End If

            ' FDScreenPrice serves two requests. The mode string "Price" here and "Cost" in the
            ' next case selects which figure is returned.
            Case "ReturnFoldingDoorScreenPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return FDScreenPrice(oCommon, oWindow, "Price")
                End If

            Case "ReturnFoldingDoorScreenCost"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return FDScreenPrice(oCommon, oWindow, "Cost")
                End If

            Case "ReturnFoldingDoorScreenPrepPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return FDScreenPrepPrice(oCommon, oWindow)
                End If

            ' "ReturnMultiSlidePartsPrice" is answered by MSPartsPriceByCost.
            Case "ReturnMultiSlidePartsPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return MSPartsPriceByCost(oCommon, oWindow)
                End If

            ' Returns a length rather than a price through the same Single result. "HeadSide" and
            ' "Sill" select which track cover MSTrackCoverLength measures.
            Case "ReturnMultiSlideDoorHeadSideTrackCoverLength"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return MSTrackCoverLength(oCommon, oWindow, "HeadSide")
                End If

            Case "ReturnMultiSlideDoorSillTrackCoverLength"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return MSTrackCoverLength(oCommon, oWindow, "Sill")
                End If

            ' Notes add-ons are requested per unit here and per mull group further down.
            Case "ReturnUnitNotesAddon"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return UnitNotesAddon(oCommon, oWindow)
                End If

            Case "ReturnCustomUnitPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return CustomUnitPrice(oCommon, oWindow)
                End If

            Case "ReturnItemPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ItemPrice(oCommon, oWindow)
                End If

            Case "ReturnOrderChangeCharge"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return OrderChangeCharge(oCommon, oWindow)
                End If

            ' Change costs use their own helper, separate from OrderChangeCharge above.
            Case "ReturnMilenixOrderChangeCosts"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return MilenixOrderChangeCosts(oCommon, oWindow)
                End If

            Case "ReturnPartPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return PartPrice(oCommon, oWindow)
                End If

            Case "ReturnMullGroupNotesAddon"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return MullGroupNotesAddon(oCommon, oWindow)
                End If

            ' The called method has the same name as the request string; the Case string is
            ' matched, then the method of that name is invoked.
            Case "ReturnPanelAutomationPrice"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ReturnPanelAutomationPrice(oCommon, oWindow)
                End If

            Case "ReturnMarvelOptionalHardwareAddOn"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return ReturnMarvelOptionalHardwareAddOn(oCommon, oWindow)
                End If

            ' Dispatched like the other cases, although the request string and the called method
            ' name differ.
            Case "TestingOnlyTester"
                If Not oWindow Is Nothing Then
                    FunctionFound = True
                    Return TestingOnlyRob(oCommon, oWindow)
                End If

        End Select

    End Function






    ''' <summary>
    ''' The body is empty, so every call returns 0 and never assigns FunctionFound. Unlike
    ''' CustomValue, FunctionFound is required here rather than Optional.
    ''' </summary>
    Public Function CustomMullValue(ByVal FunctionName As String, ByVal oCommon As WeltaRia.VSACommon, ByVal oMull As WeltaRia.Mull, ByRef FunctionFound As Boolean) As Single

    End Function

End Class
