Imports System.Convert

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Determine if it is a Forgent Series window
    ''' </summary>
    Public Shared Function CC_IsForgent(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            ' This is an exact match on the whole series name, unlike the windowset checks below,
            ' which look for substrings.
            Select Case oWindow.SeriesName
                Case "Forgent Series"
                    Return True
            End Select
        End If
        ' A null window returns False, as in every check in this file.
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a vinyl series window
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CC_IsVinyl(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Select Case oWindow.SeriesName
                ' Forgent is counted as vinyl, so every check that excludes vinyl also excludes
                ' Forgent.
                Case "Latitude Series", "Windquest Series", "Teutonic Series", "Forgent Series"
                    Return True
            End Select
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if its is a catalog pricing should be maniually calculated
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CC_MultiplyManualPriceByQuantity(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            '' Catalog pricing is arbitary; if 0 or over 999,997
            Dim sPrice As Single = CustomValue("ReturnStandAloneComponentPartsPriceFromCost", oWindow.ParentCommon, oWindow)
            ' The manual path is taken when the looked-up price is exactly 0 or above 999,997. A
            ' negative price takes neither path. The value is a Single, whose step near one
            ' million is 0.0625, so a price of 999,997.01 is stored as 999,997 and does not count
            ' as over the limit.
            If sPrice = 0.0F Or
            sPrice > 999997.0F Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if the catalog price is the 2007 Catalog
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CC_Is2007Catalog(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.LibraryObject.Quote IsNot Nothing Then                          ' ZALDETIA191
            ' PriceBook 0 and 1 both map to this catalog. Each catalog check below tests one
            ' further value: 2, 3, 4, 6, 7 or 8. A PriceBook of 5, or of anything above 8, matches
            ' none of the catalog checks in this file.
            If oWindow.LibraryObject.Quote.PriceBook = 0 Or
            oWindow.LibraryObject.Quote.PriceBook = 1 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if the catalog price is the 2011 Catalog
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CC_Is2011Catalog(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.LibraryObject.Quote IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.LibraryObject.Quote.PriceBook = 2 Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if the catalog price is the 2014 Catalog   '' ZALDETIA-1489
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CC_Is2014Catalog(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.LibraryObject.Quote IsNot Nothing Then
            If oWindow.LibraryObject.Quote.PriceBook = 3 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if the catalog price is the 2017 Catalog
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CC_Is2017Catalog(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.LibraryObject.Quote IsNot Nothing Then
            If oWindow.LibraryObject.Quote.PriceBook = 4 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if the catalog price is the 2019 Catalog
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CC_Is2019Catalog(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.LibraryObject.Quote IsNot Nothing Then
            If oWindow.LibraryObject.Quote.PriceBook = 6 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if the catalog price is the 2020 Catalog 
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CC_Is2020Catalog(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.LibraryObject.Quote IsNot Nothing Then
            If oWindow.LibraryObject.Quote.PriceBook = 7 Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>   '' ZALDETIA-1487 
    ''' Determine if the catalog price is the 2021 Catalog 
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CC_Is2021Catalog(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.LibraryObject.Quote IsNot Nothing Then
            If oWindow.LibraryObject.Quote.PriceBook = 8 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Inswing Casement series window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsInswingCasement(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' String.Contains is ordinal and case sensitive, so "casement" in lower case does not
            ' match. The French test makes this check and CC_IsInswingFrenchCasement mutually
            ' exclusive.
            If Not oWindow.ParentWindowset.Name.Contains("French") And
            oWindow.ParentWindowset.Name.Contains("Inswing") And
            oWindow.ParentWindowset.Name.Contains("Casement") Then
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Determine if it is a Inswing French Casement series window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsInswingFrenchCasement(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.Name.Contains("French") And
            oWindow.ParentWindowset.Name.Contains("Inswing") And
            oWindow.ParentWindowset.Name.Contains("Casement") Then
                Return True
            End If
        End If
        Return False

    End Function


    ''' <summary>
    ''' Determine if it is a Awning series window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsAwning(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' This is a substring match only. CS/AW names do not contain the word Awning and are
            ' handled by the CS/AW checks.
            If oWindow.ParentWindowset.Name.Contains("Awning") Then
                Return True
            End If
        End If
        Return False

    End Function


    ''' <summary>
    ''' Determine if it is a Casement series window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsCasement(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            ' The inswing, French, bay and bow variants are excluded because each has its own
            ' check. Those variants are not exclusive of each other; for example, a French
            ' casement bay name matches both CC_IsFrenchCasement and CC_IsCasementBay.
            If oWindow.ParentWindowset.Name.Contains("Casement") And
                Not oWindow.ParentWindowset.Name.Contains("Inswing") And
                Not oWindow.ParentWindowset.Name.Contains("French") And
                Not oWindow.ParentWindowset.Name.Contains("Bay") And
                Not oWindow.ParentWindowset.Name.Contains("Bow") Then
                Return True
            End If
        End If
        Return False

    End Function


    ''' <summary>
    ''' Determine if it is a French Casement series window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsFrenchCasement(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            ' Inswing French names are left to CC_IsInswingFrenchCasement. Bay and bow names are
            ' not excluded here.
            If oWindow.ParentWindowset.Name.Contains("French") And
                oWindow.ParentWindowset.Name.Contains("Casement") And
                Not oWindow.ParentWindowset.Name.Contains("Inswing") Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if it is a Casement - Awning Picture series window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsCasementAwningPicture(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            ' This requires the literal "CS/AW"; a name that spells out casement and awning does
            ' not match.
            If oWindow.ParentWindowset.Name.Contains("CS/AW") And
                oWindow.ParentWindowset.Name.Contains("Picture") Then
                Return True
            End If
        End If
        Return False

    End Function


    ''' <summary>
    ''' Determine if it is a Casement- Awning Transom series window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsCasementAwningTransom(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' "CS/AW" must appear literally. Within that, either Transom anywhere in the name or a
            ' name ending in "Corner" counts; "Corner" elsewhere in the name does not.
            If oWindow.ParentWindowset.Name.Contains("CS/AW") Then
                If oWindow.ParentWindowset.Name.Contains("Transom") Then
                    Return True
                ElseIf oWindow.ParentWindowset.Name.EndsWith("Corner") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if it is a Casement Bay series window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsCasementBay(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Casement") And
                oWindow.ParentWindowset.Name.Contains("Bay") Then
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Determine if it is a Casement Bow series window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsCasementBow(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Casement") And
                oWindow.ParentWindowset.Name.Contains("Bow") Then
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Determine if it is a Forgent Casement/Awning Direct Set series window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsForgentCasementAwningDirectSet(ByVal oWindow As Window) As Boolean
        ' AndAlso short-circuits, so CC_IsForgent runs only for a non-null window, and the name is
        ' read only for a Forgent unit.
        If oWindow IsNot Nothing AndAlso
            CC_IsForgent(oWindow) AndAlso
            oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("CS/AW") And
                oWindow.ParentWindowset.Name.Contains("Direct Set") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if its is an Ultra Series
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsUltra(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Select Case oWindow.SeriesName
                Case "Ultra Series"
                    Return True
                ' This branch gives the same result as falling through to the final return.
                Case Else
                    Return False
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Double Hung Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsDoubleHung(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            If oWindow.ParentWindowset IsNot Nothing Then   ' ZALDETIA191
                ' This differs from CC_IsDHGroup only by excluding Bay, so double hung bay units
                ' pass the group check but not this one.
                If oWindow.ParentWindowset.Name.Contains("Double") And
              oWindow.ParentWindowset.Name.Contains("Hung") And
              Not oWindow.ParentWindowset.Name.Contains("Studio") And
              Not oWindow.ParentWindowset.Name.Contains("Transom") And
              Not oWindow.ParentWindowset.Name.Contains("Direct Set") And
              Not oWindow.ParentWindowset.Name.Contains("Bay") Then       ''  Corrected DH Group Bay to be same as SH Group Bay  ZALDETIA-1482
                    Return True
                End If
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Determines is it is a Double Hung window in a group
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    Public Shared Function CC_IsDHGroup(oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            If oWindow.ParentWindowset IsNot Nothing Then   ' ZALDETIA191
                ' This is a superset of CC_IsDoubleHung that also takes bay names.
                If oWindow.ParentWindowset.Name.Contains("Double") And
                   oWindow.ParentWindowset.Name.Contains("Hung") And
                   Not oWindow.ParentWindowset.Name.Contains("Studio") And
                   Not oWindow.ParentWindowset.Name.Contains("Direct Set") And
                   Not oWindow.ParentWindowset.Name.Contains("Transom") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Single Hung Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsSingleHung(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then

            If oWindow.ParentWindowset IsNot Nothing Then   ' ZALDETIA191
                ' Unlike CC_IsDoubleHung, Direct Set is not excluded here. Bay names are left to
                ' CC_IsSHGroup and CC_IsSingleHungBay.
                If oWindow.ParentWindowset.Name.Contains("Single") And
              oWindow.ParentWindowset.Name.Contains("Hung") And
              Not oWindow.ParentWindowset.Name.Contains("Studio") And
              Not oWindow.ParentWindowset.Name.Contains("Transom") And
              Not oWindow.ParentWindowset.Name.Contains("Bay") Then       ''  Corrected SH Group Bay to be not appear in SH Group with Transom or need exclusion button  ZALDETIA-1482
                    Return True
                End If
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Determines is it is a Single Hung window in a group
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    Public Shared Function CC_IsSHGroup(oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            If oWindow.ParentWindowset IsNot Nothing Then   ' ZALDETIA191
                ' This is a superset of CC_IsSingleHung that also takes bay names.
                If oWindow.ParentWindowset.Name.Contains("Single") And
                    oWindow.ParentWindowset.Name.Contains("Hung") And
                    Not oWindow.ParentWindowset.Name.Contains("Studio") And
                    Not oWindow.ParentWindowset.Name.Contains("Transom") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Double / Single Hung Studio Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsDoubleSingleHungStudio(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            ' This requires the literal "DH/SH"; a name that spells out Double and Single does not
            ' match.
            If oWindow.ParentWindowset.Name.Contains("DH/SH") And
                oWindow.ParentWindowset.Name.Contains("Studio") Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if it is studio window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsStudioOfDHSHBay(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            ' Both bay checks test ParentWindowset themselves, so only oWindow needs a null check
            ' here.
            If CC_IsDoubleHungBay(oWindow) Or CC_IsSingleHungBay(oWindow) Then
                ' With AndAlso, WindowLocation is read only when the Center Picture answer is
                ' "Yes". The location is compared by its string form, so it must render as exactly
                ' "Center".
                If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True, "") = "Yes" AndAlso
                    (oWindow.WindowLocation.ToString = "Center") Then
                    Return True
                End If
            End If

        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if it is a Double Hung Studio Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsDoubleHungStudio(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            If oWindow.ParentWindowset IsNot Nothing Then   ' ZALDETIA191
                ' Names that also contain Single are left to CC_IsSingleHungStudio, which does not
                ' exclude Double.
                If oWindow.ParentWindowset.Name.Contains("Double") And
              oWindow.ParentWindowset.Name.Contains("Hung") And
              oWindow.ParentWindowset.Name.Contains("Studio") And
              Not oWindow.ParentWindowset.Name.Contains("Single") Then
                    Return True
                End If
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Determine if it is Forgent Double Hung Direct Set
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsForgentDoubleHungDirectSet(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
           CC_IsForgent(oWindow) AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' Only Forgent units reach this test; Direct Set double hung names are excluded from
            ' CC_IsDoubleHung and CC_IsDHGroup.
            If oWindow.ParentWindowset.Name.Contains("Double") And
                oWindow.ParentWindowset.Name.Contains("Hung") And
                oWindow.ParentWindowset.Name.Contains("Direct Set") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Single Hung Studio Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsSingleHungStudio(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Single") And
                oWindow.ParentWindowset.Name.Contains("Hung") And
                oWindow.ParentWindowset.Name.Contains("Studio") Then
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Determine if it is a Double / Single Hung Transom Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsDoubleSingleHungTransom(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("DH/SH") And
                oWindow.ParentWindowset.Name.Contains("Transom") Then
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Determine if it is a Double Hung Transom Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsDoubleHungTransom(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            ' And binds tighter than Or, so this reads as (Double, Hung and Transom without
            ' Single) or a name containing " DH Transom". The second test alone is enough and
            ' skips the Single exclusion. And/Or do not short-circuit, so every Contains call
            ' runs.
            If oWindow.ParentWindowset.Name.Contains("Double") And
                Not oWindow.ParentWindowset.Name.Contains("Single") And
                oWindow.ParentWindowset.Name.Contains("Hung") And
                oWindow.ParentWindowset.Name.Contains("Transom") Or
                oWindow.ParentWindowset.Name.Contains(" DH Transom") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Single Hung Transom Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsSingleHungTransom(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            ' And binds tighter than Or: a name containing " SH Transom" matches on its own;
            ' otherwise Single, Hung and Transom must all appear. The leading space means a name
            ' that starts with "SH Transom" does not pass the second test.
            If oWindow.ParentWindowset.Name.Contains("Single") And
                oWindow.ParentWindowset.Name.Contains("Hung") And
                oWindow.ParentWindowset.Name.Contains("Transom") Or
                oWindow.ParentWindowset.Name.Contains(" SH Transom") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Double Hung Bay series Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsDoubleHungBay(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Double") And
                oWindow.ParentWindowset.Name.Contains("Hung") And
                oWindow.ParentWindowset.Name.Contains("Bay") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Single Hung Bay series Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsSingleHungBay(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Single") And
                oWindow.ParentWindowset.Name.Contains("Hung") And
                oWindow.ParentWindowset.Name.Contains("Bay") Then
                Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Determine if it is a Double Slider/Sliding Window - Transom Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsDoubleSlider(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            ' Names containing "Slider" count whatever the model. Only "Sliding" plus "Window"
            ' names go through the model check, where #916 and Ultra are excluded.
            ' CC_IsDoubleSliding returns True for exactly those two models, so for a Double
            ' Sliding Window name without "Slider" the two checks never agree.
            If oWindow.ParentWindowset.Name.Contains("Double") Then
                ''    Check for Slider
                If (oWindow.ParentWindowset.Name.Contains("Slider")) Then
                    Return True

                ElseIf (oWindow.ParentWindowset.Name.Contains("Sliding") And
                    oWindow.ParentWindowset.Name.Contains("Window")) Then
                    '    Check for model 
                    Select Case GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                        Case "#916", "Ultra"
                            '' are not considered regular slider
                        Case Else
                            Return True
                    End Select
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Triple Sliding/Slider Window - Transom Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsTripleSlider(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            ' Same split as CC_IsDoubleSlider, applied to Triple names; #916 and Ultra units are
            ' left to CC_IsTripleSliding.
            If oWindow.ParentWindowset.Name.Contains("Triple") Then
                '   Check for Slider
                If (oWindow.ParentWindowset.Name.Contains("Slider")) Then
                    Return True

                ElseIf (oWindow.ParentWindowset.Name.Contains("Sliding") And
                    oWindow.ParentWindowset.Name.Contains("Window")) Then
                    '' Check for model 
                    Select Case GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                        Case "#916", "Ultra"
                            '' are not considered regular slider
                        Case Else
                            Return True
                    End Select
                End If


            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Generic Single Sliding 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsGenericSingleSliding(ByVal oWindow As Window) As Boolean
        ' CC_IsVinyl covers all four vinyl series, Forgent included, so Forgent sliding windows
        ' are left to the Forgent sliding checks. The model is not checked here, so a non-vinyl
        ' #916 unit can match both this and CC_IsSingleSliding.
        If oWindow IsNot Nothing AndAlso
            Not CC_IsVinyl(oWindow) AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.Name.Contains("Single") And
                oWindow.ParentWindowset.Name.Contains("Sliding") And
                oWindow.ParentWindowset.Name.Contains("Window") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Generic Double Sliding 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsGenericDoubleSliding(ByVal oWindow As Window) As Boolean
        ' Non-vinyl only and model-blind, so this can match together with either CC_IsDoubleSlider
        ' or CC_IsDoubleSliding.
        If oWindow IsNot Nothing AndAlso
            Not CC_IsVinyl(oWindow) AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.Name.Contains("Double") And
                oWindow.ParentWindowset.Name.Contains("Sliding") And
                oWindow.ParentWindowset.Name.Contains("Window") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Generic Triple Sliding 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsGenericTripleSliding(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
            Not CC_IsVinyl(oWindow) AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.Name.Contains("Triple") And
                oWindow.ParentWindowset.Name.Contains("Sliding") And
                oWindow.ParentWindowset.Name.Contains("Window") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    '''Determine if it is a Generic Quad Sliding 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsGenericQuadSliding(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
            Not CC_IsVinyl(oWindow) AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.Name.Contains("Quad") And
                oWindow.ParentWindowset.Name.Contains("Sliding") And
                oWindow.ParentWindowset.Name.Contains("Window") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    '''Determine if it is Forgent Sliding Window 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsForgentSlidingWindow(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
         CC_IsForgent(oWindow) AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' Triple is excluded so that triple units go to CC_IsForgentTripleSlidingWindow.
            ' Single, Double and Quad names all match here.
            If Not oWindow.ParentWindowset.Name.Contains("Triple") And
                oWindow.ParentWindowset.Name.Contains("Sliding") And
                oWindow.ParentWindowset.Name.Contains("Window") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    '''Determine if it is Forgent Triple Sliding Window 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsForgentTripleSlidingWindow(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
         CC_IsForgent(oWindow) AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.Name.Contains("Triple") And
                oWindow.ParentWindowset.Name.Contains("Sliding") And
                oWindow.ParentWindowset.Name.Contains("Window") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    '''Determine if it is a Single Sliding Window 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsSingleSliding(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.Name.Contains("Single") And
                oWindow.ParentWindowset.Name.Contains("Sliding") And
                oWindow.ParentWindowset.Name.Contains("Window") Then
                ''   Check for model
                Select Case GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                    ' This is the inverse of the slider checks: only the #916 and Ultra models
                    ' count here. Any other model, or an empty answer, falls through to False.
                    Case "#916", "Ultra"
                        '' are not considered regular slider
                        Return True
                End Select
            End If
        End If
        Return False
    End Function

    ''' <summary>
    '''Determine if it is a Double Sliding Window 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsDoubleSliding(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.Name.Contains("Double") And
                oWindow.ParentWindowset.Name.Contains("Sliding") And
                oWindow.ParentWindowset.Name.Contains("Window") Then
                ''   Check for model 
                Select Case GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                    ' Only the #916 and Ultra models count; this is the complement of the sliding
                    ' branch in CC_IsDoubleSlider.
                    Case "#916", "Ultra"
                        '' are not considered regular slider
                        Return True
                End Select
            End If
        End If
        Return False
    End Function

    ''' <summary>
    '''Determine if it is a Triple Sliding Window 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsTripleSliding(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Triple") And
                oWindow.ParentWindowset.Name.Contains("Sliding") And
                oWindow.ParentWindowset.Name.Contains("Window") Then
                ''   Check for model 
                Select Case GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                    ' Only the #916 and Ultra models count; this is the complement of the sliding
                    ' branch in CC_IsTripleSlider.
                    Case "#916", "Ultra"
                        '' are not considered regular slider
                        Return True
                End Select
            End If
        End If
        Return False
    End Function


    ''' <summary>
    '''Determine if it is a Quad Sliding Window 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsQuadSliding(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Quad") And
                oWindow.ParentWindowset.Name.Contains("Sliding") And
                oWindow.ParentWindowset.Name.Contains("Window") Then
                ''   Check for model 
                Select Case GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                    ' Only the #916 and Ultra models count; any other model returns False.
                    Case "#916", "Ultra"
                        '' are not considered regular slider
                        Return True
                End Select
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Single Slider Window - Transom Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsSingleSlider(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Single") And
                oWindow.ParentWindowset.Name.Contains("Slider") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Picture Slider Window - Transom Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsPictureSlider(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Picture") And
                oWindow.ParentWindowset.Name.Contains("Slider") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Hopper Window 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsHopper(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Hopper") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Tilt Turn Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsTiltTurn(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            ' The hyphen is part of the match, so "Tilt Turn" without it does not match. Tilt-turn
            ' transom and picture names also pass this check.
            If oWindow.ParentWindowset.Name.Contains("Tilt-Turn") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Tilt Turn Transom Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsTiltTurnTransom(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Tilt-Turn") And
            oWindow.ParentWindowset.Name.Contains("Transom") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a tilt-turn picture window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsTiltTurnPicture(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Tilt-Turn") And
            oWindow.ParentWindowset.Name.Contains("Picture") Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if it is a tilt-slide window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsTiltSlideDoor(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Tilt-Slide") And
            oWindow.ParentWindowset.Name.Contains("Door") Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if it is 4500 Fixed Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_Is4500Fixed(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            ' This reads the windowset name, not SeriesName; both words must appear in the name.
            If oWindow.ParentWindowset.Name.Contains("Teutonic") And
            oWindow.ParentWindowset.Name.Contains("Fixed") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a basement window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsBasement(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then                          ' ZALDETIA191
            If oWindow.ParentWindowset.Name.Contains("Basement") Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if it is a Pivot Door window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsPivotDoor(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' HD pivot doors also pass here; CC_IsHDPivotDoor is the narrower test.
            If oWindow.ParentWindowset.Name.Contains("Pivot") Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if it is a Pivot Door window with a sub unit taller than 102"
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsHDPivotDoor(ByVal oWindow As Window) As Boolean
        ' The series test is an exact comparison. Units of that series are never HD, whatever
        ' their panel heights.
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' Check for Characteristics if the Parent WindowSet Contains the world Pivot
            If (oWindow.ParentWindowset.Name.Contains("Pivot")) And
               (Not (oWindow.SeriesName = "VistaLuxe Collection AL")) Then
                ' iterate through all the sub units
                For Each oSubWindow As Window In oWindow.SubUnits.GetByType(SubUnitTypes.DoubleHungPivotPanel)
                    ' If the sub unit height is greater than 102" return true
                    If oSubWindow.Height > 102.0F Then
                        ' The comparison is strictly greater, so a panel of exactly 102 is not HD.
                        ' The first panel over the limit ends the loop.
                        Return True
                    End If
                Next
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if it is an exterior/commercial Door window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsExteriorDoor(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' And binds tighter than Or, so the Transom exclusion applies only to the first clause
            ' (Exterior and Swinging). Any of the later names matches even when the name also
            ' contains Transom. For example, a name with both "Commercial" and "Transom" returns
            ' True.
            If oWindow.ParentWindowset.Name.Contains("Exterior") And
            oWindow.ParentWindowset.Name.Contains("Swinging") And
            Not oWindow.ParentWindowset.Name.Contains("Transom") Or
            oWindow.ParentWindowset.Name.Contains("Teutonic Rectangle Swinging") Or
            oWindow.ParentWindowset.Name.Contains("Exterior Door Corner Section") Or
            oWindow.ParentWindowset.Name.Contains("Teutonic Rectangle Entrance") Or
            oWindow.ParentWindowset.Name.Contains("VistaLuxe AL Rectangle Swinging Door") Or
            oWindow.ParentWindowset.Name.Contains("VistaLuxe AL Rectangle Window Door") Or
            oWindow.ParentWindowset.Name.Contains("myQ Pet Door") Or
            oWindow.ParentWindowset.Name.Contains("myQ Pet Portal") Or                                      ' ZALDETIA1278
            oWindow.ParentWindowset.Name.Contains("Commercial") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a commercial Door window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsCommercialDoor(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' Same precedence as the exterior check: (Commercial and Swinging without Transom) or
            ' a name containing "Commercial Door Corner Section". The Transom exclusion does not
            ' apply to the second test.
            If oWindow.ParentWindowset.Name.Contains("Commercial") And
            oWindow.ParentWindowset.Name.Contains("Swinging") And
            Not oWindow.ParentWindowset.Name.Contains("Transom") Or
            oWindow.ParentWindowset.Name.Contains("Commercial Door Corner Section") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a exterior Door window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsFSCExteriorDoor(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' This is narrower than CC_IsExteriorDoor: it adds the Forgent Complementary
            ' requirement and has no alternate names, so the Transom exclusion always applies.
            If oWindow.ParentWindowset.Name.Contains("Exterior") And
            oWindow.ParentWindowset.Name.Contains("Swinging") And
            oWindow.ParentWindowset.Name.Contains("Forgent Complementary") And
            Not oWindow.ParentWindowset.Name.Contains("Transom") Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if a Teutonic Entrance Door  
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsTeutonicEntranceDoor(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' This name also satisfies CC_IsExteriorDoor.
            If oWindow.ParentWindowset.Name.Contains("Teutonic Rectangle Entrance") Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Determine if it is a Swinging Door Transom Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsSwingingDoorTransom(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' "XD" is matched case sensitively anywhere in the name. CC_IsFSCSwingingDoorTransom
            ' is the Forgent Complementary subset of this check.
            If oWindow.ParentWindowset.Name.Contains("Transom") And
                oWindow.ParentWindowset.Name.Contains("XD") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Forgent Swinging Door Transom Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsFSCSwingingDoorTransom(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.Name.Contains("Transom") And
                oWindow.ParentWindowset.Name.Contains("Forgent Complementary") And
                oWindow.ParentWindowset.Name.Contains("XD") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Determine if it is a Sliding Door Window
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsSlidingDoor(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso
        oWindow.ParentWindowset IsNot Nothing Then
            ' Names with Window are sliding windows and names with Transom are transoms; both are
            ' left to other checks.
            If oWindow.ParentWindowset.Name.Contains("Sliding") And
                Not (oWindow.ParentWindowset.Name.Contains("Transom") Or oWindow.ParentWindowset.Name.Contains("Window")) Then
                Return True
            End If
        End If
        Return False
    End Function


End Class
