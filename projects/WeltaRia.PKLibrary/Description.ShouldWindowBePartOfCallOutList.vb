' Decides whether a window belongs in the call-out list for a mull option, and tests whether two
' windows share a mull. For horizontal sets under "StandardFactoryMull",
' ShouldWindowBePartOfCallOutList first applies bay and bow rules. These use the set's call sizes,
' the center picture answer, vinyl status, product codes, widths and deflection angle. Cases those
' rules do not settle fall through to a loop over oWList, which screens each window by code,
' width, model and set type. The loop then calls VerifyCommonMull, which looks for the same Mull
' object on facing sides of the two windows.
Partial Public Class Description
    Inherits NonCS_Description

    ''' <summary>
    ''' Returns True when oW should be called out for strMullOption. Only oWList(0) drives the bay
    ''' and bow rules. A bay or bow branch that ends without returning (an interior scan that finds
    ''' no match, or the vinyl branch's suppressed early result) continues into the generic
    ''' mull-sharing loop below.
    ''' </summary>
    Private Function ShouldWindowBePartOfCallOutList(ByVal oWList As WindowList, ByVal oW As Window, ByVal strMullOption As String) As Boolean
        If strMullOption = "StandardFactoryMull" Then
            If Not oWList(0) Is Nothing Then
                If oWList(0).ProductConfiguration = ProductConfigurations.Horizontal_Configuration Then
                    ' The dealer-cut flag starts True, and any single window in the parent set can
                    ' clear it in the loop below.
                    Dim bPictureCutByDealer As Boolean = True
                    Dim bPictureFactoryMullAllowed As Boolean = True
                    Dim strCenterPictureQuestionAnswer As String = GetQuestionCurrentBackEndValue(oWList(0), "Unit", "Center Picture", True, "")

                    Dim bProductIsVinyl As Boolean = CC_IsVinyl(oWList(0))
                    Dim bProductIsDoubleHungBay As Boolean = CC_IsDoubleHungBay(oWList(0))
                    Dim bProductIsSingleHungBay As Boolean = CC_IsSingleHungBay(oWList(0))
                    Dim bProductIsBowOrBayBox As Boolean = CC_IsCasementBay(oWList(0))
                    ' If the set has no deflection dimension, the angle stays 0, which the vinyl
                    ' check later treats as "not 90".
                    Dim oDimension As Dimension = oWList(0).ParentWindowset.Dimensions("Angle Of Deflection")
                    Dim sngDeflectionAngle As Single = 0
                    If Not oDimension Is Nothing Then
                        sngDeflectionAngle = oDimension.Value
                    End If


                    ' This scans every window in the parent window set, not only the windows in
                    ' oWList.
                    For Each uwindow As AWindow In oWList(0).ParentWindowset.Windows
                        Dim oCallWidth As Dimension = uwindow.Dimensions("Call Width")
                        Dim oCallHeight As Dimension = uwindow.Dimensions("Call Height")
                        Dim strDisplayNameOfCallWidth As String = ""
                        Dim strDisplayNameOfCallHeight As String = ""
                        ' The display names are read only when both call dimensions exist, have an
                        ' answer and are visible. Otherwise they stay "", which clears the
                        ' dealer-cut flag on the next test.
                        If Not oCallWidth Is Nothing AndAlso Not oCallHeight Is Nothing AndAlso Not oCallWidth.CurrentAnswer Is Nothing AndAlso Not oCallHeight.CurrentAnswer Is Nothing AndAlso oCallWidth.Visible AndAlso oCallHeight.Visible Then
                            strDisplayNameOfCallWidth = oCallWidth.CurrentAnswer.DisplayName
                            strDisplayNameOfCallHeight = oCallHeight.CurrentAnswer.DisplayName
                        End If

                        ' Custom or missing call sizes clear the flag, as does a Half Round call
                        ' height. The word "Custom" is checked in both names; "Half Round" is
                        ' checked in the height only.
                        If strDisplayNameOfCallWidth = "" Or strDisplayNameOfCallHeight = "" Or strDisplayNameOfCallWidth.Contains("Custom") Or strDisplayNameOfCallHeight.Contains("Custom") Or strDisplayNameOfCallHeight.Contains("Half Round") Then
                            bPictureCutByDealer = False
                        End If
                    Next
                    ' Double hung bays and non-vinyl single hung bays depend only on the center
                    ' picture answer being "Yes" and the dealer-cut flag.
                    If bProductIsDoubleHungBay Or (bProductIsSingleHungBay And Not bProductIsVinyl) Then
                        If strCenterPictureQuestionAnswer = "Yes" And bPictureCutByDealer Then
                            Return (True)
                        Else
                            Return (False)
                        End If

                    ElseIf bProductIsSingleHungBay And bProductIsVinyl Then
                        Return (False)
                    ElseIf bProductIsBowOrBayBox Then
                        Dim bProductInSetAllSameSizeAndCodes As Boolean = True 'we will assume it is true and can be false
                        Dim strBaseCodeOfMiddleProductInSet As String = ""
                        Dim sngWidthOfMiddleProductInSet As Single = 0
                        ' The window at index 1 is the reference for code and width. With fewer
                        ' than two windows, the reference stays "" and 0.
                        If oWList(0).ParentWindowset.Windows.Count >= 2 Then
                            strBaseCodeOfMiddleProductInSet = oWList(0).ParentWindowset.Windows(1).ProductCode
                        End If
                        If oWList(0).ParentWindowset.Windows.Count >= 2 Then
                            sngWidthOfMiddleProductInSet = CSng(oWList(0).ParentWindowset.Windows(1).Width)
                        End If

                        'loop thru each product in set to verify they are all the same in base code and size

                        For intCounter As Integer = 0 To oWList(0).ParentWindowset.Windows.Count - 1
                            ' Only indices from 2 up to count-2 are compared with index 1. For 5
                            ' windows, indices 2 and 3 are checked. For 3 windows, nothing is
                            ' checked and the flag stays True.
                            If intCounter > 1 And intCounter <> oWList(0).ParentWindowset.Windows.Count - 1 Then
                                If Not oWList(0).ParentWindowset.Windows(intCounter).ProductCode = strBaseCodeOfMiddleProductInSet Or Not oWList(0).ParentWindowset.Windows(intCounter).Width = sngWidthOfMiddleProductInSet Then
                                    bProductInSetAllSameSizeAndCodes = False
                                End If
                            End If
                        Next
                        ' When every interior window matches and the picture is dealer-cut, True
                        ' comes back before any position test.
                        If Not bProductIsVinyl Then 'BOW/BAY IS VINYL AND FACTORY MULL NOT ALLOWED WITH VINYL
                            If bProductInSetAllSameSizeAndCodes And bPictureCutByDealer Then
                                Return (True)
                            ElseIf oWList(0) Is oWList(0).ParentWindowset.Windows(0) Then
                                Return (False)
                            ElseIf oWList(0) Is oWList(0).ParentWindowset.Windows(oWList(0).ParentWindowset.Windows.Count - 1) Then  'this is last product in a box set and should not be mulled to the left.
                                Return False
                            ElseIf bProductInSetAllSameSizeAndCodes Then
                                ' True is returned only when oW is an interior window, from index
                                ' 1 to count-2. If there is no match, the function continues to
                                ' the generic loop.
                                For intCounter As Integer = 0 To oWList(0).ParentWindowset.Windows.Count - 1
                                    If intCounter <> 0 And intCounter <> oWList(0).ParentWindowset.Windows.Count - 1 Then 'Do some work because this is a valid product
                                        If oW Is oWList(0).ParentWindowset.Windows(intCounter) Then
                                            Return (True)
                                        End If
                                    End If
                                Next
                            Else
                                Return (False)
                            End If
                        Else 'IF VINYL DO THIS CHECK SHOWN BELOW:
                            Dim strAvailableWidthCode As String
                            Dim bAllVinylBowOrBayProductsHaveSameSizeCode As Boolean
                            bAllVinylBowOrBayProductsHaveSameSizeCode = True
                            strAvailableWidthCode = ""

                            ' The third character of the first window's product code becomes the
                            ' reference. Every window, the first included, is compared on that
                            ' character.
                            If (oWList(0).ParentWindowset.Windows.Count >= 1) Then
                                strAvailableWidthCode = Mid(oWList(0).ParentWindowset.Windows(0).ProductCode, 3, 1)
                            End If
                            For Each uwindow As AWindow In oWList(0).ParentWindowset.Windows
                                If Not Mid(uwindow.ProductCode, 3, 1) = strAvailableWidthCode Then
                                    bAllVinylBowOrBayProductsHaveSameSizeCode = False
                                End If
                            Next

                            If bProductInSetAllSameSizeAndCodes And bPictureCutByDealer Then
                                ' The early True is skipped when the center picture is "Yes" and
                                ' characters 3–4 of the reference code are "46". For example, with
                                ' a reference code of "AB46X", Mid returns "46".
                                If Not (strCenterPictureQuestionAnswer = "Yes" And Mid(strBaseCodeOfMiddleProductInSet, 3, 2) = "46") Then
                                    ' With a deflection angle other than 90 and a matching third
                                    ' character on every window, the empty branch withholds True.
                                    ' Control then drops to the position checks below.
                                    If sngDeflectionAngle <> 90 And bAllVinylBowOrBayProductsHaveSameSizeCode Then
                                        'Don't let this one happen
                                    Else
                                        Return (True)
                                    End If
                                End If
                            End If
                            ' These position rules repeat the non-vinyl ones: the first and last
                            ' windows return False, and an interior oW returns True.
                            If oWList(0) Is oWList(0).ParentWindowset.Windows(0) Then  'the first product can be mulled to product on this side
                                Return (False)
                            ElseIf oWList(0) Is oWList(0).ParentWindowset.Windows(oWList(0).ParentWindowset.Windows.Count - 1) Then  'this is last product in a box set and should not be mulled to the left.
                                Return False
                            ElseIf bProductInSetAllSameSizeAndCodes Then
                                For intCounter As Integer = 0 To oWList(0).ParentWindowset.Windows.Count - 1
                                    If intCounter <> 0 And intCounter <> oWList(0).ParentWindowset.Windows.Count - 1 Then 'Do some work because this is a valid product
                                        If oW Is oWList(0).ParentWindowset.Windows(intCounter) Then
                                            Return (True)
                                        End If
                                    End If
                                Next
                            Else
                                Return (False)
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' This point is reached for non-horizontal windows, for horizontal products that match
        ' none of the bay or bow kinds, and for interior scans that found no match.
        Dim bComponentIsValid As Boolean

        For Each oWComp As Window In oWList
            ' The flag is reset for each candidate, so a rejection applies only to that window.
            bComponentIsValid = True
            If oWComp.ProductConfiguration <> ProductConfigurations.Horizontal_Configuration And strMullOption = "StandardFactoryMull" Then
                ' Product codes must match exactly. Widths are compared through SinglesAreEqual
                ' rather than with "=".
                If Not (oWComp.ProductCode = oW.ProductCode) Or Not SinglesAreEqual(oWComp.Width, oW.Width) Then
                    bComponentIsValid = False
                End If
                ' Vinyl windows skip the model and set restrictions below, but the code and width
                ' checks still apply to them.
                If Not CC_IsVinyl(oWComp) Then 'do this part only if window is not vinyl, because vinyl does not get a factory mull
                    Dim strWindowModel As String = GetQuestionCurrentBackEndValue(oWComp, "Unit", "Model", True, "")
                    ' These three models are never valid candidates under the standard factory
                    ' mull option.
                    Select Case strWindowModel
                        Case "Old World Classic", "Magnum", "Majesta"
                            bComponentIsValid = False
                    End Select
                    ' A set is accepted only when it is a double single hung transom, its model
                    ' name contains "Traditional" or "Sterling", and its shape is rectangular.
                    If oWComp.ProductConfiguration = ProductConfigurations.SetOfProducts Then
                        'Factory mull only double single/SINGLE and TRANSOM windows as a set ; No other sets are allowed to be mulled.
                        If Not ((CC_IsDoubleSingleHungTransom(oWComp)) And (strWindowModel.Contains("Traditional") Or strWindowModel.Contains("Sterling")) And oWComp.Shape = WindowTypes.Rectangle) Then
                            bComponentIsValid = False
                        End If
                    End If
                End If
            ElseIf oWComp.ProductConfiguration = ProductConfigurations.Horizontal_Configuration And strMullOption = "StandardFactoryMull" Then
                ' Under "StandardFactoryMull", any horizontal candidate is rejected here, so it
                ' cannot qualify through a shared mull.
                bComponentIsValid = False
            End If
            If bComponentIsValid Then
                ' Sides are paired as opposites: the candidate's left with oW's right, right with
                ' left, top with bottom, and bottom with top. The first shared mull found returns
                ' True.
                If VerifyCommonMull(oWComp.LeftMulls, oW.RightMulls, strMullOption) Or VerifyCommonMull(oWComp.RightMulls, oW.LeftMulls, strMullOption) Or VerifyCommonMull(oWComp.TopMulls, oW.BottomMulls, strMullOption) Or VerifyCommonMull(oWComp.BottomMulls, oW.TopMulls, strMullOption) Then
                    Return (True)
                End If
            End If
        Next
        Return (False)
    End Function

    ''' <summary>
    ''' Reports whether both lists hold the same Mull instance and whether that mull meets the
    ''' option. An option containing "StandardFactoryMull" needs a FactoryMull whose selected option
    ''' is "Standard Mull". An option equal to "FactoryMull" needs only the type. Any other option
    ''' yields False.
    ''' </summary>
    Private Function VerifyCommonMull(ByVal oMullList1 As MullList, ByVal oMullList2 As MullList, ByVal strMullOption As String) As Boolean
        Dim bRetVal As Boolean

        For Each oMull1 As Mull In oMullList1
            For Each oMull2 As Mull In oMullList2
                ' Mulls are matched by reference identity, not by comparing their values.
                If oMull1 Is oMull2 Then
                    ' This branch uses Contains, so any option string that includes
                    ' "StandardFactoryMull" takes it. The "FactoryMull" branch below requires an
                    ' exact match.
                    If strMullOption.Contains("StandardFactoryMull") Then
                        If oMull1.MullType.ToString = "FactoryMull" Then
                            If Not oMull1.SelectedMullOption Is Nothing Then
                                If oMull1.SelectedMullOption.BackendName = "Standard Mull" Then
                                    bRetVal = True
                                    ' Exit For leaves only the inner loop. The outer loop keeps
                                    ' running, but bRetVal is never reset, so the result stays
                                    ' True.
                                    Exit For
                                End If
                            End If
                        End If
                    ElseIf strMullOption = "FactoryMull" Then
                        If oMull1.MullType.ToString = "FactoryMull" Then
                            bRetVal = True
                            Exit For
                        End If
                    End If
                End If
            Next
        Next
        ' The result stays False when either list is empty or no shared mull meets the option.
        Return (bRetVal) 'did not find matching pair in the compared mull list
    End Function
End Class
