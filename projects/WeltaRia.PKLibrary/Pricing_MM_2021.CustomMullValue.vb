' Prices mull casings and window color and film options for a quote, with every amount coming from
' price book lookups. CustomMullValue maps a requested function name to a label and passes it to
' SpeciesNonFingerJointMullPrice. That routine computes either the non-finger-jointed casing or
' the species casing from the first window's answers and the mull's length.
' ForgentColorOptionPrice works from the window's size and its root parent window: it builds four
' color and film prices, scales them by frame-only or sash-only factors, rounds them and returns
' the one named. Option Strict Off matters here, because numbers are stored into a String and an
' Object factor is multiplied by late binding.
Option Strict Off
Option Explicit On
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary

#Region "CustomMullValue"
    ''' <summary>
    ''' FunctionFound is set True only when the name matches and oMull is not Nothing. In every
    ''' other case it keeps the caller's value and the function falls off its end, returning 0.
    ''' </summary>
    Public Function CustomMullValue(ByVal FunctionName As String, ByVal oCommon As VSACommon, ByVal oMull As Mull, ByRef FunctionFound As Boolean) As Single
        Dim strReturn As String
        Select Case FunctionName
            ' Both cases call the same routine, and the label passed decides both which branch
            ' runs and which total comes back.
            Case "ReturnNOFJMullCasingPrice" 'Non-Finger Jointed Mull Casing
                If Not (oMull Is Nothing) Then
                    FunctionFound = True
                    strReturn = "NOFJ Mull Casing"
                    Return SpeciesNonFingerJointMullPrice(oCommon, oMull, strReturn)
                End If
            Case "ReturnMullCasingMaterialPrice"
                If Not (oMull Is Nothing) Then
                    FunctionFound = True
                    strReturn = "Mull Casing"
                    Return SpeciesNonFingerJointMullPrice(oCommon, oMull, strReturn)
                End If
        End Select
    End Function
    ''' <summary>
    ''' Returns 0 early when a mull kit is present but its casing is not selected. Otherwise it
    ''' computes only the branch matching strReturn. Each lookup price is multiplied by the mull's
    ''' run length and rounded to 0.05.
    ''' </summary>
    Private Function SpeciesNonFingerJointMullPrice(ByVal oCommon As VSACommon, ByVal oMull As Mull, ByVal strReturn As String) As Single
        Dim MullWidth, MullTopGapHeight, MullBottomGapHeight, MullAreaHeight, MullCasing As Single
        Dim PriceBookID As Integer
        Dim MullCasingSize, MullCasingSpecies, ChangetoAnotherSpecies, ScreenSpecies As String
        Dim NOFJMullCasing As Single = 0
        MullCasing = 0
        MullBottomGapHeight = 0
        MullTopGapHeight = 0
        MullWidth = 0
        MullAreaHeight = 0
        Dim SpecieValue As String
        MullCasingSize = ""
        ' The price book comes from the library object and is passed to every lookup below, so all
        ' prices come from one book.
        PriceBookID = GetPriceBookID(oCommon.LibraryObject)
        SpecieValue = "Yes"
        Dim IncludeMullCasing As Boolean = False
        Dim Variable As String
        ' Scans every window in the order. If any one is a mull kit, the casing question below
        ' must be answered Yes. For field service windows the Replacement Item answer replaces the
        ' Unit Type answer before the test.
        For Each aWindow As Window In oCommon.Windows
            Variable = GetQuestionCurrentBackEndValue(aWindow, "Unit", "Unit Type", True, "")
            If CC_IsFieldService(aWindow) Then
                Variable = GetQuestionCurrentBackEndValue(aWindow, "Unit", "Replacement Item", True, "")
            End If
            If Variable = "Mull Kit" Then
                IncludeMullCasing = True
            End If
        Next
        'Is Mull Casing Applicable?
        If IncludeMullCasing Then
            ' The question, its current answer and the answer's visibility must all hold and the
            ' backend answer must be "Yes". Otherwise Exit Function returns 0. When no window is a
            ' mull kit, this gate is skipped entirely.
            Dim oQuestion As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption.Item("Include Mull Casing/Cover")
            If oQuestion IsNot Nothing AndAlso oQuestion.Visible AndAlso oQuestion.CurrentAnswer IsNot Nothing AndAlso oQuestion.CurrentAnswer.Visible AndAlso oQuestion.CurrentAnswerBackendName = "Yes" Then
            Else
                Exit Function
            End If
        End If
        ' For a vertical mull, the width is the casing's cross size and the height is its run. A
        ' horizontal mull swaps them. The run is divided by 12, so a run of 60 gives 5 and lookup
        ' prices act per twelve units of length.
        If oMull.MullOrientation = MullOrientations.Vertical Then
            MullWidth = oMull.Width
            MullAreaHeight = oMull.Height / 12
        Else
            MullWidth = oMull.Height
            MullAreaHeight = oMull.Width / 12
        End If
        Dim windowObj As AWindow
        Dim bSpeciesMatchAcc As String
        Dim MullCasingSpeciesColor As String
        Dim windowObj1 As AWindow
        Dim iWindowComponentPartType As String
        Dim MullCasingSpeciesCode As String
        Dim CasingSpeciesColor As String
        Dim MullAccSpeciesCode As String
        Dim alPrice As Single
        Dim alPrice1 As Single
        If strReturn = "NOFJ Mull Casing" Then
            ' All species answers for this branch are read from the first window only, whatever
            ' the mull joins.
            windowObj = oCommon.Windows(0)
            bSpeciesMatchAcc = GetQuestionCurrentBackEndValue(windowObj, "Species-Finish-Color", "FSC Unit", True, "")
            CasingSpeciesColor = GetQuestionCurrentBackEndValue(windowObj, "Species-Finish-Color", "Exterior Casing/Accessories Species", True, "")
            ChangetoAnotherSpecies = GetQuestionCurrentBackEndValue(windowObj, "Species-Finish-Color", "Change Species", True, "")
            MullCasingSpeciesCode = "Pine"
            ' Buckets the width into a size key, e.g. 3.2 falls past 2.5 and into 3.5, giving "3".
            ' Option Strict Off turns the number into the string "3". A width above 6 leaves the
            ' key as "", and that empty key is then used in the lookup.
            If MullWidth <= 2.5 Then
                MullCasingSize = 2
            ElseIf MullWidth <= 3.5 Then
                MullCasingSize = 3
            ElseIf MullWidth <= 4.5 Then
                MullCasingSize = 4
            ElseIf MullWidth <= 5.5 Then
                MullCasingSize = 5
            ElseIf MullWidth <= 6 Then
                MullCasingSize = 6
            End If
            ' When the species is changed to "Specify", the code takes the exterior casing species
            ' answer. Unless that answer is "Pine", the price below is skipped and the result
            ' stays 0.
            If ChangetoAnotherSpecies = "Specify" Then
                MullCasingSpeciesCode = CasingSpeciesColor
            End If
            'Compute only if No Change to Another Species
            If (bSpeciesMatchAcc = "No" Or bSpeciesMatchAcc = "") And MullCasingSpeciesCode = "Pine" Then
                ' Priced only when the FSC Unit answer is "No" or blank and the species is still
                ' Pine. Table "522" is keyed by the size bucket.
                alPrice = oCommon.LookupPricingAttr(MullCasingSize, "522", "-", "-", PriceBookID)
                ' Example: a run of 50 gives 4.1667, and at 3.10 that is 12.9167, which rounds to
                ' the nearest 0.05 as 12.90.
                NOFJMullCasing = MathHelpers.Round(MullAreaHeight * alPrice, 0.05, GeneralMath.RoundDirection.Nearest)
            End If
        End If
        'END OF NOFJ MULL CASING
        If strReturn = "Mull Casing" Then
            ' Nothing is added when the first window is Nothing, so the casing total stays 0.
            windowObj1 = oCommon.Windows(0)
            If windowObj1 IsNot Nothing Then
                iWindowComponentPartType = GetQuestionCurrentBackEndValue(windowObj1, "Unit", "Model", True, "")
                MullAccSpeciesCode = GetQuestionCurrentBackEndValue(windowObj1, "Species-Finish-Color", "Species", True, "")
                ChangetoAnotherSpecies = GetQuestionCurrentBackEndValue(windowObj1, "Species-Finish-Color", "Change Species", True, "")
                MullCasingSpeciesColor = GetQuestionCurrentBackEndValue(windowObj1, "Species-Finish-Color", "Change Frame Species", True, "")
                ScreenSpecies = GetQuestionCurrentBackEndValue(windowObj1, "Unit", "Sash Material", True, "")
                MullCasingSpecies = GetQuestionCurrentBackEndValue(windowObj1, "Species-Finish-Color", "Frame Species", True, "")
                CasingSpeciesColor = GetQuestionCurrentBackEndValue(windowObj1, "Species-Finish-Color", "Wood Species Color Match", True, "")
                Dim MullCasingFrameFinish As String = GetQuestionCurrentBackEndValue(windowObj1, "Species-Finish-Color", "Interior Frame Finish", True, "")
                Dim MullCasingSashFinish As String = GetQuestionCurrentBackEndValue(windowObj1, "Species-Finish-Color", "Interior Sash Finish", True, "")
                Dim MullCasingExtremeFrameFinish As String = GetQuestionCurrentBackEndValue(windowObj1, "Species-Finish-Color", "Exterior Frame Finish", True, "")
                Dim MullCasingExtremeSashFinish As String = GetQuestionCurrentBackEndValue(windowObj1, "Species-Finish-Color", "Exterior Sash Finish", True, "")
                Dim MullAccSpecies As String = ""
                ' Craftsman forces "Specify". That value never matches the finish test below, so
                ' Craftsman units get no finish charge unless the Fiberglass rule overwrites it.
                If iWindowComponentPartType = "Craftsman" Then
                    ChangetoAnotherSpecies = "Specify"
                End If
                ' With a Fiberglass sash, the finish choice comes from "Change Frame Species" and
                ' the species from "Frame Species". Because this runs after the Craftsman rule, it
                ' overrides it.
                If ScreenSpecies = "Fiberglass" Then
                    ChangetoAnotherSpecies = MullCasingSpeciesColor
                    MullAccSpeciesCode = MullCasingSpecies
                End If
                MullAccSpecies = MullAccSpeciesCode
                If MullAccSpecies = "Pine" Or MullAccSpecies = "" Or MullAccSpecies = "Custom" Then
                    'Mull Casing Mat'l
                Else
                    ' Pine, blank or Custom species add nothing and leave the total at 0. Any
                    ' other species looks up its material price in table "251".
                    alPrice = oCommon.LookupPricingAttr(MullAccSpecies, "251", "-", "-", PriceBookID)
                    MullCasing = MullCasing + MathHelpers.Round(MullAreaHeight * alPrice, 0.05, GeneralMath.RoundDirection.Nearest)
                    'Mull Casing Finish
                    If (ChangetoAnotherSpecies = "Visible and Non Visible" Or ChangetoAnotherSpecies = "Visible Interior and Exterior") And windowObj1.SeriesName = "Heritage Series" Then
                        ' The finish charge from table "190" is added only for Heritage Series
                        ' windows with either visibility choice. It is rounded separately from the
                        ' material charge, so the total is the sum of two values each rounded to
                        ' 0.05.
                        alPrice1 = oCommon.LookupPricingAttr(MullAccSpecies, "190", "-", "-", PriceBookID)
                        MullCasing = MullCasing + MathHelpers.Round(MullAreaHeight * alPrice1, 0.05, GeneralMath.RoundDirection.Nearest)
                    End If
                End If
            End If
        End If 'Mull Casing

        ' Only the total for the requested label was computed. Any other label returns 0.
        Select Case strReturn
            Case "NOFJ Mull Casing" : Return NOFJMullCasing
            Case "Mull Casing" : Return MullCasing
        End Select
    End Function
    'EO Custom Mull Value
#End Region

    ''' <summary>
    ''' Returns one of four prices chosen by strReturn: "Base Color", "Exterior Film", "Exterior
    ''' Both" or "Interior Film". Unknown labels give 0. Lookups and several type tests use the root
    ''' parent window, while the sash and type flags use oWindow itself.
    ''' </summary>
    Private Function ForgentColorOptionPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Single
        Dim temp As Window
        Dim BaseColorPrice As Single = 0.0
        Dim ExtColorPrice As Single = 0.0
        Dim BothColorPrice As Single = 0.0
        Dim InteriorFilmPrice As Single = 0.0
        Dim PriceBookID As Integer
        Dim AddPrice As Object
        Dim PerimeterSF As Single = 0
        ' Adds 0.5 to each dimension and sums one width and one height, e.g. 36 by 60 gives 97.
        ' Every color price is this sum times a lookup rate.
        PerimeterSF = oWindow.Width + 0.5 + oWindow.Height + 0.5
        temp = oWindow
        ' Climbs to the top-level window, which serves as the lookup source and as the unit for
        ' the sliding door and loose frame or sash tests.
        While Not (temp.ParentWindow Is Nothing)
            temp = temp.ParentWindow
        End While
        PriceBookID = GetPriceBookID(oWindow.LibraryObject)
        ' The factor is held as Object and multiplied later by late binding, which relies on
        ' Option Strict Off.
        AddPrice = temp.LookupPricingAttr("DSFACTOR", "1673", "-", "-", PriceBookID)
        Dim bIsComponentPartKit As Boolean = CC_IsComponentPartKit(oWindow)
        Dim FSCSlidingDoorLoose As Boolean = CC_IsLooseSash(temp)
        Dim FSCTransom As Boolean = CC_IsLooseFrame(temp)
        Dim bFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(temp)
        Dim bSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(temp)
        Dim bIsPS As Boolean = CC_IsCasementAwningPicture(oWindow)
        Dim bIsDoubleHungStudio As Boolean = CC_IsDoubleHungStudio(oWindow)
        Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(temp)
        Dim bIsSlidingWindow As Boolean = CC_IsForgentSlidingWindow(oWindow)
        Dim bIsCasement As Boolean = CC_IsCasement(oWindow)
        Dim bIsAwning As Boolean = CC_IsAwning(oWindow)
        Dim bIsDoubleHung As Boolean = CC_IsDoubleHung(oWindow)
        Dim bIsDirectSet As Boolean = CC_IsForgentDirectSet(oWindow)
        Dim bSashUarAll As Boolean = CC_IsSUAll(oWindow)
        Dim bSashUarTop As Boolean = CC_IsSUTop(oWindow)
        Dim bSashUarBottom As Boolean = CC_IsSUBottom(oWindow)
        Dim bSashUarLeft As Boolean = CC_IsSULeft(oWindow)
        Dim bSashUarRight As Boolean = CC_IsSURight(oWindow)
        Dim strBaseColorColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Base Color", True, "")
        Dim ExtColorColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")
        Dim ExtFrameFilm As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Film Frame Color", True, "")
        Dim ExtSashFilm As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Film Sash Color", True, "")
        Dim ExtFeature As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Feature", True, "")
        Dim IntFrameFilm As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Film Frame Color", True, "")
        Dim IntSashFilm As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Film Sash Color", True, "")
        Dim ComponentPartType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True, "")
        ' These component part kit types carry no color charge, and Exit Function returns 0 for
        ' every label.
        If bIsComponentPartKit And ((ComponentPartType = "Exterior Casing/Accessories") Or (ComponentPartType = "Glazing Bead") Or (ComponentPartType = "PDL Kit")) Then Exit Function
        ' The base color is charged only for Sahara with no exterior film, where "None" and blank
        ' both count as none. Sliding doors and sliding door transoms replace the rate with the
        ' "Teutonic" row.
        If strBaseColorColor = "Sahara" And ((ExtFrameFilm = "None" Or ExtFrameFilm = "") And (ExtSashFilm = "None" Or ExtSashFilm = "")) Then
            BaseColorPrice = PerimeterSF * temp.LookupPricingAttr("Base Color", "1674", "-", "-", PriceBookID)
            'Add Teutonic Pocket Door and Transom
            If bIsSlidingDoor Or bSlidingDoorTransom Then
                BaseColorPrice = PerimeterSF * temp.LookupPricingAttr("Color", "1674", "Teutonic", "-", PriceBookID)
            End If
        End If
        ' The film and no-film tests are exclusive, so at most one of the base, film and both
        ' prices is nonzero. A non-Sahara base with a Bronze, Midnight or Silver film on frame or
        ' sash prices as film only.
        If strBaseColorColor <> "Sahara" And (ExtFrameFilm = "Bronze" Or ExtFrameFilm = "Midnight" Or ExtFrameFilm = "Silver" Or ExtSashFilm = "Bronze" Or ExtSashFilm = "Midnight" Or ExtSashFilm = "Silver") Then
            ExtColorPrice = PerimeterSF * temp.LookupPricingAttr("Film", "1674", "-", "-", PriceBookID)
            'Add Teutonic Pocket Door and Transom
            If bIsSlidingDoor Or bSlidingDoorTransom Then
                ExtColorPrice = PerimeterSF * temp.LookupPricingAttr("Color", "1674", "Teutonic", "-", PriceBookID)
            End If
        End If
        ' Sahara together with one of those films is priced as "Both" instead of base color.
        If strBaseColorColor = "Sahara" And (ExtSashFilm = "Bronze" Or ExtSashFilm = "Midnight" Or ExtSashFilm = "Silver" Or ExtFrameFilm = "Bronze" Or ExtFrameFilm = "Midnight" Or ExtFrameFilm = "Silver") Then
            BothColorPrice = PerimeterSF * temp.LookupPricingAttr("Both", "1674", "-", "-", PriceBookID)
            'Add Teutonic Pocket Door and Transom
            If bIsSlidingDoor Or bSlidingDoorTransom Then
                BothColorPrice = PerimeterSF * temp.LookupPricingAttr("Both", "1674", "Teutonic", "-", PriceBookID)
            End If
        End If
        'Interior Color
        If (IntFrameFilm = "Midnight" Or IntSashFilm = "Midnight") Or (IntFrameFilm = "Bronze" Or IntSashFilm = "Bronze") Or (IntFrameFilm = "Silver" Or IntSashFilm = "Silver") Or (IntFrameFilm = "Moondance" Or IntSashFilm = "Moondance") Then
            ' Interior film is priced independently of the exterior and also accepts Moondance.
            ' Sliding doors are checked first, so a sliding door never reaches the DH row.
            InteriorFilmPrice = PerimeterSF * temp.LookupPricingAttr("Film", "1674", "-", "Interior", PriceBookID)
            'Add Teutonic Pocket Door and Transom
            If bIsSlidingDoor Or bSlidingDoorTransom Then
                InteriorFilmPrice = PerimeterSF * temp.LookupPricingAttr("Film", "1674", "Teutonic", "Interior", PriceBookID)
            ElseIf bIsDoubleHung Or bIsDoubleHungStudio Or bIsSlidingWindow Then
                InteriorFilmPrice = PerimeterSF * temp.LookupPricingAttr("Film", "1674", "DH", "Interior", PriceBookID)
            End If
        End If
        '-- Adjust for FSC Percent --
        If FSCTransom Or bIsDirectSet Then
            ' Loose frames and direct set units scale all four prices by the factor read earlier.
            ' Loose sash scaling below can still stack on top of this.
            BaseColorPrice = BaseColorPrice * AddPrice
            ExtColorPrice = ExtColorPrice * AddPrice
            BothColorPrice = BothColorPrice * AddPrice
            InteriorFilmPrice = InteriorFilmPrice * AddPrice
        End If
        ' Loose sash factors apply only to the three exterior prices, never to interior film. The
        ' tests are independent, so a unit matching several of them is multiplied by each factor
        ' in turn.
        If FSCSlidingDoorLoose Then
            If bIsCasement Or bIsAwning Then
                BaseColorPrice = BaseColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "-", "-", PriceBookID)
                ExtColorPrice = ExtColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "-", "-", PriceBookID)
                BothColorPrice = BothColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "-", "-", PriceBookID)
            End If
            If bIsDoubleHung And (bSashUarTop Or bSashUarBottom) Then
                BaseColorPrice = BaseColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "DHSingle", "-", PriceBookID)
                ExtColorPrice = ExtColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "DHSingle", "-", PriceBookID)
                BothColorPrice = BothColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "DHSingle", "-", PriceBookID)
            End If
            If bIsDoubleHung And bSashUarAll Then
                BaseColorPrice = BaseColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "DH", "-", PriceBookID)
                ExtColorPrice = ExtColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "DH", "-", PriceBookID)
                BothColorPrice = BothColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "DH", "-", PriceBookID)
            End If
            If bIsSlidingWindow And (bSashUarLeft Or bSashUarRight) Then
                BaseColorPrice = BaseColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "SLSingle", "-", PriceBookID)
                ExtColorPrice = ExtColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "SLSingle", "-", PriceBookID)
                BothColorPrice = BothColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "SLSingle", "-", PriceBookID)
            End If
            If bIsSlidingWindow And bSashUarAll Then
                BaseColorPrice = BaseColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "SL", "-", PriceBookID)
                ExtColorPrice = ExtColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "SL", "-", PriceBookID)
                BothColorPrice = BothColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "SL", "-", PriceBookID)
            End If
            If bIsPS Or bIsDoubleHungStudio Then
                BaseColorPrice = BaseColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "SS", "-", PriceBookID)
                ExtColorPrice = ExtColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "SS", "-", PriceBookID)
                BothColorPrice = BothColorPrice * temp.LookupPricingAttr("SashOnly", "1673", "SS", "-", PriceBookID)
            End If
        End If
        ' Rounding to the nearest whole unit happens after every factor, e.g. 97 times 0.85 is
        ' 82.45, which becomes 82.
        BaseColorPrice = MathHelpers.Round(BaseColorPrice, 1, GeneralMath.RoundDirection.Nearest)
        ExtColorPrice = MathHelpers.Round(ExtColorPrice, 1, GeneralMath.RoundDirection.Nearest)
        BothColorPrice = MathHelpers.Round(BothColorPrice, 1, GeneralMath.RoundDirection.Nearest)
        InteriorFilmPrice = MathHelpers.Round(InteriorFilmPrice, 1, GeneralMath.RoundDirection.Nearest)
        '-------------------------------------
        Select Case strReturn
            ' Each price is computed regardless of which one is asked for, and only the requested
            ' one is returned.
            Case "Base Color" : Return BaseColorPrice
            Case "Exterior Film" : Return ExtColorPrice
            Case "Exterior Both" : Return BothColorPrice
            Case "Interior Film" : Return InteriorFilmPrice
        End Select
    End Function

End Class '----  END OF Pricing_MM_2021  ----
