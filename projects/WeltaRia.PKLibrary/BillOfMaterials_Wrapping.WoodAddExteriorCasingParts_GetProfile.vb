' Maps the name of one exterior casing, back band or sill nosing part to the profile code string
' used on the wrapping bill of materials. It reads the Casing-Jambs-Trim answers from the parent
' wrapping of the first window, then scans every window in the order to set three flags. A single
' If/ElseIf chain on the part name then picks the code, adjusted by the orientation, by the
' one-piece back band flag, and by which half of a two-part casing is wanted. Parts it does not
' recognise, and custom parts whose profile number is blank, get "9999". The code indexes
' Windows(0) directly, so common.Windows must hold at least one window.
Imports WeltaRia.VSA
Imports WeltaRia.DataAccess
Imports System.String
Imports System.Math

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary


#Region " Add Exterior Casing"
    ''' <summary>
    ''' Returns a profile code and never Nothing, though the Back Band branch can still return an
    ''' empty string. strOrientation matters only to Standard Brickmould and Ogee Casing, and
    ''' strWhichPart only to Prospect Casing.
    ''' </summary>
    Private Function WoodAddExteriorCasingParts_GetProfile(ByVal strPart As String, ByVal strOrientation As String, ByVal common As AVSACommon, Optional ByVal b1PieceBackBand As Boolean = False, Optional ByVal strWhichPart As String = "") As String

        Dim strReturnProfile As String = ""
        ' All wrapping-level answers are read from the first window's wrapping, so every window in
        ' common is assumed to share those answers.
        Dim w_VSA As VSAWrapping = common.Windows(0).ParentWrapping

        Dim bHeritage_Old_World_Majesta As Boolean = False
        Dim bVistaLuxeFlush As Boolean = False
        Dim bComponents As Boolean = False

        Dim strExteriorCasingAccessories As String = ""
        Dim strApplyCasingAccessories As String = ""
        Dim strBackBand As String = ""
        Dim strBackBevel As String = ""
        Dim strCustomExteriorCasing As String = ""
        Dim strCustomBackBand As String = ""
        Dim strCustomSillNosing As String = ""
        Dim strFlatCasingWidth As String = ""

        ' Back-end values are compared below against exact literals such as "Yes", "No" and
        ' "Custom Back Band". Any other spelling falls through to the default branches.
        strExteriorCasingAccessories = GetQuestionCurrentBackEndValue(w_VSA, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        strBackBand = GetQuestionCurrentBackEndValue(w_VSA, "Casing-Jambs-Trim", "Back Band", True)
        strBackBevel = GetQuestionCurrentBackEndValue(w_VSA, "Casing-Jambs-Trim", "Back Bevel", True)
        strFlatCasingWidth = GetQuestionCurrentBackEndValue(w_VSA, "Casing-Jambs-Trim", "Flat Casing Width", True)
        strApplyCasingAccessories = GetQuestionCurrentBackEndValue(w_VSA, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True)
        ' The custom profile numbers are upper-cased, so a custom back band, casing or sill nosing
        ' code always comes back in upper case whatever was typed.
        strCustomExteriorCasing = GetQuestionCurrentStringValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Custom Exterior Casing Profile#", True).ToUpper
        strCustomBackBand = GetQuestionCurrentStringValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Custom Back Band Profile#", True).ToUpper
        strCustomSillNosing = GetQuestionCurrentStringValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Custom Sill Nosing Profile#", True).ToUpper

        ' The flag becomes True if any Heritage Series window has a Magnum, Old World Classic or
        ' Majesta model, and it is never reset. One such window in a mixed order therefore
        ' switches every sill nosing choice to the Heritage codes.
        For Each window As Window In common.Windows
            Dim strHeritageSeriesModel As String = GetQuestionCurrentBackEndValue(window, "Unit", "Model", True)
            If window.SeriesName = "Heritage Series" Then
                If strHeritageSeriesModel.Contains("Magnum") Or strHeritageSeriesModel.Contains("Old World Classic") Or strHeritageSeriesModel.Contains("Majesta") Then
                    bHeritage_Old_World_Majesta = True
                End If
            End If
        Next

        For Each window As Window In common.Windows
            Dim strVistaluxeSeriesModel As String = GetQuestionCurrentBackEndValue(window, "Unit", "Frame Style", True)
            If window.SeriesName = "VistaLuxe Collection" And CC_IsComplementaryProducts(window) = False Then
                ' VB gives And higher precedence than Or, so this reads as (Accent and not Plus
                ' and not 2.0) or Flush. A frame style containing "Flush" sets the flag even if it
                ' also contains "Plus".
                If strVistaluxeSeriesModel.Contains("Accent") And strVistaluxeSeriesModel.Contains("Plus") = False And strVistaluxeSeriesModel.Contains("2.0") = False Or strVistaluxeSeriesModel.Contains("Flush") Then
                    bVistaLuxeFlush = True
                End If
            End If
        Next

        ' One component part kit anywhere in the order is enough to stop every BU replacement code
        ' further down.
        For Each window As Window In common.Windows
            If CC_IsComponentPartKit(window) = True Then
                bComponents = True
            End If
        Next

        ' This Contains test is checked before the exact-match branches. Any part name that
        ' includes either phrase gets "2824", whatever else the name says.
        If strPart.Contains("Special Width Flat Casing") Or strPart.Contains("Specify Flat Casing Width per Side") Then
            strReturnProfile = "2824"
        ElseIf strPart = "Back Band" Then
            ' A blank custom back band number becomes "9999". A non-custom answer on a series
            ' other than Heritage or Ultra matches no branch and returns the empty string.
            If strBackBand = "Custom Back Band" Then
                strReturnProfile = strCustomBackBand
                If strReturnProfile = "" Then
                    strReturnProfile = "9999"
                End If
            ElseIf common.Windows(0).SeriesName = "Heritage Series" Then
                strReturnProfile = "2828"
            ElseIf common.Windows(0).SeriesName = "Ultra Series" Then
                If strBackBand = "Yes, Narrow (BU905)" Then
                    strReturnProfile = "BU905"
                Else
                    strReturnProfile = "B823"
                End If
            End If
        ElseIf strPart = "Standard Brickmould" Then
            ' Only the jamb sides of a bay or bow without a "Yes" back band can get an angled
            ' profile. The head, the sill, and sides with a back band skip straight to the bevel
            ' choice below.
            If (strOrientation = "LeftSide" Or strOrientation = "RightSide") And strBackBand <> "Yes" Then

                If common.Windows(0).ProductConfiguration = CommonEnumerations.ProductConfigurations.BayBow Or common.Windows(0).ProductConfiguration = CommonEnumerations.ProductConfigurations.BowArgon Then
                    Dim intSides As Integer = CSSharedFunctions.BB_ReturnNumberOfSides(common.Windows(0).ParentWindowset)
                    Dim dblAngleDeflection As Single = CommonConstants.BB_GetAngleofDeflection(common.Windows(0).ParentWindowset, False)
                    Dim bIsWalkOut As Boolean = CSSharedFunctions.BB_ReturnIsWalkOut(common.Windows(0).ParentWindowset)

                    ' Walk-out units and 90 degree deflections keep the ordinary brickmould. For
                    ' example, a BayBow with 5 sides at a 45 degree deflection that is not a
                    ' walk-out gets "2010".
                    If bIsWalkOut = False And dblAngleDeflection <> 90 Then
                        If common.Windows(0).ProductConfiguration = CommonEnumerations.ProductConfigurations.BayBow And (intSides = 3 Or intSides = 4) Then
                            strReturnProfile = "2008"
                        ElseIf common.Windows(0).ProductConfiguration = CommonEnumerations.ProductConfigurations.BayBow And (intSides = 5 Or intSides = 6) Then
                            strReturnProfile = "2010"
                        ElseIf common.Windows(0).ProductConfiguration = CommonEnumerations.ProductConfigurations.BayBow And intSides = 7 Or common.Windows(0).ProductConfiguration = CommonEnumerations.ProductConfigurations.BowArgon Then
                            strReturnProfile = "2012"
                        End If
                    End If
                End If

            End If
            ' This fallback also covers the bay or bow paths that left the result empty, so
            ' Standard Brickmould always ends with some code.
            If strReturnProfile = "" Then
                If strBackBevel = "Yes" Then
                    strReturnProfile = "2803"
                Else
                    strReturnProfile = "2802"
                End If
            End If
        ElseIf strPart = "1 15/16"" Flat Casing" Then
            ' b1PieceBackBand selects the one-piece back band variant of the same casing. When it
            ' is False, this part shares "2802" with plain Standard Brickmould.
            If b1PieceBackBand = True Then
                strReturnProfile = "2836"
            Else
                strReturnProfile = "2802"
            End If
        ElseIf strPart = "3 1/2"" Brickmould" Then
            If b1PieceBackBand = True Then
                strReturnProfile = "2832"
            Else
                strReturnProfile = "2825"
            End If
        ElseIf strPart = "3 1/2"" Flat Casing" Then
            If b1PieceBackBand = True Then
                strReturnProfile = "2831"
            Else
                strReturnProfile = "2825"
            End If
        ElseIf strPart = "4"" Flat Casing" Then
            strReturnProfile = "2824"
        ElseIf strPart = "5 1/2"" Flat Casing" Then
            strReturnProfile = "2824"
        ElseIf strPart = "2"" Beaded Casing" Then
            strReturnProfile = "2027"
        ElseIf strPart = "3 1/2"" Beaded Casing" Then
            strReturnProfile = "2029"
        ElseIf strPart = "Prospect Casing" Then
            ' With no strWhichPart the combined code "2114+2115" is returned. "PartA" or "PartB"
            ' narrows it to one half, and any other value keeps the combined code.
            strReturnProfile = "2114+2115"
            If strWhichPart = "PartA" Then strReturnProfile = "2114"
            If strWhichPart = "PartB" Then strReturnProfile = "2115"
        ElseIf strPart = "Standard Sill Nosing" Then
            ' Each of these three sill nosings has a Heritage code and a default code, chosen only
            ' by the order-wide Heritage flag.
            If bHeritage_Old_World_Majesta = True Then
                strReturnProfile = "2854"
            Else
                strReturnProfile = "2857"
            End If
        ElseIf strPart = "2"" Projected Sill Nosing" Then
            If bHeritage_Old_World_Majesta = True Then
                strReturnProfile = "2855"
            Else
                strReturnProfile = "2858"
            End If
        ElseIf strPart = "2"" x 2"" Sill Nosing" Then
            If bHeritage_Old_World_Majesta = True Then
                strReturnProfile = "2373"
            Else
                strReturnProfile = "2860"
            End If
        ElseIf strPart = "1 5/8"" Brickmould (BU900)" Then
            strReturnProfile = "BU900"
        ElseIf strPart = "2"" Mitered Flat Casing (B860/BU924)" Then
            strReturnProfile = "B860"
            ' The BU code is used whenever accessories are applied with an answer other than "No"
            ' or "Component Back-Order" and the order has no component kit. For example, "Yes"
            ' with no kit gives "BU924", while "No" keeps "B860". The same test repeats in the
            ' branches below.
            If Not strApplyCasingAccessories = "No" And Not strApplyCasingAccessories = "Component Back-Order" And bComponents = False Then
                strReturnProfile = "BU924"
            End If
        ElseIf strPart = "2"" Standard Brickmould (B820/BU919)" Then
            strReturnProfile = "B820"
            If Not strApplyCasingAccessories = "No" And Not strApplyCasingAccessories = "Component Back-Order" And bComponents = False Then
                strReturnProfile = "BU919"
            End If
        ElseIf strPart = "3"" Flat Trim (BU944)" Then
            strReturnProfile = "BU944"
        ElseIf strPart = "3 1/2"" Brickmould (B821/BU920)" Then
            strReturnProfile = "B821"
            If Not strApplyCasingAccessories = "No" And Not strApplyCasingAccessories = "Component Back-Order" And bComponents = False Then
                strReturnProfile = "BU920"
            End If

        ElseIf strPart = "3 1/2"" Flat Casing (B822/BU921)" Then
            ' This branch and the Mitered Flat Casing branch below give identical results: B843 or
            ' BU922 with a one-piece back band, and B822 or BU921 without one.
            If b1PieceBackBand = True Then
                strReturnProfile = "B843"
                If Not strApplyCasingAccessories = "No" And Not strApplyCasingAccessories = "Component Back-Order" And bComponents = False Then
                    strReturnProfile = "BU922"
                End If
            Else
                strReturnProfile = "B822"
                If Not strApplyCasingAccessories = "No" And Not strApplyCasingAccessories = "Component Back-Order" And bComponents = False Then
                    strReturnProfile = "BU921"
                End If
            End If
        ElseIf strPart = "3 1/2"" Mitered Flat Casing (Profile Varies)" Then
            If b1PieceBackBand = True Then
                strReturnProfile = "B843"
                If Not strApplyCasingAccessories = "No" And Not strApplyCasingAccessories = "Component Back-Order" And bComponents = False Then
                    strReturnProfile = "BU922"
                End If
            Else
                strReturnProfile = "B822"
                If Not strApplyCasingAccessories = "No" And Not strApplyCasingAccessories = "Component Back-Order" And bComponents = False Then
                    strReturnProfile = "BU921"
                End If
            End If
        ElseIf strPart = "3 1/2"" Beaded Casing (BU917)" Then
            strReturnProfile = "BU917"
        ElseIf strPart = "Bull Nose Casing (BU865/BU929)" Then
            strReturnProfile = "BU865"
            If Not strApplyCasingAccessories = "No" And Not strApplyCasingAccessories = "Component Back-Order" And bComponents = False Then
                strReturnProfile = "BU929"
            End If
        ElseIf strPart = "Historic Casing (BU866/BU942)" Then
            strReturnProfile = "BU866"
            If Not strApplyCasingAccessories = "No" And Not strApplyCasingAccessories = "Component Back-Order" And bComponents = False Then
                strReturnProfile = "BU942"
            End If
        ElseIf strPart = "Pavilion Casing (BU864)" Then
            strReturnProfile = "BU864"
        ElseIf strPart = "Ogee Casing (B842)" Then
            ' Only "Sill" and "Head" get the H variant, and every other orientation, including an
            ' empty one, gets the S variant.
            If strOrientation = "Sill" Or strOrientation = "Head" Then
                strReturnProfile = "B842H"
            Else
                strReturnProfile = "B842S"
            End If
        ElseIf strPart = "Stucco Casing (B8329)" Then
            strReturnProfile = "B8329"
        ElseIf strPart = "2"" Offset Frame Adapter (BU374)" Then
            strReturnProfile = "BU374"
        ElseIf strPart = "1 5/8"" Sill Nosing (B8309)" Then
            strReturnProfile = "B8309"
        ElseIf strPart = "2 1/8"" Sill Nosing (B8310)" Then
            strReturnProfile = "B8310"
        ElseIf strPart = "Historic 2"" x 2"" Sill Nosing (B8321)" Then
            strReturnProfile = "B8321"
        ElseIf strPart = "3 1/2"" Sill Nosing (BU893/BU894)" Then
            ' Only "BU893" is returned here, even though the part name lists two codes.
            strReturnProfile = "BU893"
        ElseIf strPart = "Sill Drip (BU806)" Then
            strReturnProfile = "BU806"
        ElseIf strPart = "Standard Sill Nosing (BU824)" Then
            strReturnProfile = "BU824"
        ElseIf strPart = "Stucco Nosing (B8330)" Then
            strReturnProfile = "B8330"
        ElseIf strPart = "5 3/16"" Extended Sill Nosing (B8332)" Then
            strReturnProfile = "B8332"
        ElseIf strPart = "2"" Offset Frame Adapter (BU375)" Then
            strReturnProfile = "BU375"
        ElseIf strPart = "Flat Casing (BU911)" Then
            strReturnProfile = "BU911"
        ElseIf strPart = "Flat Casing (BU916)" Then
            strReturnProfile = "BU916"
        ElseIf strPart = "Stucco Return (BU910)" Then
            strReturnProfile = "BU910"
        ElseIf strPart = "Accessory Groove Filler (BU825)" Then
            strReturnProfile = "BU825"
        ElseIf strPart = "Accessory Groove Filler (BU940/BU941)" Then
            ' "BU941" is the default, and it is replaced by "BU940" when any qualifying VistaLuxe
            ' accent or flush frame was found in the order.
            strReturnProfile = "BU941"
            If bVistaLuxeFlush = True Then
                strReturnProfile = "BU940"
            End If
        ElseIf strPart = "Custom Casing" Then
            ' The custom casing number comes from the question answer rather than a fixed code,
            ' and a blank answer falls back to "9999", as it does for custom back band and sill
            ' nosing.
            strReturnProfile = strCustomExteriorCasing
            If strReturnProfile = "" Then
                strReturnProfile = "9999"
            End If
        ElseIf strPart = "Custom Sill Nosing" Then
            strReturnProfile = strCustomSillNosing
            If strReturnProfile = "" Then
                strReturnProfile = "9999"
            End If
        Else
            ' Any part name not matched above, including small differences in spacing or quotation
            ' marks, gets "9999".
            strReturnProfile = "9999"
        End If
        Return strReturnProfile
    End Function
#End Region


End Class
