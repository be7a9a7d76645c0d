' Yes/no product-rule checks used in pricing, each taking a Window and returning False when it is
' Nothing or when no rule matches. Most checks first climb ParentWindow links to the top-level
' unit and read product family, series and option answers from it. Size rules then test the passed
' window's own Width and Height. Name tests on ParentWindowset use String.Contains, which is
' case-sensitive and matches substrings. Several checks call each other, so changing one, such as
' CC_IsRadiusInSquareOut, also changes the blind-stop rule that depends on it.
Imports WeltaRia.VSAPKLibrary
Imports System.Drawing
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interface
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Math
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary


#Region " CC Checks & Generates "

    Public Shared Function CC_IsGSPitchedParallelogram(ByVal oWindow As Window) As Boolean
        ' Purpose:  To determine if any of the glass subs within the IG are Parallelogram Pitched Transoms (A14 shapes)

        If (Not oWindow Is Nothing) Then

            ' Only the glass sub-assemblies returned by GetGlassSubAssemblies are scanned; an
            ' empty list means False.
            Dim glasssubs As WindowList
            glasssubs = GetGlassSubAssemblies(oWindow)

            For Each oGlassWindow As Window In glasssubs
                ' Sub-units whose name lacks "Glass" or that hold no glass records are skipped,
                ' which also keeps glass(0) below from indexing an empty list.
                If oGlassWindow.SubUnitName.Contains("Glass") AndAlso oGlassWindow.glass.Count > 0 Then
                    Dim ParentWindow As Window

                    ParentWindow = oGlassWindow
                    While ParentWindow.ParentWindow IsNot Nothing
                        ParentWindow = ParentWindow.ParentWindow
                    End While

                    Dim ADisplay As New ClassLibrary.GeneralShapeParametric

                    ' Builds a parametric shape description from the first glass record through
                    ' the library's class-function dispatcher; only that first record is inspected
                    ' per sub-unit.
                    ADisplay = oWindow.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", oGlassWindow.glass(0))

                    ' When the generated shape came back as user-defined but the glass itself has
                    ' a concrete shape, the glass shape is cast onto ExtendedShapes. For example,
                    ' a glass whose GlassShape is not wtUser turns an ssUser result into that
                    ' concrete shape.
                    If ADisplay.Shape = ExtendedShapes.ssUser And Not oGlassWindow.glass(0).GlassShape = WindowTypes.wtUser Then
                        ADisplay.Shape = CType(oGlassWindow.glass(0).GlassShape, ExtendedShapes)
                    End If
                    ' The first sub-unit found with a pitched-parallelogram shape ends the scan
                    ' with True; any other shape moves on to the next sub-unit.
                    Select Case ADisplay.Shape
                        Case ExtendedShapes.ssPitchedParallelogram
                            Return True
                    End Select
                End If
            Next

        End If

        Return False
    End Function

    ' ************************************************************************************

    Public Shared Function CC_IsRadiusInSquareOut(ByVal oWindow As Window) As Boolean
        ' Purpose:  To determine if the sidelite we are pricing is in a RSO box.
        If (Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing) _
        AndAlso (oWindow.ParentWindowset.Name.Contains("Rectangle Out - Segment In") _
        Or oWindow.ParentWindowset.Name.Contains("Rectangle Out - Half Circle In")) Then
            ' True when the parent windowset name contains either of the two rectangle-out names.
            ' It is the union of CC_IsSegmentInSquareOut and CC_IsHalfInSquareOut.
            Return True
        Else
            Return False

        End If

    End Function

    ' ************************************************************************************

    Public Shared Function CC_IsSegmentInSquareOut(ByVal oWindow As Window) As Boolean
        ' Purpose:  To determine if the sidelite we are pricing is in a RSO box.
        If (Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing) _
        AndAlso oWindow.ParentWindowset.Name.Contains("Rectangle Out - Segment In") Then
            ' Matches only the segment-in variant of the rectangle-out windowset name.
            Return True
        Else
            Return False

        End If

    End Function

    ' ************************************************************************************

    Public Shared Function CC_IsHalfInSquareOut(ByVal oWindow As Window) As Boolean
        ' Purpose:  To determine if the sidelite we are pricing is in a RSO box.
        If (Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing) _
            AndAlso oWindow.ParentWindowset.Name.Contains("Rectangle Out - Half Circle In") Then
            ' Matches only the half-circle-in variant of the rectangle-out windowset name.
            Return True
        Else
            Return False

        End If

    End Function

    ' ************************************************************************************

    Public Shared Function CC_IsRadiusBlindStopCasingAvailable(ByVal oWindow As Window) As Boolean
        ' Purpose:  To determine if radius in square out can have the Blind Stop, Brickmold, or Stucco Mold option.
        If (Not oWindow Is Nothing) Then
            ' The rule is judged on the top-level unit, so the ParentWindow chain is walked until
            ' a window has no parent.
            Dim oParentWindow As Window
            oParentWindow = oWindow
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            ' All of these must hold: the root sits in a rectangle-out box per
            ' CC_IsRadiusInSquareOut, its SeriesName equals the exact series string, and it is one
            ' of the four hung product types.
            If CC_IsRadiusInSquareOut(oParentWindow) And oParentWindow.SeriesName = "Heritage Series" _
            AndAlso (CC_IsDoubleHung(oParentWindow) Or CC_IsSingleHung(oParentWindow) Or CC_IsDoubleSingleHungStudio(oParentWindow) Or CC_IsDoubleSingleHungTransom(oParentWindow)) Then
                Return True
            End If
        End If
        Return False
    End Function

    ' ************************************************************************************

    Public Shared Function CC_IsVentCSAWGroup(ByVal oWindow As Window) As Boolean
        ' Purpose:  Returns True or False depending on whether or not we're dealing with a Casement or Awning that is not an Inswing.

        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing _
        AndAlso ((oWindow.ParentWindowset.Name.Contains("Casement") Or oWindow.ParentWindowset.Name.Contains("Awning")) And Not oWindow.ParentWindowset.Name.Contains("Inswing")) Then
            ' Casement or Awning in the windowset name qualifies unless the name also contains
            ' Inswing. For example, "Casement Inswing" gives False.
            Return True
        Else
            Return False
        End If

    End Function
    ' ************************************************************************************

    Public Shared Function CC_IsVentCSGroup(ByVal oWindow As Window) As Boolean
        ' Purpose:  Returns True or False depending on whether or not we're dealing with a Casement that is not an Inswing.

        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing _
        AndAlso (oWindow.ParentWindowset.Name.Contains("Casement") And Not oWindow.ParentWindowset.Name.Contains("Inswing")) Then
            ' Same as CC_IsVentCSAWGroup but limited to Casement names, so an awning-only
            ' windowset gives False.
            Return True
        Else
            Return False
        End If

    End Function

    ' ************************************************************************************
    Public Shared Function CC_IsInswgCSpricedAsCS(ByVal oWindow As Window) As Boolean

        ' Product type comes from the root unit, while the Hinging answer and the size come from
        ' the passed window itself.
        If (Not oWindow Is Nothing) Then

            Dim oParentWindow As Window
            oParentWindow = oWindow
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            Dim CurrentValueForHinging As String
            Dim IsInswingCS As Boolean = False
            Dim IsNonInswingCS As Boolean = False

            ' Hinging is read from the passed window's Unit section, not the root's.
            CurrentValueForHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)

            If (CC_IsInswingCasement(oParentWindow)) Then

                IsInswingCS = True

                ' Non-stationary inswing casements, meaning any Hinging value other than "S", the
                ' value CC_IsStatInswgCSpricedAsPict tests, qualify in a width band open at 24.5
                ' and closed at 36.5, with height up to 72. For example, width 30 and height 60
                ' give True, while width 24.5 gives False.
                If IsInswingCS And Not CurrentValueForHinging = "S" Then
                    If 24.5 < oWindow.Width And oWindow.Width <= 36.5 And oWindow.Height <= 72 Then
                        Return True
                    End If
                End If
            ElseIf (CC_IsInswingFrenchCasement(oParentWindow)) Then
                ' Inswing French casements qualify in a width band open at 60 and closed at 72,
                ' with height up to 72, whatever the hinging. Width 72 gives True and width 60
                ' gives False.
                IsNonInswingCS = True
                If IsNonInswingCS Then
                    If 60 < oWindow.Width And oWindow.Width <= 72 And oWindow.Height <= 72 Then
                        Return True
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ' ************************************************************************************
    Public Shared Function CC_IsFrenchCSpricedAsCS(ByVal oWindow As Window) As Boolean

        If (Not oWindow Is Nothing) Then

            Dim oParentWindow As Window
            oParentWindow = oWindow
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            Dim IsInswingCS As Boolean = False

            If (CC_IsFrenchCasement(oParentWindow)) Then

                IsInswingCS = True

            End If
        End If

        Return False
    End Function

    ' ************************************************************************************

    Public Shared Function CC_IsStatInswgCSpricedAsPict(ByVal oWindow As Window) As Boolean
        ' Purpose:  To determine if an Inswing Casement w/ Hinging - Stationary is Oversized based on BO requirements and thereby priced in the multi-wide screen as a picture.

        If (Not oWindow Is Nothing) Then

            ' Root lookup decides the product type; the size and Hinging checks below use the
            ' passed window.
            Dim oParentWindow As Window
            oParentWindow = oWindow

            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While

            Dim CurrentValueForHinging As String
            Dim IsInswingCS As Boolean = False

            CurrentValueForHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)

            If (CC_IsInswingCasement(oParentWindow)) Then
                IsInswingCS = True
                If IsInswingCS And CurrentValueForHinging = "S" Then
                    ' Either condition is enough, because this uses Or. Width 20 with height 80
                    ' gives True, and width 20 with height 72 gives False.
                    If 24.5 < oWindow.Width Or oWindow.Height > 72 Then
                        Return True
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ' ************************************************************************************

    Public Shared Function CC_IsOversizedAwnPricedAsPicture(ByVal oWindow As Window) As Boolean
        ' Purpose:  To determine if an Awning is Oversized based on BO requirements and thereby priced in the multi-wide screen as a picture.

        If (Not oWindow Is Nothing) Then

            Dim oParentWindow As Window
            oParentWindow = oWindow
            Dim IsInswingAN As Boolean = False

            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While

            Dim CurrentValueForAWOSProduct As String

            ' The Performance answer is read from the root unit, not from the passed window.
            CurrentValueForAWOSProduct = GetQuestionCurrentBackEndValue(oParentWindow, "Performance", "Performance", True)
            Dim CurrentValueForHinging As String
            Dim IsLAT As Boolean = False

            If (CC_IsAwning(oParentWindow)) Then
                IsInswingAN = True
            End If

            If (CC_IsLatitude(oParentWindow)) Then
                IsLAT = True
            End If
            CurrentValueForHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)

            ' Non-CC_IsLatitude awnings outside that performance value qualify for heights in (48,
            ' 72]. The check at 274 then covers the wider (30, 72] band for every
            ' non-CC_IsLatitude awning anyway.
            If (IsInswingAN And Not IsLAT And Not CurrentValueForAWOSProduct = "Impact Missile D - Zone 4") Then

                If (oWindow.Height > 48 And oWindow.Height <= 72) Then

                    Return True

                End If

            End If

            ' Height bands differ by the CC_IsLatitude flag: (30, 72] without it and (48, 72] with
            ' it. Height 40 gives True without the flag and False with it, and height 72 gives
            ' True in both cases.
            If ((IsInswingAN) And Not (IsLAT)) Then

                If (oWindow.Height > 30 And oWindow.Height <= 72) Then

                    Return True

                End If

            ElseIf ((IsInswingAN) And ((IsLAT))) Then

                If (oWindow.Height > 48 And oWindow.Height <= 72) Then

                    Return True

                End If

            End If

        End If

        Return False
    End Function

    ' ************************************************************************************

    Public Shared Function CC_IsOversizedCsPricedAsPicture(ByVal oWindow As Window) As Boolean
        ' Purpose:  To determine if an Casement is Oversized based on AP requirements and thereby priced in the multi-wide screen as a picture.

        If (Not oWindow Is Nothing) Then

            ' Product flags come from the root unit; Width, Height and the Model answer come from
            ' the passed window.
            Dim oParentWindow As Window
            oParentWindow = oWindow

            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            Dim IsCS As Boolean = False
            Dim IsCSB As Boolean = False
            Dim IsAN As Boolean = False

            If (CC_IsCasement(oParentWindow)) Then
                IsCS = True
            End If

            If (CC_IsCasementBay(oParentWindow)) Then
                IsCSB = True
            End If

            If (CC_IsAwning(oParentWindow)) Then
                IsAN = True
            End If

            Dim CurrentValueForHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
            Dim NominalSize As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
            Dim HeritageSeries As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)

            If (IsCS Or IsCSB) Then
                ' Casements and casement bays qualify when width is in (36, 72] and height is at
                ' most 72. For example, 48 x 60 gives True, while 36 x 60 and 48 x 73 give False.
                If (oWindow.Width > 36 And oWindow.Width <= 72 And oWindow.Height <= 72) Then

                    Return True

                End If
            End If
            ' Awnings are tested separately, so a root matching both casement and awning can pass
            ' through either block. Models containing "XL" are excluded from the awning rule.
            If IsAN And Not HeritageSeries.Contains("XL") Then
                ' The first clause has no upper height limit, so width 40 with height 80 gives
                ' True. Width 30 with height 80 gives False, because neither clause holds.
                If (oWindow.Width > 36 And oWindow.Height > 36) _
                Or (oWindow.Height > 36 And oWindow.Height <= 72) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ' ************************************************************************************

    Public Shared Function CC_MultiWideXjmbPricing(ByVal oWindow As Window) As Boolean
        ' Purpose: To determine if there are interlocking windows in an IG and if the window in question is that kind.
        If (Not oWindow Is Nothing) Then

            ' Family and material flags are taken from the root; the multi-wide list is built from
            ' the passed window's own ParentWindowset.
            Dim oParentWindow As Window
            oParentWindow = oWindow

            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While

            Dim bIsDH As Boolean = CC_IsDoubleHung(oParentWindow)
            Dim bIsSH As Boolean = CC_IsSingleHung(oParentWindow)
            Dim bIsDSHT As Boolean = CC_IsDoubleSingleHungTransom(oParentWindow)
            Dim bIsCS As Boolean = CC_IsCasement(oParentWindow)
            Dim bIsAN As Boolean = CC_IsAwning(oParentWindow)
            Dim bIsVinyl As Boolean = CC_IsVinyl(oParentWindow)

            ' Only non-vinyl units of the five listed types build a multi-wide list. All other
            ' roots return False at once.
            If Not bIsVinyl And (bIsDH Or bIsSH Or bIsDSHT Or bIsCS Or bIsAN) Then

                ' More than one window in the multi-wide group means the unit is priced as a
                ' multi-wide assembly. A group of exactly one window falls through to False.
                Dim MultiWide As WindowList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)
                If MultiWide.Count > 1 Then
                    Return True
                End If

            Else
                Return False
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Decides whether a vinyl sliding door sold as a complete unit gets a handle-colour charge.
    ''' The decision splits on the CC_IsWindquest flag, and each branch applies its own colour,
    ''' coating and laminate combinations.
    ''' </summary>
    Public Shared Function CC_PriceVinylSlidingDoorHandleColor(ByVal oWindow As Window) As Boolean
        ' Purpose:   To deterime whether or not we want to price the Vinyl Sliding Door Handle when it is the Complete Unit

        Dim bIsVinyl As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsWindquest As Boolean
        Dim strExtColor As String
        Dim strExtCoating As String
        Dim strIntFin As String
        Dim strHandleColor As String
        Dim strUnitType As String
        If (Not oWindow Is Nothing) Then

            Dim oParentWindow As Window
            oParentWindow = oWindow
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While

            ' All flags and answers are read from the root unit, so calling this on a child window
            ' gives the same result as calling it on its top-level unit.
            bIsVinyl = CC_IsVinyl(oParentWindow)
            bIsSlidingDoor = CC_IsSlidingDoor(oParentWindow)
            bIsWindquest = CC_IsWindquest(oParentWindow)
            strHandleColor = GetQuestionCurrentBackEndValue(oParentWindow, "Hardware-Accessories", "Hardware Color", True)
            strExtColor = GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Color", True)
            strExtCoating = GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Coating", True)
            strIntFin = GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Interior Finish", True)
            strUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)

            ' Non-CC_IsWindquest branch. Any of the clauses below is enough. Examples are a White
            ' handle with a Beige exterior, or the reverse, or a non-"No" coating or a laminate
            ' with any handle except Bright Brass, or one of the listed handle colours.
            If (bIsVinyl And bIsSlidingDoor And Not bIsWindquest And strUnitType = "Complete Unit") Then
                If (strHandleColor = "White" And strExtColor = "Beige") _
                Or (strHandleColor = "Beige" And strExtColor = "White") _
                Or ((strExtCoating <> "No" Or strIntFin <> "No Interior Laminate") And (strHandleColor <> "Bright Brass")) _
                Or strHandleColor = "Antique Brass" Or strHandleColor = "Antique Nickel" Or strHandleColor = "Black" _
                Or strHandleColor = "Rustic Umber" Or strHandleColor = "Satin Nickel" _
                Or strHandleColor = "Brass Interior - Tan Exterior" Or strHandleColor = "Brass Interior - White Exterior" _
                Or strHandleColor = "Brass Interior - Black Exterior" Then
                    Return True
                ElseIf strExtCoating = "No" And strIntFin = "No Interior Laminate" And (strHandleColor = "Brass Interior - Tan Exterior" Or strHandleColor = "Brass Interior - White Exterior") Then
                    Return True
                End If
            ElseIf (bIsVinyl And bIsSlidingDoor And bIsWindquest And strUnitType = "Complete Unit") Then
                ' CC_IsWindquest branch. A coating or an interior laminate triggers the charge
                ' unless the handle is one of the three brass-interior options.
                If (strExtCoating <> "No" Or strIntFin <> "No Interior Laminate") And Not (strHandleColor = "Brass Interior - White Exterior" Or strHandleColor = "Brass Interior - Black Exterior" Or strHandleColor = "Brass Interior - Tan Exterior") Then
                    ' With no coating and no laminate, where an empty Interior Finish also counts
                    ' as none, the charge applies when the handle does not match a White or Beige
                    ' exterior. For example, a Beige handle on a White exterior gives True.
                    Return True
                ElseIf ((strHandleColor <> "White" And strExtColor = "White") Or (strHandleColor <> "Beige" And strExtColor = "Beige")) And strExtCoating = "No" And (strIntFin = "No Interior Laminate" Or strIntFin = "") Then
                    Return True
                End If
            Else
                ' Non-vinyl units, non-sliding doors and unit types other than Complete Unit all
                ' end here.
                Return False

            End If

        End If

        Return False
    End Function
    ' ************************************************************************************

    Public Shared Function CC_ScreenPurchasedFromQuanex(ByVal oWindow As Window) As Boolean

        Dim strUserName As String
        Dim strAssemblyCode As String
        ' Two specific user names always get False before any server or product test.
        If Not oWindow.UserObject.UserName Is Nothing Then

            strUserName = oWindow.UserObject.UserName
            Select Case strUserName

                Case "first.user@company.example"
                    Return False
                Case "second.user@company.example"
                    Return False
            End Select

        End If

        ' Outside the development and test servers the result is False, so True is only possible
        ' on those two servers.
        If Not CC_IsUserOnDevServer(oWindow) And Not CC_IsUserOnTestServer(oWindow) Then
            Return False
        Else

            ' Non-window products give False.
            If Not CC_IsWindow(oWindow) Then
                Return False
            Else

                ' On the standalone component-parts screen, a component product containing "Door"
                ' gives False. Every other window on those servers reaches True.
                If CC_IsStandAloneComponentPartsScreen(oWindow) Then
                    strAssemblyCode = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
                    If strAssemblyCode.Contains("Door") Then
                        Return False
                    End If

                End If

            End If

        End If

        Return True
    End Function

    ' ************************************************************************************

    Public Shared Function CC_PurchasedGrille(ByVal oWindow As Window) As Boolean

        ' Grille application and pattern are read from the root unit, while shape, glass questions
        ' and species use the passed window.
        If (Not oWindow Is Nothing) Then
            Dim oParentWindow As Window
            Dim Species As String

            oParentWindow = oWindow
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While

            ' Only the "Wood Removable" grille application on a rectangular window can qualify.
            If GetGrilleAppBackEndValue(oParentWindow.Grilleapp) = "Wood Removable" Then
                ' Window shape is checked on the passed window, not on the root.
                If (oWindow.Shape = WindowTypes.wtRectangle) Then
                    If oParentWindow.Grillepattern.DisplayName = "Colonial" Or oParentWindow.Grillepattern.DisplayName.Contains("Marginal") _
                    Or oParentWindow.Grillepattern.DisplayName.Contains("Ladder") Then

                        ' Ladder patterns qualify only with a "Single" ladder count. When the
                        ' question or its answer is missing, the count check is skipped rather
                        ' than failing.
                        If oParentWindow.Grillepattern.DisplayName.Contains("Ladder") Then
                            If (Not oWindow.glass(0).Questions("Ladder Count") Is Nothing) Then
                                If (Not oWindow.glass(0).Questions("Ladder Count").CurrentAnswer Is Nothing) Then
                                    Dim strCount As String = oWindow.glass(0).Questions("Ladder Count").CurrentAnswer.DisplayName.ToString
                                    If (strCount <> "Single") Then Return False
                                End If
                            End If
                        End If

                        ' The interior species for the wood-removable grille must be set and must
                        ' not contain "Custom"; an empty species gives False.
                        Species = GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior", True).Species

                        If (Not Species = "") And Not Species.Contains("Custom") Then

                            Return True
                        End If
                    End If

                End If

            End If

        End If
        Return False

    End Function

    ' ************************************************************************************

    Public Shared Function CC_PurchasedInteriorPDL(ByVal oWindow As Window) As Boolean

        ' Runs a chain of gates that must all pass, in order: product eligibility, grille
        ' application, shape, unit type, pattern, bar-tape colour, glazing bead, ladder count,
        ' species, bar sizes, bar profile and grid counts. Failing any gate gives False.
        If (Not oWindow Is Nothing) Then
            Dim CanHaveInteriorPDL As Boolean = False
            Dim oParentWindow As Window
            Dim CurrentValueForHeritageSeries As String
            Dim CurrentValueForExtTrim As String
            Dim CurrentValueForUnitType As String
            Dim SlatSize As String
            Dim SlatSize2 As String
            Dim Species As String
            Dim PLBarTapeColor As String
            Dim PLGlazingBead As String
            Dim PLSlatProfile As String
            Dim NumberWide As Single
            Dim NumberHigh As Single
            oParentWindow = oWindow
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While

            ' The root unit must carry a user object with a user name before any rule is tested.
            If (Not oParentWindow.UserObject Is Nothing) AndAlso (Not oParentWindow.UserObject.UserName Is Nothing) Then

                ' Vinyl units never qualify.
                If Not CC_IsVinyl(oParentWindow) Then

                    ' Casement and awning families need one of the four series flags. The hung,
                    ' slider, sash-kit, pocket and sliding-door families below qualify without a
                    ' series test.
                    If (CC_IsCasement(oParentWindow)) Or (CC_IsAwning(oParentWindow)) Or (CC_IsFrenchCasement(oParentWindow)) _
                    Or (CC_IsCasementAwningPicture(oParentWindow)) Or (CC_IsCasementAwningTransom(oParentWindow)) Or (CC_IsCasementBay(oParentWindow)) _
                     Or (CC_IsCasementBow(oParentWindow)) Then
                        If (CC_IsHeritage(oParentWindow)) Or (CC_IsClassic(oParentWindow)) Or (CC_IsUltra(oParentWindow)) Or (CC_IsVistaLuxe(oParentWindow)) Then
                            CanHaveInteriorPDL = True
                        End If

                    ElseIf (CC_IsDoubleHung(oParentWindow)) Or (CC_IsSingleHung(oParentWindow)) Or (CC_IsDoubleSingleHungStudio(oParentWindow)) _
                        Or (CC_IsDoubleSingleHungTransom(oParentWindow)) Or (CC_IsDoubleHungBay(oParentWindow)) Or (CC_IsSingleHungBay(oParentWindow)) _
                    Or (CC_IsDoubleSlider(oParentWindow)) Or (CC_IsTripleSlider(oParentWindow)) Or (CC_IsSashKit(oParentWindow)) Or (CC_IsPocketWindow(oParentWindow)) Then
                        CanHaveInteriorPDL = True
                    ElseIf (CC_IsSlidingDoor(oParentWindow)) Then
                        CanHaveInteriorPDL = True
                    ElseIf CC_IsExteriorDoor(oParentWindow) Then
                        ' Exterior doors qualify only for two series, with a Wood or Extruded sash
                        ' material, and a model other than "Craftsman".
                        If CC_IsHeritage(oParentWindow) Or CC_IsUltra(oParentWindow) Then
                            CurrentValueForHeritageSeries = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Model", True)
                            CurrentValueForExtTrim = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sash Material", True)
                            If (CurrentValueForExtTrim = "Wood" Or CurrentValueForExtTrim = "Extruded") _
                            And CurrentValueForHeritageSeries <> "Craftsman" Then
                                CanHaveInteriorPDL = True
                            End If
                        End If
                    End If

                    ' After eligibility, the grille must be "Performance Divided Lites" and the
                    ' passed window must be rectangular.
                    If CanHaveInteriorPDL Then
                        If GetGrilleAppBackEndValue(oParentWindow.Grilleapp) = "Performance Divided Lites" Then
                            If (oWindow.Shape = WindowTypes.wtRectangle) Then
                                CurrentValueForUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
                                ' For field-service orders, the Replacement Item answer replaces
                                ' Unit Type, and it must still be "Complete Unit" or "Sash Only".
                                If CC_IsFieldService(oParentWindow) Then
                                    CurrentValueForUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
                                End If
                                If CurrentValueForUnitType = "Complete Unit" Or CurrentValueForUnitType = "Sash Only" Then
                                    If (oParentWindow.Grillepattern.DisplayName = "Colonial") Or oParentWindow.Grillepattern.DisplayName.Contains("Marginal") Then
                                        ' Bar-tape colour comes from the custom-string function
                                        ' and must be "Black"; any other colour ends the check
                                        ' with False.
                                        PLBarTapeColor = CustomString("ReturnPDLBarTapeColor", Nothing, oParentWindow)
                                        If PLBarTapeColor <> "Black" Then
                                            Return False
                                        End If
                                        ' A "Custom" glazing bead gives False.
                                        PLGlazingBead = GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Glazing Bead", True)
                                        If PLGlazingBead = "Custom" Then
                                            Return False
                                        End If
                                        ' A ladder count other than "Single" gives False. A
                                        ' missing question or answer skips the check, as in
                                        ' CC_PurchasedGrille.
                                        If oParentWindow.Grillepattern.DisplayName.Contains("Ladder") Then
                                            If (Not oWindow.glass(0).Questions("Ladder Count") Is Nothing) Then
                                                If (Not oWindow.glass(0).Questions("Ladder Count").CurrentAnswer Is Nothing) Then
                                                    Dim strCount As String = oWindow.glass(0).Questions("Ladder Count").CurrentAnswer.DisplayName.ToString
                                                    If (strCount <> "Single") Then Return False
                                                End If
                                            End If
                                        End If

                                        Species = GetSpeciesFinishColorDescription(oWindow, "Performance Divided Lites", "Interior", True).Species
                                        SlatSize = GetQuestionCurrentBackEndValue(oParentWindow.Grilleapp.Questions("Bar Size"), True)
                                        SlatSize2 = GetQuestionCurrentBackEndValue(oParentWindow.Grilleapp.Questions("Second Bar Size"), True)
                                        PLSlatProfile = GetQuestionCurrentBackEndValue(oParentWindow.Grilleapp.Questions("Bar Profile - Interior"), True)
                                        ' Grid counts start at zero, so a pattern without readable
                                        ' Number Wide and Number High answers fails the "more than
                                        ' one" test at 620.
                                        NumberWide = 0.0
                                        NumberHigh = 0.0
                                        ' For Colonial and Ladder patterns, the grid counts are
                                        ' read from the first glass record's Number Wide and
                                        ' Number High answers.
                                        If oParentWindow.Grillepattern.DisplayName = "Colonial" Or oParentWindow.Grillepattern.DisplayName.Contains("Ladder") Then
                                            If Not oWindow.glass(0) Is Nothing Then
                                                If Not oWindow.glass(0).Questions("Number Wide") Is Nothing Then
                                                    NumberWide = oWindow.glass(0).Questions("Number Wide").CurrentFloatValue
                                                End If
                                                If Not oWindow.glass(0).Questions("Number High") Is Nothing Then
                                                    NumberHigh = oWindow.glass(0).Questions("Number High").CurrentFloatValue
                                                End If
                                            End If
                                        ElseIf oParentWindow.Grillepattern.DisplayName.Contains("Marginal") Then
                                            ' Marginal patterns are given fixed 3 x 3 counts, so
                                            ' they always pass the grid-count test.
                                            NumberWide = 3.0
                                            NumberHigh = 3.0
                                        End If
                                        ' The interior species must be set and must not contain
                                        ' "Custom".
                                        If Not (Species = "" Or Species.Contains("Custom")) Then
                                            ' Needs a first bar size of 7/8", 1 1/8" or 5/8", no
                                            ' second bar size, one of the three listed profiles,
                                            ' and more than one division each way. For example, a
                                            ' Colonial grid 2 wide by 1 high gives False, while 2
                                            ' by 2 gives True.
                                            If (SlatSize = "7/8""" Or SlatSize = "1 1/8""" Or SlatSize = "5/8""") And SlatSize2 = "None" _
                                           And (PLSlatProfile = "Beveled" Or PLSlatProfile = "Ovolo" Or PLSlatProfile = "Square (S4S)") _
                                            AndAlso (NumberWide > 1 And NumberHigh > 1) Then
                                                Return True

                                            End If
                                        End If

                                    End If

                                End If

                            End If

                        End If
                    End If
                End If
            End If

        End If
        Return False

    End Function

    ' ************************************************************************************

#End Region

End Class
