' Maps one piece of a studio or picture sash (rail, stile, or their cladding, extrusion or
' weatherstrip) to a part code by walking nested lookup tables. Unit questions and the "Modify
' Window Stiles and Rails" dimension are read from the parent window and turned into wide-stile
' and center-line flags. In center-line mode one cascade size is also read from the sash window's
' own rail or stile dimension. The code then selects on sash material, then on profile callout,
' then on piece description. Thickness, wide stiles, radius head and window shape act as overrides
' applied in sequence, so the last matching assignment wins. Nothing is written back to either
' window.
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports ZALDETIA.Tools
Imports TormeVex.AWindowHelper
Imports TormeVex
Imports TormeVex.CSSharedFunctions

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary


#Region "Sash Frame"

#Region "Sash Parts"

#Region "Sash Transoms"

#Region "Sash Horizontal Transoms"

#Region "Studio"

#Region "Studio StileRail"

#Region "Studio Top Rail"

''' <summary>
''' Returns the profile part number for one rail, stile, cladding, extrusion or weatherstrip of
''' a studio or picture sash. Sash material selects the table, strMilenixProfileCallout selects
''' the product, and strPartDescription selects the piece. Any combination that no table lists
''' returns "9999".
''' </summary>
Private Function GetPartProfile_Sash_TransomsStudioPicture( _
      ByVal oWindow As AWindow, _
      ByVal oPanelAssembly As CommonLibrary.MultilevelBOM, _
      ByVal strPartDescription As String, _
      ByVal strMilenixProfileCallout As String, _
      ByVal strProductTreeName As String) As String


    ' Starts empty and every table branch assigns only non-empty codes, so an empty value after
    ' the tables means that no branch matched; the final check relies on this.
    Dim strPartProfile As String = ""

    Dim oParentWindow As AWindow
    ' The unit questions, the radius-head test, the modify dimension and the window shape all come
    ' from this parent window. The four cascade dimensions further down come from oWindow itself,
    ' so moving a lookup to the other window changes which answers the tables see.
    oParentWindow = GetParentWindow(oWindow, SubUnitTypes.None)

    'Get some sash common dimensions and questions
    'Get Unit and Panel Questions
    Dim strUnitFrameStudioProfileCallout As String
    Dim strPanelThickness As String
    ' Thickness is later compared as an exact string that includes the inch mark, against "2 1/4""
    ' everywhere and against "1 3/4"" in the URMDSS entry. Any other spelling takes the non-2 1/4
    ' branches.
    strPanelThickness = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Panel Thickness", True, "")
    Dim strPanelMaterial As String
    ' This answer drives the outermost Select Case. "Wood" and "Clad" share one table and
    ' "Extruded" has its own. Any other value matches neither, so the result stays empty.
    strPanelMaterial = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sash Material", True, "")


    ' String.Contains is case-sensitive and matches anywhere, so "Left Stile Cladding", "Right
    ' Stile Extrusion" and "Left Stile Weatherstrip" all count as stiles. The wide-stile overrides
    ' depend on this to reach the cladding and extrusion pieces, not only the bare stiles.
    Dim booIsStile As Boolean = strPartDescription.Contains("Stile")
    ' True for every rail piece, including its cladding, extrusion or weatherstrip variant. Only
    ' the URSPSS and URDHSS tables read this flag; elsewhere a rail is simply a piece for which
    ' booIsStile is False.
    Dim booIsRail As Boolean = strPartDescription.Contains("Rail")
    ' Computed once, up front, for the parent window. It is read only by the Wood/Clad MDSS rail
    ' and stile rule and by the Extruded UCSS706/URCSS706 top rail extrusion rule.
    Dim booIsRadiusHead As Boolean = CC_IsRadiusHead(oParentWindow)
    ' These three mode flags start False. The dimension below sets exactly one of them when it is
    ' present and visible, and the Panel Style question can still switch wide stiles on
    ' afterwards.
    Dim booWidestiles As Boolean = False
    Dim booSpecifywidths As Boolean = False
    Dim booSpecifyheightfromcenterline As Boolean = False

    Dim oDimension As Dimension
    ' The lookup result is tested for Nothing next. A window without this dimension, or with it
    ' hidden, takes no mode from it, and only the Panel Style check can then change anything.
    oDimension = oParentWindow.Dimensions("Modify Window Stiles and Rails")
    If oDimension IsNot Nothing Then
        If oDimension.Visible = True Then
            ' A backend answer of "Yes" turns on center-line mode. In that mode the UID134, UID214
            ' and URID214 tables pick profiles by the entered rail and stile sizes instead of by
            ' thickness and wide stiles.
            If Not oDimension.CurrentAnswer Is Nothing _
              AndAlso oDimension.CurrentAnswer.Visible = True _
              AndAlso oDimension.CurrentAnswerBackendName = "Yes" Then
                booSpecifyheightfromcenterline = True
            ElseIf Not oDimension.CurrentAnswer Is Nothing _
               AndAlso oDimension.CurrentAnswer.Visible = True _
               AndAlso oDimension.CurrentAnswerBackendName = "Wide Stiles" Then
                ' Sets the same flag that the Panel Style question sets below, so either source on
                ' its own is enough to select the wide-stile parts.
                booWidestiles = True
            Else
                ' Reached whenever the dimension is visible but its answer is missing, hidden, or
                ' carries any other backend name. In that case neither center-line mode nor wide
                ' stiles comes from the dimension.
                booSpecifywidths = True
            End If
        End If
    End If
    ' Check if profile name is contains Wide Stile / XL Sash 
    strUnitFrameStudioProfileCallout = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Panel Style", True, "")
    ' Runs after the dimension check and can only set booWidestiles, never clear it. A "Wide
    ' Stiles" panel style therefore holds even when the dimension answered "Yes", and both flags
    ' can be True together.
    If strUnitFrameStudioProfileCallout = "Wide Stiles" Then
        booWidestiles = True
    End If


    ' Declared as Single. A cascade stays 0 unless center-line mode is on and the matching
    ' dimension holds a positive value. Since 0 is not listed in any cascade table, such a piece
    ' ends with no profile.
    Dim dblTopRailCascade, dblBottomRailCascade, dblLeftStileCascade, dblRightStileCascade As Single
    dblTopRailCascade = 0
    dblBottomRailCascade = 0
    dblLeftStileCascade = 0
    dblRightStileCascade = 0

    ' Only the cascade for the side named in the description is filled. Each cascade table below
    ' reads the variable for its own side, so the others may safely stay 0.
    If booSpecifyheightfromcenterline Then
        Dim oTopRailDimension, oBottomRailDimension, oLeftStileDimension, oRightStileDimension As Dimension
        ' Read from the sash window passed in, not from the parent window that decided center-line
        ' mode.
        oTopRailDimension = oWindow.Dimensions("Window Top Rail")
        oBottomRailDimension = oWindow.Dimensions("Window Bottom Rail")
        oLeftStileDimension = oWindow.Dimensions("Window Left Stile")
        oRightStileDimension = oWindow.Dimensions("Window Right Stile")

        ' Keywords are tested in the order Top, Bottom, Left, Right, and the first match wins. For
        ' example, "Right Stile Extrusion" fails Top, Bottom and Left and fills
        ' dblRightStileCascade, while "Top Rail Extrusion" fills dblTopRailCascade.
        If strPartDescription.Contains("Top") Then
            ' Checking both the dimension and its answer for Nothing lets a window without this
            ' dimension keep a cascade of 0 instead of raising a null reference.
            If oTopRailDimension IsNot Nothing AndAlso oTopRailDimension.CurrentAnswer IsNot Nothing Then
                ' Zero and negative sizes are ignored, which leaves the cascade at 0 and therefore
                ' unmatched in the tables.
                If oTopRailDimension.CurrentAnswer.FloatValue > 0 Then
                    dblTopRailCascade = oTopRailDimension.CurrentAnswer.FloatValue
                End If
            End If
        ElseIf strPartDescription.Contains("Bottom") Then
            ' Same guard for the bottom rail; each side follows the identical presence, answer and
            ' positive-value checks.
            If oBottomRailDimension IsNot Nothing AndAlso oBottomRailDimension.CurrentAnswer IsNot Nothing Then
                If oBottomRailDimension.CurrentAnswer.FloatValue > 0 Then
                    dblBottomRailCascade = oBottomRailDimension.CurrentAnswer.FloatValue
                End If
            End If
        ElseIf strPartDescription.Contains("Left") Then
            If oLeftStileDimension IsNot Nothing AndAlso oLeftStileDimension.CurrentAnswer IsNot Nothing Then
                If oLeftStileDimension.CurrentAnswer.FloatValue > 0 Then
                    dblLeftStileCascade = oLeftStileDimension.CurrentAnswer.FloatValue
                End If
            End If
        ElseIf strPartDescription.Contains("Right") Then
            If oRightStileDimension IsNot Nothing AndAlso oRightStileDimension.CurrentAnswer IsNot Nothing Then
                If oRightStileDimension.CurrentAnswer.FloatValue > 0 Then
                    dblRightStileCascade = oRightStileDimension.CurrentAnswer.FloatValue
                End If
            End If
        End If
    End If


    ' Each Select Case runs only its first matching Case. The same callout name can appear in both
    ' material tables with different parts: "CSS", "SPSS", "UMDSS", "Majesta Studio", "Sterling
    ' Studio" and "XL Sterling Studio" all do.
    Select Case strPanelMaterial

#Region "Wood or Copper Studio Sash Rails and Stiles"
        ' This table names the outer skin pieces with the suffix "Cladding", and the Extruded
        ' table uses "Extrusion". A description with the other table's suffix finds no Case here
        ' and the result stays empty.
        Case "Wood", "Clad"
            Select Case strMilenixProfileCallout

                ' Only thickness varies this entry; wide stiles and radius head are not consulted.
                ' Weatherstrip and extrusion descriptions are not listed, so they return no
                ' profile.
                Case "SPSS" 'Studio
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            ' Only the exact answer "2 1/4"" selects 6854. Every other thickness
                            ' string takes 1700.
                            If strPanelThickness = "2 1/4""" Then
                                strPartProfile = "6854"
                            Else
                                strPartProfile = "1700"
                            End If
                            'Studio Cladding Top Rail, Stile.
                        Case "Top Rail Cladding", "Left Stile Cladding", "Right Stile Cladding", "Bottom Rail Cladding"
                            strPartProfile = "B0006" 'Cladding
                    End Select
                ' These callouts share one table. Thickness picks the branch, and inside it the
                ' Ifs run in sequence, so a later matching rule replaces an earlier value.
                Case "MDSS", "DH134", "DH134B", "UMDSS", "UDH134", "UDH134B", "VLMDSS" 'UFO, UFH, XL sash
                    If strPanelThickness = "2 1/4""" Then
                        Select Case strPartDescription
                            Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                                ' At 2 1/4" the wide-stile rule assigns the same code as the
                                ' default, so rails and stiles resolve to 1541 with or without
                                ' wide stiles.
                                strPartProfile = "1541"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "1541"
                                End If
                                'Studio Cladding Top Rail, Stile.
                            Case "Top Rail Cladding", "Left Stile Cladding", "Right Stile Cladding", "Bottom Rail Cladding"
                                ' Wide stiles change only the stile cladding pieces to B0013. Rail
                                ' cladding keeps BU032 because booIsStile is False for "Top Rail
                                ' Cladding" and "Bottom Rail Cladding".
                                strPartProfile = "BU032"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "B0013"
                                End If
                        End Select
                    Else
                        Select Case strPartDescription
                            Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                                strPartProfile = "1358"
                                ' The radius-head rule needs the exact callout "MDSS" and material
                                ' "Wood". Clad material, or any of the other grouped callouts,
                                ' keeps 1358 for radius heads.
                                If strMilenixProfileCallout = "MDSS" And strPanelMaterial = "Wood" And booIsRadiusHead Then
                                    strPartProfile = "1858"
                                End If
                                'Studio Near Vision Rail, Stile and Mull.
                                If booWidestiles And booIsStile Then
                                    ' Placed after the radius-head rule so that wide stiles win.
                                    ' Example: MDSS, Wood, radius head, wide stiles, "Left Stile"
                                    ' goes 1358, then 1858, then 1609, while "Top Rail" on the
                                    ' same window stops at 1858.
                                    strPartProfile = "1609"
                                End If
                                'Studio Cladding Top Rail, Stile.
                            Case "Top Rail Cladding", "Left Stile Cladding", "Right Stile Cladding", "Bottom Rail Cladding"
                                ' Cladding gets the same parts as in the 2 1/4" branch, so
                                ' thickness never changes the cladding result for these callouts.
                                strPartProfile = "BU032"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "B0013"
                                End If
                        End Select
                    End If
                ' No cladding descriptions are listed for these callouts, so a cladding lookup
                ' here returns no profile.
                Case "DH134SS", "134SS"  'DH134
                    If strPanelThickness = "2 1/4""" Then
                        'Stile Profiles
                        Select Case strPartDescription
                            Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                                ' At 2 1/4" rails and stiles take 1541 and wide stiles have no
                                ' effect.
                                strPartProfile = "1541"
                        End Select
                    Else
                        'Near Vision Rail and Stile
                        Select Case strPartDescription
                            Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                                strPartProfile = "1858"
                                ' This override tests only booWidestiles, not booIsStile. In
                                ' wide-stile mode the top and bottom rails therefore also move
                                ' from 1858 to 1609, not only the stiles.
                                If booWidestiles Then
                                    strPartProfile = "1609"
                                End If
                        End Select

                    End If
                ' The bottom rail and its cladding have their own parts, while the top rail and
                ' both stiles share one. No entry depends on thickness, wide stiles or radius
                ' head. "Traditional Studio" appears only in this Wood/Clad table.
                Case "Sterling Studio", "Traditional Studio", "XL Sterling Studio" 'Sterling
                    Select Case strPartDescription
                        Case "Top Rail", "Left Stile", "Right Stile"
                            strPartProfile = "1319"
                        Case "Bottom Rail"
                            strPartProfile = "1317"
                            'Studio Cladding Rail, Stile
                        Case "Top Rail Cladding", "Left Stile Cladding", "Right Stile Cladding"
                            strPartProfile = "BU030" 'Cladding
                        Case "Bottom Rail Cladding"
                            strPartProfile = "BU031" 'Cladding
                    End Select
                ' Only the four wood pieces are listed, so Majesta cladding descriptions return no
                ' profile from this table.
                Case "Majesta Studio" 'Majesta
                    Select Case strPartDescription
                        Case "Top Rail", "Left Stile", "Right Stile"
                            strPartProfile = "1450"
                        Case "Bottom Rail"
                            strPartProfile = "1406"
                    End Select
                    'CSS Studio, with wood
                Case "CSS" 'CSS PW
                    ' Together with CSSPO, this is one of only two Wood/Clad entries that list
                    ' weatherstrip pieces. Both share the same cladding and weatherstrip parts and
                    ' differ only in the rail and stile part.
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            strPartProfile = "1000"
                            'CSS Studio Cladding
                        Case "Top Rail Cladding", "Left Stile Cladding", "Right Stile Cladding", "Bottom Rail Cladding"
                            strPartProfile = "B0015" 'Cladding
                            'CSS Studio Weatherstrip
                        Case "Top Rail Weatherstrip", "Left Stile Weatherstrip", "Right Stile Weatherstrip", "Bottom Rail Weatherstrip"
                            strPartProfile = "B5046" 'Weatherstrip
                    End Select
                    'CSS POnTop
                Case "CSSPO" 'CSS POnTop
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            strPartProfile = "1219"
                        Case "Top Rail Cladding", "Left Stile Cladding", "Right Stile Cladding", "Bottom Rail Cladding"
                            strPartProfile = "B0015" 'Cladding
                        Case "Top Rail Weatherstrip", "Left Stile Weatherstrip", "Right Stile Weatherstrip", "Bottom Rail Weatherstrip"
                            strPartProfile = "B5046" 'Weatherstrip
                    End Select
            End Select

#End Region
            'Extruded - No subcategory
#Region "Extruded Studio Sash Rails and Stiles"
        ' This table holds two kinds of entries. Most are fixed lookups adjusted by thickness,
        ' wide stiles or shape. UID134, UID214 and URID214 instead switch to cascade tables when
        ' center-line mode is on.
        Case "Extruded"
            Select Case strMilenixProfileCallout

                ' USPSS and SPSS share this entry. Thickness picks the base pair and wide stiles
                ' replace only the stile parts. Example: at 2 1/4" with wide stiles, "Right Stile"
                ' gives 1709 while "Top Rail" keeps 1561.
                Case "USPSS", "SPSS" 'Studio
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            If strPanelThickness = "2 1/4""" Then
                                strPartProfile = "1561"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "1709"
                                End If
                            Else
                                strPartProfile = "1612"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "1616"
                                End If
                            End If
                            'Studio Cladding Rail, Stile
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            ' The extrusion ignores thickness; only wide stiles swap the stile
                            ' extrusions to BU612.
                            strPartProfile = "BU611" 'Cladding
                            If booWidestiles And booIsStile Then
                                strPartProfile = "BU612"
                            End If
                    End Select

                ' Same structure as the USPSS/SPSS entry, with its own part codes for each
                ' thickness and for the extrusions.
                Case "VLSPSS" 'Studio
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            If strPanelThickness = "2 1/4""" Then
                                strPartProfile = "6844"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "6849"
                                End If
                            Else
                                strPartProfile = "6867"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "6869"
                                End If
                            End If
                            'Studio Cladding Rail, Stile
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            strPartProfile = "BU650" 'Cladding
                            If booWidestiles And booIsStile Then
                                strPartProfile = "BU651"
                            End If
                    End Select
                Case "UMDSS" 'UFO, UFH, XL sash
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            ' The four Ifs run in sequence and each can overwrite the last. At 2
                            ' 1/4" with wide stiles, "Left Stile" goes 1612, 1616, then 1709,
                            ' while "Top Rail" stays 1612. The 1561 rule needs wide stiles off,
                            ' and the 1709 rule needs a stile. Without wide stiles, every piece at
                            ' 2 1/4" ends as 1561.
                            strPartProfile = "1612"
                            If booWidestiles And booIsStile Then
                                strPartProfile = "1616"
                            End If
                            If strPanelThickness = "2 1/4""" And Not booWidestiles Then
                                strPartProfile = "1561"
                            End If
                            If strPanelThickness = "2 1/4""" And booWidestiles And booIsStile Then
                                strPartProfile = "1709"
                            End If
                            'Studio Cladding Top Rail, Stile.
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            strPartProfile = "BU611"
                            If booWidestiles And booIsStile Then
                                strPartProfile = "BU612"
                            End If
                    End Select
                ' In center-line mode the part comes only from the cascade tables, and thickness
                ' and wide stiles are ignored. Outside that mode the rules match the UMDSS entry
                ' above.
                Case "UID134"  ' Orphaned at 26.0
                    'UFH
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            ' The cascade captured earlier belongs to this exact piece, so the
                            ' Left, Right, Top and Bottom tables each read a value that was filled
                            ' for it.
                            If booSpecifyheightfromcenterline Then
                                If booIsStile Then
                                    If strPartDescription.Contains("Left") Then
                                        ' Select Case on a Single tests exact equality. The listed
                                        ' sizes are fractions with denominators up to 64 (for
                                        ' example 2.828125 is 2 53/64), which Single holds
                                        ' exactly, so an entered size matches only if it is
                                        ' exactly one of these. A size such as 2.83 matches
                                        ' nothing and the piece ends with no profile.
                                        Select Case dblLeftStileCascade
                                            Case 2.625  ' e_ufh1_a6x_lsbwc_exh_frm
                                                strPartProfile = "1612"
                                            Case 2.6875  ' e_ufh1_a6x_lsbwc_exh_frm  
                                                strPartProfile = "1568"
                                            Case 2.828125  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "1987"
                                            Case 2.984375  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "1981"
                                            Case 4.53125  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "1616"
                                            Case 4.59375  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "1618"
                                            Case 6  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "1602"
                                            Case 6.0625  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "1604"
                                        End Select
                                    Else
                                        ' This table repeats the left-stile table entry for entry,
                                        ' so both stiles with the same cascade get the same part.
                                        Select Case dblRightStileCascade
                                            Case 2.625  ' e_ufh1_a6x_lsbwc_exh_frm
                                                strPartProfile = "1612"
                                            Case 2.6875  ' e_ufh1_a6x_lsbwc_exh_frm   
                                                strPartProfile = "1568"
                                            Case 2.828125  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "1987"
                                            Case 2.984375  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "1981"
                                            Case 4.53125  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "1616"
                                            Case 4.59375  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "1618"
                                            Case 6  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "1602"
                                            Case 6.0625  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "1604"
                                        End Select

                                    End If
                                Else
                                    ' Rails list only three sizes, fewer than the stile tables. A
                                    ' rail cascade of 2.6875, 2.984375, 4.53125, 4.59375 or 6.0625
                                    ' therefore finds no entry.
                                    If strPartDescription.Contains("Top") Then
                                        Select Case dblTopRailCascade
                                            Case 2.625  ' e_ufh1_a6x_n_csbwc_exh_frm ' French New Rail (Earlier 1650)
                                                strPartProfile = "1612"
                                            Case 2.828125  ' e_ufh1_b6x_n_csbwc_exh_frm ' 6x rail (Earlier FWN / 1774)
                                                strPartProfile = "1987"
                                            Case 6  ' e_ufh1_esbwc_n_csbwc_exh_frm 'Triplex rail (Earlier FWN / 1544)
                                                strPartProfile = "1602"
                                        End Select
                                    Else ' Bottom
                                        ' Any rail whose description lacks "Top" lands here, which
                                        ' within this Case means "Bottom Rail"; it reads the
                                        ' bottom cascade.
                                        Select Case dblBottomRailCascade
                                            Case 2.625  ' e_ufh1_a6x_n_csbwc_exh_frm ' French New Rail (Earlier 1650)
                                                strPartProfile = "1612"
                                            Case 2.828125  ' e_ufh1_b6x_n_csbwc_exh_frm ' 6x rail (Earlier FWN / 1774)
                                                strPartProfile = "1987"
                                            Case 6  ' e_ufh1_esbwc_n_csbwc_exh_frm 'Triplex rail (Earlier FWN / 1544)
                                                strPartProfile = "1602"
                                        End Select
                                    End If
                                End If
                            Else ' For all case.
                                ' Outside center-line mode these four Ifs repeat the UMDSS rules,
                                ' so the same thickness and wide-stile trace applies.
                                strPartProfile = "1612"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "1616"
                                End If
                                If strPanelThickness = "2 1/4""" And Not booWidestiles Then
                                    strPartProfile = "1561"
                                End If
                                If strPanelThickness = "2 1/4""" And booWidestiles And booIsStile Then
                                    strPartProfile = "1709"
                                End If
                            End If
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            ' The extrusion tables use the same sizes as the rail and stile tables
                            ' but map neighbouring pairs to one part. For example, both 2.828125
                            ' and 2.984375 give BU622, and both 6 and 6.0625 give BU615.
                            If booSpecifyheightfromcenterline Then
                                If booIsStile Then
                                    If strPartDescription.Contains("Left") Then
                                        Select Case dblLeftStileCascade
                                            Case 2.625  ' e_ufh1_a6x_lsbwc_exh_frm
                                                strPartProfile = "BU611"
                                            Case 2.6875  ' e_ufh1_lsbwc_exh_frm  
                                                strPartProfile = "BU611"
                                            Case 2.828125  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "BU622"
                                            Case 2.984375  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "BU622"
                                            Case 4.53125  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "BU612"
                                            Case 4.59375  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "BU612"
                                            Case 6  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "BU615"
                                            Case 6.0625  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "BU615"
                                        End Select
                                    Else
                                        Select Case dblRightStileCascade
                                            Case 2.625  ' e_ufh1_a6x_lsbwc_exh_frm   
                                                strPartProfile = "BU611"
                                            Case 2.6875  ' e_ufh1_lsbwc_exh_frm  
                                                strPartProfile = "BU611"
                                            Case 2.828125  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "BU622"
                                            Case 2.984375  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "BU622"
                                            Case 4.53125  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "BU612"
                                            Case 4.59375  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "BU612"
                                            Case 6  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "BU615"
                                            Case 6.0625  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "BU615"
                                        End Select
                                    End If
                                Else
                                    If strPartDescription.Contains("Top") Then
                                        Select Case dblTopRailCascade

                                            Case 2.625  ' e_ufh1_a6x_n_csbwc_exh_frm ' French New Rail (Earlier 1650)
                                                strPartProfile = "BU611"
                                            Case 2.828125  ' e_ufh1_b6x_n_csbwc_exh_frm ' 6x rail (Earlier FWN / 1774)
                                                strPartProfile = "BU622"
                                            Case 6  ' e_ufh1_esbwc_n_csbwc_exh_frm 'Triplex rail (Earlier FWN / 1544)
                                                strPartProfile = "BU615"
                                        End Select
                                    Else ' Bottom
                                        Select Case dblBottomRailCascade
                                            Case 2.625  ' e_ufh1_a6x_n_csbwc_exh_frm ' French New Rail (Earlier 1650)
                                                strPartProfile = "BU611"
                                            Case 2.828125  ' e_ufh1_b6x_n_csbwc_exh_frm ' 6x rail (Earlier FWN / 1774)
                                                strPartProfile = "BU622"
                                            Case 6  ' e_ufh1_esbwc_n_csbwc_exh_frm 'Triplex rail (Earlier FWN / 1544)
                                                strPartProfile = "BU615"
                                        End Select
                                    End If
                                End If
                            Else
                                ' Without center-line mode the extrusion ignores thickness, and
                                ' only a wide stile swaps it to BU612.
                                strPartProfile = "BU611"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "BU612"
                                End If
                            End If
                    End Select
                ' UID214 and URID214 share all cascade tables. The callout matters only outside
                ' center-line mode, where URID214 starts at 1549 and UID214 at 1561. No branch of
                ' this entry reads thickness.
                Case "UID214", "URID214"
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            If booSpecifyheightfromcenterline Then
                                If booIsStile Then
                                    If strPartDescription.Contains("Left") Then
                                        ' Same sizes as the UID134 stile table, with a different
                                        ' part for each size.
                                        Select Case dblLeftStileCascade
                                            Case 2.625  ' e_ufh1_a6x_lsbwc_exh_frm
                                                strPartProfile = "1561"
                                            Case 2.6875  ' e_ufh1_a6x_lsbwc_exh_frm  
                                                strPartProfile = "6664"
                                            Case 2.828125  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "6625"
                                            Case 2.984375  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "6650"
                                            Case 4.53125  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "1709"
                                            Case 4.59375  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "1701"
                                            Case 6  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "1556"
                                            Case 6.0625  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "1665"
                                        End Select
                                    Else
                                        Select Case dblRightStileCascade
                                            Case 2.625  ' e_ufh1_a6x_lsbwc_exh_frm   
                                                strPartProfile = "1561"
                                            Case 2.6875  ' e_ufh1_a6x_lsbwc_exh_frm   
                                                strPartProfile = "6664"
                                            Case 2.828125  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "6625"
                                            Case 2.984375  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "6650"
                                            Case 4.53125  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "1709"
                                            Case 4.59375  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "1701"
                                            Case 6  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "1556"
                                            Case 6.0625  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "1665"
                                        End Select
                                    End If
                                Else
                                    If strPartDescription.Contains("Top") Then
                                        ' The rail tables reuse stile parts: rail 2.828125 gives
                                        ' 6650 and rail 6 gives 1665, which are the stile parts
                                        ' for 2.984375 and 6.0625.
                                        Select Case dblTopRailCascade
                                            Case 2.625  ' e_ufh1_a6x_n_csbwc_exh_frm ' French New Rail (Earlier 1650)
                                                strPartProfile = "1561"
                                            Case 2.828125  ' e_ufh1_b6x_n_csbwc_exh_frm ' 6x rail (Earlier FWN / 1774)
                                                strPartProfile = "6650"
                                            Case 6  ' e_ufh1_esbwc_n_csbwc_exh_frm 'Triplex rail (Earlier FWN / 1544)
                                                strPartProfile = "1665"
                                        End Select
                                    Else ' Bottom
                                        Select Case dblBottomRailCascade
                                            Case 2.625  ' e_ufh1_a6x_n_csbwc_exh_frm ' French New Rail (Earlier 1650)
                                                strPartProfile = "1561"
                                            Case 2.828125  ' e_ufh1_b6x_n_csbwc_exh_frm ' 6x rail (Earlier FWN / 1774)
                                                strPartProfile = "6650"
                                            Case 6  ' e_ufh1_esbwc_n_csbwc_exh_frm 'Triplex rail (Earlier FWN / 1544)
                                                strPartProfile = "1665"
                                        End Select
                                    End If

                                End If
                            Else ' for All case    
                                ' Example outside center-line mode: URID214 "Left Stile" with wide
                                ' stiles starts at 1549 and is replaced by 1709, while its "Bottom
                                ' Rail" stays 1549.
                                If strMilenixProfileCallout = "URID214" Then
                                    strPartProfile = "1549"
                                Else
                                    strPartProfile = "1561"
                                End If

                                If booWidestiles And booIsStile Then
                                    strPartProfile = "1709"
                                End If
                            End If

                        ' These extrusion cascade tables hold the same sizes and codes as the
                        ' UID134 ones, so both callouts return the same extrusion part for the
                        ' same cascade.
                        Case "Top Rail Extrusion", "Bottom Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion"
                            If booSpecifyheightfromcenterline Then
                                If booIsStile Then
                                    If strPartDescription.Contains("Left") Then
                                        Select Case dblLeftStileCascade
                                            Case 2.625  ' e_ufh1_a6x_lsbwc_exh_frm
                                                strPartProfile = "BU611"
                                            Case 2.6875  ' e_ufh1_a6x_lsbwc_exh_frm     
                                                strPartProfile = "BU611"
                                            Case 2.828125  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "BU622"
                                            Case 2.984375  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "BU622"
                                            Case 4.53125  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "BU612"
                                            Case 4.59375  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "BU612"
                                            Case 6  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "BU615"
                                            Case 6.0625  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "BU615"
                                        End Select
                                    Else
                                        Select Case dblRightStileCascade
                                            Case 2.625  ' e_ufh1_a6x_lsbwc_exh_frm   
                                                strPartProfile = "BU611"
                                            Case 2.6875  ' e_ufh1_a6x_lsbwc_exh_frm   
                                                strPartProfile = "BU611"
                                            Case 2.828125  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "BU622"
                                            Case 2.984375  ' e_ufh1_b6x_lsbwc_exh_frm
                                                strPartProfile = "BU622"
                                            Case 4.53125  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "BU612"
                                            Case 4.59375  ' e_ufh1_esbwc4x_lsbwc_exh_frm
                                                strPartProfile = "BU612"
                                            Case 6  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "BU615"
                                            Case 6.0625  ' e_ufh1_wsbwc_lsbwc_exh_frm
                                                strPartProfile = "BU615"
                                        End Select
                                    End If
                                Else
                                    If strPartDescription.Contains("Top") Then
                                        Select Case dblTopRailCascade
                                            Case 2.625  ' e_ufh1_a6x_n_csbwc_exh_frm ' French New Rail (Earlier 1650)
                                                strPartProfile = "BU611"
                                            Case 2.828125  ' e_ufh1_b6x_n_csbwc_exh_frm ' 6x rail (Earlier FWN / 1774)
                                                strPartProfile = "BU622"
                                            Case 6  ' e_ufh1_esbwc_n_csbwc_exh_frm 'Triplex rail (Earlier FWN / 1544)
                                                strPartProfile = "BU615"
                                        End Select
                                    Else 'Bottom
                                        Select Case dblBottomRailCascade
                                            Case 2.625  ' e_ufh1_a6x_n_csbwc_exh_frm ' French New Rail (Earlier 1650)
                                                strPartProfile = "BU611"
                                            Case 2.828125  ' e_ufh1_b6x_n_csbwc_exh_frm ' 6x rail (Earlier FWN / 1774)
                                                strPartProfile = "BU622"
                                            Case 6  ' e_ufh1_esbwc_n_csbwc_exh_frm 'Triplex rail (Earlier FWN / 1544)
                                                strPartProfile = "BU615"
                                        End Select
                                    End If
                                End If
                            Else
                                ' Outside center-line mode the extrusion depends only on wide
                                ' stiles, just as in the UID134 entry.
                                strPartProfile = "BU611"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "BU612"
                                End If

                            End If
                    End Select
                ' Thickness is not read here. Only wide stiles change the stile part to 1616 and
                ' the stile extrusion to BU612.
                Case "URID134"
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            strPartProfile = "1612"
                            If booWidestiles And booIsStile Then
                                strPartProfile = "1616"
                            End If
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            strPartProfile = "BU611"
                            If booWidestiles And booIsStile Then
                                strPartProfile = "BU612"
                            End If
                    End Select
                Case "URMDSS" 'UFO,UFH
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            strPartProfile = "1612"
                            ' Wide stiles need an exact thickness match, so a wide stile whose
                            ' thickness is neither "1 3/4"" nor "2 1/4"" keeps 1612. A non-wide
                            ' stile changes only at 2 1/4", to 1549.
                            If booIsStile Then
                                If booWidestiles And strPanelThickness = "1 3/4""" Then
                                    strPartProfile = "1616"
                                ElseIf booWidestiles And strPanelThickness = "2 1/4""" Then
                                    strPartProfile = "1709"
                                ElseIf strPanelThickness = "2 1/4""" Then
                                    strPartProfile = "1549"
                                End If
                            End If
                            ' At 2 1/4" the top rail is set outright: 1709 for wide stiles on one
                            ' of the four listed WindowTypes shapes, and 1549 otherwise.
                            If strPartDescription = "Top Rail" And strPanelThickness = "2 1/4""" Then
                                If booWidestiles And (oParentWindow.Shape = WindowTypes.FiveSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.FiveSidesGothic Or oParentWindow.Shape = WindowTypes.SixSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.SixSidesGothic) Then
                                    strPartProfile = "1709"
                                Else
                                    strPartProfile = "1549"
                                End If
                            End If
                            ' At 2 1/4" the bottom rail always takes 1549. At other thicknesses
                            ' both rails keep 1612 even with wide stiles.
                            If strPartDescription = "Bottom Rail" And strPanelThickness = "2 1/4""" Then
                                strPartProfile = "1549"
                            End If

                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            ' Extrusions do not check thickness. With wide stiles, the stile
                            ' extrusions, and the top rail extrusion on the four listed shapes
                            ' only, take BU612. The bottom rail extrusion always stays BU611.
                            strPartProfile = "BU611"
                            If booWidestiles Then
                                If booIsStile Then
                                    strPartProfile = "BU612"
                                ElseIf strPartDescription = "Top Rail Extrusion" And (oParentWindow.Shape = WindowTypes.FiveSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.FiveSidesGothic Or oParentWindow.Shape = WindowTypes.SixSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.SixSidesGothic) Then
                                    strPartProfile = "BU612"
                                End If
                            End If

                    End Select
                Case "URSPSS" 'Sterling
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            If strPanelThickness = "2 1/4""" Then
                                strPartProfile = "6988"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "1709"
                                End If
                            Else
                                ' At any thickness other than 2 1/4" with wide stiles: "Top Rail"
                                ' becomes 1612, "Bottom Rail" is reset to 6987 by the next If, and
                                ' stiles become 1616.
                                strPartProfile = "6987"
                                If booWidestiles And booIsRail Then
                                    strPartProfile = "1612"
                                End If
                                ' Follows the wide-rail rule so that the bottom rail keeps 6987 in
                                ' this branch whatever the flags.
                                If strPartDescription = "Bottom Rail" Then
                                    strPartProfile = "6987"
                                End If
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "1616"
                                End If
                            End If
                            'Studio Cladding Rail, Stile
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            ' Extrusions ignore thickness here; only wide stiles move the stile
                            ' extrusions to BU612.
                            strPartProfile = "BU611" 'Cladding
                            If booWidestiles And booIsStile Then
                                strPartProfile = "BU612"
                            End If
                    End Select
                Case "134SS-107"
                    'CSS 700 Series Sash Rails and Stiles
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            ' Fixed entry: no flag, thickness or shape changes the rail, stile or
                            ' extrusion part.
                            strPartProfile = "1642"

                            'Studio Cladding Rail, Stile
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            strPartProfile = "BU316"
                    End Select


                Case "DH134SS-107"
                    'CSS 700 Series Sash Rails and Stiles
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            ' Same rail and stile part as 134SS-107; only the extrusion part
                            ' differs.
                            strPartProfile = "1642"

                            'Studio Cladding Rail, Stile
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            strPartProfile = "BU611"
                    End Select

                Case "URDHSS"
                    'Sterling COntinuous Series
                    If strPanelThickness = "2 1/4""" Then
                        Select Case strPartDescription
                            Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                                ' At 2 1/4" the wide-stile rule changes only the stiles to 1709.
                                ' The shape rule that follows gives the top rail 1709 too on the
                                ' four listed shapes, while other rails keep 6668.
                                strPartProfile = "6668"
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "1709"
                                End If
                                If strPartDescription = "Top Rail" And booWidestiles And (oParentWindow.Shape = WindowTypes.FiveSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.FiveSidesGothic Or oParentWindow.Shape = WindowTypes.SixSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.SixSidesGothic) Then
                                    strPartProfile = "1709"
                                End If
                            Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                                ' The rules run in sequence. Wide stiles move rail extrusions to
                                ' BU611 and stile extrusions to BU612, then the shape rule moves
                                ' the top rail extrusion on to BU612. Example: wide stiles, shape
                                ' FiveSidesGothic, "Top Rail Extrusion" goes BU316, BU611, BU612.
                                strPartProfile = "BU316"
                                If booWidestiles And booIsRail Then
                                    strPartProfile = "BU611"
                                End If
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "BU612"
                                End If
                                If strPartDescription = "Top Rail Extrusion" And booWidestiles And (oParentWindow.Shape = WindowTypes.FiveSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.FiveSidesGothic Or oParentWindow.Shape = WindowTypes.SixSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.SixSidesGothic) Then
                                    strPartProfile = "BU612"
                                End If

                        End Select
                        'Conditional calls for rails and stiles of q corresponding to the panel thickness of 1 3/4" and 2 1/4"
                    Else
                        Select Case strPartDescription
                            Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                                ' Outside 2 1/4" the base is 1642. With wide stiles, rails take
                                ' 1612 and stiles 1616, and the shape rule lifts the top rail to
                                ' 1616 on the four listed shapes. The extrusion rules below match
                                ' the 2 1/4" branch exactly.
                                strPartProfile = "1642"
                                If booWidestiles And booIsRail Then
                                    strPartProfile = "1612"
                                End If
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "1616"
                                End If
                                If strPartDescription = "Top Rail" And booWidestiles And (oParentWindow.Shape = WindowTypes.FiveSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.FiveSidesGothic Or oParentWindow.Shape = WindowTypes.SixSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.SixSidesGothic) Then
                                    strPartProfile = "1616"
                                End If
                            Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                                strPartProfile = "BU316"
                                If booWidestiles And booIsRail Then
                                    strPartProfile = "BU611"
                                End If
                                If booWidestiles And booIsStile Then
                                    strPartProfile = "BU612"
                                End If
                                If strPartDescription = "Top Rail Extrusion" And booWidestiles And (oParentWindow.Shape = WindowTypes.FiveSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.FiveSidesGothic Or oParentWindow.Shape = WindowTypes.SixSidesGothicTransomAbove Or oParentWindow.Shape = WindowTypes.SixSidesGothic) Then
                                    strPartProfile = "BU612"
                                End If
                        End Select

                    End If
                ' These callout names also appear in the Wood/Clad table, but this entry serves
                ' only Extruded material and its extrusion descriptions. "Traditional Studio" has
                ' no entry here, so an Extruded sash with it returns no profile.
                Case "Sterling Studio", "XL Sterling Studio"
                    Select Case strPartDescription
                        Case "Top Rail", "Left Stile", "Right Stile"
                            strPartProfile = "1399"
                        Case "Bottom Rail"
                            strPartProfile = "1398"
                            'Studio Cladding Rail, Stile
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion"
                            strPartProfile = "BU322"
                        Case "Bottom Rail Extrusion"
                            strPartProfile = "BU321" 'Cladding
                    End Select

                ' Unlike the Wood/Clad Majesta entry, this one also lists extrusions, with its own
                ' part for the bottom rail extrusion.
                Case "Majesta Studio" 'Majesta
                    Select Case strPartDescription
                        Case "Top Rail", "Left Stile", "Right Stile"
                            strPartProfile = "1436"
                        Case "Bottom Rail"
                            strPartProfile = "1411"
                            'Studio Cladding Rail, Stile
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion"
                            strPartProfile = "BU310"
                        Case "Bottom Rail Extrusion"
                            strPartProfile = "BU882" 'Cladding
                    End Select
                Case "UCSS706", "URCSS706"
                    Select Case strPartDescription
                        ' Rails and stiles get different parts, chosen by the exact description
                        ' rather than by booIsStile.
                        Case "Top Rail", "Bottom Rail"
                            strPartProfile = "1070"
                        Case "Left Stile", "Right Stile"
                            strPartProfile = "1071"
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            strPartProfile = "BU107"
                            ' Only the top rail extrusion of a radius-head window changes, to
                            ' BU113, reusing the radius-head result computed at the start.
                            If strPartDescription = "Top Rail Extrusion" And booIsRadiusHead = True Then
                                strPartProfile = "BU113"
                            End If
                        Case "Top Rail Weatherstrip", "Left Stile Weatherstrip", "Right Stile Weatherstrip", "Bottom Rail Weatherstrip"
                            strPartProfile = "B5809" 'Glazing Kit

                    End Select
                Case "UCSSPO706"
                    ' Same layout as UCSS706 with its own codes, but without the radius-head rule.
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail"
                            strPartProfile = "1232"
                        Case "Left Stile", "Right Stile"
                            strPartProfile = "1236"
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            strPartProfile = "BU115"
                        Case "Top Rail Weatherstrip", "Left Stile Weatherstrip", "Right Stile Weatherstrip", "Bottom Rail Weatherstrip"
                            strPartProfile = "B5809" 'Glazing Kit

                    End Select
                Case "CSS"
                    ' Covers the same pieces as the Wood/Clad CSS entry and shares its
                    ' weatherstrip part, but has its own rail, stile and extrusion parts.
                    Select Case strPartDescription
                        Case "Top Rail", "Bottom Rail", "Left Stile", "Right Stile"
                            strPartProfile = "1874"
                            'CSS Studio Cladding
                        Case "Top Rail Extrusion", "Left Stile Extrusion", "Right Stile Extrusion", "Bottom Rail Extrusion"
                            strPartProfile = "BU106" 'Cladding
                            'CSS Studio Weatherstrip
                        Case "Top Rail Weatherstrip", "Left Stile Weatherstrip", "Right Stile Weatherstrip", "Bottom Rail Weatherstrip"
                            strPartProfile = "B5046" 'Weatherstrip
                    End Select


            End Select
#End Region
    End Select

    ' A value arrives here empty in several cases: an unlisted material or callout, a description
    ' the callout's table does not list, or a center-line cascade that is 0 or not one of the
    ' listed sizes.
    If strPartProfile = "" Then
        strPartProfile = "9999"
    End If

    ' After the check above the returned code is never empty, so callers can rely on a non-empty
    ' part code.
    Return strPartProfile

End Function

#End Region

#End Region

#End Region
#End Region

#End Region

#End Region

#End Region

End Class
