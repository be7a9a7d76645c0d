Partial Public Class BillOfMaterials_Frame_Sash


#Region "Protected Overridable Function GetPartProfile_Sash_SlidingPatioDoor"
    ''' <summary>
    ''' Maps a component description to a part code. Descriptions with no case, and "Astragal Margin
    ''' Cover", return an empty string. Each code returned here needs a matching case in
    ''' GetOffsets_Sash_SlidingPatioDoor, or its offset falls back to 0.
    ''' </summary>
    Private Function GetPartProfile_Sash_SlidingPatioDoor(ByVal oWindow As WeltaRia.AWindow, ByVal oPanelAssembly As TormeVex.MultilevelBom, ByVal strPartDescription As String) As String

        Dim strProfile As String = ""
        Dim strProduct As String = "407"
        Dim strPanelThickness, strSashHinging, strVintage, strSeries As String

        ' The literal "2 1/4""" is the text 2 1/4" with the inch mark escaped. Every thickness
        ' test below needs the back-end value to match it exactly.
        strPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness")
        strVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage")

        'Get Sash Hinging
        strSashHinging = ""
        ' A panel with no "Panel Hinging" instruction keeps an empty hinging value.
        If Not oPanelAssembly.Instructions("Panel Hinging") Is Nothing Then strSashHinging = oPanelAssembly.Instructions("Panel Hinging").Value

        'Sash Material
        strSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")

        'Get Panel Count
        Dim intPanelCount As Integer
        ' With no parent windowset, or no "Number of Panels Wide" question, the count stays 0.
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
            ' The float goes into an Integer, so it is rounded to the nearest whole number, with
            ' halves going to the even number.
            intPanelCount = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        Select Case strPartDescription

            Case "Top Rail Cladding", _
                  "Bottom Rail Cladding", _
                  "Sill Rail Cladding", _
                  "Head Rail Cladding"

                strProfile = "B0005"

            Case "Left Stile Cladding", _
                 "Right Stile Cladding"
                strProfile = "B0006"

                If strProduct <> "407" And strSashHinging = "F" Then 'Modified Stile Extrusion
                    strProfile = "B0007"
                End If

            Case "Meeting Stile Filler Active", _
                 "Meeting Stile Filler Active Right Stile", _
                 "Meeting Stile Filler Active Left Stile"
                strProfile = "1500"

                'Modified 2.25 Extrusion?
                If strPanelThickness = "2 1/4""" Then strProfile = "6767"


            Case "Astragal"
                'Astragal
                Dim bln407FlushMid As Boolean
                bln407FlushMid = False
                ' Any one of these vintages, or a 2 1/4" panel alone, is enough to select the
                ' flush mid-rail astragal.
                If strVintage = "#217" Or strVintage = "#218 Lock Location" Or strVintage = "#418" Or strVintage = "#918" Or strVintage = "#1218 Lock Location" Or strVintage = "#220" Or strPanelThickness = "2 1/4""" Then
                    bln407FlushMid = True
                End If

                If bln407FlushMid = True Then

                    ' The series name is checked before sash material, so VistaLuxe gets 4528 or
                    ' 4529 whatever the material.
                    If oWindow.SeriesName = "VistaLuxe Collection" Then
                        strProfile = "4528"
                        If strPanelThickness = "2 1/4""" Then strProfile = "4529"

                    Else
                        'Conditional for 407 PVC Extruded System
                        If strSeries = "Extruded" Then
                            strProfile = "4528"
                            If strPanelThickness = "2 1/4""" Then strProfile = "4529"
                        Else
                            strProfile = "6968"
                            If strPanelThickness = "2 1/4""" Then strProfile = "6966"
                        End If

                    End If
                Else
                    If oWindow.SeriesName = "VistaLuxe Collection" Then
                        strProfile = "2527"
                    Else
                        strProfile = "2651"
                    End If

                End If

'Astragal Margin Cover
            Case "Astragal Margin Cover"
'No Part


            Case "Interior Astragal Cap"
                'Extruded Mid-Rail Cap
                If oWindow.SeriesName = "VistaLuxe Collection" Then
                    strProfile = "4527"
                Else
                    strProfile = "4530"
                End If

'Astragal Cap
            Case "Astragal Cap"
                ' VistaLuxe takes B1088 before the sash material is looked at.
                If oWindow.SeriesName = "VistaLuxe Collection" Then
                    strProfile = "B1088"
                Else
                    If strSeries = "Extruded" Then
                        strProfile = "B1002"
                    Else
                        strProfile = "2734" 'Cap C(Tj)
                    End If
                End If

            Case "Astragal Base"
                If oWindow.SeriesName = "Heritage Series" Then
                    strProfile = "2768"
                Else
                    strProfile = "B1001" 'Base C(Bj)
                End If

            Case "Sash Interlock", "Sash Interlock Top", "Sash Interlock Bottom"
                'Sash (Meeting Rail), Sash/ Mid Lock
                If strProduct = "407" Then
                    strProfile = "B5715" 'Expanded Meeting Rail
                ElseIf strProduct <> "407" And intPanelCount <> 4 Then
                    strProfile = "B5021"
                Else
                    strProfile = "B5702"
                End If

            Case "Sash Interlock Cover"
                'Bottom Rail Extension
                strProfile = "B5703"

            Case "Sash Weatherstrip"
                strProfile = "B5091"

            Case "Sill Weather Channel"
                strProfile = "B5709"

            Case "Extruded Stat Meeting Stile Cover"
                strProfile = "BU117" '17" Extruded End Cap BU117, 21", 25", 33", 37", and 45" Rail end cap BU148

                If strPanelThickness = "2 1/4""" Then strProfile = "BU148" '17" Extruded End Cap BU117, 21", 25", 33", 37", and 45" Rail end cap BU148

            Case "Foam Corner Support"
                strProfile = "B5112"

            Case "Aluminum Stationary Sash Bracket"
                strProfile = "B1121"

            Case "Sill Filler Stationary Panel"
                strProfile = "B1711"

                If strPanelThickness = "2 1/4""" Then strProfile = "B1713"

        End Select

        Return strProfile

    End Function

#End Region

#Region "Protected Overridable Function GetOffsets_Sash_SlidingPatioDoor"
    ''' <summary>
    ''' Returns a cut-length offset for a part code, taken from the slab's width or height in the
    ''' slab's units. A code with no case returns 0.
    ''' </summary>
    Private Function GetOffsets_Sash_SlidingPatioDoor(ByVal oWindow As WeltaRia.AWindow, ByVal oSlab As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal strOrientaion As String, ByVal strProfile As String) As Single

        'Length areas are typically positive numbers.
        'Width areas are typically negative numbers.
        Dim sngOffSet As Single = 0.0
        Dim strSeries As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")

        Dim FW_Width As Single = oSlab.Width
        Dim FW_Height As Single = oSlab.Height

        'Get Panel Count
        Dim intPanelCount As Integer
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
            intPanelCount = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        Select Case strProfile

            Case "1500", "6767" '2.25 Filler Extrusion - Mod
                sngOffSet = FW_Height

            Case "2514", _
                 "2517", _
                 "2518", _
                 "2526", _
                 "2527", _
                 "2528", _
                 "2532", _
                 "2651"

                sngOffSet = FW_Height

            Case "B1121" 'Bracket Angle

                'Make sure the angle is tucked behind the glass
                sngOffSet = FW_Width - 0.125

            Case "B0005" 'Modified Sash Side Rail

                'Note: adjust as needed
                'Built for a 4" stile.
                'FA-714 Base Line
                'FA-721 Stile Length (Width) minus 4-29/32"
                sngOffSet = FW_Width - 4.90625 'New Rail behavior


            Case "B0006", _
                 "B0007" 'Modified Side Rail

                'Base Line
                sngOffSet = FW_Height + 0.0625 '(1/16th Overlap)

            Case "B1603", "BU675" '3/4" Drain Tube

                'Position it just within the cutout
                sngOffSet = FW_Height - 0.59375

            Case "B5091" '3/8" x 1/16" Sash Weatherstrip

                sngOffSet = FW_Height

            Case "B5703" 'Bottom Rail Extension

                'Outside part of the Bottom Rail
                sngOffSet = FW_Height - 0.71875

            Case "B5112" 'Foam Corner’s Support

                ' A fixed length that does not scale with the slab.
                sngOffSet = 1.0

            Case "B5706", "B5253", "B5175"

                'Baseline adjust as needed
                sngOffSet = FW_Height + 1.34375


            Case "B5709"
                'Sash Weather Channel

                sngOffSet = FW_Width


            Case "B1711", "B1713" 'Sill Filler (Stationary Sill Cover Right Extrusion)

                'Slab Width - 1/8 False Sill Filler
                sngOffSet = FW_Width - 0.125

            Case "B5711", "B5715" '3/4" x 3/4" Tube

                'Inside of the stile
                sngOffSet = FW_Height - 0.71875

            Case "B5702" '5/8" x 11/16" Transition

                'Inside of the stile
                sngOffSet = FW_Height - 0.59375

            Case "B5021"
                ' 1.28125 is 1-9/32.
                sngOffSet = FW_Height - 1.28125

            Case "BU117", "BU148" 'Vinyl Base Line
                sngOffSet = FW_Height + 0.25

            Case "BU723" ' 1" x 5/32" balance strip
                ' When the panel count could not be read, it is 0 and the strip takes the full
                ' width. Example: two panels and a 36 wide slab give 33.375.
                If intPanelCount = 2 Then
                    sngOffSet = FW_Width - 2.625
                Else
                    sngOffSet = FW_Width
                End If


            Case "4529", "6966", "6968", "4530" ' Offset to opening height instead of width
                sngOffSet = FW_Height


            Case "4528", "4527", "B5054", "B5089" 'PVC Lock Rail, Metal Lock Rail - baseline
                sngOffSet = FW_Height

            Case "B5155", "B5199", "B5211"
                'Modified Rail End
                sngOffSet = FW_Height - 1

            Case "2734", "2768" 'Cap, Modified Rail Base

                'Offset height - 3/4, instead of the width of the opening
                sngOffSet = FW_Height - 0.75

            Case "B1088", "B1001", "B1002" 'Monorail Cap, Sill Base, Monorail Cap Extruded

                'Lowest Installation Location
                sngOffSet = FW_Height - 1.015625

            Case "PNLHT" '50" long Short Panel
                'Frame Infill Height
                sngOffSet = FW_Height

        End Select
        Return sngOffSet
    End Function

#End Region

End Class
