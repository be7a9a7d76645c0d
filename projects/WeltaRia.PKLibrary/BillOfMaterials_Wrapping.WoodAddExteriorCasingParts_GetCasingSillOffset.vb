' Computes a signed offset for an exterior casing piece where it meets the sill of a window or
' door. The method starts from the value returned by
' WoodAddExteriorCasingParts_GetCasingSillTrueOffset. It replaces that value from fixed tables
' only for Heritage Series units where no custom casing, back band or sill nosing is chosen and
' the standard flat casing thickness answer is not "No". The table is picked in two steps: the
' product tree, door sill and unit answers choose a prefix ("XD-Outswing", "DH" or "CS"), then the
' casing profile and the back band profile choose the value within that prefix. Unit answers are
' read from the window itself, and casing answers from its ParentWrapping.
Partial Public Class BillOfMaterials_Wrapping : Inherits VSAPKLibrary

#Region "BOM - WRAPPING"

#Region "Exterior Casing"

#Region "Section: Exterior Casing System"
        ''' <summary>
        ''' The result is a Single. strOrientation is only passed on to the baseline call.
        ''' strWhichCasingPart matters only for the "2114+2115" profile, where "PartA" and "PartB"
        ''' get different values.
        ''' </summary>
        Private Function WoodAddExteriorCasingParts_GetCasingSillOffset(ByVal strCasingProfile As String, ByVal strBackBandProfile As String, ByVal strWhichCasingPart As String, ByVal strOrientation As String, ByRef oWindow As AWindow) As Single
            WoodAddExteriorCasingParts_GetCasingSillOffset = 0.0!

            ' SeriesName is compared with "Heritage Series" to gate every override below.
            Dim strUnitFrameType As String = oWindow.SeriesName
            Dim blnPKHeritage As Boolean = CC_IsComplementaryProducts(oWindow)
            ' The product tree name chooses the prefix in the first Select Case.
            Dim strProductTree As String = CustomString("ReturnProductTreeName", , oWindow)
            Dim blnIsRadiusHead As Boolean = CC_IsRadiusHead(oWindow)


            Dim strSashType As String = ""
            Dim strUnitFrameModel As String = ""
            Dim strUnitOperation As String = ""

            ' These are read from the window's own "Unit" group. strSashType holds the "Frame
            ' Type" answer and is later tested for "Direct Set", "OGEE" and "Beveled".
            strSashType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
            strUnitFrameModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            strUnitOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")

            ' Casing, back band, sill nosing, flat thickness and door sill answers come from
            ' oWindow.ParentWrapping, not from the window.
            Dim strExteriorCasing As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
            Dim strBackBand As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Back Band", True, "")
            Dim strStandardFlatCasingThick As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Standard Flat Casing Thickness", True, "")
            Dim strSillNosing As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "")
            Dim strDoorSill As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
            Dim strJambDepth As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")

            ' This is the baseline. Any path that sets no prefix, or whose profiles match no table
            ' entry, returns this value unchanged.
            WoodAddExteriorCasingParts_GetCasingSillOffset = WoodAddExteriorCasingParts_GetCasingSillTrueOffset(strCasingProfile, strBackBandProfile, strWhichCasingPart, strOrientation, oWindow)
            '-----------------------------------------------------------------------------------------------------------------------------------------
            'Heritage xD Offset Exceptions
            If strUnitFrameType = "Heritage Series" And (strExteriorCasing = "Custom Casing" Or strBackBand = "Custom Back Band" Or strSillNosing = "Custom Sill Nosing" Or strStandardFlatCasingThick = "No") = False Then
                ' This is reached only when the parenthesised Or group is False, because "= False"
                ' is evaluated before And. An empty prefix leaves the baseline in place.
                Dim strXDPrefix As String = ""
                Select Case strProductTree
                    Case "Folding Door"
                        strXDPrefix = ""
                    ' Folding Window and Sliding Door, like Folding Door, leave the prefix empty.
                    Case "Folding Window"
                    Case "Sliding Door"
                    Case "Exterior Swinging Door", "Commercial Swinging Door"
                        '******************************************************************************************************
                        'Direct Set Sill Exceptions
                        If strDoorSill = "No Sill" Then Exit Select
                        ' Exit Select leaves the product-tree Select with no prefix, so these
                        ' sills keep the baseline.
                        If strDoorSill = "ADA-compliant w/ Thermal Break" Then Exit Select
                        If strDoorSill = "ADA-compliant w/o Thermal Break" Then Exit Select
                        ' Inswing doors never get a prefix: the listed sills exit early, and wood
                        ' sills fall through the empty branch. Any operation other than Inswing or
                        ' Outswing also sets nothing.
                        If strUnitOperation = "Inswing" Then
                            If strDoorSill = "Aluminum" Then Exit Select
                            If strDoorSill = "Adjustable Wood Cap" Then Exit Select
                            If strDoorSill.StartsWith("Mahogany") Or strDoorSill.StartsWith("Oak") Or strDoorSill = "Custom Species Wood Sill" Then
                                'NO ACTION
                            End If
                        ElseIf strUnitOperation = "Outswing" Then
                            ' StartsWith lets variants such as "Aluminum Low Profile" qualify. Any
                            ' other outswing sill keeps the baseline.
                            If strDoorSill.StartsWith("Aluminum") Or strDoorSill.StartsWith("Mahogany") Or strDoorSill.StartsWith("Oak") Or strDoorSill = "Custom Species Wood Sill" Then
                                strXDPrefix = "XD-Outswing"
                            End If
                        End If

                    'Exterior Swinging Door Door Sill Exceptions 
                    '**************************************************************************************************************
                    '**************************************************************************************************************

                    Case "Sliding Door Transom"
                        ' The series test always holds here because of the outer gate. The choice
                        ' therefore rests only on a radius head or a "Direct Set" frame type
                        ' answer.
                        If strUnitFrameType = "Heritage Series" And (blnIsRadiusHead Or strSashType = "Direct Set") Then
                            strXDPrefix = "DH"
                        Else
                            strXDPrefix = "CS"
                        End If

                    Case "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "French Casement", "Casement Bow", "Casement Bay"
                        strXDPrefix = "CS"
                    Case "Double Hung", "Single Hung", "Double/Single Hung Studio", "Double/Single Hung Transom", "Double Hung Studio", "Single Hung Studio", "Double Hung Bay", "Single Hung Bay"
                        ' Hung units with any other model keep the baseline.
                        If strUnitFrameModel.Contains("Traditional") Or strUnitFrameModel.Contains("Sterling") Then
                            strXDPrefix = "DH"
                        End If
                    Case "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window"
                        strXDPrefix = "DH"
                    Case "Swinging Door Transom"
                        ' The outswing-style tests run first, so a model string that matches both
                        ' groups gets "CS". A string that matches neither leaves the baseline.
                        If strUnitFrameModel.Contains("Outswing") Or strUnitFrameModel.Contains("Crank Out") Or strUnitFrameModel.Contains("Push Out") Or strSashType.Contains("OGEE") Or strSashType.Contains("Beveled") Then
                            strXDPrefix = "CS"
                        ElseIf strUnitFrameModel.Contains("Inswing") Or strUnitFrameModel.Contains("Traditional") Then
                            strXDPrefix = "DH"
                        End If
                End Select
                '------------------------------------------------------------------------------------------------------------------------
                Select Case strXDPrefix
                    Case "XD-Outswing"
                        ' Each prefix follows the same pattern: the casing profile sets a value,
                        ' then back band "2828" may overwrite it. Profiles not listed keep the
                        ' baseline.
                        Select Case strCasingProfile
                            Case "2027", "2029", "2802", "2803", "2821", "2824", "2825", "2826"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.6875
                            Case "2114+2115"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.609375
                                ' For the paired profile the value defaults to PartA's, and only
                                ' "PartB" differs. Here -(23 / 32) evaluates to -0.71875.
                                If strWhichCasingPart = "PartA" Then WoodAddExteriorCasingParts_GetCasingSillOffset = -0.609375
                                If strWhichCasingPart = "PartB" Then WoodAddExteriorCasingParts_GetCasingSillOffset = -(23 / 32)
                            Case "2114"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.609375
                            Case "2115"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -(23 / 32)
                            Case "2831", "2832", "2836"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.625 '-(5 / 8)
                        End Select
                        ' This runs after the casing table, so back band 2828 wins over any casing
                        ' match.
                        Select Case strBackBandProfile
                            Case "2828"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.625 '-(5 / 8)
                        End Select
                        ' This is applied last, after both tables, and only for XD-Outswing. For
                        ' example, casing 2027 gives -0.6875 + 0.21875 = -0.46875, and back band
                        ' 2828 gives -0.625 + 0.21875 = -0.40625.
                        If strDoorSill = "Aluminum Low Profile" Then WoodAddExteriorCasingParts_GetCasingSillOffset = WoodAddExteriorCasingParts_GetCasingSillOffset + 0.21875
                    Case "DH"
                        Select Case strCasingProfile
                            ' Unlike XD-Outswing, this group also lists 2008, 2010 and 2012. Under
                            ' XD-Outswing those profiles keep the baseline.
                            Case "2027", "2029", "2802", "2803", "2821", "2824", "2825", "2826", "2008", "2010", "2012"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.609375
                            Case "2114+2115"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.40625
                                If strWhichCasingPart = "PartA" Then WoodAddExteriorCasingParts_GetCasingSillOffset = -0.40625
                                If strWhichCasingPart = "PartB" Then WoodAddExteriorCasingParts_GetCasingSillOffset = -0.671875
                            Case "2114"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.40625
                            Case "2115"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.671875
                            Case "2831", "2832", "2836"
                                ' -7 / 16 evaluates to -0.4375.
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -7 / 16
                        End Select
                        Select Case strBackBandProfile
                            Case "2828"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -7 / 16
                        End Select
                    Case "CS"
                        Select Case strCasingProfile
                            ' This uses the same profile groups as "DH" with smaller magnitudes.
                            ' The first group gives -(25 / 64) = -0.390625, compared with
                            ' -0.609375 under "DH".
                            Case "2027", "2029", "2802", "2803", "2821", "2824", "2825", "2826", "2008", "2010", "2012"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -(25 / 64)
                            Case "2114+2115"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.1875
                                If strWhichCasingPart = "PartA" Then WoodAddExteriorCasingParts_GetCasingSillOffset = -0.1875
                                ' PartB here is -0.453125 (-29 / 64), compared with -0.1875 for
                                ' PartA or any other part value.
                                If strWhichCasingPart = "PartB" Then WoodAddExteriorCasingParts_GetCasingSillOffset = -0.453125
                            Case "2114"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.1875
                            Case "2115"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -0.453125
                            Case "2831", "2832", "2836"
                                ' -7 / 32 evaluates to -0.21875. Back band 2828 below sets the
                                ' same value, so it changes the result only when the casing
                                ' profile is not in this group.
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -7 / 32
                        End Select
                        Select Case strBackBandProfile
                            Case "2828"
                                WoodAddExteriorCasingParts_GetCasingSillOffset = -(7 / 32)
                        End Select
                End Select
            End If
        End Function
#End Region

#End Region

#End Region

End Class
