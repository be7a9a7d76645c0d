' Boolean predicates that classify a configured window unit by reading the back-end values of its
' answered questions (group name plus question name) through GetQuestionCurrentBackEndValue,
' sometimes combined with other CC_Is predicates, dimensions, grille settings and mulls. All but
' CC_IsOWClassic first climb the ParentWindow chain to the root window, so calling them on a child
' section gives the answer for the whole unit. The sub-unit checks pick which question to compare
' by asking CC_IsFieldService, while the thickness checks walk a series of product-specific rules
' and return True on the first match. No state is kept between calls and every call re-reads the
' answers, so the functions can be called in any order.
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Boolean Functions"

   ''' <summary>
   ''' Returns True when the unit's sub unit is "6th", and False for a Nothing window. On a field
   ''' service job the "For Which Sub Unit" answer decides; on any other job the "Sub Unit Type"
   ''' answer decides. Example: a field service job with Sub Unit Type "6th" and For Which Sub Unit
   ''' "7th" gives False here and True from CC_IsSU7th.
   ''' </summary>
   Public Shared Function CC_IsSU6th(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         ' The loop stops at the first window with no parent. Every later read is taken from that
         ' root, so the result does not depend on which nested section was passed in.
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim iSubUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sub Unit Type")
         ' Field service status is checked on the root as well, so the branch taken matches the
         ' answers read above.
         If CC_IsFieldService(oTopWindow) Then
            'this is a field service job so there are multiple units to look at.
            Dim sUnitTypeForCurrUnit As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "For Which Sub Unit")
            If sUnitTypeForCurrUnit = "6th" Then
               Return True
            End If
         Else
            If iSubUnitType = "6th" Then
               Return True
            End If
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Same two-branch test as CC_IsSU6th, matching the literal "7th". The comparison is
   ''' whole-string equality, so a value such as "17th" never satisfies it.
   ''' </summary>
   Public Shared Function CC_IsSU7th(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim iSubUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sub Unit Type")
         If CC_IsFieldService(oTopWindow) Then
            'this is a field service job so there are multiple units to look at.
            Dim sUnitTypeForCurrUnit As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "For Which Sub Unit")
            If sUnitTypeForCurrUnit = "7th" Then
               Return True
            End If
         Else
            If iSubUnitType = "7th" Then
               Return True
            End If
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Same test matching "8th": the field service question is used on field service jobs, and Sub
   ''' Unit Type on all others.
   ''' </summary>
   Public Shared Function CC_IsSU8th(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim iSubUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sub Unit Type")
         If CC_IsFieldService(oTopWindow) Then
            'this is a field service job so there are multiple units to look at.
            Dim sUnitTypeForCurrUnit As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "For Which Sub Unit")
            If sUnitTypeForCurrUnit = "8th" Then
               Return True
            End If
         Else
            If iSubUnitType = "8th" Then
               Return True
            End If
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Same test matching "9th". A Nothing window falls straight through to False without touching
   ''' the answers.
   ''' </summary>
   Public Shared Function CC_IsSU9th(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim iSubUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sub Unit Type")
         If CC_IsFieldService(oTopWindow) Then
            'this is a field service job so there are multiple units to look at.
            Dim sUnitTypeForCurrUnit As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "For Which Sub Unit")
            If sUnitTypeForCurrUnit = "9th" Then
               Return True
            End If
         Else
            If iSubUnitType = "9th" Then
               Return True
            End If
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Same test matching "10th". Each sub-unit predicate tests a single literal, so at most one of
   ''' them can be True for a given set of answers.
   ''' </summary>
   Public Shared Function CC_IsSU10th(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim iSubUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sub Unit Type")
         If CC_IsFieldService(oTopWindow) Then
            'this is a field service job so there are multiple units to look at.
            Dim sUnitTypeForCurrUnit As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "For Which Sub Unit")
            If sUnitTypeForCurrUnit = "10th" Then
               Return True
            End If
         Else
            If iSubUnitType = "10th" Then
               Return True
            End If
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Same test matching "11th".
   ''' </summary>
   Public Shared Function CC_IsSU11th(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim iSubUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sub Unit Type")
         If CC_IsFieldService(oTopWindow) Then
            'this is a field service job so there are multiple units to look at.
            Dim sUnitTypeForCurrUnit As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "For Which Sub Unit")
            If sUnitTypeForCurrUnit = "11th" Then
               Return True
            End If
         Else
            If iSubUnitType = "11th" Then
               Return True
            End If
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Same test matching "12th".
   ''' </summary>
   Public Shared Function CC_IsSU12th(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim iSubUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sub Unit Type")
         If CC_IsFieldService(oTopWindow) Then
            'this is a field service job so there are multiple units to look at.
            Dim sUnitTypeForCurrUnit As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "For Which Sub Unit")
            If sUnitTypeForCurrUnit = "12th" Then
               Return True
            End If
         Else
            If iSubUnitType = "12th" Then
               Return True
            End If
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Same test matching "13th".
   ''' </summary>
   Public Shared Function CC_IsSU13th(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim iSubUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sub Unit Type")
         If CC_IsFieldService(oTopWindow) Then
            'this is a field service job so there are multiple units to look at.
            Dim sUnitTypeForCurrUnit As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "For Which Sub Unit")
            If sUnitTypeForCurrUnit = "13th" Then
               Return True
            End If
         Else
            If iSubUnitType = "13th" Then
               Return True
            End If
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Same test matching "14th".
   ''' </summary>
   Public Shared Function CC_IsSU14th(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim iSubUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sub Unit Type")
         If CC_IsFieldService(oTopWindow) Then
            'this is a field service job so there are multiple units to look at.
            Dim sUnitTypeForCurrUnit As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "For Which Sub Unit")
            If sUnitTypeForCurrUnit = "14th" Then
               Return True
            End If
         Else
            If iSubUnitType = "14th" Then
               Return True
            End If
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Same test matching "15th".
   ''' </summary>
   Public Shared Function CC_IsSU15th(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim iSubUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sub Unit Type")
         If CC_IsFieldService(oTopWindow) Then
            'this is a field service job so there are multiple units to look at.
            Dim sUnitTypeForCurrUnit As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "For Which Sub Unit")
            If sUnitTypeForCurrUnit = "15th" Then
               Return True
            End If
         Else
            If iSubUnitType = "15th" Then
               Return True
            End If
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Same test matching "16th", the highest literal handled by these sub-unit predicates.
   ''' </summary>
   Public Shared Function CC_IsSU16th(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim iSubUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sub Unit Type")
         If CC_IsFieldService(oTopWindow) Then
            'this is a field service job so there are multiple units to look at.
            Dim sUnitTypeForCurrUnit As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "For Which Sub Unit")
            If sUnitTypeForCurrUnit = "16th" Then
               Return True
            End If
         Else
            If iSubUnitType = "16th" Then
               Return True
            End If
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' True when the root's Unit Type is exactly "Frame Only" or "Sash Only", or when
   ''' CC_IsLooseFrame or CC_IsLooseSash reports True for the root.
   ''' </summary>
   Public Shared Function CC_IsLooseFrameOrSash(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim sUnitType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Unit Type")
         ' Both loose checks run on every call, even when the Unit Type answer alone already
         ' settles the result.
         Dim bIsLooseSash As Boolean = CC_IsLooseSash(oTopWindow)
         Dim bIsLooseFrame As Boolean = CC_IsLooseFrame(oTopWindow)
         ' VB's Or does not short-circuit, so every operand is evaluated before the combined test
         ' is made.
         If sUnitType = "Frame Only" Or bIsLooseFrame Or sUnitType = "Sash Only" Or bIsLooseSash Then
            Return True
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Unlike its neighbours, this reads the Model answer from the window passed in rather than from
   ''' the root, so a child section without that answer can give a different result from its parent.
   ''' </summary>
   Public Shared Function CC_IsOWClassic(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model") = "Old World Classic" Then
            Return True
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Needs both an "Old World Classic" model on the root and a Nominal Size of exactly
   ''' "Oversized".
   ''' </summary>
   Public Shared Function CC_IsOversizedOWClassic(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         ' Nominal Size is read from the window passed in, not from the root, and with the extra
         ' False argument the other reads here omit.
         Dim sNominalSize As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
         If CC_IsOWClassic(oTopWindow) AndAlso sNominalSize = "Oversized" Then
            Return True
         End If
      End If

      Return False

   End Function

   Public Shared Function CC_IsTrueOversizedFrenchCasement(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         ' The casement type is taken from the root, but the size comes from the window passed in.
         ' Either dimension must exceed 72.0 strictly: 72 by 72 gives False, while 72.5 by 40
         ' gives True.
         If (CC_IsFrenchCasement(oTopWindow) Or CC_IsInswingFrenchCasement(oTopWindow)) AndAlso (oWindow.Width > 72.0F Or oWindow.Height > 72.0F) Then
            Return True
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' True only when the root unit passes every listed restriction at once: series, shape, opening,
   ''' size, casing, sill nosing, performance, screen, hardware, manufacturing note, mull types and
   ''' the grille count.
   ''' </summary>
   Public Shared Function CC_IsCasementUltraSingleBox(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         ' SeriesName is converted with ToString and compared later against "Ultra Series".
         Dim sSeriesName As String = oTopWindow.SeriesName.ToString
         Dim sProductName As String = CustomString("ReturnProductTreeName", , oTopWindow)
         Dim bIsRadiusHead As Boolean = CC_IsRadiusHead(oTopWindow)
         Dim bIsGeometric As Boolean = CC_IsGeometric(oTopWindow)
         Dim sHowOpen As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Model", False)
         ' Casing and sill nosing answers are read from the root's ParentWrapping, not from the
         ' root window itself.
         Dim sCasingOption As String = GetQuestionCurrentBackEndValue(oTopWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
         Dim sSillNosing As String = GetQuestionCurrentBackEndValue(oTopWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing")
         Dim sPerformance As String = GetQuestionCurrentBackEndValue(oTopWindow, "Performance", "Performance")
         Dim sScreenType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Hardware-Accessories", "Screen")
         Dim sWindowHardwareOption As String = GetQuestionCurrentBackEndValue(oTopWindow, "Hardware-Accessories", "Window Hardware")
         ' The "Note To Manufacturing" answer must be exactly "No" for the unit to qualify.
         Dim sCustomWindowOption As String = GetQuestionCurrentBackEndValue(oTopWindow, "Internal Use", "Note To Manufacturing")

         ' Size limits use the root's dimensions, while the grille reads below use the window
         ' passed in.
         Dim dWidth As Single = oTopWindow.Width
         Dim dHeight As Single = oTopWindow.Height
         Dim iSqFt As Single = 1.0F
         Dim dNumWide As Single = 0.0F
         Dim dNumHigh As Single = 0.0F
         ' A grille count is worked out only for Performance Divided Lites on a window whose own
         ' Shape is Casement. In every other case both counts stay 0.
         If GetGrilleAppBackEndValue(oTopWindow.Grilleapp) = "Performance Divided Lites" AndAlso oWindow.Shape = WindowTypes.Casement Then
            If oTopWindow.Grillepattern.DisplayName = "Colonial" Or oTopWindow.Grillepattern.DisplayName.Contains("Marginal") Or oTopWindow.Grillepattern.DisplayName.Contains("Ladder") Then
               ' Colonial and Ladder are tested before Marginal, so a pattern name containing both
               ' "Ladder" and "Marginal" takes its counts from the glass answers.
               If oTopWindow.Grillepattern.DisplayName = "Colonial" Or oTopWindow.Grillepattern.DisplayName.Contains("Ladder") Then
                  ' Counts come from the first glass of the window passed in. A missing glass or a
                  ' missing question leaves that count at 0.
                  If oWindow.glass.Count > 0 AndAlso IsNothing(oWindow.glass(0)) = False Then
                     If IsNothing(oWindow.glass(0).Questions("Number Wide")) = False Then
                        dNumWide = oWindow.glass(0).Questions("Number Wide").CurrentFloatValue
                     End If
                     If IsNothing(oWindow.glass(0).Questions("Number High")) = False Then
                        dNumHigh = oWindow.glass(0).Questions("Number High").CurrentFloatValue
                     End If
                  End If
               ElseIf oTopWindow.Grillepattern.DisplayName.Contains("Marginal") Then
                  ' Marginal patterns use a fixed 3 by 3 grid, which gives 9 and passes the limit
                  ' of 10.
                  dNumWide = 3.0F
                  dNumHigh = 3.0F
               End If
            End If

         End If
         ' The 1.0 set earlier is always replaced here by the product of the counts. Example:
         ' Colonial with 3 wide and 4 high gives 12, which fails the limit, while no grille gives
         ' 0, which passes.
         iSqFt = dNumWide * dNumHigh

         ' One geometric mull on any of the root's four sides disqualifies the unit. Collecting
         ' all four lists lets a single loop check them.
         Dim bMullCondition As Boolean = True
         Dim oMullList As New MullList
         oMullList.AddRange(oTopWindow.TopMulls)
         oMullList.AddRange(oTopWindow.BottomMulls)
         oMullList.AddRange(oTopWindow.LeftMulls)
         oMullList.AddRange(oTopWindow.RightMulls)
         For Each oMull As Mull In oMullList
            If oMull.MullType = MullTypes.Geometric Then
               bMullCondition = False
               Exit For
            End If
         Next

         ' All conditions are joined with non-short-circuit And, so each one is evaluated. Width
         ' may be at most 36.0 and height at most 72.0, both inclusive.
         If sSeriesName = "Ultra Series" And bMullCondition And bIsRadiusHead = False And bIsGeometric = False And sProductName <> "French Casement" And sHowOpen = "Crank Out" And dWidth <= 36.0F And dHeight <= 72.0F And sCasingOption = "No Casing" And sSillNosing = "No Sill Nosing" And sPerformance = "Standard Performance" And sScreenType <> "Retractable Screen" And sWindowHardwareOption.Contains("Electronic") = False And sCustomWindowOption = "No" And iSqFt <= 10.0F Then
            Return True
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Uses a substring match on the root's Model, so any model text that contains "EP Crank Out"
   ''' qualifies.
   ''' </summary>
   Public Shared Function CC_IsEPCasement(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim sModelValue As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Model")
         If sModelValue.Contains("EP Crank Out") Then
            Return True
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Same substring test, on "XL Crank Out".
   ''' </summary>
   Public Shared Function CC_IsXLCasement(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim sModelValue As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Model")
         If sModelValue.Contains("XL Crank Out") Then
            Return True
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' Either answer is enough: a Glass Thickness containing "Triple", or a Performance answer
   ''' containing "Energy Performance", even when the glass is not triple.
   ''' </summary>
   Public Shared Function CC_IsTripleGlazed(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         If GetQuestionCurrentBackEndValue(oTopWindow, "Glass", "Glass Thickness").Contains("Triple") Or _
            GetQuestionCurrentBackEndValue(oTopWindow, "Performance", "Performance").Contains("Energy Performance") Then
            Return True
         End If
      End If

      Return False

   End Function

   ''' <summary>
   ''' True through any rule in the triple-glass block, or on its own when the fractional glass
   ''' thickness is exactly 7/8 inch.
   ''' </summary>
   Public Shared Function CC_Is78Thick(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim sSashConstr As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sash Construction")
         Dim sPanelThickness As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Panel Thickness")
         Dim sGlassThickness As String = GetQuestionCurrentBackEndValue(oTopWindow, "Glass", "Glass Thickness")
         Dim sFracGlassThick As String = GetQuestionCurrentBackEndValue(oTopWindow, "Glass", "Fractional Glass Thickness")
         Dim sModel As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Model")
         Dim sPerformance As String = GetQuestionCurrentBackEndValue(oTopWindow, "Performance", "Performance")

         ' The CC_IsWindquest result is held in bIs36Native and used only inside the second
         ' triple-glass rule.
         Dim bIsLatitude As Boolean = CC_IsLatitude(oTopWindow)
         Dim bIs36Native As Boolean = CC_IsWindquest(oTopWindow)
         Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(oTopWindow)

         ' Every rule in this block needs a Glass Thickness answer that is present and contains
         ' "Triple".
         If Not sGlassThickness Is Nothing AndAlso sGlassThickness <> "" AndAlso sGlassThickness.Contains("Triple") Then
            ' The doubled quote inside the literal stands for one inch mark, so the match is on
            ' the text 1 3/4".
            If sModel.Contains("Sterling") Or sPanelThickness.Contains("1 3/4""") Then
               Return True
            End If
            ' A Latitude unit qualifies on its own. A Windquest unit qualifies only when it is not
            ' a sliding door and its Performance contains "Non-Impact".
            If bIsLatitude Or (bIs36Native And Not bIsSlidingDoor And sPerformance.Contains("Non-Impact")) Then
               Return True
            End If
            ' These 2 1/4" and 2 1/8" panels count here only with Floating Panel construction;
            ' CC_Is138Thick claims them for every other construction.
            If (sPanelThickness.Contains("2 1/4""") Or sPanelThickness.Contains("2 1/8""")) And sSashConstr = "Floating Panel" Then
               Return True
            End If
         End If

         ' This test runs whether or not the glass is triple, so a 7/8" fractional answer alone
         ' returns True.
         If Not sFracGlassThick Is Nothing AndAlso sFracGlassThick <> "" AndAlso sFracGlassThick = "7/8""" Then
            Return True
         End If

      End If

      Return False

   End Function

   ''' <summary>
   ''' Mirrors CC_Is78Thick for a thickness of 1 3/8 inch: a list of triple-glass product rules,
   ''' plus a separate exact check on the fractional thickness.
   ''' </summary>
   Public Shared Function CC_Is138Thick(ByVal oWindow As Window) As Boolean

      If Not oWindow Is Nothing Then
         Dim oTopWindow As Window = oWindow
         Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
         Loop

         Dim sSashConstr As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sash Construction")
         Dim sGlassThickness As String = GetQuestionCurrentBackEndValue(oTopWindow, "Glass", "Glass Thickness")
         Dim sFracGlassThick As String = GetQuestionCurrentBackEndValue(oTopWindow, "Glass", "Fractional Glass Thickness")
         Dim sModel As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Model")
         Dim sPanelThickness As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Panel Thickness")
         Dim sHinging As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Hinging")

         ' All eight product predicates run before any rule is tested, even when the glass turns
         ' out not to be triple.
         Dim bIsUltra As Boolean = CC_IsUltra(oTopWindow)
         Dim bIs4500 As Boolean = CC_Is4500(oTopWindow)
         Dim bIsVistaLuxe As Boolean = CC_IsVistaLuxe(oTopWindow)
         Dim bIsCasement As Boolean = CC_IsCasement(oTopWindow)
         Dim bIsAwning As Boolean = CC_IsAwning(oTopWindow)
         Dim bIsTiltTurn As Boolean = CC_IsTiltTurn(oTopWindow)
         Dim bIsVistaLuxeDirectSet As Boolean = CC_IsVistaLuxeDirectSet(oTopWindow)
         Dim bIsLiftandSlide As Boolean = CC_IsLiftandSlide(oTopWindow)

         If Not sGlassThickness Is Nothing AndAlso sGlassThickness <> "" AndAlso sGlassThickness.Contains("Triple") Then
            ' Any model text containing one of the EP or XL crank-out or push-out names qualifies.
            If sModel.Contains("EP Crank Out") Or sModel.Contains("XL Crank Out") Or sModel.Contains("EP Push Out") Or sModel.Contains("XL Push Out") Then
               Return True
            End If
            If sModel.Contains("Majesta") Then
               Return True
            End If
            ' This is the complement of the floating-panel rule in CC_Is78Thick for the same two
            ' panel thicknesses.
            If (sPanelThickness.Contains("2 1/4""") Or sPanelThickness.Contains("2 1/8""")) And sSashConstr <> "Floating Panel" Then
               Return True
            End If
            ' Ultra qualifies only when it is also tilt-turn; 4500, VistaLuxe direct set and
            ' lift-and-slide units qualify on their own.
            If bIsUltra And bIsTiltTurn Then
               Return True
            End If
            If bIs4500 Then
               Return True
            End If
            If bIsVistaLuxeDirectSet Then
               Return True
            End If
            ' VistaLuxe casements or awnings also need a Hinging answer of exactly "S".
            If bIsVistaLuxe And (bIsCasement Or bIsAwning) And sHinging = "S" Then
               Return True
            End If
            If bIsLiftandSlide Then
               Return True
            End If
         End If

         ' As in CC_Is78Thick, this applies even without triple glass and needs the exact text 1
         ' 3/8".
         If Not sFracGlassThick Is Nothing AndAlso sFracGlassThick <> "" AndAlso sFracGlassThick = "1 3/8""" Then
            Return True
         End If
      End If

      Return False

   End Function

#End Region

End Class
