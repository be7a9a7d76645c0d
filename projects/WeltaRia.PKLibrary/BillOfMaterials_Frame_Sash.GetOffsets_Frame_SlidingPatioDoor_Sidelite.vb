' Picks frame extrusion profile codes and cut settings for sliding patio door frames and their
' sidelites, and adjusts horizontal part cut lengths in a bill of materials. The two profile
' functions turn a part description, the window's series name and the unit's "Clad Profile" and
' "Frame Thickness" answers into a profile code string. The sidelite offset function takes an
' orientation and one of those codes and returns a new CompSettings holding edge offsets, a
' thickness and head and sill joint types. The length function reads a part's "Cut Length"
' instruction and rewrites its fractional text. The functions share no state; each works only from
' its arguments and the answers it reads.
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Private Instance Functions"
#Region "Parts"
    ''' <summary>
    ''' Looks up hard-coded offsets, thickness and joint names for an orientation and profile pair,
    ''' then writes the thickness into the field for that orientation and turns the joint names into
    ''' ConstructionType values. A pair matching no case keeps zero thickness, Miter joints and
    ''' whatever offsets a new CompSettings starts with.
    ''' </summary>
    Private Function GetOffsets_Frame_SlidingPatioDoor_Sidelite(ByVal Common As VSACommon, ByVal strOrientaion As String, ByVal strProfile As String) As CompSettings
        'Declare function variables
        Dim oCutSettings As New CompSettings
        Dim sSeries As String
        Dim sThickness As Single
        Dim strHeadCut As String
        Dim strSillCut As String

        'Set the pseudo-global variables
        sSeries = Common.Windows(0).SeriesName
        ' These defaults stand whenever the orientation or the profile matches no case below.
        sThickness = 0.0
        strHeadCut = "Miter"
        strSillCut = "Miter"

        ' The orientation must be exactly "Head", "LeftSide", "RightSide" or "Sill" for offsets to
        ' be set; other spellings skip this whole block.
        Select Case strOrientaion
            Case "Head"

                Select Case strProfile
                    ' Across the three jamb groups the side offsets step from 0 to -0.0625 to
                    ' -0.125 as the rail widens, while thickness and the lap joints stay the same.
                    Case "2677", "2678", "2661", "2521", "2522" '1.5" side rail offset 13/16"
                        sThickness = 0.8125
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = 0.0
                        oCutSettings.RightSideO = 0.0
                        strHeadCut = "LapHeadThrough"
                        strSillCut = "LapSillThrough"
                    Case "2675", "2676", "2653", "2523", "2524" '1.75" side rail offset 13/16"
                        sThickness = 0.8125
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = -0.0625
                        oCutSettings.RightSideO = -0.0625
                        strHeadCut = "LapHeadThrough"
                        strSillCut = "LapSillThrough"
                    Case "2656", "2674", "2519", "2520" 'VLX with 2.25" side rail offset 13/16"
                        sThickness = 0.8125
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = -0.125
                        oCutSettings.RightSideO = -0.125
                        strHeadCut = "LapHeadThrough"
                        strSillCut = "LapSillThrough"
                    ' The extension and stop codes on the head shorten both sides by 1.0625 or
                    ' 1.8125 and lap through the sides; the 4631 group alone keeps mitered
                    ' corners.
                    Case "4607", "4606"
                        sThickness = 1.0625
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = -1.0625
                        oCutSettings.RightSideO = -1.0625
                        strHeadCut = "LapSideThrough"
                        strSillCut = "LapSideThrough"
                    Case "4631", "4636", "4633", "4695"
                        sThickness = 0.75
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = -1.0625
                        oCutSettings.RightSideO = -1.0625
                        strHeadCut = "Miter"
                        strSillCut = "Miter"
                    Case "4681", "4696"
                        sThickness = 0.75
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = -1.8125
                        oCutSettings.RightSideO = -1.8125
                        strHeadCut = "LapSideThrough"
                        strSillCut = "LapSideThrough"
                    Case "2614"
                        sThickness = 0.75
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = -1.0625
                        oCutSettings.RightSideO = -1.0625
                        strHeadCut = "LapSideThrough"
                        strSillCut = "LapSideThrough"
                End Select
            Case "LeftSide", "RightSide"

                Select Case strProfile
                    ' Side jamb buildouts all shorten at the head by 0.8125, but the sill offset
                    ' differs by group: -0.3125 for the 1.5" and 2.25" groups, -0.1875 for the
                    ' 1.75" group.
                    Case "2678", "2521" '1.5" active side jamb buildout
                        sThickness = 1.0625
                        oCutSettings.SillO = -0.3125
                        oCutSettings.HeadO = -0.8125
                        oCutSettings.LeftSideO = 0.0
                        oCutSettings.RightSideO = 0.0
                        strHeadCut = "LapHeadThrough"
                        strSillCut = "LapSillThrough"
                    Case "2676", "2523" '1.75" active side jamb buildout
                        sThickness = 1.0625
                        oCutSettings.SillO = -0.1875
                        oCutSettings.HeadO = -0.8125
                        oCutSettings.LeftSideO = 0.0
                        oCutSettings.RightSideO = 0.0
                        strHeadCut = "LapHeadThrough"
                        strSillCut = "LapSillThrough"
                    Case "2674", "2519" '2.25" active side jamb buildout
                        sThickness = 1.0625
                        oCutSettings.SillO = -0.3125
                        oCutSettings.HeadO = -0.8125
                        oCutSettings.LeftSideO = 0.0
                        oCutSettings.RightSideO = 0.0
                        strHeadCut = "LapHeadThrough"
                        strSillCut = "LapSillThrough"
                    Case "4606" '1.0625 fixed side extension
                        sThickness = 1.0625
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = 0.0
                        oCutSettings.RightSideO = 0.0
                        strHeadCut = "LapSideThrough"
                        strSillCut = "LapSideThrough"
                    ' One case covers four stop codes; 4631 first takes the group's head offset
                    ' and is then overridden, so the override must stay after the group
                    ' assignment.
                    Case "4636", "4633", "4695", "4631"
                        sThickness = 0.75
                        oCutSettings.SillO = -0.75
                        oCutSettings.HeadO = -1.0625
                        If strProfile = "4631" Then
                            oCutSettings.HeadO = -0.875
                        End If
                        oCutSettings.LeftSideO = 0.0
                        oCutSettings.RightSideO = 0.0
                        strHeadCut = "Miter"
                        strSillCut = "Miter"
                    Case "4681", "4696"
                        sThickness = 0.75
                        oCutSettings.SillO = -0.75
                        oCutSettings.HeadO = -1.0625
                        oCutSettings.LeftSideO = 0.0
                        oCutSettings.RightSideO = 0.0
                        strHeadCut = "LapSideThrough"
                        strSillCut = "LapSideThrough"
                    Case "2614"
                        sThickness = 0.75
                        ' On a side, 2614 gets equal head and sill offsets and lap-head and
                        ' lap-sill joints, whereas on the head it laps through the sides.
                        oCutSettings.SillO = -0.734375
                        oCutSettings.HeadO = -0.734375
                        oCutSettings.LeftSideO = 0.0
                        oCutSettings.RightSideO = 0.0
                        strHeadCut = "LapHeadThrough"
                        strSillCut = "LapSillThrough"
                End Select
            Case "Sill"

                Select Case strProfile
                    ' Only sill-side codes are listed here, so a jamb code passed with "Sill"
                    ' falls through to the defaults.
                    Case "2685", "2525"
                        sThickness = 0.75
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = -1.0625
                        oCutSettings.RightSideO = -1.0625
                        strHeadCut = "LapSideThrough"
                        strSillCut = "LapSideThrough"
                    Case "4611", "4697"
                        sThickness = 0.75
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = -1.0625
                        oCutSettings.RightSideO = -1.0625
                        strHeadCut = "LapSideThrough"
                        strSillCut = "LapSideThrough"
                    Case "4631", "4636", "4633", "4695"
                        sThickness = 0.75
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = -1.0625
                        oCutSettings.RightSideO = -1.0625
                        strHeadCut = "Miter"
                        strSillCut = "Miter"
                    Case "4681", "4696"
                        sThickness = 0.75
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = -1.8125
                        oCutSettings.RightSideO = -1.8125
                        strHeadCut = "LapSideThrough"
                        strSillCut = "LapSideThrough"
                    Case "1076"
                        ' 1076 is the only profile given a thickness of 0.375.
                        sThickness = 0.375
                        oCutSettings.SillO = 0.0
                        oCutSettings.HeadO = 0.0
                        oCutSettings.LeftSideO = -1.8125
                        oCutSettings.RightSideO = -1.8125
                        strHeadCut = "LapSideThrough"
                        strSillCut = "LapSideThrough"
                End Select
        End Select

        ' Only the thickness field for the given orientation is written, both side fields for a
        ' side. The other thickness fields keep their CompSettings values.
        Select Case strOrientaion
            Case "Head"
                oCutSettings.HeadT = sThickness
            Case "Sill"
                oCutSettings.SillT = sThickness
            ' The spaced forms "Left Side" and "Right Side" match here but not in the first
            ' Select, so they get zero thickness with default offsets and Miter joints.
            Case "LeftSide", "Left Side", "RightSide", "Right Side"
                oCutSettings.LeftSideT = sThickness
                oCutSettings.RightSideT = sThickness
        End Select

        ' Every name assigned above matches a named case; the Else keeps RectHead at Miter for any
        ' other text.
        Select Case strHeadCut
            Case "LapHeadThrough"
                oCutSettings.RectHead = ConstructionType.LapHeadThrough
            Case "LapSillThrough"
                oCutSettings.RectHead = ConstructionType.LapSillThrough
            Case "LapSideThrough"
                oCutSettings.RectHead = ConstructionType.LapSideThrough
            Case "Miter"
                oCutSettings.RectHead = ConstructionType.Miter
            Case Else
                oCutSettings.RectHead = ConstructionType.Miter
        End Select

        ' Jamb profiles on the head and sides give different head and sill joints (LapHeadThrough
        ' versus LapSillThrough); every other case gives both the same joint.
        Select Case strSillCut
            Case "LapHeadThrough"
                oCutSettings.RectSill = ConstructionType.LapHeadThrough
            Case "LapSillThrough"
                oCutSettings.RectSill = ConstructionType.LapSillThrough
            Case "LapSideThrough"
                oCutSettings.RectSill = ConstructionType.LapSideThrough
            Case "Miter"
                oCutSettings.RectSill = ConstructionType.Miter
            Case Else
                oCutSettings.RectSill = ConstructionType.Miter
        End Select


        ' Example: "LeftSide" with "4631" returns LeftSideT and RightSideT of 0.75, SillO -0.75,
        ' HeadO -0.875, side offsets 0 and Miter for both joints, with HeadT and SillT left
        ' unassigned.
        Return oCutSettings
    End Function


    ''' <summary>
    ''' Subtracts sBoxWidthOffset from the part's decimal cut length and returns the result,
    ''' refreshing the fractional-inch instruction when the part has one; the decimal "Cut Length"
    ''' instruction itself is not rewritten. Example: a cut length of 72 with an offset of 1.5
    ''' returns 70.5. The oWindow argument is not read.
    ''' </summary>
    Private Function ChangeHorizontalFrame_PartLengths_3WideSlidingPatioDoor(ByVal oWindow As AWindow, ByVal oPart As TormeVex.MultilevelBomPart, ByVal sBoxWidthOffset As Single) As Single
        Dim sTempLength As Single
        Dim sTempValue As String
        'Set the instructions based off the BOM...this could be a conditional tool is conditioned in the .bom
        If oPart.Instructions("Cut Length") Is Nothing Then
            ' A part with no cut length instruction yields zero and is left unchanged.
            Return 0
        End If

        ' CDbl parses the instruction's value, which throws if the text is not numeric, and the
        ' Double result is narrowed to Single; a negative offset lengthens the part.
        sTempLength = CDbl(oPart.Instructions("Cut Length").Value) - sBoxWidthOffset
        'Use temp variables for clarity
        If oPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
        Else
            ' The conversion is given a 1/64-inch step and the Down rounding direction, and
            ' Chr(34) appends the inch mark.
            sTempValue = TormeVex.GeneralMath.ConvertDecimalToFraction(sTempLength, 0.015625F, TormeVex.GeneralMath.RoundDirection.Down) & Chr(34)
            oPart.Instructions("Cut Length (Fractional Inches)").Value = sTempValue
        End If
        Return sTempLength

    End Function
#End Region

#Region "Configuration"

    ''' <summary>
    ''' Maps a frame part description to a profile code from the series name, the clad answer and
    ''' the frame thickness answer; descriptions or series with no case return the empty string.
    ''' </summary>
    Private Function GetPartProfile_Frame_SlidingPatioDoor(ByVal oWindow As AWindow, ByVal strPartDescription As String) As String
        Dim bCladProfile As Boolean
        Dim sReturnProfile As String = ""
        Dim sThickness As String
        Dim sProduct As String
        ' Only the exact answer "Yes" counts as clad; any other answer, including none, is not
        ' clad.
        bCladProfile = CBool(CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True, "") = "Yes")
        sThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True, "")
        Select Case strPartDescription
            Case "Frame Head Jamb"
                sProduct = oWindow.SeriesName
                Select Case sProduct
                    Case "Heritage Series" '1.5" for 3Wides (1.5" for 3Wides have a Climate Bar)
                        sReturnProfile = "2661"
                        ' The doubled quote makes the literal 2 1/4 followed by an inch mark.
                        ' Heritage checks thickness first, then clad replaces the code and checks
                        ' thickness again, so clad with 2 1/4" goes 2661, 2522, 2653 and ends at
                        ' 2524.
                        If sThickness = "2 1/4""" Then
                            sReturnProfile = "2522"
                        End If
                        If bCladProfile Then
                            sReturnProfile = "2653"
                            If sThickness = "2 1/4""" Then
                                sReturnProfile = "2524"
                            End If
                        End If
                    ' Classic ignores both the clad and thickness answers; Ultra and VistaLuxe
                    ' ignore only the clad answer.
                    Case "Classic Series" '1.75"
                        sReturnProfile = "2653"
                    Case "Ultra Series", "VistaLuxe Collection" '2.25"
                        sReturnProfile = "2656"
                        If sThickness = "2 1/4""" Then
                            sReturnProfile = "2520"
                        End If
                End Select
            ' Side jambs follow the same order as the head, so a clad Heritage unit at 2 1/4" ends
            ' at 2523.
            Case "Frame LeftSide Jamb", "Frame RightSide Jamb", "Frame Side Jamb"
                sProduct = oWindow.SeriesName
                Select Case sProduct
                    Case "Heritage Series" '1.5" for 3Wides (1.5" for 3Wides have a Climate Bar)
                        sReturnProfile = "2678"
                        If sThickness = "2 1/4""" Then
                            sReturnProfile = "2521"
                        End If
                        If bCladProfile Then
                            sReturnProfile = "2676"
                            If sThickness = "2 1/4""" Then
                                sReturnProfile = "2523"
                            End If
                        End If
                    Case "Classic Series" '1.75"
                        sReturnProfile = "2676"
                    Case "Ultra Series", "VistaLuxe Collection" '2.25"
                        sReturnProfile = "2674"
                        If sThickness = "2 1/4""" Then
                            sReturnProfile = "2519"
                        End If
                End Select
            ' These parts take one code for every series; only the sill stop and the retainer
            ' bracket change with the 2 1/4" thickness.
            Case "Frame Parting Stop"
                sReturnProfile = "2666"
            Case "Frame Head Stop Interior"
                sReturnProfile = "4598"
            Case "Frame Sill Stop Interior"
                sReturnProfile = "2685"
                If sThickness = "2 1/4""" Then
                    sReturnProfile = "2525"
                End If
            Case "Frame Side Stop Interior"
                sReturnProfile = "4599"
            Case "Frame Retainer Bracket Active Sash"
                sReturnProfile = "4601"
                If sThickness = "2 1/4""" Then
                    sReturnProfile = "BU134"
                End If
            ' Ultra and VistaLuxe get an empty code here, as does any series not listed.
            Case "Screen Channel"
                sProduct = oWindow.SeriesName
                Select Case sProduct
                    Case "Heritage Series"
                        sReturnProfile = "B1025"
                    Case "Classic Series"
                        sReturnProfile = "B5033"
                    Case "Ultra Series", "VistaLuxe Collection"
                        'No frame screen channel...put this on the sash
                        sReturnProfile = ""
                End Select
        End Select
        Return sReturnProfile
    End Function
    ''' <summary>
    ''' Sidelite counterpart of the frame profile lookup: the head jamb takes the side jamb codes,
    ''' extension buildups and stops are added, and every code it can return is matched by a case in
    ''' GetOffsets_Frame_SlidingPatioDoor_Sidelite.
    ''' </summary>
    Private Function GetPartProfile_Frame_SlidingPatioDoor_Sidelite(ByVal oWindow As AWindow, ByVal strPartDescription As String) As String
        Dim bCladProfile As Boolean
        Dim sReturnProfile As String = ""
        Dim sThickness As String
        Dim sProduct As String
        Dim bIsOneWide As Boolean
        bIsOneWide = CSSharedFunctions.CC_IsOneWide(oWindow)
        bCladProfile = CBool(CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True, "") = "Yes")
        sThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True, "")

        Select Case strPartDescription

            ' Grouping the head with the sides gives a sidelite head 2678, 2521, 2676, 2523, 2674
            ' or 2519, each of which the offset function handles under both the "Head" and side
            ' orientations.
            Case "Frame LeftSide Jamb", "Frame RightSide Jamb", "Frame Side Jamb", "Frame Head Jamb"
                sProduct = oWindow.SeriesName
                Select Case sProduct
                    Case "Heritage Series" '1.5" for 3Wides (1.5" for 3Wides have a Climate Bar)
                        sReturnProfile = "2678"
                        If sThickness = "2 1/4""" Then
                            sReturnProfile = "2521"
                        End If
                        If bCladProfile Then
                            sReturnProfile = "2676"
                            If sThickness = "2 1/4""" Then
                                sReturnProfile = "2523"
                            End If
                        End If
                    Case "Classic Series" '1.75"
                        sReturnProfile = "2676"
                    Case "Ultra Series", "VistaLuxe Collection" '2.25"
                        sReturnProfile = "2674"
                        If sThickness = "2 1/4""" Then
                            sReturnProfile = "2519"
                        End If
                End Select
            ' Head and side extensions share 4606 whatever the thickness; only the sill extension
            ' changes code at 2 1/4".
            Case "Frame Side Extension Jamb Buildup", "Frame Head Extension Jamb Buildup"
                sReturnProfile = "4606"
            Case "Frame Sill Extension Jamb Buildup"
                sReturnProfile = "4611"
                If sThickness = "2 1/4""" Then
                    sReturnProfile = "4697"
                End If
            ' All three interior stop positions share one code per series, and VistaLuxe is split
            ' from Ultra here although the jamb lookup groups them.
            Case "Frame Head Stop Interior", "Frame Side Stop Interior", "Frame Sill Stop Interior"
                sProduct = oWindow.SeriesName
                Select Case sProduct
                    Case "Heritage Series", "Classic Series"
                        sReturnProfile = "4631"
                        If sThickness = "2 1/4""" Then
                            sReturnProfile = "4633"
                        End If
                    Case "Ultra Series"
                        sReturnProfile = "4636"
                        If sThickness = "2 1/4""" Then
                            sReturnProfile = "4695"
                        End If
                    Case "VistaLuxe Collection"
                        sReturnProfile = "4681"
                        If sThickness = "2 1/4""" Then
                            sReturnProfile = "4696"
                        End If
                End Select
            ' Exterior head and side stops use 2614 for every series and thickness.
            Case "Frame Head Stop Exterior", "Frame Side Stop Exterior"
                sReturnProfile = "2614"
        End Select
        ' Descriptions not listed, such as "Frame Parting Stop" or "Screen Channel", return the
        ' empty string in this sidelite version.
        Return sReturnProfile
    End Function
#End Region

#End Region

End Class
