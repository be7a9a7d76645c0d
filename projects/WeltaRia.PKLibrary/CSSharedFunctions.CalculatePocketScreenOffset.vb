' Derives screen-related values for a window from its question answers, custom values and
' data-table lookups. For pleated retractable screens on folding doors or windows it reads a
' pocket offset from a dimension table keyed by extension jamb thickness, a type column and the
' screen width. A part's default manufacturing location is taken from its item-master branch name
' and reduced to one of three fixed names. The 15-character screen part number is built by
' appending segments in a fixed order and is then checked for length. The functions share no
' state; each reads what it needs from the window it is given.
Imports System.Runtime.InteropServices

Imports [Interface]
Imports WeltaRia.Common

Imports ZALDETIA.Parts.Screen
Imports ZALDETIA.Parts.Screen.Models

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns 0 unless all of these hold: the unit is a folding door or window, the mounting
    ''' location is "Extension Jamb with Pocket", and the pleated screen type maps to a table
    ''' column. Only then is the value looked up in the pocket-add table, keyed by jamb thickness,
    ''' that column and the relevant screen width.
    ''' </summary>
    Private Shared Function CalculatePocketScreenOffset(oWindow As Window, strReturnLeftOrRight As String) As Single
        Dim sngReturnedOffset As Single = 0
        Dim strPleatedScreenType As String
        Dim strScreenMountingLocation As String
        Dim strDimAttrColumn As String
        Dim eReturnCode As WeltaRia.Data.PricingReturnCodes
        If CC_IsFoldingDoorOrWindow(oWindow) = True Then
            Dim sngFDScreenOSMW As Single
            Dim strPartAMeasurement As String
            Dim strScreenOperation As String
            Dim sngXJBType As Single
            strScreenMountingLocation = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Mounting Location", True)
            strPleatedScreenType = CustomString("ReturnPleatedRetractableSlidingScreenType", oWindow.ParentCommon, oWindow)
            ' An empty column marks a screen type with no pocket table, and the check below then
            ' skips the lookup, so the result stays 0.
            strDimAttrColumn = ""
            If strPleatedScreenType = "Brio T-Kit" Or strPleatedScreenType = "Brio L-Kit" Then
                strDimAttrColumn = "30"
            ElseIf strPleatedScreenType = "Genius ZigZag" Then
                strDimAttrColumn = "47"
            End If

            If strScreenMountingLocation = "Extension Jamb with Pocket" And Not strDimAttrColumn = "" Then
                strScreenOperation = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Operation", True)
                ' The typical extension jamb thickness is fetched through library function 1028.
                ' Its ToString text is placed inside the table name, so a thickness of 0.75
                ' selects the table ending in "(0.75)".
                sngXJBType = CSng(oWindow.LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss"))

                ' With two screens, each side is looked up with its own width. A side argument
                ' other than "Left" or "Right" leaves the offset at 0.
                If strScreenOperation = "Double" Then 'There are two screens
                    If strReturnLeftOrRight = "Left" Then
                        sngFDScreenOSMW = CustomValue("ReturnFDLeftScreenOSMW", oWindow.ParentCommon, oWindow)
                        strPartAMeasurement = oWindow.DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen - Pocket Add From XJB w/ Pocket SO (" & sngXJBType.ToString & ")", strDimAttrColumn, sngFDScreenOSMW, 0, eReturnCode)
                        ' Only numeric lookup text is converted; anything else leaves the offset
                        ' at 0. eReturnCode is passed to the lookup but not read here.
                        If IsNumeric(strPartAMeasurement) = True Then
                            sngReturnedOffset = CSng(strPartAMeasurement)
                        End If
                    ElseIf strReturnLeftOrRight = "Right" Then
                        sngFDScreenOSMW = CustomValue("ReturnFDRightScreenOSMW", oWindow.ParentCommon, oWindow)
                        strPartAMeasurement = oWindow.DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen - Pocket Add From XJB w/ Pocket SO (" & sngXJBType.ToString & ")", strDimAttrColumn, sngFDScreenOSMW, 0, eReturnCode)
                        If IsNumeric(strPartAMeasurement) = True Then
                            sngReturnedOffset = CSng(strPartAMeasurement)
                        End If
                    End If
                ElseIf (strScreenOperation = "Single (Retracts Left)" And strReturnLeftOrRight = "Left") Or (strScreenOperation = "Single (Retracts Right)" And strReturnLeftOrRight = "Right") Then
                    ' A single screen gets an offset only on the side it retracts toward, using
                    ' the overall screen width. For example, "Single (Retracts Left)" with "Right"
                    ' returns 0.
                    sngFDScreenOSMW = CustomValue("ReturnScreenOSMW", oWindow.ParentCommon, oWindow)
                    strPartAMeasurement = oWindow.DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen - Pocket Add From XJB w/ Pocket SO (" & sngXJBType.ToString & ")", strDimAttrColumn, sngFDScreenOSMW, 0, eReturnCode)
                    If IsNumeric(strPartAMeasurement) = True Then
                        sngReturnedOffset = CSng(strPartAMeasurement)
                    End If
                End If
            End If
        End If
        Return sngReturnedOffset
    End Function

    ''' <summary>
    ''' A part number of "CustomSpecialOrderPart" skips the item-master lookup and falls through to
    ''' "Unknown". Otherwise the branch name of the first non-Nothing row is mapped by substring,
    ''' and the tests run in order, so a name containing both the first and third names returns the
    ''' first.
    ''' </summary>
    Public Shared Function GetPartDefaultManufacturingLocation(ByVal ocommon As VSACommon, ByVal oWindow As Window, ByVal strPartNumber As String) As String
        Dim strDefaultLocation As String = ""
        If strPartNumber <> "CustomSpecialOrderPart" Then
            Dim tempTable As DataTable = BOM_GetItemLocationsFromItemMasters(oWindow.LibraryObject, strPartNumber, _
                                                                                  True)
            If tempTable IsNot Nothing AndAlso tempTable.Rows.Count > 0 Then
                For Each tempRow As DataRow In tempTable.Rows
                    If tempRow IsNot Nothing Then
                        ' A missing ParentBranchName column or a DBNull value stops the search
                        ' with an empty location, which maps to "Unknown" even if later rows have
                        ' a name.
                        If tempTable.Columns("ParentBranchName") Is Nothing OrElse IsDBNull(tempRow("ParentBranchName")) Then Exit For
                        strDefaultLocation = CType(tempRow("ParentBranchName"), String)
                        ' Jumps past the loop as soon as one usable row is found, so later rows
                        ' are ignored.
                        GoTo ExitFor
                    End If
                Next
            End If
        End If
ExitFor:
        If strDefaultLocation.Contains("Bradedor") Then
            Return "Bradedor"
        ElseIf strDefaultLocation.Contains("Manawa") Then
            Return "Manawa"
        ElseIf strDefaultLocation.Contains("Fort Collins") Then
            Return "Fort Collins"
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Appends, in order: product code, width, height, the "Screen Color" attribute of table 231,
    ''' cross bar height or "///", and the "Mesh Type" attribute. The product-type, series and
    ''' tree-name values worked out first only decide the screen kind, which in turn picks the color
    ''' and mesh keys.
    ''' </summary>
    Private Shared Function Get15DigitScreenPartNumber(oCommon As VSACommon, oWindow As Window, WhichScreen As String) As String
        Dim blnMondoScreen As Boolean
        Dim blnWrapScreen As Boolean
        Dim blnPictureSlider As Boolean
        Dim blnIsVinylWindow As Boolean
        Dim blnIsScreenCoatedInManawa As Boolean
        Dim blnIsStandAloneComponentPartsScreen As Boolean
        Dim sngScreenOSMW As Single
        Dim sngScreenOSMH As Single
        Dim sngScreenOSCB As Single
        Dim strScreenType As String
        Dim strCrossBarLocation As String
        Dim strSpecialCrossBarLocation As String
        Dim SeriesName As String
        Dim strStandAloneComponentProduct As String
        Dim strColor As String
        Dim strScreenProductType As String
        Dim strProductTreeWindowType As String
        Dim strScreenFrameMaterial As String
        Dim strScreenMeshType As String
        Dim strScreenKind As String
        Dim strMeshType As String
        Dim blnUsesMesh As Boolean

        Get15DigitScreenPartNumber = "-"
        strScreenProductType = oWindow.ProductType.ToString
        SeriesName = oWindow.SeriesName.ToString
        strScreenType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen")
        strScreenMeshType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Mesh Type")
        strColor = CustomString("ReturnScreenColor", Nothing, oWindow)
        blnPictureSlider = CC_IsPictureSlider(oWindow)
        blnIsVinylWindow = CC_IsVinyl(oWindow)
        strProductTreeWindowType = CustomString("ReturnProductTreeName", Nothing, oWindow)
        strScreenFrameMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Material")
        blnIsStandAloneComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(oWindow)
        strCrossBarLocation = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Cross Bar Location")
        strSpecialCrossBarLocation = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Special Cross Bar Location")

        blnMondoScreen = False
        If strCrossBarLocation.Contains("Custom") Then
            blnMondoScreen = True
        End If

        ' For a stand-alone component-parts screen, the component product answer replaces the
        ' product type and tree name, and the component series replaces the series. A Hopper
        ' component becomes "Basement", and Casement or Awning components are reduced to those
        ' plain tree names.
        If blnIsStandAloneComponentPartsScreen = True Then
            strStandAloneComponentProduct = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product")
            strScreenProductType = strStandAloneComponentProduct
            strProductTreeWindowType = strStandAloneComponentProduct
            SeriesName = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series")
            If strStandAloneComponentProduct.Contains("Picture Slider") Then
                blnPictureSlider = True
            ElseIf strStandAloneComponentProduct.Contains("Hopper") Then
                strScreenProductType = "Basement"
            End If
            If strStandAloneComponentProduct.Contains("Casement") Then
                strProductTreeWindowType = "Casement"
            ElseIf strStandAloneComponentProduct.Contains("Awning") Then
                strProductTreeWindowType = "Awning"
            End If
        End If

        ' A picture slider overrides every other product type. A vinyl Hopper is treated as
        ' "Basement", as the component case above already does.
        If blnPictureSlider = True Then
            strScreenProductType = "PictureSlider"
        ElseIf strScreenProductType = "Hopper" And blnIsVinylWindow = True Then
            strScreenProductType = "Basement"
        End If

        Get15DigitScreenPartNumber = GetScreenProductCode(oCommon, oWindow, WhichScreen)

        sngScreenOSMW = CustomValue("ReturnScreenOSMW", oCommon, oWindow)
        ' Width is appended before height. The order is part of the part-number layout, so
        ' swapping these calls would change every number produced.
        Get15DigitScreenPartNumber = Get15DigitScreenPartNumber & ReturnScreenDimensions(oWindow, sngScreenOSMW)

        sngScreenOSMH = CustomValue("ReturnScreenOSMH", oCommon, oWindow)
        Get15DigitScreenPartNumber = Get15DigitScreenPartNumber & ReturnScreenDimensions(oWindow, sngScreenOSMH)

        ' For wrap screens, the screen or component product text replaces the color as the
        ' attribute key. The component check runs second, so it wins when both contain "Wrap
        ' Screen".
        If strScreenType.Contains("Wrap Screen") Then
            strColor = strScreenType
        End If
        If blnIsStandAloneComponentPartsScreen = True Then
            strStandAloneComponentProduct = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product")
            If strStandAloneComponentProduct.Contains("Wrap Screen") Then
                strColor = strStandAloneComponentProduct
            End If
        End If

        ' From here, strCrossBarLocation holds the key for the "Screen Color" attribute, not the
        ' cross bar answer read earlier.
        strCrossBarLocation = strColor 'Initializing cross bar location to wrap screen color

        ' Starts as "Window Screen" and changes only for the one named series: sliding-door
        ' product types become "Door Screen", and Casement or Awning tree names become
        ' "Casement/Awning Screen".
        strScreenKind = "Window Screen"
        If SeriesName = "Latitude Series" And strScreenProductType.Contains("SlidingDoor") Then
            strScreenKind = "Door Screen"
        ElseIf SeriesName = "Latitude Series" And (strProductTreeWindowType = "Casement" Or strProductTreeWindowType = "Awning") Then
            strScreenKind = "Casement/Awning Screen"
        End If

        blnIsScreenCoatedInManawa = CC_IsScreenCoatedInManawa(oWindow)

        ' When the screen is coated at that location, the color key is replaced. Window kinds use
        ' "Custom", and door screens use "White" for the three listed colors and "Beige" for any
        ' other color.
        If blnIsScreenCoatedInManawa = True Then
            If strScreenKind = "Window Screen" Or strScreenKind = "Casement/Awning Screen" Then
                'All windows have custom crossbar locations
                strCrossBarLocation = "Custom"
            ElseIf strScreenKind = "Door Screen" Then
                If strColor = "Abalone" Or strColor = "Alabaster" Or strColor = "Natural Cotton" Then
                    strCrossBarLocation = "White"
                Else
                    'If Atrium color is white or almond, then select Beige
                    strCrossBarLocation = "Beige"
                End If
            Else
                'Any other screen type would have custom crossbar
                strCrossBarLocation = "Custom"
            End If
        End If

        Get15DigitScreenPartNumber = Get15DigitScreenPartNumber & CommonConstants.PK_LookupAttribute(oWindow, "231", "Screen Color", strCrossBarLocation, "-")

        sngScreenOSCB = CustomValue("ReturnScreenXBar", oCommon, oWindow)                    ' Used for Screen Cross Bar Height
        ' Only a cross bar height strictly between 0 and 999 is encoded. A height of 0, a negative
        ' height or 999 itself writes "///" instead.
        If sngScreenOSCB > 0 And sngScreenOSCB < 999 Then
            Get15DigitScreenPartNumber = Get15DigitScreenPartNumber & ReturnScreenDimensions(oWindow, sngScreenOSCB)
        Else ' Cross bar is set to none
            Get15DigitScreenPartNumber = Get15DigitScreenPartNumber & "///"
        End If

        blnUsesMesh = True
        ' An unanswered mesh question falls back to the default fiberglass mesh value before the
        ' attribute lookup.
        If strScreenMeshType = "" Then 'Screen mesh type is not yet set, so make it fiberglass
            strScreenMeshType = "BetterVue Fiberglass"
        End If

        strMeshType = strScreenMeshType

        ' Coated window and casement/awning screens use the "No Mesh" key, while door screens keep
        ' their mesh type.
        If blnIsScreenCoatedInManawa = True AndAlso (strScreenKind = "Window Screen" Or strScreenKind = "Casement/Awning Screen") Then
            blnUsesMesh = False
        End If

        If blnUsesMesh = False Then
            strMeshType = "No Mesh"
        End If

        Get15DigitScreenPartNumber = Get15DigitScreenPartNumber & CommonConstants.PK_LookupAttribute(oWindow, "231", "Mesh Type", strMeshType, "-")

        ' Any other length keeps the built text and appends the error marker, so a 14-character
        ' result reaches the caller as those 14 characters followed by the marker.
        If Get15DigitScreenPartNumber.Length <> 15 Then
            Get15DigitScreenPartNumber = Get15DigitScreenPartNumber & "**ErrorInPK200Get15DigitScreenPartNumber**"
        End If

        Return Get15DigitScreenPartNumber

    End Function
End Class
