Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.ClassLibrary

Partial Public Class BillOfMaterials_Frame_Sash
	Inherits VSAPKLibrary

	Private Function GetPartProfile_DoorPanelExtrusions(ByVal oWindow As AWindow, ByVal strSubunitName As String, ByVal oPanelAssembly As MultilevelBom) As String
		'****************************************************************
		'based on GetPartProfile_DoorExtrusions, below:
		'returns part number of profile belonging to Door Panels
		'Conditionaled for MultiSlide Door and VistaLuxe Collection products to account for Bottom Rail pocket.
		'modified 3/09/12 for ESO part 11803
		'Also, the existing part for the Bottom Rail board, the door to the VistaLuxe Collection applications gets changed
		'because the pocket or the oval on the bottom rail is different to the existing application
		'**************************************************************************
		Dim strPartProfile As String = "", dblWidth As Single = 0
		Dim blnMultiSlide As Boolean, blnVL_MS As Boolean
		Dim blnIsFoldingDoor As Boolean, blnVL_FD As Boolean
		Dim blnIsSlidingDoor As Boolean, blnVL_SD As Boolean
		Dim blnExteriorDoor As Boolean
		Dim strOperation As String

		'Added below for ESO part 11803
		blnMultiSlide = CC_IsMultiSlide(oWindow)
		' These flags need both the series name and the door type, so a VistaLuxe Collection unit
		' of any other type uses the standard tables.
		blnVL_MS = (oWindow.SeriesName = "VistaLuxe Collection") And (blnMultiSlide)

		blnIsFoldingDoor = CC_IsFoldingDoorOrWindow(oWindow)
		blnVL_FD = (oWindow.SeriesName = "VistaLuxe Collection") And (blnIsFoldingDoor)

		blnIsSlidingDoor = CC_IsSlidingDoor(oWindow)
		blnVL_SD = (oWindow.SeriesName = "VistaLuxe Collection") And (blnIsSlidingDoor)

		strOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
		blnExteriorDoor = CC_IsExteriorDoor(oWindow)
		'end of ESO part 11803

		Dim strPartName As String
		strPartName = strSubunitName

        'new statement for 3.1
        If (blnIsSlidingDoor And strPartName.StartsWith("Head Rail")) Then
            ' For sliding doors the width instruction is keyed by the rail's panel name, so the
            ' lookup key becomes "Top Rail Overall Width".
            strPartName = "Top Rail"
        End If

        'new statement for 3.1
        If (blnIsSlidingDoor And strPartName.StartsWith("Sill Rail")) Then
            strPartName = "Bottom Rail"
        End If
		'NB: strSubUnitName passed to this function does NOT contain the board Names,
		'but instructions DO conatain them, so each strPartName given below has a board name.
        If oPanelAssembly.Instructions(strPartName & " Overall Width") IsNot Nothing Then
            ' A non-numeric width is skipped so CSng cannot throw, and the result stays empty.
            If IsNumeric(oPanelAssembly.Instructions(strPartName & " Overall Width").Value) Then
                dblWidth = CSng(oPanelAssembly.Instructions(strPartName & " Overall Width").Value)
                ' The match uses the original subunit name, not the renamed one, so a sliding
                ' door's "Head Rail" or "Sill Rail" still reaches this branch even though its
                ' width was read under the "Top Rail" or "Bottom Rail" key.
                Select Case strSubunitName
                        'Added the check conditions for bottom and top rails to change for MultiSlide Door and VL_SD series ESO part 11803
                    Case "Sill Rail", "Head Rail", "Left Stile", "Right Stile", "Top Rail", "Bottom Rail"
                        If (Not blnVL_MS And Not blnVL_FD And Not blnVL_SD) Then
                            ' Cases are tried in order and each bound is inclusive. For example,
                            ' 3.0625 gives BU622, while 3.07 falls to the next case.
                            Select Case dblWidth
                                Case Is <= 1.125
                                    strPartProfile = "BU610"    '   glazing groove Is everything
                                Case Is <= 2.6875
                                    strPartProfile = "BU611"    '   glazing groove Is everything
                                Case Is <= 3.0625
                                    strPartProfile = "BU622"    '   Normal width product profile
                                    ' Only an exterior outswing door at exactly 2.984375 overrides
                                    ' BU622. The comparison goes through SinglesAreEqual rather
                                    ' than "=".
                                    If blnExteriorDoor And strOperation = "Outswing" And CommonConstants.SinglesAreEqual(dblWidth, 2.984375F) Then strPartProfile = "BU672"
                                Case Is <= 4.6875   '   Normal width product profile
                                    ' Between 3.0625 and 4.6875 the profile depends on the piece:
                                    ' sill and bottom rails get BU728 and all other pieces get
                                    ' BU612.
                                    If strSubunitName = "Sill Rail" Or strSubunitName = "Bottom Rail" Then
                                        strPartProfile = "BU728"    'bottome sill Rail profile changed to BU728 ref 338
                                    Else
                                        strPartProfile = "BU612"    '   Normal width product profile
                                    End If
                                Case Is <= 6.125
                                    strPartProfile = "BU615"    '   Overall width greater than product
                                Case Is <= 7.625
                                    strPartProfile = "BU613"    '   Overall width greater than product
                                Case Is <= 12.625
                                    strPartProfile = "BU621"    '   Overall width greater than product
                                Case Else
                                    strPartProfile = "CustomSpecialOrderPart"	' Pkt must call for a special order since data is out of range.
                            End Select
                            Exit Select
                        ElseIf (blnVL_MS Or blnVL_FD Or blnVL_SD) Then
                            Select Case dblWidth
                                Case Is <= 3.125
                                    strPartProfile = "BU650"
                                Case Is <= 5.125
                                    strPartProfile = "BU651"
                                Case Is <= 10.625
                                    strPartProfile = "BU652"
                                Case Else
                                    strPartProfile = "CustomSpecialOrderPart"	' Pkt must call for a special order since data is out of range.
                            End Select
                        End If
                    Case "Intermediate Rail 1", "Intermediate Rail 2", "Intermediate Rail 3", "Intermediate Stile 1", "Intermediate Stile 2", "Intermediate Stile 3", "Intermediate Stile 4"
                        If (Not blnVL_MS And Not blnVL_FD And Not blnVL_SD) Then
                            ' Intermediate pieces match only the exact widths 3, 4.625 and 8.
                            ' Anything else, such as 3.5, needs a special order.
                            If CommonConstants.SinglesAreEqual(dblWidth, 3.0F) Then
                                strPartProfile = "BU677"
                            ElseIf CommonConstants.SinglesAreEqual(dblWidth, 4.625F) Then
                                strPartProfile = "BU614"
                            ElseIf CommonConstants.SinglesAreEqual(dblWidth, 8.0F) Then
                                strPartProfile = "BU620"
                            Else
                                strPartProfile = "CustomSpecialOrderPart"	' Pkt must call for a special order since data is out of range.
                            End If
                        ElseIf blnVL_MS Or blnVL_FD Or blnVL_SD Then
                            If CommonConstants.SinglesAreEqual(dblWidth, 3.0F) Then strPartProfile = "BU667"
                        End If
                    Case "Wood Panel"    'bus#338 the profiles for wood panels should be blank
                        strPartProfile = "BUAPP"
                End Select
            End If
        End If

        ' An empty string comes back when the width instruction is missing or not numeric, or when
        ' the subunit name is not listed above.
        Return strPartProfile
	End Function

End Class
