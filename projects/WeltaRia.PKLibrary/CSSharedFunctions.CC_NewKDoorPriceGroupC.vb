' Shared Boolean rules that decide, for a door unit, its price group, which parts to create
' (panel, glass, saddle, dentil shelf), its glass and lite style, its finish and whether it is
' sized for remodelling. Most methods first climb the ParentWindow chain to the top-level unit and
' read question answers there. Some go on to compare those answers with fixed strings, and others
' look up a flag in an attribute table keyed by panel style. Several rules are built from others:
' C excludes A, B is whatever is neither A nor C, Milenix "Any" excludes the PDL and non-PDL
' cases, and the standard remodel check combines the width and height checks. The functions hold
' no shared state, and each returns False when given Nothing.
Imports ZALDETIA.ComponentManager
Imports WeltaRia
Imports WeltaRia.Common
Imports WeltaRia.Common.Windows
Imports WeltaRia.Common.Math
Imports PK200.CommonConstants
Imports PK200.CommonLookupTables
Imports PK200.CommonRulesLibrary
Imports System.Text.RegularExpressions
Imports ZALDETIA.BuildFormula


Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Functions"
    ''' <summary>
    ''' Checks to see if the product is a new fiberglass door panel in Price Group C
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Price group C = Deluxe, Craftsman or Rustic panels, styles 684-CM9, 684-CM10 and 684-CM15,
    ''' or Standard panels with Capella, Catalina or Monterey designs</remarks>
    Public Shared Function CC_NewKDoorPriceGroupC(ByVal oWindow As Window) As Boolean
        ' A Nothing window falls through to False. The loop stops at the first window with no
        ' parent, so the panel questions are always read from the top-level unit, even when a
        ' child window is passed in.
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While

            Dim sPanelType As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Type", True, "")
            Dim sStyle As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Style", True, "")
            Dim Grain As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Grain", True, "")
            Dim emboss As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Decorative Design", True, "")
            Dim SashMat As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Sash Material", True, "")

            ' Only fiberglass new-style panels can be in a price group here. Any other sash
            ' material gives False before any style test is made.
            If CC_IsNewKDoorPanels(myUnit) And SashMat = "Fiberglass" Then
                ' Group A takes precedence. A unit that qualifies for A is never reported as C,
                ' even when its panel type or style matches below.
                If CC_NewKDoorPriceGroupA(myUnit) = False Then
                    ' VB evaluates the parenthesised groups separately. Deluxe, Craftsman or
                    ' Rustic panels, or styles 684-CM9/CM10/CM15, qualify whatever their design.
                    ' Standard panels qualify only with one of the three named designs. For
                    ' example, Standard with "Capella" gives True, while Standard with any other
                    ' design and a non-CM style gives False.
                    If (sPanelType = "Deluxe" Or sPanelType = "Craftsman" Or sPanelType = "Rustic" Or sStyle = "684-CM9" Or sStyle = "684-CM10" Or sStyle = "684-CM15") Or _
                       (sPanelType = "Standard" And (emboss = "Capella" Or emboss = "Catalina" Or emboss = "Monterey")) Then
                        Return True
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Checks to see if the product is a new fiberglass door panel in Price Group B
    ''' (neither Price Group A nor Price Group C)
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_NewKDoorPriceGroupB(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While

            Dim SashMat As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Sash Material", True, "")

            If CC_IsNewKDoorPanels(myUnit) And SashMat = "Fiberglass" Then
                ' For a fiberglass new-style panel, this makes A, B and C mutually exclusive, with
                ' each such unit in exactly one group, as long as A answers the same on each call.
                ' Because And does not short-circuit, C is still evaluated when A is True. In that
                ' case C returns False, so the result does not change.
                If CC_NewKDoorPriceGroupA(myUnit) = False And CC_NewKDoorPriceGroupC(myUnit) = False Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True if PDL glass
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_KDoorMilenixGlassPDL(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While
            If CC_IsNewKDoorPanels(myUnit) Then
                Dim paneltype As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Type", True, "")
                Dim PdL As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel with Glass", True, "")
                Dim sMilenixStyle As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Style", True, "")

                ' The PDL and non-PDL rules share this gate and differ only in the "SDL" test, so
                ' a Deluxe Non-Decorative new panel is always exactly one of the two.
                If paneltype = "Deluxe" And PdL = "Non-Decorative" Then
                    ' String.Contains is ordinal and case-sensitive. A style containing "SDL"
                    ' counts as PDL, but one with lowercase "sdl" does not.
                    If sMilenixStyle.Contains("SDL") Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True if Non-PDL glass
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_KDoorMilenixGlassNonPDL(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While
            If CC_IsNewKDoorPanels(myUnit) Then
                Dim paneltype As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Type", True, "")
                Dim PdL As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel with Glass", True, "")
                Dim sMilenixStyle As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Style", True, "")

                If paneltype = "Deluxe" And PdL = "Non-Decorative" Then
                    ' This is the exact negation of the PDL style test above, so the two functions
                    ' never both return True.
                    If Not sMilenixStyle.Contains("SDL") Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True if the glass size is Milenix glass that is neither PDL nor non-PDL
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_KDoorMilenixGlassAny(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While
            If CC_IsNewKDoorPanels(myUnit) Then
                ' The glass size is read from the "Glass" section, not "Unit", unlike the panel
                ' questions.
                Dim sMilenix As String = GetQuestionCurrentBackEndValue(myUnit, "Glass", "Glass Size", True, "")

                ' The glass-size text only needs to contain "Milenix" somewhere.
                If sMilenix.Contains("Milenix") Then
                    ' PDL and non-PDL together cover every Deluxe panel with Non-Decorative glass.
                    ' So this is True for Milenix glass on any other combination. For example,
                    ' Standard with Decorative gives True, and Deluxe with Non-Decorative gives
                    ' False.
                    If CC_KDoorMilenixGlassPDL(myUnit) = False And CC_KDoorMilenixGlassNonPDL(myUnit) = False Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True if a door panel is created for a complete unit or a sash only
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_CreateDoorPanel_BradedorSupply(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While
            Dim UnitType As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Unit Type", True, "")
            ' "Glass Only" units are not accepted here, although the glass-creation rules below
            ' accept them.
            If CC_IsNewKDoorPanels(myUnit) AndAlso (UnitType = "Complete Unit" Or UnitType = "Sash Only") Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Creates glass for the door
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_CreateDoorGlass_BradedorSupply(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While
            Dim UnitType As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Unit Type", True, "")
            Dim sGlassType As String = GetQuestionCurrentBackEndValue(myUnit, "Glass", "Glass Size", True, "")
            Dim sPOM As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel with Glass", True, "")
            Dim sPanelType As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Type", True, "")
            If CC_IsNewKDoorPanels(myUnit) Then
                ' Craftsman panels never get door glass from this rule, whatever glass option is
                ' chosen. Glass-only orders are accepted alongside complete units and sash-only
                ' orders.
                If (UnitType = "Complete Unit" Or UnitType = "Sash Only" Or UnitType = "Glass Only") And sPanelType <> "Craftsman" Then
                    ' "Non-Decorative" is not in this list, so a Deluxe panel with Non-Decorative
                    ' glass returns False here.
                    If sPOM = "Decorative" Or sPOM = "Glass With Blinds" Or sPOM = "Venting Glass" Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Creates glass for the door
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_CreateDoorGlass_Cardnial(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While
            Dim UnitType As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Unit Type", True, "")
            Dim sGlasssize As String = GetQuestionCurrentBackEndValue(myUnit, "Glass", "Glass Size", True, "")

            ' This variant also accepts CGI myQ units. It does not look at panel type. It needs
            ' the glass size to contain "Milenix Glass", which is stricter than the "Milenix" test
            ' above.
            If (CC_IsNewKDoorPanels(myUnit) Or CC_IsCGImyQ(myUnit)) AndAlso (UnitType = "Complete Unit" Or UnitType = "Sash Only" Or UnitType = "Glass Only") AndAlso sGlasssize.Contains("Milenix Glass") Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' True if a saddle is created for the door
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_CreateDoorSaddle_BradedorSupply(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While
            Dim UnitType As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Unit Type", True, "")
            Dim partType As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Component Part Type", True, "")
            Dim PanelType As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Type", True, "")
            Dim POM As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel with Glass", True, "")
            Dim PanelStyle As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Style", True, "")
            ' VB binds And tighter than Or. The unit-type clause therefore reads ((Complete or
            ' Sash) and not Craftsman) or (part kit for Saddle Only), so saddle-only kits skip the
            ' Craftsman exclusion. The glass clause reads Decorative or (Blinds and style not
            ' 684-CM9) or (Non-Decorative and style not "10 (Flush Glazed)"). So 684-CM9 with
            ' Decorative passes, and 684-CM9 with Glass With Blinds fails.
            If CC_IsNewKDoorPanels(myUnit) AndAlso ((UnitType = "Complete Unit" Or UnitType = "Sash Only") And PanelType <> "Craftsman" Or (UnitType = "Component Part Kit" And partType = "Saddle Only")) AndAlso (POM = "Decorative" Or POM = "Glass With Blinds" And PanelStyle <> "684-CM9" Or (POM = "Non-Decorative" And PanelStyle <> "10 (Flush Glazed)")) Then
                Return True
            End If
            ' The CGI myQ path is checked only if the new-panel path did not return. It ignores
            ' panel type and glass option and needs the exact style "1 Lite Over Pet Portal".
            If CC_IsCGImyQ(myUnit) AndAlso (UnitType = "Complete Unit" Or UnitType = "Sash Only" Or (UnitType = "Component Part Kit" And partType = "Saddle Only")) AndAlso (PanelStyle = "1 Lite Over Pet Portal") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True if a dentil shelf on the exterior is created for a Standard or Craftsman door panel
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_CreateDentilShelf_BradedorSupply(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While
            Dim UnitType As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Unit Type", True, "")
            ' This answer is read from the window passed in, not from the top-level unit, so a
            ' child window's own Dentil Shelf answer decides.
            Dim sDentil As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Dentil Shelf", True, "")
            Dim sPanelType As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Type", True, "")
            If CC_IsNewKDoorPanels(myUnit) AndAlso (UnitType = "Complete Unit" Or UnitType = "Sash Only") Then
                ' Both conditions are needed. For example, a Rustic panel with "Dentil Shelf on
                ' Exterior" gives False.
                If sDentil = "Dentil Shelf on Exterior" And (sPanelType = "Standard" Or sPanelType = "Craftsman") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' true if unit requires two extension jambs
    ''' (Ultra inswing units by frame thickness and jamb depth)
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_UnitUses2Extension(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            ' This rule does not climb to the parent. Every question is read from oWindow itself,
            ' and the two door checks are computed once and reused in the unit-type condition
            ' below.
            Dim ExtDoorprofile As Boolean = CC_IsExteriorDoor(oWindow)
            Dim trnsinswing As Boolean = CC_IsSwingingDoorTransom(oWindow)
            If ExtDoorprofile = True Or trnsinswing = True Then
                If CC_IsUltra(oWindow) = True Then
                    Dim UnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
                    Dim UnitSwing As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
                    Dim sUnitModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                    Dim ExtWidth As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True, "")
                    ' An exterior door qualifies on its own. A swinging-door transom qualifies
                    ' only when its model is "Match Inswing Door Profile". For example, an inswing
                    ' transom with another model, and no exterior door profile, returns False.
                    If (UnitType = "Complete Unit" Or UnitType = "Frame Only" Or UnitType = "Mull Kit") And UnitSwing = "Inswing" And (ExtDoorprofile = True Or (trnsinswing = True And sUnitModel = "Match Inswing Door Profile")) Then
                        ' The jamb depth is read from the window's ParentWrapping and its
                        ' Casing-Jambs-Trim section, not from the window.
                        Dim cjd As VSAWrapping = oWindow.ParentWrapping
                        Dim sDoorJambDepth As String = GetQuestionCurrentBackEndValue(cjd, "Casing-Jambs-Trim", "Jamb Depth", True, "")
                        ' An empty frame thickness is treated the same as 1 3/4". Each literal
                        ' ends in a doubled quote, which is an escaped inch mark.
                        If ExtWidth = "1 3/4""" Or ExtWidth = "" Then
                            ' For example, 1 3/4" with a 7 9/16" jamb gives True, but 2 1/4" with
                            ' 7 9/16" gives False. The depths 8 1/16" and 8 9/16" appear in both
                            ' lists.
                            If sDoorJambDepth = "7 9/16""" Or sDoorJambDepth = "8 1/16""" Or sDoorJambDepth = "8 9/16""" Or sDoorJambDepth = "8 11/16""" Or sDoorJambDepth = "9""" Then
                                Return True
                            End If
                        ElseIf ExtWidth = "2 1/4""" Then
                            If sDoorJambDepth = "8 1/16""" Or sDoorJambDepth = "8 9/16""" Or sDoorJambDepth = "9 1/16""" Or sDoorJambDepth = "9 3/16""" Or sDoorJambDepth = "9 1/2""" Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Looks up the top-level unit's panel style in attribute table "156", with "-" passed for the
    ''' remaining lookup arguments. Only the exact text "True" yields True, so "true", "Yes" or an
    ''' empty result all give False.
    ''' </summary>
    Public Shared Function CC_KDoor2Lites(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While

            Dim sstyle As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Style", True, "")
            Dim sFlag As String = PK_LookupAttribute(myUnit, "156", sstyle, "-", "-")

            If sFlag = "True" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' This is the same style lookup as CC_KDoor2Lites, but against attribute table "228". Only an
    ''' exact "True" counts.
    ''' </summary>
    Public Shared Function CC_Fulllite(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While

            Dim sstyle As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Style", True, "")
            Dim sFlag As String = PK_LookupAttribute(myUnit, "228", sstyle, "-", "-")


            If sFlag = "True" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' This is the same style lookup as CC_KDoor2Lites, against attribute table "235".
    ''' </summary>
    Public Shared Function CC_Fullview(ByVal oWindow As Window) As Boolean


        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While

            Dim sstyle As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Style", True, "")
            Dim sFlag As String = PK_LookupAttribute(myUnit, "235", sstyle, "-", "-")


            If sFlag = "True" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' This is the same style lookup as CC_KDoor2Lites, against attribute table "229".
    ''' </summary>
    Public Shared Function CC_Halflite(ByVal oWindow As Window) As Boolean


        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While

            Dim sstyle As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Style", True, "")
            Dim sFlag As String = PK_LookupAttribute(myUnit, "229", sstyle, "-", "-")


            If sFlag = "True" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' This is the same style lookup as CC_KDoor2Lites, against attribute table "230".
    ''' </summary>
    Public Shared Function CC_Anybore(ByVal oWindow As Window) As Boolean


        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While

            Dim sstyle As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Style", True, "")
            Dim sFlag As String = PK_LookupAttribute(myUnit, "230", sstyle, "-", "-")


            If sFlag = "True" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' true if Spec to be stainable
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsKDoorStainable(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While
            Dim Style As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Style", True, "")
            Dim Grain As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Grain", True, "")
            ' Either a style substring or one of the listed grains is enough. The substring tests
            ' match anywhere, so style "684-FW3" gives True whatever its grain, and a Smooth grain
            ' with no marker gives False.
            If Style.Contains("FW") Or Style.Contains("FEW") Or Style.Contains("FLW") Or Grain = "Oak" Or Grain = "Cherry" Or Grain = "Mahogany" Or Grain = "Fir" Then
                Return True
            End If
        End If
        Return False
    End Function


    Public Shared Function CC_IsKDoorSmooth(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While
            Dim Style As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Style", True, "")
            Dim Grain As String = GetQuestionCurrentBackEndValue(myUnit, "Unit", "Panel Grain", True, "")
            ' These tests do not exclude the stainable ones. For example, style "684-F-12" with
            ' grain "Oak" is reported as both smooth and stainable.
            If Style.Contains("F-") Or Style.Contains("FE-") Or Style.Contains("FL-") Or Style.Contains("FSL-") Or Style.Contains("FESL-") Or Grain = "Smooth" Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_IsRemodSize(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            ' This reads oWindow directly without climbing to the parent, and passes False where
            ' the other reads pass True. Any nominal size containing "Remod" counts.
            Dim sSize As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
            If sSize.Contains("Remod") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True if Call width is 'Remodelling'
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsRemodWidth(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            ' The placeholder does not contain "Remod", so a dimension with no current answer
            ' gives False.
            Dim sSize As String = "  "
            Dim dimW As Dimension = oWindow.Dimensions("Call Width")
            If Not dimW.CurrentAnswer Is Nothing Then
                ' The displayed name of the chosen answer is tested, not a back-end value.
                sSize = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
            End If
            If sSize.Contains("Remod") Then
                Return True
            End If

        End If
        Return False
    End Function

    ''' <summary>
    ''' True if call height is 'Remodelling'
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsRemodHeight(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            ' This mirrors CC_IsRemodWidth, using the "Call Height" dimension.
            Dim sSize As String = "  "
            Dim dimW As Dimension = oWindow.Dimensions("Call Height")
            If Not dimW.CurrentAnswer Is Nothing Then
                sSize = oWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
            End If
            If sSize.Contains("Remod") Then
                Return True
            End If

        End If
        Return False
    End Function

    ''' <summary>
    ''' true if door set to remod size
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsStdRemodDoorSize(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim myUnit As Window = oWindow
            While Not myUnit.ParentWindow Is Nothing
                myUnit = myUnit.ParentWindow
            End While
            ' All three checks run against the window passed in, not the top-level unit. For
            ' example, a remodel width with a standard height gives False.
            Dim bExtDoor As Boolean = CC_IsExteriorDoor(oWindow)
            Dim bWidth As Boolean = CC_IsRemodWidth(oWindow)
            Dim bHeight As Boolean = CC_IsRemodHeight(oWindow)
            If bExtDoor And bWidth And bHeight Then
                Return True
            End If
        End If
        Return False
    End Function

#End Region
End Class
