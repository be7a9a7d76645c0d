Imports System.Math
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.Data
Imports DataRoutines = ZALDETIA.Constructor.DataRoutines
Imports ElevationDataSet = ZALDETIA.Constructor.ElevationDataSet
Imports ZALDETIA.SharedLibrary

Partial Public Class TaldaNix_2021
Inherits VSAPKLibrary

    ''' <summary>
    ''' Prices a bay or bow head/seat. It builds an end frame code and a meeting code from frame
    ''' widths, panel count and angle. It then looks up a matrix price plus a non-standard
    ''' surcharge. Oversized, vinyl and 90° non-standard units are repriced from per-foot charges.
    ''' </summary>
    Private Function HeadSeatPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '################################################################
        '### Price a HeadSeat as per Price Matrix                     ### 
        '################################################################

        Dim sCurrentSeries, sMeetingCode As String
        Dim sAdjacentWidth, sAdjacentHeight As String
        Dim bIsOversizedBayWidth, bIsOversizedBowWidth As Boolean
        Dim bIsOversizedBay, bIsOversizedBow, bIsStandardWidthBow, bIsStandardWidthBay As Boolean
        Dim bIsStandardSizeBow, bIsStandardSizeBay, bIsVinyl As Boolean

        Dim lHeadSeatPrice As Single = 0
        Dim lHeadSeatSubCharge As Single = 0
        Dim lBowTopSideCharge As Single = 0
        Dim lSashFactorCharge As Single = 0
        Dim sBowWidth As String = " "

        Dim bIsCasementBow, bIsCasementBay As Boolean

        Dim bIsSingleHungBay, bIsDoubleHungBay As Boolean

        Dim lNumberWide As Single = 0

        Dim bIsSmallHead As Boolean 'small head images in series option

        Dim sExtensionAngle As String 'Meeting code check on Angle of Deflection when computing head/seat Price Matrix change

        'Gets number wide for bow question.
        'IMPORTANT: this should not be thought of as overall including mulls but this variable lNumberWide is just used for the standard
        'bow question (OptionsOverall). The answer is always solely of the selected Bow (not account for anything else)
        'due to how that question works, so this is checking if the Bow is 3-7 panels wide. This is not accounting for
        'any additional mulls. This behavior is VERY CRUDE, should be improved later. DO NOT BASE ANY BEHAVIOR IN THE 
        'APPLICATION LOGIC OUT OF THIS VARIABLE PAST THIS POINT.
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions.Item("Number Wide") Is Nothing Then
            ' When the question is missing, lNumberWide stays 0. No "= 3/4/5" test then matches,
            ' and the end frame code can stay " ".
            lNumberWide = oWindow.ParentWindowset.LayoutQuestions.Item("Number Wide").CurrentFloatValue
        End If

        Dim sBowEndFrame As String = " " 'New code based on mtg code that uses same part regardless of the configuration 

        sCurrentSeries = oWindow.SeriesName 'new code #Price Matrix
        Dim sSeriesIDPK As String = oWindow.SeriesID 'bow head/seat price change
        sAdjacentWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
        sAdjacentHeight = oWindow.Dimensions("Call Height").CurrentAnswer.DisplayName


        bIsCasementBay = CSSharedFunctions.CC_IsCasementBay(oWindow) 'Is there a Casement in the Bay of this Window
        bIsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(oWindow) 'Is there a Double Hung in the Bay of this Window
        bIsSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(oWindow)
        'Return True if a Casement is in this Bow with current Window being passed in
        bIsCasementBow = CSSharedFunctions.CC_IsCasementBow(oWindow)
        bIsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)
        bIsOversizedBay = CSSharedFunctions.CC_IsOversizedBay(oWindow)
        bIsOversizedBow = CSSharedFunctions.CC_IsOversizedBow(oWindow)
        bIsOversizedBayWidth = CSSharedFunctions.CC_IsOversizedBayWidth(oWindow)
        bIsOversizedBowWidth = CSSharedFunctions.CC_IsOversizedBowWidth(oWindow)
        bIsStandardWidthBow = CSSharedFunctions.CC_IsStandardWidthBow(oWindow)
        bIsStandardWidthBay = CSSharedFunctions.CC_IsStandardWidthBay(oWindow)
        bIsStandardSizeBow = CSSharedFunctions.CC_IsStandardSizeBow(oWindow)
        bIsStandardSizeBay = CSSharedFunctions.CC_IsStandardSizeBay(oWindow)

        bIsSmallHead = False

        ' The angle is compared as text ("30", "45", "90") everywhere below.
        sExtensionAngle = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString 'Meeting code check on Angle of Deflection when computing head/seat Price Matrix change

        Dim sAdjacentCall As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")

        'change from Bay and H/L to casement/flush sizing, actual width/height needed not just 3x3 or 3x5 or other size due to 1.5"

        Dim lOverallBayWidth As Single = CSSharedFunctions.CustomValue("GetOverallBSWidth", oCommon, oWindow)
        ' Overall width is in inches and this converts it to feet. For example, 96 in gives 8.
        Dim lNumberWideBay As Single = lOverallBayWidth / 12 'feet

        Dim dAdjacentFrameWidth As Double = 0
        Dim dAdjacentFrameHeight As Double = 0

        Dim dCenterFrameWidth As Double = 0     'center picture

        If bIsCasementBow Then
            dAdjacentFrameWidth = oWindow.ParentWindowset.Dimensions("Individual Frame Width").Value
        Else
            dAdjacentFrameWidth = oWindow.ParentWindowset.Dimensions("Flanker Frame Width").Value
        End If

        dAdjacentFrameHeight = oWindow.ParentWindowset.Dimensions("Overall Frame Height").Value
        dAdjacentFrameHeight = oWindow.Height 'take height of visible window vs from parent wset

        Dim oCenterPicture As Object = " "

        If bIsCasementBay Or bIsDoubleHungBay Or bIsSingleHungBay Then 'logic changed for bays to deal with CP instead of straight dimensions
            oCenterPicture = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", False, "")
            If (oCenterPicture = "Yes") Then
                dCenterFrameWidth = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
            Else
                If bIsCasementBay Then
                    dCenterFrameWidth = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
                ElseIf Not bIsCasementBay Then 'bIsDoubleHungBay
                    dCenterFrameWidth = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
                End If
            End If
        End If

        ' New logic checking for Bays only. Z sizes are therefore N, W and X factors & the designation sBowEndFrame. 

        sBowEndFrame = " "
        ' A single space marks "not set". Later tests compare against " ", so an empty string here
        ' would never match them.
        sMeetingCode = " "

        'Gets price of head\seat
        If bIsCasementBay Then 'This is a CASE-Flanker
            If bIsStandardSizeBay Or bIsStandardWidthBay Then
                'width-only series - W, N, P, Z (new), X (new)
                If oCenterPicture = "Yes" Then

                    ' With a center picture wider than 72 in, no code is set and sBowEndFrame
                    ' stays " ".
                    If dCenterFrameWidth <= 48 Then 'this creates end frame sizes
                        sBowEndFrame = "W2P"
                    ElseIf dCenterFrameWidth <= 72 Then
                        sBowEndFrame = "W3P"
                    End If
                ElseIf oCenterPicture <> "Yes" Then 'no Center Picture then lNumberWide is used to determine the model
                    If dCenterFrameWidth <= 24 And lNumberWide = 3 Then
                        sBowEndFrame = "W1" 'Z series shows W1 instead of invalid Z1
                    ElseIf dCenterFrameWidth <= 48 And lNumberWide = 3 Or dCenterFrameWidth <= 48 And lNumberWide = 4 Then
                        sBowEndFrame = "W2"
                    ElseIf dCenterFrameWidth <= 72 And lNumberWide = 3 Or dCenterFrameWidth <= 72 And lNumberWide = 5 Then
                        sBowEndFrame = "W3"
                    End If
                End If
            ElseIf Not bIsStandardSizeBay And Not bIsStandardWidthBay Then
                If oCenterPicture <> "Yes" Then
                    If dAdjacentFrameWidth <= 16 And dCenterFrameWidth <= 16 And lNumberWide = 3 Then
                        sBowEndFrame = "S1S1"
                        ' bIsSmallHead is set only when both widths sit exactly on the bracket
                        ' maximum. A small head keeps the matrix branch eligible even when
                        ' oversized. It also skips the non-standard surcharge and the oversized
                        ' override further down.
                        If dAdjacentFrameWidth = 16 And dCenterFrameWidth = 16 And lNumberWide = 3 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 16 And dCenterFrameWidth <= 32 And lNumberWide = 4 Then
                        sBowEndFrame = "S1S2"
                        If dAdjacentFrameWidth = 16 And (dCenterFrameWidth = 32 Or dCenterFrameWidth = 16) And lNumberWide = 4 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 16 And dCenterFrameWidth <= 48 And lNumberWide = 5 Then
                        sBowEndFrame = "S1S3"
                        If dAdjacentFrameWidth = 16 And (dCenterFrameWidth = 48 Or dCenterFrameWidth = 16) And lNumberWide = 5 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 20 And dCenterFrameWidth <= 20 And (lNumberWide = 3) Then

                        sBowEndFrame = "N1N1"
                        If dAdjacentFrameWidth = 20 And dCenterFrameWidth = 20 And lNumberWide = 3 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 20 And dCenterFrameWidth <= 40 And (lNumberWide = 4) Then

                        sBowEndFrame = "N1N2"
                        If dAdjacentFrameWidth = 20 And (dCenterFrameWidth = 40 Or dCenterFrameWidth = 20) And (lNumberWide = 4) Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 20 And dCenterFrameWidth <= 40 And lNumberWide <> 5 Then
                        sBowEndFrame = "N1N2"
                    ElseIf dAdjacentFrameWidth <= 20 And dCenterFrameWidth <= 60 And lNumberWide = 5 Then
                        sBowEndFrame = "N1N3"
                        If dAdjacentFrameWidth = 20 And (dCenterFrameWidth = 60 Or dCenterFrameWidth = 20) And lNumberWide = 5 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 24 And dCenterFrameWidth <= 24 And lNumberWide = 3 Then
                        sBowEndFrame = "W1W1"
                        If dAdjacentFrameWidth = 24 And dCenterFrameWidth = 24 And lNumberWide = 3 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 24 And dCenterFrameWidth <= 48 And lNumberWide = 4 Then
                        sBowEndFrame = "W1W2"
                        If dAdjacentFrameWidth = 24 And (dCenterFrameWidth = 48 Or dCenterFrameWidth = 24) And lNumberWide = 4 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 24 And dCenterFrameWidth <= 72 And lNumberWide = 5 Then
                        sBowEndFrame = "W1W3"
                        If dAdjacentFrameWidth = 24 And (dCenterFrameWidth = 72 Or dCenterFrameWidth = 24) And lNumberWide = 5 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 30 And dCenterFrameWidth <= 30 And lNumberWide = 3 Then
                        sBowEndFrame = "X1X1"
                        If dAdjacentFrameWidth = 30 And dCenterFrameWidth = 30 And lNumberWide = 3 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 30 And dCenterFrameWidth <= 60 And lNumberWide = 4 Then
                        sBowEndFrame = "X1X2"
                        If dAdjacentFrameWidth = 30 And (dCenterFrameWidth = 60 Or dCenterFrameWidth = 30) And lNumberWide = 4 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 30 And dCenterFrameWidth <= 90 And lNumberWide = 5 Then
                        sBowEndFrame = "X1X3"
                        If dAdjacentFrameWidth = 30 And (dCenterFrameWidth = 90 Or dCenterFrameWidth = 30) And lNumberWide = 5 Then
                            bIsSmallHead = True
                        End If
                    ElseIf lOverallBayWidth <= 144.375 Then 'X 1x5 becomes X 1x3 when <=12.03125 total width
                        sBowEndFrame = "X1X3"
                        bIsOversizedBayWidth = False 'Returns standard flankers for height calcs
                    End If
                End If

                ' This second pass runs only when the first left sBowEndFrame unset (" "). It
                ' covers sizes where lNumberWide did not match the panel count the first pass
                ' expects.
                If oCenterPicture <> "Yes" And sBowEndFrame = " " Then
                    If dAdjacentFrameWidth <= 16 And dCenterFrameWidth <= 32 And lNumberWide = 3 Then
                        sBowEndFrame = "S1S2"
                    ElseIf dAdjacentFrameWidth <= 16 And dCenterFrameWidth <= 48 And lNumberWide = 3 Then
                        sBowEndFrame = "S1S3"
                    ElseIf dAdjacentFrameWidth <= 20 And dCenterFrameWidth <= 40 And lNumberWide = 3 Then
                        sBowEndFrame = "N1N2"
                    ElseIf dAdjacentFrameWidth <= 20 And dCenterFrameWidth <= 60 And lNumberWide = 3 Then
                        sBowEndFrame = "N1N3"
                    ElseIf dAdjacentFrameWidth <= 24 And dCenterFrameWidth <= 48 And lNumberWide = 3 And bIsStandardWidthBay Then
                        sBowEndFrame = "W1W2"
                    ElseIf dAdjacentFrameWidth <= 24 And dCenterFrameWidth <= 72 And lNumberWide = 3 And bIsStandardWidthBay Then
                        sBowEndFrame = "W1W3"
                    ElseIf dAdjacentFrameWidth <= 30 Then 'limit to 1x3 and 1x5 for 32 or 56, no standard end frame width 36 or 60
                        ' Only 45° bays under 77.38 in and 30° bays under 85.47 in get X1X1 here.
                        ' Any other angle or width leaves the code unset for this bracket.
                        If sExtensionAngle = "45" And lOverallBayWidth < 77.38 Then
                            sBowEndFrame = "X1X1"
                        ElseIf sExtensionAngle = "30" And lOverallBayWidth < 85.47 Then
                            sBowEndFrame = "X1X1"
                        End If
                    ElseIf dAdjacentFrameWidth <= 24 And dCenterFrameWidth <= 72 And lNumberWide = 3 Then
                        sBowEndFrame = "X1X2"
                    ElseIf dAdjacentFrameWidth <= 30 And dCenterFrameWidth <= 60 And lNumberWide = 3 Then
                        sBowEndFrame = "X1X2"
                    ElseIf dAdjacentFrameWidth <= 30 And dCenterFrameWidth <= 90 And lNumberWide = 3 Then
                        sBowEndFrame = "X1X3"
                    ElseIf lOverallBayWidth <= 144.375 Then
                        sBowEndFrame = "X1X3"
                        bIsOversizedBayWidth = False 'Returns standard flankers for height calcs
                    End If


                ElseIf oCenterPicture = "Yes" Then
                    If dAdjacentFrameWidth <= 16 And dCenterFrameWidth <= 16 Then
                        sBowEndFrame = "S1S1"
                        If dAdjacentFrameWidth = 16 And dCenterFrameWidth = 16 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 16 And dCenterFrameWidth <= 32 Then
                        sBowEndFrame = "S1S2"
                        If dAdjacentFrameWidth = 16 And dCenterFrameWidth = 32 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 16 And dCenterFrameWidth <= 48 Then
                        sBowEndFrame = "S1S3"
                        If dAdjacentFrameWidth = 16 And dCenterFrameWidth = 48 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 20 And dCenterFrameWidth <= 20 Then
                        sBowEndFrame = "N1N1"
                        If dAdjacentFrameWidth = 20 And dCenterFrameWidth = 20 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 20 And dCenterFrameWidth <= 40 Then
                        sBowEndFrame = "N1N2"
                        If dAdjacentFrameWidth = 20 And dCenterFrameWidth = 40 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 20 And dCenterFrameWidth <= 60 Then
                        sBowEndFrame = "N1N3"
                        If dAdjacentFrameWidth = 20 And dCenterFrameWidth = 60 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 24 And dCenterFrameWidth <= 24 And bIsStandardWidthBay Then
                        sBowEndFrame = "W1W1"
                        If dAdjacentFrameWidth = 24 And dCenterFrameWidth = 24 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 24 And dCenterFrameWidth <= 48 And bIsStandardWidthBay Then
                        sBowEndFrame = "W1W2"
                        If dAdjacentFrameWidth = 24 And dCenterFrameWidth = 48 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 24 And dCenterFrameWidth <= 72 And bIsStandardWidthBay Then
                        sBowEndFrame = "W1W3"
                        If dAdjacentFrameWidth = 24 And dCenterFrameWidth = 72 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 30 And dCenterFrameWidth <= 30 Then
                        sBowEndFrame = "X1X1"
                        If dAdjacentFrameWidth = 30 And dCenterFrameWidth = 30 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 30 And dCenterFrameWidth <= 60 Then
                        sBowEndFrame = "X1X2"
                        If dAdjacentFrameWidth = 30 And dCenterFrameWidth = 60 Then
                            bIsSmallHead = True
                        End If
                    ElseIf dAdjacentFrameWidth <= 30 And dCenterFrameWidth <= 90 Then
                        sBowEndFrame = "X1X3"
                        If dAdjacentFrameWidth = 30 And dCenterFrameWidth = 90 Then
                            bIsSmallHead = True
                        End If
                    ElseIf lOverallBayWidth <= 144.375 Then
                        sBowEndFrame = "X1X3"
                        bIsOversizedBayWidth = False 'Returns standard flankers for height calcs
                    End If

                End If
            End If

        ElseIf (bIsDoubleHungBay Or bIsSingleHungBay) And (bIsOversizedBayWidth = False Or bIsStandardWidthBay) Then
            ' Double-hung and single-hung bays use "4-4" up to a 53.5 in center and "5-0" above
            ' that, with no upper limit here.
            If dCenterFrameWidth <= 53.5 Then  '4-4 end frames
                sBowEndFrame = "4-4"
            Else
                sBowEndFrame = "5-0"
            End If

            'a group of smallheadart is developed for tws double hung bays here...

            If (dAdjacentFrameWidth <= 21.5) And (dAdjacentFrameHeight <= 52.438) Then
                sMeetingCode = "16x22"
            ElseIf (dAdjacentFrameWidth <= 21.5) And (dAdjacentFrameHeight <= 56.438) Then
                sMeetingCode = "16x24"
            ElseIf (dAdjacentFrameWidth <= 25.5) And (dAdjacentFrameHeight <= 52.438) Then
                sMeetingCode = "20x22"
            ElseIf (dAdjacentFrameWidth <= 25.5) And (dAdjacentFrameHeight <= 56.438) Then
                sMeetingCode = "20x24"
            ElseIf (dAdjacentFrameWidth <= 25.5) And (dAdjacentFrameHeight <= 64.438) Then
                sMeetingCode = "20x28"
                'new code to group tws larger size with tws elongated
            ElseIf (lOverallBayWidth <= 94.9375) And sExtensionAngle = "30" Then 'Angle check to be sure part exists in OS table
                sMeetingCode = "A"
            ElseIf (lOverallBayWidth <= 101.875) And sExtensionAngle = "30" Then 'new code
                sMeetingCode = "B"
            ElseIf (lOverallBayWidth <= 102.9375) And sExtensionAngle = "30" Then 'new code
                sMeetingCode = "C"
            ElseIf sExtensionAngle = "30" Then 'new code
                sMeetingCode = "D"
            ElseIf (lOverallBayWidth <= 88.75) And sExtensionAngle = "45" Then 'new code
                sMeetingCode = "A"
            ElseIf (lOverallBayWidth <= 94.4375) And sExtensionAngle = "45" Then 'new code
                sMeetingCode = "B"
            ElseIf (lOverallBayWidth <= 96.75) And sExtensionAngle = "45" Then 'new code
                sMeetingCode = "C"
            ElseIf sExtensionAngle = "45" Then 'new code
                sMeetingCode = "D"
            End If
        End If

        Dim iPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)

        'Gets price of Bow Head Seat.
        ' IMPORTANT: We're not going to price anything for the oversized bow W or N
        ' so there should be no further action in this logic block.
        If bIsVinyl = False And bIsCasementBow And (bIsOversizedBowWidth = False Or bIsStandardSizeBow Or bIsStandardWidthBow) Then
            ' A width outside 3–7 leaves sBowWidth as " ", and that value then goes into the
            ' lookup.
            If lNumberWide = 3 Then
                sBowWidth = "3"
            ElseIf lNumberWide = 4 Then
                sBowWidth = "4"
            ElseIf lNumberWide = 5 Then
                sBowWidth = "5"
            ElseIf lNumberWide = 6 Then
                sBowWidth = "6"
            ElseIf lNumberWide = 7 Then
                sBowWidth = "7"
            End If

            ' A non-standard bow is looked up by a call-size row or by an overall-width code. With
            ' an overall-width code, sBowWidth becomes "-". The limits rise in order, so the first
            ' limit that fits the width chooses the code.
            If bIsStandardSizeBow = False Then
                If dAdjacentFrameWidth <= 20 Then '1x8 call
                    sAdjacentWidth = "1-8 (N-Series)"
                ElseIf dAdjacentFrameWidth <= 24 Then '2x0 call
                    sAdjacentWidth = "2-0 (W-Series)"
                ElseIf lOverallBayWidth <= 59.8125 Then
                    sAdjacentWidth = "N3" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 71.6875 Then
                    sAdjacentWidth = "W3" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 78.75 Then
                    sAdjacentWidth = "N4" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 94.5 Then
                    sAdjacentWidth = "W4" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 96.125 Then
                    sAdjacentWidth = "N5" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 114.625 Then
                    sAdjacentWidth = "N6" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 116.5 Then
                    sAdjacentWidth = "W5" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 131.25 Then
                    sAdjacentWidth = "N7" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 137.5625 Then
                    sAdjacentWidth = "W6" 'date created = 1/9/2020
                    sBowWidth = "-"

                Else
                    sAdjacentWidth = "W7" 'date created = 1/9/2020
                    sBowWidth = "-"

                End If
            End If

            ' IMPORTANT: Bow oversized widths will have zero value at this point
            ' Because we have no lookup values to attempt to retrieve
            ' The former result is to avoid lookup errors or on dentries with a null Frame/Sash value.
            ' The model at this point will not be recognized due to 0.
            ' Such model would be rejected by backend reading process.
            lHeadSeatPrice = oWindow.LookupPricingAttr("Head\Seat", "276", sAdjacentWidth, sBowWidth, iPriceBookID)

            ' The surcharge is keyed on the unit's Pricing Lookup answer. It applies only when the
            ' bow is neither standard size nor standard width.
            If bIsStandardSizeBow = False And bIsStandardWidthBow = False Then
                lHeadSeatSubCharge = DataAccess.LookupPricingAttr("Bow Head\Seat non-std size 2017", "0", sAdjacentCall, "", iPriceBookID)
            End If

        ElseIf bIsVinyl = False And bIsCasementBay And (bIsOversizedBayWidth = False Or bIsStandardSizeBay Or bIsStandardWidthBay Or bIsSmallHead) Then
            ' 90° bays that are not standard size skip the matrix here. They get their price from
            ' the per-foot step further down.
            If Not (sExtensionAngle = "90" And bIsStandardSizeBay = False) Then
                lHeadSeatPrice = oWindow.LookupPricingAttr("Head\Seat", "282", sExtensionAngle, sBowEndFrame, iPriceBookID)
                If bIsStandardSizeBay = False And bIsSmallHead = False And bIsStandardWidthBay = False Then
                    lHeadSeatSubCharge = DataAccess.LookupPricingAttr("Bay Head\Seat non-std size 2017", "0", sAdjacentCall, "", iPriceBookID)
                    ' A matrix price above 9999 drops the surcharge. Such a price also meets the
                    ' >= 9999 test below, so the whole price is then rebuilt from the per-foot
                    ' charges.
                    If lHeadSeatPrice > 9999 Then
                        lHeadSeatSubCharge = 0
                    End If
                End If
            End If

        ElseIf bIsVinyl = False And (bIsOversizedBayWidth = False Or bIsStandardWidthBay) And (bIsDoubleHungBay Or bIsSingleHungBay) Then 'we will not price oversized
            ' Lettered meeting codes are looked up with "-" as the second key instead of an end
            ' frame code.
            If sMeetingCode = "A" Or sMeetingCode = "B" Or sMeetingCode = "C" Or sMeetingCode = "D" Then
                sBowEndFrame = "-"
            End If

            ' In this lookup the angle is the first argument and the meeting code the third. This
            ' order differs from the casement-bay call.
            lHeadSeatPrice = oWindow.LookupPricingAttr(sExtensionAngle, "283", sMeetingCode, sBowEndFrame, iPriceBookID)
            If bIsStandardSizeBay = False And bIsStandardWidthBay = False Then
                lHeadSeatSubCharge = DataAccess.LookupPricingAttr("Bay Head\Seat non-std size 2017", "0", sAdjacentCall, "", iPriceBookID) 'remove inches from price sub on Bay Head seat 
                If lHeadSeatPrice > 9999 Then
                    lHeadSeatSubCharge = 0
                End If
            End If

        End If

        '9k oversized
        If bIsOversizedBowWidth And bIsStandardSizeBow = False And bIsStandardWidthBow = False Or bIsOversizedBayWidth And bIsStandardSizeBay = False And bIsStandardWidthBay = False And bIsSmallHead = False Or bIsVinyl Or lHeadSeatPrice >= 9999 Then 'except for 9000 series mulls
            If Not sExtensionAngle = "90" Then
                lBowTopSideCharge = DataAccess.LookupPricingAttr("Bow\Bay Oversized Head\Seat Base Charge 2017", "0", sSeriesIDPK, "", iPriceBookID)
                lSashFactorCharge = DataAccess.LookupPricingAttr("Bow\Bay Oversized Head\Seat PF Charge 2017", "0", sSeriesIDPK, "", iPriceBookID)
                ' A zero per-foot charge skips the multiply and rounding, so the price is the base
                ' charge alone.
                If lSashFactorCharge <> 0 Then
                    ' Per-foot charge times overall width in feet, rounded up to 0.05. For
                    ' example, 3.27 × 8 ft = 26.16 becomes 26.20.
                    lSashFactorCharge = lSashFactorCharge * lNumberWideBay
                    lSashFactorCharge = SharedLibrary.MathHelpers.Round(lSashFactorCharge, 0.05, CommonLibrary.GeneralMath.RoundDirection.Up)
                End If
                lHeadSeatPrice = lBowTopSideCharge + lSashFactorCharge
            Else
                lBowTopSideCharge = DataAccess.LookupPricingAttr("Bow\Bay Oversized Head\Seat Base Charge 90 deg2017", "0", sSeriesIDPK, "", iPriceBookID)
                lSashFactorCharge = DataAccess.LookupPricingAttr("Bow\Bay Oversized Head\Seat PF Charge 90 deg2017", "0", sSeriesIDPK, "", iPriceBookID)
                If lSashFactorCharge <> 0 Then
                    lSashFactorCharge = lSashFactorCharge * lNumberWideBay
                    lSashFactorCharge = SharedLibrary.MathHelpers.Round(lSashFactorCharge, 0.05, CommonLibrary.GeneralMath.RoundDirection.Up)
                End If
                lHeadSeatPrice = lBowTopSideCharge + lSashFactorCharge
            End If
        End If

        ' This runs last, so for every 90° unit where bIsStandardSizeBay is False it overwrites
        ' whatever price the steps above chose. The test looks only at the angle and the bay
        ' standard-size flag.
        If sExtensionAngle = "90" And bIsStandardSizeBay = False Then 'If a bay and 90 deg then price as pf
            lBowTopSideCharge = DataAccess.LookupPricingAttr("Bow\Bay Oversized Head\Seat Base Charge 90 deg2017", "0", sSeriesIDPK, "", iPriceBookID) 'bow head/seat price change
            lSashFactorCharge = DataAccess.LookupPricingAttr("Bow\Bay Oversized Head\Seat PF Charge 90 deg2017", "0", sSeriesIDPK, "", iPriceBookID) 'bow head/seat price change
            lSashFactorCharge = lSashFactorCharge * lNumberWideBay
            lSashFactorCharge = SharedLibrary.MathHelpers.Round(lSashFactorCharge, 0.05, CommonLibrary.GeneralMath.RoundDirection.Up)
            lHeadSeatPrice = lBowTopSideCharge + lSashFactorCharge
        End If

        ' The non-standard surcharge is added to whichever base price survived, including a
        ' per-foot price set at the override steps above.
        Return (lHeadSeatPrice + lHeadSeatSubCharge)

    End Function

    ''' <summary>
    ''' Prices an oversized bow post as overall frame height in feet times a per-foot charge keyed
    ''' on series ID, rounded up to 0.05. For example, 66 in gives 5.5 ft, and 5.5 × 4.10 = 22.55.
    ''' </summary>
    Private Function BowOversizedPostPrice(ByVal oCommon As VSACommon, ByVal oMull As Mull) As Single

        Dim iPriceBookID As Integer
        Dim lOverallHeight As Single
        Dim sSeries As String
        Dim lTopSideCharge As Single
        Dim lBowOversizedPostPrice As Single
        lBowOversizedPostPrice = 0

        iPriceBookID = GetPriceBookID(oCommon.LibraryObject)

        ' Requires at least one window in oCommon.Windows. Height and series both come from the
        ' first window.
        lOverallHeight = oCommon.Windows(0).ParentWindowset.Dimensions("Overall Frame Height").Value 'This should be the height from bottom to top of the Wset overall. It takes the first window dim of Overall Frame Height, not from the Wset.

        sSeries = oCommon.Windows(0).SeriesID.ToString

        lTopSideCharge = DataAccess.LookupPricingAttr("Bow Post Base Charge - Oversized height 2017", "0", sSeries, "", iPriceBookID)

        lBowOversizedPostPrice = SharedLibrary.MathHelpers.Round((lOverallHeight / 12) * lTopSideCharge, 0.05, CommonLibrary.GeneralMath.RoundDirection.Up)

        Return (lBowOversizedPostPrice)

    End Function

    ''' <summary>
    ''' Prices an insulated platform with the same end frame and meeting code logic as head/seat,
    ''' but with its own tables. Oversized and vinyl units get per-foot pricing only when no matrix
    ''' branch applies.
    ''' </summary>
    Private Function InsulatedPlatformPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim bIsOversizedBayWidth, bIsOversizedBowWidth As Boolean

        '################################################################
        '### Price a Insulated Platform (Was Option "S") as per Price Matrix                     ### 
        '################################################################

        Dim lNumberWide As Single = 0

        Dim sCurrentSeries, sMeetingCode, sBowEndFrame As String
        Dim sAdjacentWidth, sAdjacentHeight As String

        Dim bIsOversizedBay, bIsOversizedBow, bIsStandardWidthBow, bIsStandardWidthBay As Boolean
        Dim bIsStandardSizeBow, bIsStandardSizeBay, bIsVinyl As Boolean

        Dim lInsulatedPlatformPrice As Single = 0
        Dim lBowTopSideCharge As Single = 0
        Dim lSashFactorCharge As Single = 0
        Dim lInsulatedPlatformSubCharge As Single = 0
        Dim sBowWidth As String = " "

        Dim bIsCasementBow, bIsCasementBay As Boolean
        Dim bIsSingleHungBay, bIsDoubleHungBay As Boolean

        'Gets number wide for bow question
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions.Item("Number Wide") Is Nothing Then
            lNumberWide = oWindow.ParentWindowset.LayoutQuestions.Item("Number Wide").CurrentFloatValue
        End If

        Dim sIPSeriesIDPK As String = oWindow.SeriesID 'bow head/seat price change
        sCurrentSeries = oWindow.SeriesName 'new code #Price Matrix
        sAdjacentWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
        sAdjacentHeight = oWindow.Dimensions("Call Height").CurrentAnswer.DisplayName


        bIsCasementBay = CSSharedFunctions.CC_IsCasementBay(oWindow) 'Is there a Casement in the Bay of this Window
        bIsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(oWindow) 'Is there a Double Hung in the Bay of this Window
        bIsSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(oWindow)
        'Return True if a Casement is in this Bow with current Window being passed in
        bIsCasementBow = CSSharedFunctions.CC_IsCasementBow(oWindow)
        bIsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)
        bIsOversizedBay = CSSharedFunctions.CC_IsOversizedBay(oWindow)
        bIsOversizedBow = CSSharedFunctions.CC_IsOversizedBow(oWindow)
        bIsOversizedBayWidth = CSSharedFunctions.CC_IsOversizedBayWidth(oWindow)
        bIsOversizedBowWidth = CSSharedFunctions.CC_IsOversizedBowWidth(oWindow)
        bIsStandardSizeBow = CSSharedFunctions.CC_IsStandardSizeBow(oWindow)
        bIsStandardSizeBay = CSSharedFunctions.CC_IsStandardSizeBay(oWindow)
        bIsStandardWidthBow = CSSharedFunctions.CC_IsStandardWidthBow(oWindow)
        bIsStandardWidthBay = CSSharedFunctions.CC_IsStandardWidthBay(oWindow)

        Dim sExtensionAngle As String = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString 'new code #Price Matrix

        Dim sAdjacentCall As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")

        Dim lOverallBayWidth As Single = CSSharedFunctions.CustomValue("GetOverallBSWidth", oCommon, oWindow)
        Dim lNumberWideBay As Single = lOverallBayWidth / 12 'feet

        Dim dAdjacentFrameWidth As Double = 0
        Dim dAdjacentFrameHeight As Double = 0

        Dim dCenterFrameWidth As Double = 0     'center picture
        'code if bow needed here
        If bIsCasementBow Then
            dAdjacentFrameWidth = oWindow.ParentWindowset.Dimensions("Individual Frame Width").Value
        Else
            dAdjacentFrameWidth = oWindow.ParentWindowset.Dimensions("Flanker Frame Width").Value
        End If

        dAdjacentFrameHeight = oWindow.ParentWindowset.Dimensions("Overall Frame Height").Value
        dAdjacentFrameHeight = oWindow.Height 'take height of visible window vs from parent wset

        Dim oCenterPicture As Object = " "

        If bIsCasementBay Then 'logic changed for bays to deal with CP instead of straight dimensions
            oCenterPicture = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", False, "")
            If (oCenterPicture = "Yes") Then
                dCenterFrameWidth = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
            Else
                ' Without a center picture, the flanker width stands in for the center width.
                dCenterFrameWidth = oWindow.ParentWindowset.Dimensions("Flanker Frame Width").Value
            End If
        ElseIf bIsDoubleHungBay Then 'use center frame width instead of DH order custom value
            dCenterFrameWidth = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
        End If

        sBowEndFrame = " "
        sMeetingCode = " "

        'Gets price of head\seat
        If bIsCasementBay Then
            'width-only series - W, N, P, Z (new), X (new)
            If oCenterPicture = "Yes" Then

                If dCenterFrameWidth <= 48 Then 'this creates end frame sizes
                    sBowEndFrame = "W2P"
                ElseIf dCenterFrameWidth <= 72 Then
                    sBowEndFrame = "W3P"
                End If
            ElseIf oCenterPicture <> "Yes" Then 'no Center Picture then lNumberWide is used to determine the model
                If dCenterFrameWidth <= 24 And lNumberWide = 3 Then
                    sBowEndFrame = "W1"
                ElseIf dCenterFrameWidth <= 48 And lNumberWide = 3 Or dCenterFrameWidth <= 24 And lNumberWide = 4 Then
                    sBowEndFrame = "W2"
                ElseIf dCenterFrameWidth <= 72 And lNumberWide = 3 Or dCenterFrameWidth <= 24 And lNumberWide = 5 Then
                    sBowEndFrame = "W3"
                ElseIf dCenterFrameWidth * (lNumberWide - 2) <= 48 Then
                    sBowEndFrame = "W2"
                ElseIf dCenterFrameWidth * (lNumberWide - 2) <= 72 Then
                    sBowEndFrame = "W3"
                End If
            End If

        ElseIf (bIsDoubleHungBay Or bIsSingleHungBay) And (bIsOversizedBayWidth = False Or bIsStandardWidthBay) Then
            '9k
            If dCenterFrameWidth <= 53.5 Then '4-4 end frames
                sBowEndFrame = "4-4"
            ElseIf dCenterFrameWidth <= 61.5 Then
                sBowEndFrame = "5-0"
            Else
                ' A center wider than 61.5 in has no end frame code. Marking it oversized moves it
                ' away from the double-hung matrix branch below.
                bIsOversizedBayWidth = True 'overall bay width not supported
            End If

            If (dAdjacentFrameWidth <= 23.5) And (dAdjacentFrameHeight <= 52.438) Then
                sMeetingCode = "16x22"
            ElseIf (dAdjacentFrameWidth <= 23.5) And (dAdjacentFrameHeight <= 56.438) Then
                sMeetingCode = "16x24"
            ElseIf (dAdjacentFrameWidth <= 23.5) And (dAdjacentFrameHeight <= 64.438) Then
                sMeetingCode = "16x24"
            ElseIf (dAdjacentFrameWidth <= 25.5) And (dAdjacentFrameHeight <= 52.438) Then
                sMeetingCode = "20x22"
            ElseIf (dAdjacentFrameWidth <= 25.5) And (dAdjacentFrameHeight <= 56.438) Then
                sMeetingCode = "20x24"
            ElseIf (dAdjacentFrameWidth <= 25.5) And (dAdjacentFrameHeight <= 64.438) Then
                sMeetingCode = "20x28"
            End If

            'group tws price for larger size with elongated tws
            If (sBowEndFrame = " " Or sMeetingCode = " ") Then 'sBowEndFrame added due to case mulls not having an overall code
                If lOverallBayWidth <= 94.9375 And sExtensionAngle = "30" Then 'DH end frame are smaller for the deflection angle change, just like normal DH, elongated end frames vs new extension angle?
                    sMeetingCode = "A"
                ElseIf lOverallBayWidth <= 101.875 And sExtensionAngle = "30" Then 'new code
                    sMeetingCode = "B"
                ElseIf lOverallBayWidth <= 102.9375 And sExtensionAngle = "30" Then 'new code
                    sMeetingCode = "C"
                ElseIf lOverallBayWidth <= 109.875 And sExtensionAngle = "30" Then 'new code
                    sMeetingCode = "D"
                ElseIf lOverallBayWidth <= 88.75 And sExtensionAngle = "45" Then 'new code
                    sMeetingCode = "A"
                ElseIf lOverallBayWidth <= 94.4375 And sExtensionAngle = "45" Then 'new code
                    sMeetingCode = "B"
                ElseIf lOverallBayWidth <= 96.75 And sExtensionAngle = "45" Then 'new code
                    sMeetingCode = "C"
                ElseIf lOverallBayWidth <= 102.4375 And sExtensionAngle = "45" Then 'new code
                    sMeetingCode = "D"
                Else '90 degree, this is just oversize width bay
                    ' With the oversized flag set, pricing goes to the per-foot branch unless
                    ' bIsStandardWidthBay keeps the double-hung matrix branch eligible.
                    bIsOversizedBayWidth = True
                End If
            End If
        End If

        Dim iPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)

        'Gets price of Bow Platform.
        ' IMPORTANT: This function does nothing with the oversized widths.
        ' It is also prone to break if long calls are present on Jamb questions, which tend to be a known issue. 
        If bIsVinyl = False And bIsCasementBow And (bIsOversizedBowWidth = False Or bIsStandardSizeBow Or bIsStandardWidthBow) Then
            If lNumberWide = 3 Then
                sBowWidth = "3"
            ElseIf lNumberWide = 4 Then
                sBowWidth = "4"
            ElseIf lNumberWide = 5 Then
                sBowWidth = "5"
            ElseIf lNumberWide = 6 Then
                sBowWidth = "6"
            ElseIf lNumberWide = 7 Then
                sBowWidth = "7"
            End If

            If bIsStandardSizeBow = False Then
                If dAdjacentFrameWidth <= 20 Then '1x8 call
                    sAdjacentWidth = "1-8 (N-Series)"
                ElseIf dAdjacentFrameWidth <= 24 Then '2x0 call
                    sAdjacentWidth = "2-0 (W-Series)"
                ElseIf lOverallBayWidth <= 59.8125 Then
                    sAdjacentWidth = "N3" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 71.6875 Then
                    sAdjacentWidth = "W3" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 78.75 Then
                    sAdjacentWidth = "N4" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 94.5 Then
                    sAdjacentWidth = "W4" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 96.125 Then
                    sAdjacentWidth = "N5" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 114.625 Then
                    sAdjacentWidth = "N6" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 116.5 Then
                    sAdjacentWidth = "W5" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 131.25 Then
                    sAdjacentWidth = "N7" 'date created = 1/9/2020
                    sBowWidth = "-"

                ElseIf lOverallBayWidth <= 137.5625 Then
                    sAdjacentWidth = "W6" 'date created = 1/9/2020
                    sBowWidth = "-"

                Else
                    sAdjacentWidth = "W7" 'date created = 1/9/2020
                    sBowWidth = "-"

                End If
            End If

            lInsulatedPlatformPrice = oWindow.LookupPricingAttr("Platform", "276", sAdjacentWidth, sBowWidth, iPriceBookID)

            If bIsStandardSizeBow = False And bIsStandardWidthBow = False Then
                lInsulatedPlatformSubCharge = DataAccess.LookupPricingAttr("Bay Platform non-std size 2017", "0", sAdjacentCall, "", iPriceBookID)
            End If


            '-----------------

        ElseIf bIsVinyl = False And bIsCasementBay And (bIsOversizedBayWidth = False Or bIsStandardSizeBay Or bIsStandardWidthBay) Then

            '---------------------

            lInsulatedPlatformPrice = oWindow.LookupPricingAttr("Platform", "282", sExtensionAngle, sBowEndFrame, iPriceBookID) 'added extension angle
            If bIsStandardSizeBay = False And bIsStandardWidthBay = False Then
                lInsulatedPlatformSubCharge = DataAccess.LookupPricingAttr("Bay Platform non-std size 2017", "0", sAdjacentCall, "", iPriceBookID)
            End If

        ElseIf bIsVinyl = False And (bIsOversizedBayWidth = False Or bIsStandardWidthBay) And (bIsDoubleHungBay Or bIsSingleHungBay) Then

            ' As in head/seat, lettered meeting codes use "-" as the second key.
            If sMeetingCode = "A" Or sMeetingCode = "B" Or sMeetingCode = "C" Or sMeetingCode = "D" Then
                sBowEndFrame = "-"
            End If

            ' The double-hung platform uses table "284" with the angle as the first argument.
            lInsulatedPlatformPrice = oWindow.LookupPricingAttr(sExtensionAngle, "284", sMeetingCode, sBowEndFrame, iPriceBookID)

            If bIsStandardSizeBay = False And bIsStandardWidthBay = False Then
                lInsulatedPlatformSubCharge = DataAccess.LookupPricingAttr("Insulated Platform non-std size DH 2017", "0", sAdjacentCall, "", iPriceBookID)
            End If

        ElseIf bIsOversizedBowWidth And bIsStandardWidthBow = False Or bIsOversizedBayWidth And bIsStandardWidthBay = False Or bIsVinyl Then 'except for 9000 series mulls
            If bIsVinyl Then
                lBowTopSideCharge = DataAccess.LookupPricingAttr("Bow\Bay Ins Platform Base- vinyl", "0", sAdjacentCall, "", iPriceBookID)
                lSashFactorCharge = DataAccess.LookupPricingAttr("Bow\Bay Ins Platform PF - vinyl", "0", sAdjacentCall, "", iPriceBookID)
            Else 'if bIsCasementBow or bIsCasementBay or bIsDoubleHungbay or bIsSingleHUngBay
                ' Non-vinyl rows have no base charge, so lBowTopSideCharge stays 0. An angle other
                ' than 30, 45 or 90 leaves the per-foot charge at 0.
                If bIsCasementBow Then
                    lSashFactorCharge = DataAccess.LookupPricingAttr("Bow Ins Platform PF - non-vinyl 2017", "0", sAdjacentCall, "", iPriceBookID)
                ElseIf sExtensionAngle = "30" Then
                    lSashFactorCharge = DataAccess.LookupPricingAttr("Bay Ins Platform PF 30 degree - non-vinyl 2017", "0", sAdjacentCall, "", iPriceBookID)
                ElseIf sExtensionAngle = "45" Then
                    lSashFactorCharge = DataAccess.LookupPricingAttr("Bay Ins Platform PF 45 degree - non-vinyl 2017", "0", sAdjacentCall, "", iPriceBookID)
                ElseIf sExtensionAngle = "90" Then
                    lSashFactorCharge = DataAccess.LookupPricingAttr("Bay Ins Platform PF 90 degree - non-vinyl 2017", "0", sAdjacentCall, "", iPriceBookID)
                End If
            End If

            lSashFactorCharge = lSashFactorCharge * lNumberWideBay
            If bIsVinyl = False Then
                lSashFactorCharge = SharedLibrary.MathHelpers.Round(lSashFactorCharge, 0.05, CommonLibrary.GeneralMath.RoundDirection.Up)
            Else
                ' Vinyl rounds up to a whole unit, while non-vinyl rounds up to 0.05. For example,
                ' 2.35 × 8.5 ft = 19.975 becomes 20 either way, but 2.31 × 8.5 = 19.635 becomes 20
                ' for vinyl and 19.65 otherwise.
                lSashFactorCharge = SharedLibrary.MathHelpers.Round(lSashFactorCharge, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
            End If
            lInsulatedPlatformPrice = lBowTopSideCharge + lSashFactorCharge

        End If

        ' The surcharge is set only in the matrix branches, so per-foot prices carry no surcharge.
        lInsulatedPlatformPrice = lInsulatedPlatformPrice + lInsulatedPlatformSubCharge

        Return (lInsulatedPlatformPrice)

    End Function

    ''' <summary>
    ''' Prices the sill cover from a dimensional lookup on panels wide and jamb depth.
    ''' </summary>
    Private Function SillCoverPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim iPriceBookID As Integer
        Dim lBowSillCoverPrice As Single
        Dim errCode As Data.PricingReturnCodes
        Dim lNumberWide As Single = 0
        Dim sMullSillCoverValue As String
        Dim lMullSillCoverJambDepth As Single

        lBowSillCoverPrice = 0

        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        'code across all windows to find the jamb depth
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
            ' This reads "Number of Panels Wide", not "Number Wide" as the other functions do. It
            ' stays 0 when the question is absent.
            lNumberWide = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
        End If

        'Code to price mull
        sMullSillCoverValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")

        lMullSillCoverJambDepth = 0
        ' Only a non-empty answer is converted. An empty one passes a depth of 0 to the lookup.
        If sMullSillCoverValue <> "" Then
            lMullSillCoverJambDepth = CommonConstants.Frac2Num(sMullSillCoverValue)
        End If

        'using the averaged overall base jamb depth along with the total number of panels wide
        lBowSillCoverPrice = DataAccess.LookupPricingDim("-", "49", lNumberWide, lMullSillCoverJambDepth, errCode, iPriceBookID)

        Return (lBowSillCoverPrice)

    End Function

End Class
