' Answers yes/no questions about a window unit by reading its back-end question answers,
' dimensions and mull data, and mapping them through attribute lookups to a Boolean. Most methods
' first climb ParentWindow to the topmost window and read unit-level answers such as Hinging, Sub
' Unit Type and Operation from there. Several of them then pass the original window, not the top
' one, to PK_LookupAttribute, along with the read values as keys. A lookup counts as a yes only
' when it returns the exact text "True" or the named state, so an empty or unexpected result gives
' False. Every method returns False for a Nothing window.
Imports WeltaRia.VSABase
Imports System.Math
Imports WeltaRia.Constants
Imports WeltaRia.VSAB
Imports TormeVex

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' CC_IsFrenchHinged
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>true if hinge = FHL or FHR</returns>
    Public Shared Function CC_IsFrenchHinged(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            ' The Hinging answer is the only key, and "-" fills the two unused key positions of
            ' the attribute lookup.
            Dim strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            Dim strIsFrenchHinged = CommonConstants.PK_LookupAttribute(oWindow, "114", strHinging, "-", "-")
            ' Only the exact string "True" counts, so a blank lookup result or any other text
            ' falls through to False.
            If strIsFrenchHinged = "True" Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' CC_IsFrenchHingedRight: returns true if is French hinged and crecieving panel is to the right of the hinge
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsFrenchHingedRight(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            ' Same pattern as CC_IsFrenchHinged, but the Hinging answer is looked up against
            ' attribute "284" instead of "114".
            Dim strIsFrenchHingedRight = CommonConstants.PK_LookupAttribute(oWindow, "284", strHinging, "-", "-")
            If strIsFrenchHingedRight = "True" Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' CC_IsFrenchHingedLeft: returns true if is French hinged and crecieving panel is to the leftt of the hinge
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsFrenchHingedLeft(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            ' Attribute "285" is the left-side counterpart of the "284" lookup in
            ' CC_IsFrenchHingedRight.
            Dim strIsFrenchHingedLeft = CommonConstants.PK_LookupAttribute(oWindow, "285", strHinging, "-", "-")
            If strIsFrenchHingedLeft = "True" Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' CC_IsAllStat
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>if hinging = Stationary or (hinging= Sidelite and Operation = stationary)</returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsAllStat(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oTempWindow As WeltaRia.Window = oWindow
            'Find this unit parent window
            Do While Not oTempWindow.ParentWindow Is Nothing
                oTempWindow = oTempWindow.ParentWindow
            Loop
            ' Hinging comes from the window passed in, while Sidelite Operation comes from the
            ' topmost parent, so a child panel can be judged with its own hinging but the unit's
            ' sidelite setting.
            Dim strSubprod As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            Dim strSidelite As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Sidelite Operation", True, "") '*COE CORE PKF CHANGE
            Dim strIsAllStat As String = "False"
            Dim bIsTransom As Boolean = CC_IsTransom(oWindow)
            Dim bIsPicture = CC_IsPicture(oWindow)
            Dim bIsStudio As Boolean = CC_IsStudio(oWindow)
            Dim bIsLiftandSlide = CC_IsLiftandSlide(oWindow)
            Dim bIsMultiSlide = CC_IsMultiSlide(oWindow)

            ' A transom or studio unit has its hinging replaced with "S" before the lookup,
            ' whatever its actual Hinging answer was.
            If bIsTransom Or bIsStudio Or bIsPicture And Not bIsPicture Then
                strSubprod = "S"
            End If

            ' A sidelite hinging is rewritten to a side code only when the sidelite vents. For
            ' example, "SDLT" with "Venting - Hinge Left" becomes "L", while "SDLT" with any other
            ' operation stays "SDLT" for the lookup.
            If strSubprod = "SDLT" Then
                If strSidelite = "Venting - Hinge Left" Then
                    strSubprod = "L"
                ElseIf strSidelite = "Venting - Hinge Right" Then
                    strSubprod = "R"
                End If
            End If


            ' For lift-and-slide or multi-slide units, a "Specify Other" hinging is replaced with
            ' the value of the ReturnLSUnitHinging custom string, so the lookup below sees that
            ' value instead.
            If (bIsLiftandSlide Or bIsMultiSlide) And strSubprod = "Specify Other" Then 'Related to DE51833 - for LS Patio Doors Picture Window Should always be stationary 
                strSubprod = CustomString("ReturnLSUnitHinging", oWindow.ParentCommon, oWindow)
            End If

            ' Whatever hinging code survived the rewrites above is the single key for attribute
            ' "118". Only a "True" result makes the unit all-stationary.
            strIsAllStat = CommonConstants.PK_LookupAttribute(oWindow, "118", strSubprod, "-", "-")
            '-PK1301 Customizations(DE37195) End

            If strIsAllStat = "True" Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Return true if Sash is active
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsActiveSash(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oTempWindow As WeltaRia.Window = oWindow
            'Find this unit parent window
            Do While Not oTempWindow.ParentWindow Is Nothing
                oTempWindow = oTempWindow.ParentWindow
            Loop

            ' All three keys come from the topmost window, but the lookup below is still made
            ' against the window passed in.
            Dim strSubUnitType As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Sub Unit Type", True, "")
            Dim strSubprod As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Hinging", True, "")
            Dim strOperation As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Operation", True, "")
            Dim strIsActiveSash As String = "False"
            ' Only an exterior door with a blank Sub Unit Type can be active. CC_IsInactiveSash
            ' requires the opposite, a non-blank Sub Unit Type.
            If strSubUnitType = "" And CC_IsExteriorDoor(oTempWindow) Then
                If CommonConstants.PK_LookupAttribute(oWindow, "287", strSubprod, strSubUnitType, strOperation) = "Active" Then
                    ' Assigning the Boolean True to this String variable stores "True", which is
                    ' what the comparison after the If checks for.
                    strIsActiveSash = True
                End If
            End If

            If strIsActiveSash = "True" Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Return true if Sash is inactive
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsInactiveSash(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oTempWindow As WeltaRia.Window = oWindow
            'Find this unit parent window
            Do While Not oTempWindow.ParentWindow Is Nothing
                oTempWindow = oTempWindow.ParentWindow
            Loop

            Dim strSubUnitType As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Sub Unit Type", True, "")
            Dim strSubprod As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Hinging", True, "")
            Dim strOperation As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Operation", True, "")
            Dim strIsInactiveSash As String = "False"
            ' The mirror image of CC_IsActiveSash: a non-blank Sub Unit Type is required, and the
            ' same "287" lookup must return "Inactive".
            If strSubUnitType <> "" And CC_IsExteriorDoor(oTempWindow) Then
                If CommonConstants.PK_LookupAttribute(oWindow, "287", strSubprod, strSubUnitType, strOperation) = "Inactive" Then
                    strIsInactiveSash = True
                End If
            End If

            If strIsInactiveSash = "True" Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Return true is the product is a common frame product 
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsCommonFrameProduct(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bReturn As Boolean = False
            'Get all Common Frame Groups passed in
            Dim oFrameGroups As FrameGroupCollection = GetCommonFrameGroups(oWindow)

            If Not oFrameGroups Is Nothing AndAlso oFrameGroups.Count > 0 Then
                'Loop thru the Common FrameGroup that participates
                For Each oFrameGroup As FrameGroup In oFrameGroups
                    ' The search stops at the first group that contains the window, so any later
                    ' group that also holds it is never checked.
                    If oFrameGroup.WIDs.Contains(oWindow) Then
                        ' For example, a group whose WIDs holds only this window gives False,
                        ' while one holding this window and a neighbour gives True.
                        If oFrameGroup.WIDs.Count > 1 Then
                            bReturn = True
                        End If
                        Exit For
                    End If
                Next oFrameGroup
            End If

            Return bReturn
        End If
        Return False
    End Function

    ''' <summary>
    ''' Return true if Sash is stationary
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsStatSash(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oTempWindow As WeltaRia.Window = oWindow
            'Find this unit parent window
            Do While Not oTempWindow.ParentWindow Is Nothing
                oTempWindow = oTempWindow.ParentWindow
            Loop

            Dim strUnitType As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Unit Type", True, "")
            Dim strSubunitType As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Sub Unit Type", True, "")
            Dim strSubprod As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Hinging", True, "")
            Dim strOperation As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Operation", True, "")
            Dim strIsStatSash As String = "False"

            ' Sliding doors are tested first and take the "286" lookup result directly, so an
            ' exterior door is checked against "287" only when it is not a sliding door that
            ' passed this test. Screen Only units and blank sub unit types never reach the
            ' sliding-door lookup.
            If strSubunitType <> "" And strUnitType <> "Screen Only" And CC_IsSlidingDoor(oTempWindow) Then
                strIsStatSash = CommonConstants.PK_LookupAttribute(oWindow, "286", strSubunitType, strSubprod, "-")
            ElseIf strSubunitType <> "" And CC_IsExteriorDoor(oTempWindow) Then
                ' Here the lookup must return the word "Stationary". The string variable is then
                ' set to "True" by assigning the Boolean True.
                If CommonConstants.PK_LookupAttribute(oWindow, "287", strSubprod, strSubunitType, strOperation) = "Stationary" Then
                    strIsStatSash = True
                End If
            End If

            If strIsStatSash = "True" Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns TRUE if the unit is a vent or recieving panel of a sidelite ventor 3Panel sidelite
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    Public Shared Function CC_IsVentingSidelite(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oTempWindow As Window = oWindow
            'Find this unit parent window
            Do While Not oTempWindow.ParentWindow Is Nothing
                oTempWindow = oTempWindow.ParentWindow
            Loop

            Dim strSubprod As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Hinging", True, "")
            Dim strSidelite As String = GetQuestionCurrentBackEndValue(oTempWindow, "Unit", "Sidelite Operation", True, "") '*COE CORE PKF CHANGE
            Dim strIsVentSidelite As String = "False"
            ' AndAlso skips the sidelite check when the hinging is not "SDLT". Either venting
            ' hinge side qualifies, which matches the two cases CC_IsAllStat remaps to "L" and
            ' "R".
            If strSubprod = "SDLT" AndAlso (strSidelite = "Venting - Hinge Left" Or strSidelite = "Venting - Hinge Right") Then
                strIsVentSidelite = "True"
            End If

            If strIsVentSidelite = "True" Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_CustomWidth(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            ' The Call Width dimension and the window's actual width are passed together to
            ' ValidateCustomSize, which decides the result.
            Return ValidateCustomSize(oWindow.Dimensions("Call Width"), oWindow.Width)
        End If
        Return False
    End Function

    Public Shared Function CC_CustomHeight(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            ' Height counterpart of CC_CustomWidth, pairing the Call Height dimension with the
            ' actual height.
            Return ValidateCustomSize(oWindow.Dimensions("Call Height"), oWindow.Height)
        End If
        Return False
    End Function

    Public Shared Function CC_IsCustomSizeUnit(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oCallWidth As WeltaRia.Dimension = oWindow.Dimensions("Call Width")
            Dim oCallHeight As WeltaRia.Dimension = oWindow.Dimensions("Call Height")
            'Code change for DE57487
            If Not oCallWidth.CurrentAnswer Is Nothing AndAlso Not oCallHeight.CurrentAnswer Is Nothing Then
                Dim strCallWidth As String = oCallWidth.CurrentAnswer.ToString()
                Dim strCallHeight As String = oCallHeight.CurrentAnswer.ToString()
                ' A call size counts as custom when its text contains "Custom" or is empty. For
                ' example, width "36" with an empty height answer still returns True.
                If strCallWidth.Contains("Custom") Or strCallHeight.Contains("Custom") Or (strCallWidth = "" Or strCallHeight = "") Then
                    Return True
                End If
            Else
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function CC_IsCustomWidthUnit(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oCallWidth As WeltaRia.Dimension = oWindow.Dimensions("Call Width")
            'Code change for DE57487
            If Not oCallWidth.CurrentAnswer Is Nothing Then
                Dim strCallWidth As String = oCallWidth.CurrentAnswer.ToString()
                If strCallWidth.Contains("Custom") Then
                    Return True
                End If
            Else
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function CC_IsCustomHeightUnit(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oCallHeight As WeltaRia.Dimension = oWindow.Dimensions("Call Height")
            'Code change for DE57487
            If Not oCallHeight.CurrentAnswer Is Nothing Then
                Dim strCallHeight As String = oCallHeight.CurrentAnswer.ToString()
                If strCallHeight.Contains("Custom") Then
                    Return True
                End If
            Else
                Return True
            End If
        End If
        Return False
    End Function

    'SOLNEVO-1705 (DE34346) START
    ''' <summary>
    ''' CC_UnitNotAvailableWithGlass: Returns true if this unit is not available with glass or a frame with a fixed patio panel.Interior screen will not be added if SOLNEVO Parent has no Glass screen else All screen
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_UnitNotAvailableWithGlass(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bIsHeritage As Boolean
            Dim bIsUltra As Boolean

            'Get Top Parent Window
            Dim oTopWindow As WeltaRia.Window = oWindow 'DE28337 
            ' Every answer below is read from the topmost window. The checks run in order, and the
            ' first match returns True.
            Do While Not oTopWindow.ParentWindow Is Nothing
                oTopWindow = oTopWindow.ParentWindow
            Loop


            Dim strModel As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Model", True, "")
            Dim strPanelStyle As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Panel Style", True, "")
            Dim strPTACLouver As String = GetQuestionCurrentBackEndValue(oTopWindow, "PTAC", "PTAC Louver", True, "")
            Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sash Material", True, "")

            ' VB's And binds tighter than Or, so this is (series name contains "Advantage" And
            ' Model is "Flush") Or an interior cased opening.
            If oTopWindow.SeriesName.Contains("Advantage") And strModel = "Flush" Or CC_IsInteriorCasedOpening(oTopWindow) Then
                Return True
            End If

            'If sash material is Steel then do not add a interior screen option
            If strSashMaterial.Contains("Steel") Then
                Return True
            End If

            ' A "True" result from attribute "95" for the panel style also rules out glass.
            Dim strGetNoScreenStat As String = CommonConstants.PK_LookupAttribute(oTopWindow, "95", strPanelStyle, "-", "-")
            If strGetNoScreenStat = "True" Then
                Return True
            End If

            'Validate for Custom Unit(in case Glass = No)
            If CC_IsCustomUnit(oTopWindow) Then
                Dim strGlassRequired As String = GetQuestionCurrentBackEndValue(oTopWindow, "Item Information", "Glass Required", True, "")
                'check if Glass required and if product is not available with glass
                If strGlassRequired = "No" Then
                    Return True
                End If
            End If

            If strPTACLouver = "Yes" Then
                Return True
            End If

            'DE2911 
            bIsHeritage = CC_IsHeritage(oWindow)
            bIsUltra = CC_IsUltra(oWindow)
            'Code change as a part of Advantage Tasks
            If (bIsHeritage Or bIsUltra) And strPanelStyle = "Full Panel" Then
                Return True
            End If

        End If
        Return False
    End Function
    'SOLNEVO-1705 (DE34346) END

    Public Shared Function CC_IsFrostedMattePriceDoubled(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then

            'PK2-589(DE52819/DE53493)Begins
            Dim bIsFrostedOnBothSides As Boolean
            Dim bIsOutsidePaneOnly As Boolean
            Dim bIsInsidePaneOnly As Boolean
            Dim dblXFSquareFeet As Single
            Dim wTopParent As WeltaRia.Window = oWindow
            Do While Not wTopParent.ParentWindow Is Nothing
                wTopParent = wTopParent.ParentWindow
            Loop
            ' Width and height come only from the first glass sub-assembly. With none, both stay
            ' 0, so no size threshold below can be crossed and the method returns False.
            Dim gsaList As WindowList = GetGlassSubAssemblies(oWindow)

            Dim dblXfWidth As Single = 0
            Dim dblXfHeight As Single = 0
            Dim dblLongerMetalDim As Double = -999999
            Dim bLongerDimOver96 As Boolean = False 'DE56135
            Dim dblAspectRatio As Single = 0

            If gsaList.Count > 0 Then
                dblXfWidth = gsaList(0).Width
                dblXfHeight = gsaList(0).Height
            End If

            ' Each size is rounded to the nearest whole unit before multiplying. For example, 36.4
            ' by 48.6 becomes 36 by 49, and 1764 divided by 144 gives 12.25.
            dblXFSquareFeet = GeneralMath.Round(dblXfWidth, 1.0F, GeneralMath.RoundDirection.eNearest) * GeneralMath.Round(dblXfHeight, 1.0F, GeneralMath.RoundDirection.eNearest) / 144.0F

            Dim strTempered As Object = GetQuestionCurrentBackEndValue(wTopParent, "Glass", "Tempered", True, "")

            bIsFrostedOnBothSides = False
            bIsOutsidePaneOnly = False
            bIsInsidePaneOnly = False

            'PK2-589(DE52819/DE53493)Begins
            If strTempered.Contains("Yes") Then
                bIsFrostedOnBothSides = True
            End If

            If strTempered.Contains("Inside Pane Only") Then
                bIsInsidePaneOnly = True
            End If
            If strTempered.Contains("Outside Pane Only") Then
                bIsOutsidePaneOnly = True
            End If
            'PK2-589(DE52819/DE53493)Ends

            If dblXfWidth >= dblXfHeight Then
                dblLongerMetalDim = dblXfWidth
                dblAspectRatio = dblXfWidth / dblXfHeight
            Else
                dblLongerMetalDim = dblXfHeight
                dblAspectRatio = dblXfHeight / dblXfWidth
            End If


            ' This flag is set only when both sides exceed 57, not just the longer one.
            If dblXfWidth > 57.0 And dblXfHeight > 57.0 Then 'DE56135
                bLongerDimOver96 = True
            End If
            ' The guard Not (both sides And Not pane-only) holds when Tempered lacks "Yes" or
            ' names a single pane. For example, 60 by 60 with Tempered "No" gives an area of 25,
            ' which is over 21 at aspect ratio 1, so the method returns True.
            If (dblXFSquareFeet > 21.0 And Not (bIsFrostedOnBothSides And Not (bIsInsidePaneOnly Or bIsOutsidePaneOnly)) And dblAspectRatio <= 2.0) Or (dblXFSquareFeet > 15.0 And Not (bIsFrostedOnBothSides And Not (bIsInsidePaneOnly Or bIsOutsidePaneOnly)) And dblAspectRatio > 2.0) Then
                Return True
            ElseIf ((dblXFSquareFeet > 30.0 And bIsFrostedOnBothSides) Or (dblLongerMetalDim > 90 And Not (bIsFrostedOnBothSides And Not (bIsInsidePaneOnly Or bIsOutsidePaneOnly))) Or ((dblLongerMetalDim > 96 Or bLongerDimOver96) And bIsFrostedOnBothSides)) Then
                Return True
            End If
        End If

        Return False
    End Function

    'SOLNEVO-2178 (DE62490) BEGIN
    Public Shared Function CC_IsDummyLockHinged(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim strHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            ' Same single-key pattern as the hinging checks above, using attribute "130".
            Dim strIsDummyLockHinged As String = CommonConstants.PK_LookupAttribute(oWindow, "130", strHinging, "-", "-")
            If strIsDummyLockHinged = "True" Then
                Return True
            End If
        End If

        Return False
    End Function
    'SOLNEVO-2178 (DE62490) END

    'SOLNEVO-1421/SOLNEVO-1255 (REVIEW) BEGIN
    Public Shared Function CC_IsKeyedAlikeAvail(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim strKeyedAlike As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Keyed Alike", True, "")
            ' The Keyed Alike answer is looked up against attribute "157", and only an exact
            ' "True" result counts.
            Dim strIsKeyAlikeAvail As String = CommonConstants.PK_LookupAttribute(oWindow, "157", strKeyedAlike, "-", "-")
            If strIsKeyAlikeAvail = "True" Then
                Return True
            End If
        End If
        Return False
    End Function
    'SOLNEVO-1421/SOLNEVO-1255 (REVIEW) END

    'SOLNEVO-1842 (DE34789) BEGIN
    ''' <summary>
    ''' CC_IsDirectSet: Returns true if the units Frame Type contains the word Direct, False for any other case
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CC_IsDirectSet(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim strFrameType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
            ' This is a substring match, so "OGEE Direct Set" and any other frame type containing
            ' "Direct" also pass.
            If strFrameType.Contains("Direct") Then
                Return True
            End If
        End If

        Return False
    End Function
    'SOLNEVO-1842 (DE34789) END

    Public Shared Function CC_IsForgentDirectSet(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing Then
            Dim bIsForgent As Boolean = CC_IsForgent(oWindow)
            Dim bIsSlidingDoor As Boolean = CC_IsFSCSlidingDoor(oWindow)
            Dim bIsSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(oWindow)
            Dim dWidePanels As Single

            ' The panel count stays 0 when there is no parent windowset or no such layout
            ' question, so a sliding door then cannot match the single-panel case.
            If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number Of Panels Wide") Is Nothing Then
                dWidePanels = CSng(oWindow.ParentWindowset.LayoutQuestions("Number Of Panels Wide").CurrentFloatValue)
            End If
            ' Because And binds before Or, this reads (Forgent And windowset name contains "Direct
            ' Set") Or (sliding door And one panel wide) Or sliding door transom. All three cases
            ' require a parent windowset.
            If Not oWindow.ParentWindowset Is Nothing AndAlso (bIsForgent And oWindow.ParentWindowset.Name.Contains("Direct Set") Or
               bIsSlidingDoor And dWidePanels = 1 Or
               bIsSlidingDoorTransom) Then
                Return True
            End If
        End If
        Return False
    End Function

    'SOLNEVO-2496 Start
    Public Shared Function CC_IsOGEEDirectSet(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim strFrameType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
            ' Narrower than CC_IsDirectSet: the frame type must contain the whole phrase "OGEE
            ' Direct Set".
            If strFrameType.Contains("OGEE Direct Set") Then
                Return True
            End If
        End If

        Return False
    End Function

    'PK3-830 start
    ''' <summary>
    ''' CC_IsVistaLuxeWoodCore-Returns true if unit is Direct Set Non-Mullion, no parts are stacked, and parts size is 18" x 14"
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns>Boolean</returns>
    Public Shared Function CC_IsVistaLuxeWoodCore(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oTopParentWin = oWindow
            Do While Not oTopParentWin.ParentWindow Is Nothing
                oTopParentWin = oTopParentWin.ParentWindow
            Loop
            ' The later checks run only when the topmost window passes CC_IsVistaLuxeDirectSet.
            ' Any other unit returns False.
            If CC_IsVistaLuxeDirectSet(oTopParentWin) Then
                Dim dHeight As Single
                Dim dWidth As Single
                ' The height check uses the frame height minus the floor sill offset returned by
                ' ReturnFloorSillOffset.
                Dim dSillOff As Single = CustomValue("ReturnFloorSillOffset", oTopParentWin.ParentCommon, oTopParentWin)
                Dim dMinWidth As Single = 12
                Dim dMinHeight As Single = 13
                dWidth = oTopParentWin.Width
                dHeight = oTopParentWin.Height - dSillOff
                ' Any non-rectangular shape qualifies immediately, before size is considered.
                If oTopParentWin.Shape <> WindowTypes.eRectangle Then
                    Return True
                ElseIf Not (dWidth >= dMinWidth And dHeight >= dMinHeight Or dHeight >= dMinWidth And dWidth >= dMinHeight) Then
                    Return True
                Else
                    ' An explicit "Yes" on the internal-use question forces the result to True.
                    If GetQuestionCurrentBackEndValue(oWindow, "Internal Use", "Make Direct Set with Wood Core", True, "") = "Yes" Then
                        Return True
                    Else
                        ' Mitered-corner mulls are checked only for end-to-end mulled units. The
                        ' mull lists are read from the window passed in, not from the top window.
                        If oTopParentWin.ProductConfiguration = ProductConfigurations.eEndToEndMullUnit Then
                            If oWindow.LeftMulls.Count > 0 Then
                                For Each mull As Mull In oWindow.LeftMulls
                                    If Not mull.SelectedMullOption Is Nothing Then
                                        ' A mull with no selected option is skipped. A "Mitered
                                        ' Corner" option on either the left or the right side is
                                        ' enough to return True.
                                        If mull.SelectedMullOption.BackendName = "Mitered Corner" Then
                                            Return True
                                        End If
                                    End If
                                Next
                            End If
                            If oWindow.RightMulls.Count > 0 Then
                                For Each mull As Mull In oWindow.RightMulls
                                    If Not mull.SelectedMullOption Is Nothing Then
                                        If mull.SelectedMullOption.BackendName = "Mitered Corner" Then
                                            Return True
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If
            Return False
        End If
        Return False
    End Function
    Public Shared Function CC_IsVistaLuxeCasementAwningDirectSet(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim bIsVistaLuxePD As Boolean = CC_IsVistaLuxe(oWindow)
            Dim bIsCP As Boolean = CC_IsComplementaryProducts(oWindow)
            Dim bIsCasement As Boolean = CC_IsCasement(oWindow)
            Dim bIsAwning As Boolean = CC_IsAwning(oWindow)
            Dim strSubprod As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            ' Only the exact hinging "S" qualifies, and only for a casement or awning that is not
            ' a complementary product.
            If bIsVistaLuxePD And Not bIsCP And (bIsCasement Or bIsAwning) And strSubprod = "S" Then
                ' Even a qualifying unit returns False when QATranslate_IsTranslateAllowed allows
                ' it for code 3.
                If QATranslate_IsTranslateAllowed(oWindow, 3) Then
                    Return False
                Else
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    'PK3-830 end


    '****************************************************************************
    '* SOLNEVO-Func.59 - Return True only if the on-screen "Which Frame Elevation?"
    '*              question is set to "Inswing"
    '*
    '*              for VLPD and VLTD, cc_VLE2_0_inswingSill doesn't exist
    '*
    '*              QA#86 03/28/11 (PK2-481)
    '****************************************************************************
    Public Shared Function CC_IsVistaLuxe2_0InswingSill(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            ' The product checks use the parent found by GetParentWindow, while the Operation
            ' answer below is read from the window passed in.
            Dim oTopParentWin As AWindow = GetParentWindow(oWindow, SubUnitTypes.eSingle)
            Dim isVistaLuxe As Boolean = CC_IsVistaLuxe(oTopParentWin)
            Dim isCP As Boolean = CC_IsComplementaryProducts(oTopParentWin)
            Dim isDoor As Boolean = CC_IsExteriorDoor(oTopParentWin)

            'replaces cc_VLE2_0_inswingSill()
            If isVistaLuxe And (Not isCP Or isDoor) Then
                Dim strFrameElevation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
                ' The floor sill answer is read from the top window's ParentWrapping, not from the
                ' unit itself.
                Dim strCasingTrim As String = GetQuestionCurrentBackEndValue(oTopParentWin.ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True, "")
                Dim strVintage As String = GetQuestionCurrentBackEndValue(oTopParentWin, "Unit", "Vintage", True, "")

                ' A door with "Inswing" operation decides here alone. With vintage "Pre-#618" it
                ' returns False without trying the floor-sill branch.
                If isDoor And strFrameElevation = "Inswing" Then
                    If strVintage <> "Pre-#618" Then
                        Return True
                    End If
                ElseIf strCasingTrim.Contains("Inswing") _
                    AndAlso Not (strVintage = "Pre-#614" Or strVintage = "Pre-#315" _
                                 Or strVintage = "#315" Or strVintage = "Pre-#1116" _
                                 Or strVintage = "#1116" Or strVintage = "Pre-#217" _
                                 Or strVintage = "#217" Or strVintage = "Pre-#618") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function



End Class
