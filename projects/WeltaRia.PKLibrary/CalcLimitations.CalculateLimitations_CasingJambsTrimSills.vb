' Checks one configured window or door order against casing, jamb, sill, clip, horn, nosing,
' measurement-type and rush rules. Each violated rule is attached through the
' AddWindowLimitation_Hard, _Soft or _ManufacturerNote methods of the partial class. Answers come
' from CSSharedFunctions.GetQuestionCurrentBackEndValue, read either from one unit or from a
' unit's ParentWrapping; many checks read only common.Windows(0). The checks run one after another
' with no early return, so a single call can add many limitations, and most blocks reset the
' shared flags before testing. The file is compiled only when EXTERNALCALCS is not defined.
#If Not EXTERNALCALCS Then

Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports WeltaRia.VSADataAccess
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.ASolidUtils
Imports WeltaRia.CommonVB.Misc
Imports CSSharedFunctions = WeltaRia.CSSharedFunctions_DLL.Engine

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region "Milenix 2012: Final Methods..."

#Region "Casing/ Jambs/ Sill Limitations"
    ''' <summary>
    ''' Needs at least one unit in common.Windows, because Windows(0) is read without a guard.
    ''' Answers read in one block are reused by later blocks: the exterior casing profile, the clips
    ''' answer, the horns answer and the sill nosing answer. Later blocks therefore depend on the
    ''' earlier reads staying where they are.
    ''' </summary>
    Private Sub CalculateLimitations_CasingJambsTrimSills(ByVal common As WeltaRia.VSACommon, ByRef strOverrideSize As String)

        ' Both flags are shared by every block that follows. bAddLimitation2 carries a second,
        ' independent note in the two folding-unit blocks.
        Dim bAddLimitation As Boolean = False
        Dim bAddLimitation2 As Boolean = False
        Dim strExteriorCasingProfile As String
        Dim strMeasurementType As String = ""
        Dim strSillNosing As String

        'GET CURRENT CASING/AND ACCESSORIES SELECTION
        strExteriorCasingProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")

        'GET SERIES OF PRODUCT
        Dim strSeries As String
        ' The series name is matched by exact text against "Heritage Series", "Classic Series",
        ' "Ultra Series" and "Windquest Series". Any other series skips every series-specific
        ' check below.
        strSeries = common.Windows(0).SeriesName.ToString()

        'IF UNIT IS BEADED CASING WITH STORM, ADD A LIMITATION (HARD)
        bAddLimitation = False
        Dim strApplyStorm As String
        ' Answer texts are compared by their leading text, so a casing answer with a part suffix
        ' still matches these two values.
        If (strExteriorCasingProfile.StartsWith("3 1/2"" Beaded Casing") Or strExteriorCasingProfile.StartsWith("2"" Beaded Casing")) Then
            ' The loop stops at the first unit answering "Yes" or "Prep". Only one hard limitation
            ' is added, however many units have a storm combination.
            For intWindowCounter As Integer = 0 To common.Windows.Count - 1
                strApplyStorm = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWindowCounter), "Hardware-Accessories", "Storm Window Combination", True, "")
                If strApplyStorm = "Yes" Or strApplyStorm = "Prep" Then
                    bAddLimitation = True
                    Exit For
                End If
            Next
        End If

        If bAddLimitation = True Then
            AddWindowLimitation_Hard("Storm Window Combinations are not available with Beaded Casing.  Please select a different casing or remove the Storm Window Combination.", common)
        End If

        'CASING/SILL NOSING LIMITATION WITH 2" EXTENSION FROM 4/27/2011
        Dim bAddSillNosinglimit As Boolean = False


        ' This check reads each unit's own wrapping, unlike the storm check above, which read only
        ' Windows(0)'s wrapping.
        bAddSillNosinglimit = False
        For intWindowCounter As Integer = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_UnitUses2Extension(common.Windows(intWindowCounter)) Then
                ' The comparison makes this variable a Boolean despite its prefix. It needs the
                ' exact answer including the part code, so "2"" Beaded Casing" does not trigger
                ' this rule.
                Dim strCasing6329 = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWindowCounter).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "") = _
                "3 1/2"" Beaded Casing (BU917)"
                ' This is reached only for units where CC_UnitUses2Extension is True. Either the
                ' beaded casing or the 3 1/2" sill nosing is enough to add the hard limitation.
                If strCasing6329 = True Or CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWindowCounter).ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "") = _
                "3 1/2"" Sill Nosing (BU893/BU894)" Then
                    bAddSillNosinglimit = True
                    Exit For
                End If
            End If
        Next
        If bAddSillNosinglimit = True Then
            AddWindowLimitation_Hard("Select Exterior Casing/Accessories and/or Sill Nosing is not compatiable with the 2"" extension being used for selected Jamb Depth.", common)
        End If

        'CUSTOM CASING PROFILE CHECKS
        If strSeries = "Heritage Series" Then
            Dim strCasing As String
            strCasing = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
            If strCasing = "Custom Casing" Then
                ' Each level of the group and question lookup is checked for Nothing before the
                ' next one is indexed.
                If Not common.WrappingQuestionGroups("Casing-Jambs-Trim") Is Nothing Then
                    If Not (common.WrappingQuestionGroups("Casing-Jambs-Trim").Questions("Custom Exterior Casing Profile")) Is Nothing Then
                        ' The reminder needs the custom profile question to be visible and to hold
                        ' a non-empty answer.
                        If common.WrappingQuestionGroups("Casing-Jambs-Trim").Questions("Custom Exterior Casing Profile").Visible = True And common.WrappingQuestionGroups("Casing-Jambs-Trim").Questions("Custom Exterior Casing Profile").CurrentStringValue.Length > 0 Then
                            AddWindowLimitation_Soft("Reminder: Add Custom Profile information to the Finished Part Templates and Cutstock Templates tables in Sharepoint.", common)
                        End If
                    End If
                End If
            End If
        End If

        'RECESSED SILL LIMITATION ON FOLDING UNITS
        bAddLimitation = False
        bAddLimitation2 = False

        Dim strDoorSill As String
        For intWindowCounter As Integer = 0 To common.Windows.Count - 1

            If (CSSharedFunctions.CC_IsFoldingDoorOrWindow(common.Windows(intWindowCounter))) Then
                ' Door Sill is read from Windows(0)'s wrapping for every unit. The loop therefore
                ' only decides whether any unit is folding; the sill answer tested is the same
                ' each time.
                strDoorSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
                ' Contains is case-sensitive and matches "Recessed" anywhere in the answer.
                If strDoorSill.Contains("Recessed") Then
                    bAddLimitation = True
                    bAddLimitation2 = True
                End If
            End If
        Next
        ' Both flags are always set together above, so these two notes are either both added or
        ' both skipped.
        If bAddLimitation = True Then
            AddWindowLimitation_ManufacturerNote("Milenix recommends only interior applications for recessed sills.  Recessed sills in exterior applications may void the warranty.", common)
        End If

        If bAddLimitation2 = True Then
            AddWindowLimitation_ManufacturerNote("Folding Door/Window units using the Recessed Sill require special attention regarding the Rough Opening height.  Please see coordinating Recessed Sill informational links for preliminary opening preparation.", common)
        End If

        'EXTENSION JAMB LIMITATION (IN COMBINATION WITH CLIPS)
        bAddLimitation = False
        Dim strJambDepth As String = ""
        Dim strBaseJambDepth As String = ""
        Dim strUnitType As String
        Dim dJambDepth As Double
        Dim dBaseJambDepth As Double
        strMeasurementType = ""
        Dim qDepth As Question


        ' Only casement units whose Unit Type is exactly "Complete Unit" or "Frame Only" are
        ' measured.
        For intWindowCounter As Integer = 0 To common.Windows.Count - 1
            qDepth = Nothing
            strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWindowCounter), "Unit", "Unit Type", True, "")

            If CSSharedFunctions.CC_IsCasementProduct(common.Windows(intWindowCounter)) And (strUnitType = "Complete Unit" Or strUnitType = "Frame Only") Then
                ' These are reset for each unit, so an empty answer counts as 0.0 rather than
                ' keeping the previous unit's depth.
                dJambDepth = 0.0
                dBaseJambDepth = 0.0

                strJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWindowCounter).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
                If strJambDepth <> "" Then
                    dJambDepth = CommonConstants.Frac2Num(strJambDepth)
                    qDepth = common.WrappingQuestionGroups("Casing-Jambs-Trim").Questions("Jamb Depth")

                End If

                strBaseJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWindowCounter).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False, "")
                If strBaseJambDepth <> "" Then
                    dBaseJambDepth = CommonConstants.Frac2Num(strBaseJambDepth)
                End If

                If strSeries = "Heritage Series" Then
                    ' The note is raised when the jamb depth is at or below the series limit and
                    ' differs from the base depth. Example: depth 4.5 with an empty base (0.0)
                    ' raises it on Heritage (4.5 ≤ 5.1875) but not on Classic (4.5 > 4.125). The
                    ' equality test is an exact Double comparison.
                    If dJambDepth <= 5.1875 And Not (dJambDepth = dBaseJambDepth) Then
                        bAddLimitation = True
                    End If
                ElseIf strSeries = "Classic Series" Then
                    If dJambDepth <= 4.125 And Not (dJambDepth = dBaseJambDepth) Then
                        bAddLimitation = True
                    End If
                ElseIf strSeries = "Ultra Series" Then
                    If dJambDepth <= 4.4375 And Not (dJambDepth = dBaseJambDepth) Then
                        bAddLimitation = True
                    End If
                End If

            End If
        Next
        If bAddLimitation = True Then
            AddWindowLimitation_ManufacturerNote("The extension jamb will be applied by nailing through the face of the jamb.", common)
        End If


        'CHECK FOR INSTALLATION CLIPS
        Dim strClips As String
        ' Read once from Windows(0)'s wrapping. The two Windquest blocks below reuse this value.
        strClips = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Clips", True, "")
        ' Only these two exact clip answers add the note. "Yes, Sent Loose" is handled separately
        ' below.
        If (strClips = "6 5/16"" Clips" Or strClips = "10 1/16"" Clips") Then
            AddWindowLimitation_ManufacturerNote("Number of installation clips applied is configured for a DP20 installation design pressure.  Milenix also recommends adding an additional 1/2"" to the standard rough opening.", common)
        End If

        'RO LIMITATION WHEN EXTENSION JAMBS ARE USED (ADDED FROM 4/13 EMAIL)
        bAddLimitation = False
        ' This is the same per-unit test as the nosing block earlier, so this note can appear
        ' alongside that hard limitation.
        For intWindowCounter As Integer = 0 To common.Windows.Count - 1
            If (CSSharedFunctions.CC_UnitUses2Extension(common.Windows(intWindowCounter))) Then
                bAddLimitation = True
                Exit For
            End If
        Next
        If bAddLimitation = True Then
            AddWindowLimitation_ManufacturerNote("Selected jamb size utilizes 2"" Extension.  Milenix also recommends adding an additional 1/2"" to the standard rough opening.", common)
        End If


        'OPTION RESTRICTION (IN COMBINATION WITH CLIPS)


        If strSeries = "Windquest Series" And strClips = "Yes, Sent Loose" Then
            Dim strExtensionJamb As String
            ' Both "Yes" and "Mixed (Apply Where Possible)" count as applied extension jambs.
            strExtensionJamb = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")
            If strExtensionJamb = "Yes" Or strExtensionJamb = "Mixed (Apply Where Possible)" Then
                AddWindowLimitation_Hard("Extension Jambs cannot be applied if Installation Clips are selected.", common)
            End If
        End If

        'GROOVE FILLER AND FRAME EXPANDER RESTRICTION

        Dim strStandardAccessories As String
        If strSeries = "Windquest Series" And strClips = "Yes, Sent Loose" Then
            strStandardAccessories = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
            ' Any interior accessory answer containing "Frame Expander" triggers the hard
            ' limitation.
            If strStandardAccessories.Contains("Frame Expander") Then
                AddWindowLimitation_Hard("The Frame Expander Accessory is not available when Installation Clips are selected.", common)
            End If
        End If


        'MANUFACTURING NOTE TO RESTRICT STUCCO SIZE (ONLY ON SURROUND UNITS)
        If strExteriorCasingProfile = "Stucco Casing (B8329)" Then
            ' Added only for this exact answer, read from Windows(0)'s wrapping at the start of
            ' the method.
            AddWindowLimitation_ManufacturerNote("Overall jamb size includes an adjustment of 1-1/4"" for stucco casing.", common)
        End If

        'REMOVE CASING & SILL LIMITATION
        bAddLimitation = False
        ' Only Windows(0)'s product type decides whether the door-sill check runs at all.
        If common.Windows(0).ProductType = ProductTypes.PatioDoor Or common.Windows(0).ProductType = ProductTypes.FrenchDoor _
        Or common.Windows(0).ProductType = ProductTypes.SingleDoor Or common.Windows(0).ProductType = ProductTypes.SingleDoorWithSidelites Then

            Dim strDoorSillCap As String
            Dim bcheck As Boolean
            For intWindowCounter As Integer = 0 To common.Windows.Count - 1
                ' Both values are read for each unit in turn, so any unit can raise the note.
                strDoorSillCap = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWindowCounter).ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
                bcheck = CSSharedFunctions.CC_IsCGImyQ(common.Windows(intWindowCounter))
                ' Units for which CC_IsCGImyQ returns True are excluded. The first other unit with
                ' exactly "Adjustable Wood Cap" adds the note and ends the loop.
                If (strDoorSillCap = "Adjustable Wood Cap") And (bcheck = False) Then
                    bAddLimitation = True
                    Exit For
                End If
            Next

            If bAddLimitation = True Then
                AddWindowLimitation_ManufacturerNote("Milenix & Milenix does not recommend or warrant doors using the aluminum sill with adjustable cap.", common)
            End If

        End If

        'EXISTING NOTE REGARDING CALLOUT OF BOX HEIGHT IN DRAWINGS

        bAddLimitation = False
        bAddLimitation2 = False
        ' Unlike the recessed-sill block above, this loop reads each unit's own wrapping and
        ' screen answer.
        For intWindowCounter As Integer = 0 To common.Windows.Count - 1
            If (CSSharedFunctions.CC_IsFoldingDoorOrWindow(common.Windows(intWindowCounter))) Then
                Dim strdoortype As String
                Dim strdoor As String
                strdoortype = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWindowCounter).ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
                strdoor = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intWindowCounter), "Hardware-Accessories", "Screen", True, "")
                If strdoortype.Contains("Recessed") Then
                    bAddLimitation = True
                End If
                ' This condition also requires "Recessed", so the screen-track note never appears
                ' without the sill-track note.
                If strdoortype.Contains("Recessed") And strdoor = "Pleated Retractable Sliding Screen" Then
                    bAddLimitation2 = True
                End If
            End If
        Next

        If bAddLimitation = True Then
            AddWindowLimitation_ManufacturerNote("Box Height dimensions shown in this drawing do not account for the Sill Track which is installed below the surface of the floor.", common)
        End If
        If bAddLimitation2 = True Then
            AddWindowLimitation_ManufacturerNote("Box Height dimensions shown in this drawing do not account for the Screen Track which is installed below the surface of the floor.", common)
        End If

        'extended horns limitation added  July 2013 
        bAddLimitation = False

        Dim strHorns As String
        strHorns = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Extended Horns", True, "")
        ' Every answer other than "No", empty or "Cut Flush with Box" counts as extended horns.
        If Not (strHorns = "No") And Not (strHorns = "") And Not (strHorns = "Cut Flush with Box") Then
            bAddLimitation = True
        End If
        If bAddLimitation = True Then
            AddWindowLimitation_ManufacturerNote("Extended Horns are not included in the Overall Unit Dimension Width.", common)
        End If

        ' Only Windows(0) decides vinyl. The casing profile is re-read with the same arguments as
        ' at the start, and strHorns is reused from above.
        If Not CSSharedFunctions.CC_IsVinyl(common.Windows(0)) Then
            bAddLimitation = False
            strExteriorCasingProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
            ' "No Casing" and "Casing Prep Only" are the only casing answers that suppress the
            ' soft note.
            If strHorns = "Cut Flush with Box" And (Not (strExteriorCasingProfile = "No Casing")) And Not (strExteriorCasingProfile = "Casing Prep Only") Then
                bAddLimitation = True
            End If
            If bAddLimitation = True Then
                AddWindowLimitation_Soft("Note: As standard the sill nosing is cut flush with the exterior casing.", common)
            End If
        End If

        'Updated on 12/13/2013 per PDP-1868, PDP-1883 
        bAddLimitation = False
        strSillNosing = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "")
        ' The note's precondition requires both answers to be non-empty and free of "Custom " or
        ' "No ", each with a trailing space. Example: "No Casing" is excluded, but an answer
        ' containing "None" still passes.
        If (Not strSillNosing.Contains("Custom ") And Not strSillNosing.Contains("No ") And strSillNosing <> "") And _
        Not strExteriorCasingProfile.Contains("Custom ") And Not strExteriorCasingProfile.Contains("No ") And strExteriorCasingProfile <> "" Then

            ' 999999 is a sentinel larger than any expected StartY, so the first unit always
            ' replaces it.
            Dim StartYlowest As Single = 999999

            For Each w As WeltaRia.AWindow In common.Windows
                If w.StartY < StartYlowest Then StartYlowest = w.StartY
            Next

            ' Several units can share the smallest StartY, and each one of them is tested.
            For Each w As WeltaRia.AWindow In common.Windows
                If w.StartY = StartYlowest Then
                    Dim nobottomMull As Boolean = True
                    ' A unit counts as having no bottom mull only if every bottom mull is NoMull.
                    ' A unit with an empty BottomMulls collection also qualifies.
                    For Each m As WeltaRia.Mull In w.BottomMulls
                        If Not m.MullType = WeltaRia.MullTypes.NoMull Then
                            nobottomMull = False
                        End If
                    Next

                    ' Only the four arch shapes listed raise the nosing-angle note. Any one
                    ' qualifying unit is enough.
                    If nobottomMull = True _
                    AndAlso (w.Shape = WeltaRia.WindowTypes.Arch_360 _
                            Or w.Shape = WeltaRia.WindowTypes.ArchRectangle_360 _
                            Or w.Shape = WeltaRia.WindowTypes.Custom_ArchRectangle _
                            Or w.Shape = WeltaRia.WindowTypes.WideArch) Then
                        bAddLimitation = True
                    End If
                End If
            Next

            If bAddLimitation = True Then
                AddWindowLimitation_ManufacturerNote("The Unit Dimension Width is being calculated as if the end cut of the Sill Nosing matches the angle of the Casing.  However the sill nosing may be cut vertically where it meets the outside edge of the casing depending on options, angle, & product selected creating a smaller UD than what is shown.  Please contact Milenix to confirm the actual UD if critical for application.", common)
            End If
        End If

        'Custom Description Limitation from 4/5/2011 email restricts A & Bay widows certain options in combination with the Custom Casing Option
        If strExteriorCasingProfile = "Custom Casing" Or strSillNosing = "Custom Sill Nosing" Then
            ' strSillNosing here is the answer read for the nosing note above. It must equal
            ' "Custom Sill Nosing" exactly.
            Dim bAdd As Boolean
            Dim strmessage As String

            ' Set when any unit is a Bow or Bay configuration. It feeds both the measurement-type
            ' check and the note below.
            Dim bBayOrBow As Boolean = False
            For Each w As WeltaRia.AWindow In common.Windows
                If w.ProductConfiguration = WeltaRia.ProductConfigurations.Bow _
                Or w.ProductConfiguration = WeltaRia.ProductConfigurations.Bay Then
                    bBayOrBow = True
                    Exit For
                End If
            Next

            bAdd = False
            strmessage = ""
            ' Only the first window set with a non-null measurement-type answer is examined. The
            ' Exit For after the inner If leaves the loop whether or not a message was set.
            For Each ws As WeltaRia.AWindowset In common.WindowSets
                If Not ws.Dimensions("TipToTip Measurement Type") Is Nothing AndAlso _
                Not ws.Dimensions("TipToTip Measurement Type").CurrentAnswer Is Nothing Then
                    ' The backend name "Brickmould" is paired with a message about the "Unit
                    ' Dimension" measurement type. "Rough Opening" is refused only when a bow or
                    ' bay unit exists.
                    If ws.Dimensions("TipToTip Measurement Type").CurrentAnswer.BackendName = "Brickmould" Then
                        strmessage = "The selected Measurement Type of ""Unit Dimension"" is not allowed on units with Custom Casing or Custom Sill Nosing."
                        Exit For
                    ElseIf bBayOrBow = True And _
                    ws.Dimensions("TipToTip Measurement Type").CurrentAnswer.BackendName = "Rough Opening" Then
                        strmessage = "The selected Measurement Type of ""Rough Opening"" is not allowed on Bow or Bay units with Custom Casing or Custom Sill Nosing."
                        Exit For
                    End If
                    Exit For
                End If
            Next
            ' A non-empty message is the only signal that a measurement type was refused.
            If strmessage <> "" Then
                bAdd = True
            End If
            If bAdd = True Then
                AddWindowLimitation_Hard(strmessage, common)
            End If

            bAdd = False
            ' This note depends only on the bay/bow flag, not on the measurement type found above.
            If bBayOrBow = True Then
                bAdd = True
            End If
            If bAdd = True Then
                AddWindowLimitation_ManufacturerNote("Rough Opening & Unit Projection values do not account for the thickness and width of the Custom Casing and/or Custom Sill Nosing.  Please contact Milenix to verify dimensions prior to ordering.", common)
            End If
        End If

        'Groove Filler Drip Cap Limit
        bAddLimitation = False
        ' Only this exact exterior casing answer, including its part codes, triggers the drip cap
        ' note.
        If strExteriorCasingProfile = "Accessory Groove Filler (BU940/BU941)" Then
            bAddLimitation = True
        End If
        If bAddLimitation = True Then
            AddWindowLimitation_ManufacturerNote("Drip Cap will be applied at the head in place of Groove Filler.", common)
        End If

        'PK-497 rush limit
        bAddLimitation = False
        Dim strAnsiquestion As String
        Dim strthefinish As String
        ' Only Windows(0) is tested, and only when it is stand-alone aluminum extrusion component
        ' parts. Both answers must match exactly: finish "Anodized" and rush "Yes".
        If CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(common.Windows(0)) Then
            strAnsiquestion = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Miscellaneous", "Request Rush for this Item", True, "")
            strthefinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Extrusion Component Parts", "Finish Type", True, "")
            If strthefinish = "Anodized" And strAnsiquestion = "Yes" Then
                bAddLimitation = True
            End If
        End If
        If bAddLimitation = True Then
            AddWindowLimitation_Hard("We will not be able to Rush this item due to Vendor restrictions.", common)
        End If


    End Sub
#End Region

#End Region

End Class
#End If
