' Prices the mixed-colour surcharge for one window or door unit by reading its finish and colour
' answers, filling gaps with fallback values, and deciding whether the exterior and interior
' finishes mix. Every charge uses the same pricing attribute and price book. The exterior charge
' is held in one running value that each matching rule overwrites, so the last rule that matches
' sets it. The interior decision is kept as a flag that adds a second charge at the end.
Option Explicit On

Imports WeltaRia.CommonLibrary
Imports WeltaRia.DataAccessInterface
Imports WeltaRia.Interface
Imports WeltaRia.ClassLibrary
Imports WeltaRia.WindowClassLibrary

Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary

#Region "MIXED COLOR CHARGE"

    '*** Description: Specific colors (not exposed in the catalog) that do not match the component/part they are to be applied to 
    '***              will be charged.  The user must click the Details Question "Match All Exterior Colors" in order to see the field 
    '***              for the color the part is to be changed to. If the colors of the sash and the frame are different, the 
    '***              system will use the Exterior Sash Finish to compare with the other finish component types.

    Private Function MixedColorPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        ' Holds the exterior charge; later rules assign to it rather than add, so a later match
        ' replaces an earlier one.
        Dim fltTemp As Single = 0.0
        ' Holds the interior charge, which stays 0 unless the interior mix flag is set, and is
        ' added to the exterior charge before returning.
        Dim fltTemp2 As Single = 0.0
        Dim iPriceBookID As Integer
        ' Finish and colour answers are read from the topmost parent, while Model, Sash Material
        ' and Panel Style are read from oWindow itself.
        Dim oTemplate As Window = oWindow

        'Added this line because oWindow is not always the window
        Do While oTemplate.ParentWindow IsNot Nothing
            oTemplate = oTemplate.ParentWindow
        Loop

        ' The price book comes from oWindow, not from the topmost parent.
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        Dim strExtCasFin, strExtMarCovFin, strExtSasFin As String
        Dim strIntCasFin, strIntSasFin As String
        Dim strExtFraFin, strIntFraFin As String
        Dim strIntCasChaCol As String
        Dim strExtCasChaCol, strExtMarCovChaCol, strExtSasChaCol As String
        Dim strExtFraChaCol, strIntFraChaCol, strIntSasChaCol As String
        Dim strExtColor, strIntColor As String
        Dim strSash, strSashMatl, strExtMatchColors, strIntMatchColors As String
        Dim fltMullionCount As Single
        Dim strExtCasItem As String
        Dim strMatchColor As String
        Dim strParentModel As String
        Dim strPanelStyle As String

        ' An unanswered question gives an empty string here, which the fallback rules below fill
        ' in.
        strExtCasFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Exterior Finish Type", True, "")
        strExtFraFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Exterior Frame Finish", True, "")
        strExtSasFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Exterior Sash Finish", True, "")
        strExtCasChaCol = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Exterior Casing Finish", True, "")
        strExtMarCovFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Exterior Margin Cover Finish", True, "")
        strParentModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        strSashMatl = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        strExtMatchColors = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Match All Exterior Colors", True, "")
        strExtColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Exterior Color", True, "")
        strExtFraChaCol = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Exterior Frame Color", True, "")
        strExtSasChaCol = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Exterior Sash Color", True, "")
        strExtCasItem = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Exterior Casing/Accessories Color", True, "")
        strExtMarCovChaCol = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Exterior Margin Cover Color", True, "")
        strPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
        strIntFraFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Interior Frame Finish", True, "")
        strIntSasFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Interior Sash Finish", True, "")
        strIntCasFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Extension Jamb Finish", True, "")
        strIntCasChaCol = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Extension Jamb Color", True, "")
        strIntMatchColors = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Match All Interior Colors", True, "")
        strIntColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Interior Color", True, "")
        strIntFraChaCol = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Interior Frame Color", True, "")
        strIntSasChaCol = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTemplate, "Species-Finish-Color", "Interior Sash Color", True, "")
        ' The interior mix decision is kept as the text "True" or "False" and turned back into a
        ' Boolean with CBool before the interior charge.
        strMatchColor = CStr(False)
        ' Every price lookup in this function passes this same fixed key.
        strSash = "Yes"
        ' The panel count defaults to 1, so a unit with no windowset or no "Number of Panels Wide"
        ' answer is charged once.
        fltMullionCount = 1

        Dim bExtDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oTemplate)
        Dim bPivotDoor As Boolean = False
        ' A pivot door only counts here when it is not a VistaLuxe AL unit.
        If ((CSSharedFunctions.CC_IsPivotDoor(oTemplate)) And (CSSharedFunctions.CC_IsVistaLuxeAL(oTemplate) = False)) Then
            bPivotDoor = True
        End If
        Dim bFoldingDoorOrWindow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oTemplate)
        Dim bSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(oTemplate)
        Dim bDirectSet As Boolean = CSSharedFunctions.CC_IsDirectSet(oTemplate)
        Dim bDoor As Boolean = CSSharedFunctions.CC_IsDoor(oTemplate)
        Dim bFrenchCasement As Boolean = CSSharedFunctions.CC_IsFrenchCasement(oTemplate)
        Dim bInswingFrenchCasement As Boolean = CSSharedFunctions.CC_IsInswingFrenchCasement(oTemplate)
        Dim bMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(oTemplate)
        Dim bCornerSection As Boolean = CSSharedFunctions.CC_IsCornerSection(oTemplate)
        Dim bComplete As Boolean = CSSharedFunctions.CC_IsCompleteUnit(oTemplate)

        ' An exterior door corner section leaves before any lookup, so the function returns
        ' Single's default value of 0.
        If bExtDoor And bCornerSection Then
            Exit Function
        End If

        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                fltMullionCount = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        Dim oGrilleApp As AGrilleApp = oWindow.Grilleapp

        ' A missing frame or sash finish falls back to the overall exterior finish type, and a
        ' missing frame or sash colour falls back to the overall exterior colour, so the
        ' comparisons below see a value.
        If strExtFraFin = "" Then strExtFraFin = strExtCasFin
        If strExtSasFin = "" Then strExtSasFin = strExtCasFin
        If strExtFraChaCol = "" Then strExtFraChaCol = strExtColor
        If strExtSasChaCol = "" Then strExtSasChaCol = strExtColor

        ' Interior frame and sash colours use the same fallback to the overall interior colour.
        If strIntFraChaCol = "" Then strIntFraChaCol = strIntColor
        If strIntSasChaCol = "" Then strIntSasChaCol = strIntColor

        ' For Glastra/Wood the extension jamb finish "Primed" becomes "Primed Latex" before it is
        ' compared with the interior frame finish further down.
        If strParentModel = "Glastra/Wood" And strIntCasFin = "Primed" Then
            strIntCasFin = "Primed Latex"
        End If

        'exterior can be different if they are fiberglass
        If strSashMatl = "Fiberglass" Or (oWindow.SeriesName = "Ultra Series" And strParentModel = "Craftsman") Then
            strExtMatchColors = "No"
        End If


        ' The frame and sash must share a finish family, or be one of the listed cross pairs, and
        ' exterior colours must not be set to match.
        If ((strExtFraFin = "K-Kron2" And strExtSasFin = "K-Kron2") Or (strExtFraFin = "70% Fluoropolymer" And strExtSasFin = "70% Fluoropolymer") Or (strExtFraFin = "Mica 70% Fluoropolymer" And strExtSasFin = "Mica 70% Fluoropolymer") Or (strExtFraFin = "Anodized" And strExtSasFin = "Anodized") Or (strExtFraFin.Contains("70% Fluoropolymer") And strExtSasFin = "K-Kron2") Or (strParentModel = "Craftsman" And (strExtFraFin = "Anodized" And strExtSasFin = "K-Kron2"))) AndAlso (strExtMatchColors = "No" Or strExtMatchColors = "") Then
            ' When frame and sash colours differ and the unit is neither direct set nor ASL-DS
            ' panel style, the charge is multiplied for doors and French casements. For example,
            ' with a looked-up price of 50 on a three-panel-wide door, the charge is 150.
            If strExtFraChaCol <> strExtSasChaCol And Not bDirectSet And strPanelStyle <> "ASL-DS" Then
                fltTemp = DataAccess.LookupPricingAttr("Exterior Finish Charge - Mix Colors 2017", "0", strSash, "", iPriceBookID)
                'calculate Charge
                If bDoor Then fltTemp *= fltMullionCount
                ' A French or inswing French casement doubles the charge, which can stack with the
                ' door multiplier.
                If bFrenchCasement Or bInswingFrenchCasement Then fltTemp *= 2.0
            ElseIf strExtFraFin.Contains("70% Fluoropolymer") And strExtSasFin = "K-Kron2" And Not bDoor Then
                'calculate Charge
                fltTemp = DataAccess.LookupPricingAttr("Exterior Finish Charge - Mix Colors 2017", "0", strSash, "", iPriceBookID)
            ElseIf strExtMarCovChaCol <> strExtSasChaCol And strExtMarCovChaCol <> "" Then
                ' This branch charges once, with no multiplier, when a margin cover colour is
                ' given and differs from the sash colour.
                fltTemp = DataAccess.LookupPricingAttr("Exterior Finish Charge - Mix Colors 2017", "0", strSash, "", iPriceBookID)
            End If
        End If

        ' This rule covers wood-sash Ultra sliding, exterior, folding, multi-slide and pivot doors
        ' with a fluoropolymer frame over a K-Kron2 sash. When it matches, it replaces any earlier
        ' exterior charge with a per-panel charge.
        If (bSlidingDoor Or bExtDoor Or bFoldingDoorOrWindow Or bMultiSlide Or bPivotDoor) And ((strParentModel = "Ultra" And strSashMatl = "Wood") Or (oWindow.SeriesName = "Ultra Series" And strSashMatl = "Wood")) Then
            If strExtFraFin.Contains("70% Fluoropolymer") And strExtSasFin = "K-Kron2" And strParentModel <> "Craftsman" Then
                fltTemp = DataAccess.LookupPricingAttr("Exterior Finish Charge - Mix Colors 2017", "0", strSash, "", iPriceBookID)
                fltTemp *= fltMullionCount
            End If
        End If

        ' Mixing fluoropolymer with anodized, or plain with Mica fluoropolymer, is charged
        ' regardless of the match answer. Because And binds tighter than Or, the unbracketed
        ' middle pair groups as one term.
        If (strExtFraFin.Contains("70% Fluoropolymer") And strExtSasFin = "Anodized") Or strExtFraFin = "Anodized" And strExtSasFin.Contains("70% Fluoropolymer") Or (strExtFraFin = "70% Fluoropolymer" And strExtSasFin = "Mica 70% Fluoropolymer") Or (strExtFraFin = "Mica 70% Fluoropolymer" And strExtSasFin = "70% Fluoropolymer") Then
            fltTemp = DataAccess.LookupPricingAttr("Exterior Finish Charge - Mix Colors 2017", "0", strSash, "", iPriceBookID)
            'calculate Charge
            fltTemp *= fltMullionCount
            If bFrenchCasement Or bInswingFrenchCasement Then fltTemp *= 2.0
        ElseIf strExtSasFin.Contains("70% Fluoropolymer") And strExtMarCovFin = "Anodized" Or strExtSasFin = "Anodized" And strExtMarCovFin.Contains("70% Fluoropolymer") Then
            ' A fluoropolymer sash with an anodized margin cover, in either order, is charged once
            ' without a multiplier.
            fltTemp = DataAccess.LookupPricingAttr("Exterior Finish Charge - Mix Colors 2017", "0", strSash, "", iPriceBookID)
        End If

        If (bComplete) Then
            ' For complete Ultra wood or Heritage extruded units that are not Craftsman and lack
            ' True Divided Lites, a per-panel charge overrides anything set above.
            If ((oWindow.SeriesName = "Ultra Series" And strSashMatl = "Wood") Or (oWindow.SeriesName = "Heritage Series" And strSashMatl = "Extruded")) And oGrilleApp.DisplayName <> "True Divided Lites" And strParentModel <> "Craftsman" Then
                fltTemp = DataAccess.LookupPricingAttr("Exterior Finish Charge - Mix Colors 2017", "0", strSash, "", iPriceBookID)
                fltTemp *= fltMullionCount
            End If
        End If

        ' When the interior frame and sash share a finish type, a charge applies only if interior
        ' colours are not matched, the unit is complete, and the two colours differ.
        If (strIntFraFin = "K-Kron2" And strIntSasFin = "K-Kron2") Or (strIntFraFin = "Colored Prefinish" And strIntSasFin = "Colored Prefinish") Or (strIntFraFin.Contains("Stain") And strIntSasFin.Contains("Stain")) Then
            If (strIntMatchColors = "No" Or strIntMatchColors = "") And bComplete Then
                If strIntFraChaCol <> strIntSasChaCol And Not bDirectSet And strPanelStyle <> "ASL-DS" Then
                    strMatchColor = CStr(True)
                End If
            End If
        ElseIf ((strIntFraFin = "K-Kron2" And (strIntSasFin = "Colored Prefinish" Or strIntSasFin.Contains("Stain"))) Or (strIntFraFin = "Colored Prefinish" And (strIntSasFin = "K-Kron2" Or strIntSasFin.Contains("Stain"))) Or (strIntFraFin.Contains("Stain") And (strIntSasFin = "K-Kron2" Or strIntSasFin = "Colored Prefinish"))) Then
            ' Different interior finish types, such as K-Kron2 with a stain, always set the flag,
            ' whatever the match answer.
            strMatchColor = CStr(True)
        End If

        ' And binds tighter than Or, so the last test means an interior colour is given and
        ' differs from the extension jamb colour.
        If strParentModel = "Glastra/Wood" And (strIntFraFin <> strIntCasFin Or strIntFraChaCol <> strIntCasChaCol Or strIntColor <> strIntCasChaCol And strIntColor <> "") Then
            strMatchColor = CStr(True)
            ' The flag is cleared again when exactly one of frame and jamb is Unfinished, or when
            ' the frame has a finish but the jamb finish is blank.
            If strIntCasFin = "Unfinished" And strIntFraFin <> "Unfinished" Or strIntFraFin = "Unfinished" And strIntCasFin <> "Unfinished" Or strIntFraFin <> "" And strIntCasFin = "" Then
                strMatchColor = CStr(False)
            End If
        End If

        ' The interior charge uses the same lookup and the same door and French casement
        ' multipliers as the first exterior rule.
        If CBool(strMatchColor) Then
            fltTemp2 = DataAccess.LookupPricingAttr("Exterior Finish Charge - Mix Colors 2017", "0", strSash, "", iPriceBookID)
            'calculate Charge
            If bDoor Then fltTemp2 *= fltMullionCount
            If bFrenchCasement Or bInswingFrenchCasement Then fltTemp2 *= 2.0
        End If

        ' The exterior and interior charges are summed, so a unit that mixes colours on both sides
        ' pays both charges.
        fltTemp += fltTemp2
        Return fltTemp
    End Function

#End Region
End Class
