' Prices glass and door hardware for a window sub-unit. The three thickness helpers and
' ComputeGlassCost each build a one-group material list named "Glass" whose group Description
' picks the computation. Each passes that list, with the sub-unit, to library class function 1027
' through the parent's library object and converts the result. ComputeGlassBasePriceCost derives
' an area from the sub-unit's size, walks nested thickness branches to choose a price tier, looks
' up a rate for that tier and multiplies it by the area. GetSpecialHardwareExtenderCost reads door
' answers, may pick a thick-door kit name from the colour and swing, then takes the Price column
' of the first special-order hardware row.
Imports System.Drawing
Imports TormeVex
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.ControlChars
Imports WeltaRia

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Glass Questions - Helpers"

    ' for specialorderglass only
    Private Shared Function ComputeGlassBaseThickness(ByVal oGlassSU As AWindow) As String
        ' The list holds exactly one group, so the group's Description is the only value that
        ' tells the shared library function which figure to return.
        Dim oMaterialList As New MultilevelBom
        Dim oMaterialListGroup As New MultilevelBomPart
        oMaterialList.Name = "Glass"
        oMaterialListGroup.Description = "Special Order Glass Base Thickness"
        oMaterialList.Parts.Add(oMaterialListGroup)
        ' The sub-unit and the list are passed in this order as the argument array; the method
        ' returns whatever the library produces, converted with CStr, and does no checking of its
        ' own.
        Return CStr(oGlassSU.ParentCommon.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GlassInstructionsCosting", New Object() {oGlassSU, oMaterialList}))
    End Function
    ''' <summary>
    ''' Works like ComputeGlassBaseThickness and makes the same library call; only the group
    ''' Description differs.
    ''' </summary>
    Private Shared Function ComputeStandardUnitGlassBaseThickness(ByVal oGlassSU As AWindow) As String
        Dim oMaterialList As New MultilevelBom
        Dim oMaterialListGroup As New MultilevelBomPart
        oMaterialList.Name = "Glass"
        oMaterialListGroup.Description = "Special Order Glass Standard Unit Base Thickness"
        oMaterialList.Parts.Add(oMaterialListGroup)
        Return CStr(oGlassSU.ParentCommon.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GlassInstructionsCosting", New Object() {oGlassSU, oMaterialList}))
    End Function
    ' for specialorderglass only
    Private Shared Function ComputeGlassOverallThickness(ByVal oGlassSU As AWindow) As String
        Dim oMaterialList As New MultilevelBom
        Dim oMaterialListGroup As New MultilevelBomPart
        oMaterialList.Name = "Glass"
        oMaterialListGroup.Description = "Special Order Glass Thickness"
        oMaterialList.Parts.Add(oMaterialListGroup)
        Return CStr(oGlassSU.ParentCommon.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GlassInstructionsCosting", New Object() {oGlassSU, oMaterialList}))
    End Function
    ''' <summary>
    ''' strWhichWay picks between two cost Descriptions before the same library call is made, and
    ''' the result is converted to Single.
    ''' </summary>
    Private Shared Function ComputeGlassCost(ByVal oGlassSU As AWindow, ByVal strWhichWay As String) As Single
        Dim oMaterialList As New MultilevelBom
        Dim oMaterialListGroup As New MultilevelBomPart
        oMaterialList.Name = "Glass"
        ' Only the value "Actual" selects the actual-cost Description; any other value of
        ' strWhichWay falls through to the generic one.
        If strWhichWay = "Actual" Then
            oMaterialListGroup.Description = "Special Order Glass Cost - Actual"
        Else
            oMaterialListGroup.Description = "Special Order Glass Cost - Generic"
        End If
        oMaterialList.Parts.Add(oMaterialListGroup)
        ' CSng needs the library result to be numeric or convertible to a number; a non-numeric
        ' result raises a conversion error here.
        Return CSng(oGlassSU.ParentCommon.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GlassInstructionsCosting", New Object() {oGlassSU, oMaterialList}))
    End Function
    ''' <summary>
    ''' Returns the price rate multiplied by the area. The sub-unit supplies the size, and its
    ''' topmost ancestor window supplies the product flags that select the style, the class and the
    ''' tier thresholds.
    ''' </summary>
    Private Shared Function ComputeGlassBasePriceCost(ByVal oGlassSU As AWindow) As Single
        ' Shared function to compute Cost
        If Not oGlassSU.SubUnitName.Contains("Glass") Then
            Return 999999
        End If
        Dim GlassCostNew As String = ""
        ' This starting rate is kept when the attribute lookup at the end returns an empty string,
        ' so the result is then 999999 times the area.
        Dim glassOverall_Open As Single = 999999
        Dim oWindow As Window = oGlassSU
        ' Climbs to the topmost window, because the CC_ product tests below are asked of the whole
        ' unit, while the sizes come from oGlassSU itself.
        Do Until oWindow.ParentWindow Is Nothing
            oWindow = oWindow.ParentWindow ' This will return an object variable whose value is a reference to the original parent window (oWindow) on first pass through loop.
        Loop
        Dim glassOverall_Width As Single = 999999
        Dim ratio As New Single ' out as single
        Dim glassOverall_length As Double = -999

        ' These defaults are never reassigned, except glassClass for doors and glassOverall_t
        ' inside the "40/50" branch, so they fix which thickness branch runs and decide most of
        ' the adjustments after the tier chain.
        Dim glassClass As String = "CLEAR-LOE"
        Dim glassStyle As String = "RECT" ' hidden_type is not set for glass
        Dim glassOverall_t As Object = "50"
        Dim glassSU_t As Object = ".875"
        Dim glassBaseCost As String = ""
        Dim glassCode As String = "H-K LoE 270"
        Dim glassLogic As String = "Standard Performance"

        ' Of these flags only blnSSPIsTrue can become True, through the door test; the others stay
        ' False throughout.
        Dim blnSSPIsTrue As Boolean = False
        Dim blnISHeatStrengthenedTIsTrue As Boolean = False
        Dim blnISTemperedTIsTrue As Boolean = False
        Dim blnISDP50_34rTIsTrue As Boolean = False
        Dim blnISHeatStrengthenedRIsTrue As Boolean = False
        Dim blnISDP40_34rTIsTrue As Boolean = False
        Dim blnISSteel3_4IsTrue As Boolean = False
        Dim SectionOK36 As Boolean = False
        Dim SectionOK41 As Boolean = False
        Dim SectionOK57 As Boolean = False
        ' Each flag is computed once from the top window and then reused in the tier conditions
        ' and the adjustments below.
        Dim LiftAndSlideFlag As Boolean = CC_IsLiftandSlide(oWindow)
        Dim Flag4500 As Boolean = CC_Is4500(oWindow)
        Dim WindquestFlag As Boolean = CC_IsWindquest(oWindow)
        Dim IsDoor As Boolean = CC_IsDoor(oWindow)
        Dim IsVinyl As Boolean = CC_IsVinyl(oWindow)
        Dim IsSlidingDoor As Boolean = CC_IsSlidingDoor(oWindow)
        Dim LuxeDoorFlag As Boolean = CC_IsVistaLuxeDirectSet(oWindow)
        ' The geometric test runs first, so a unit that is both geometric and radius-head is
        ' styled "GEO".
        If CC_IsGeometric(oWindow) Then
            glassStyle = "GEO"
        Else
            If CC_IsRadiusHead(oWindow) Then
                glassStyle = "RAD"
            End If
        End If
        ' Only the "RAD" style is reset; a "GEO" unit keeps its style even when LuxeDoorFlag is
        ' set.
        If LuxeDoorFlag And glassStyle = "RAD" Then ' actually if this glass is for and RVD
            glassStyle = "RECT"
        End If
        ' Doors switch the lookup class and set blnSSPIsTrue, which moves every tier test onto its
        ' door-specific alternatives.
        If IsDoor Then
            blnSSPIsTrue = True
            glassClass = "CLEAR-LOE-TE"
        End If
        ' calculate area from Width and Height
        glassOverall_Width = (GeneralMath.Round(oGlassSU.Width, 1, GeneralMath.RoundDirection.Down) * GeneralMath.Round(oGlassSU.Height, 1, GeneralMath.RoundDirection.Down)) / 144
        ' Sets a three-unit minimum area. A 10 by 20 pane gives 200 / 144 ≈ 1.39, which is raised
        ' to 3, while an area of 0.01 or less is left as it is.
        If glassOverall_Width < 3 And glassOverall_Width > 0.01 Then
            glassOverall_Width = 3
        End If
        ' Rounds the area to the nearest 0.001 after the minimum has been applied, so the raised
        ' value of 3 passes through unchanged.
        glassOverall_Width = GeneralMath.Round(glassOverall_Width, 0.001, GeneralMath.RoundDirection.Closest)
        ' glassOverall_length holds the longer side, and ratio is the longer side over the
        ' shorter, so it is never below 1. For 30.27 by 40.19 the ratio is about 1.33, and a
        ' square pane gives exactly 1.
        If oGlassSU.Width >= oGlassSU.Height Then
            glassOverall_length = oGlassSU.Width  ' size dor width>height
            ratio = (oGlassSU.Width / oGlassSU.Height)
        Else
            glassOverall_length = oGlassSU.Height ' size for width<height
            ratio = (oGlassSU.Height / oGlassSU.Width)
        End If
        ' Each section flag needs both sides above its limit. A 60 by 40 pane sets SectionOK36 and
        ' SectionOK41 but not SectionOK57, and these flags only count in the door alternatives.
        If oGlassSU.Width > 57 And oGlassSU.Height > 57 Then
            SectionOK57 = True
        End If
        If oGlassSU.Width > 41 And oGlassSU.Height > 41 Then
            SectionOK41 = True
        End If
        If oGlassSU.Width > 36 And oGlassSU.Height > 36 Then
            SectionOK36 = True
        End If

        ' Every thickness branch tests its tiers from highest to lowest (5.7, 3.9, 3.1) and falls
        ' back to 2.2, and the first tier that matches wins. Because And binds tighter than Or,
        ' each continued line is a separate alternative. The repeated Not (SSP And Not HS And Not
        ' T) term is true unless blnSSPIsTrue is set while both strengthening flags are clear.
        If glassOverall_t = "30" Then
            If _
            ((glassOverall_Width > 24) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
            Or (glassOverall_Width > 24) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
            Or (glassOverall_Width > 30) And (blnSSPIsTrue) _
            Or (glassOverall_length > 90 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
            Or (glassOverall_length > 96 Or SectionOK57) And (blnSSPIsTrue)) _
          Then
                glassBaseCost = "5.7"
            Else
                If ((glassOverall_Width > 15) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
            Or (glassOverall_Width > 15) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
            Or (glassOverall_Width > 22) And (blnSSPIsTrue) _
            Or (glassSU_t = ".90625") _
            Or (glassOverall_length > 82 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
            Or (glassOverall_length > 84 Or SectionOK41) And (blnSSPIsTrue)) _
                Then
                    glassBaseCost = "3.9"
                Else
                    If ((glassOverall_Width > 10) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                Or (glassOverall_Width > 10) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                Or (blnSSPIsTrue) Or (blnISDP50_34rTIsTrue) _
            Or (blnISHeatStrengthenedRIsTrue) Or (blnISSteel3_4IsTrue) Or (blnISDP40_34rTIsTrue) _
                Or (glassOverall_length > 72 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
            Or (glassOverall_length > 72 Or SectionOK36) And (blnSSPIsTrue)) _
                Then
                        glassBaseCost = "3.1"
                    Else
                        glassBaseCost = "2.2"
                    End If
                End If
            End If
        Else

            ' Besides picking the tier, this branch overwrites glassOverall_t, recording "40" for
            ' the two upper tiers and "50" for the two lower ones.
            If glassOverall_t = "40/50" Then
                If _
                ((glassOverall_Width > 24) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                Or (glassOverall_Width > 20) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                Or (glassOverall_Width > 30) And (blnSSPIsTrue) _
                Or (glassOverall_length > 90 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
            Or (glassOverall_length > 96 Or SectionOK57) And (blnSSPIsTrue)) _
                Then
                    glassBaseCost = "5.7"
                    glassOverall_t = "40"
                Else
                    If ((glassOverall_Width > 15) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                Or (glassOverall_Width > 10) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                Or (glassOverall_Width > 22) And (blnSSPIsTrue) _
                Or (glassSU_t = ".90625") _
                Or (glassOverall_length > 82 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                Or (glassOverall_length > 84 Or SectionOK41) And (blnSSPIsTrue)) _
                    Then
                        glassBaseCost = "3.9"
                        glassOverall_t = "40"
                    Else
                        If ((glassOverall_Width > 9) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                    Or (glassOverall_Width > 6) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                    Or (blnSSPIsTrue) Or (blnISDP50_34rTIsTrue) _
                Or (blnISHeatStrengthenedRIsTrue) Or (blnISSteel3_4IsTrue) Or (blnISDP40_34rTIsTrue) _
                Or (glassOverall_length > 72 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                Or (glassOverall_length > 72 Or SectionOK36) And (blnSSPIsTrue)) _
                        Then
                            glassBaseCost = "3.1"
                            glassOverall_t = "50"
                        Else
                            glassBaseCost = "2.2"
                            glassOverall_t = "50"
                        End If
                    End If
                End If
            Else
                ' Same tier structure as the branches above, with area thresholds of 24/20, 16/13
                ' and 10/8 for ratios up to 2 and above 2.
                If glassOverall_t = "40" Then
                    If _
                    ((glassOverall_Width > 24) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                    Or (glassOverall_Width > 20) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                    Or (glassOverall_Width > 30) And (blnSSPIsTrue) _
                    Or (glassOverall_length > 90 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                Or (glassOverall_length > 96 Or SectionOK57) And (blnSSPIsTrue)) _
                    Then
                        glassBaseCost = "5.7"
                    Else
                        If ((glassOverall_Width > 16) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                    Or (glassOverall_Width > 13) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                    Or (glassOverall_Width > 22) And (blnSSPIsTrue) _
                    Or (glassSU_t = ".90625") _
                    Or (glassOverall_length > 82 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                    Or (glassOverall_length > 84 Or SectionOK41) And (blnSSPIsTrue)) _
                        Then
                            glassBaseCost = "3.9"
                        Else
                            If ((glassOverall_Width > 10) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                        Or (glassOverall_Width > 8) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                        Or (blnSSPIsTrue) Or (blnISDP50_34rTIsTrue) _
                    Or (blnISHeatStrengthenedRIsTrue) Or (blnISSteel3_4IsTrue) Or (blnISDP40_34rTIsTrue) _
                    Or (glassOverall_length > 72 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                    Or (glassOverall_length > 72 Or SectionOK36) And (blnSSPIsTrue)) _
                        Then
                                glassBaseCost = "3.1"
                            Else
                                glassBaseCost = "2.2"
                            End If
                        End If
                    End If
                Else
                    ' With glassOverall_t set to "50" above, this is the branch that runs. For
                    ' example, a non-door 30.27 by 40.19 pane has area 8.41, ratio 1.33 and length
                    ' 40.19, which fails 21, 15, 9 and every length test, so the tier is 2.2.
                    If glassOverall_t = "50" Then
                        If _
                        ((glassOverall_Width > 21) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                        Or (glassOverall_Width > 15) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                        Or (glassOverall_Width > 30) And (blnSSPIsTrue) _
                        Or (glassOverall_length > 90 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                   Or (glassOverall_length > 96 Or SectionOK57) And (blnSSPIsTrue)) _
                        Then
                            glassBaseCost = "5.7"
                        Else
                            If ((glassOverall_Width > 15) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                        Or (glassOverall_Width > 10) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                        Or (glassOverall_Width > 22) And (blnSSPIsTrue) _
                        Or (glassSU_t = ".90625") _
                        Or (glassOverall_length > 82 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                        Or (glassOverall_length > 84 Or SectionOK41) And (blnSSPIsTrue)) _
                            Then
                                glassBaseCost = "3.9"
                            Else
                                ' In every branch the lowest tier includes a bare blnSSPIsTrue
                                ' alternative, so a door never ends below 3.1 inside the chain.
                                If ((glassOverall_Width > 9) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                            Or (glassOverall_Width > 6) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                            Or (blnSSPIsTrue) Or (blnISDP50_34rTIsTrue) _
                        Or (blnISHeatStrengthenedRIsTrue) Or (blnISSteel3_4IsTrue) Or (blnISDP40_34rTIsTrue) _
                        Or (glassOverall_length > 72 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                        Or (glassOverall_length > 72 Or SectionOK36) And (blnSSPIsTrue)) _
                            Then
                                    glassBaseCost = "3.1"
                                Else
                                    glassBaseCost = "2.2"
                                End If
                            End If
                        End If
                    Else
                        ' Thicker glass uses smaller area thresholds, so a given pane reaches the
                        ' higher tiers sooner here than in the thinner branches.
                        If glassOverall_t = "60" Then
                            If _
                            ((glassOverall_Width > 16) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                            Or (glassOverall_Width > 13) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                            Or (glassOverall_Width > 30) And (blnSSPIsTrue) _
                            Or (glassOverall_length > 90 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                            Or (glassOverall_length > 96 Or SectionOK57) And (blnSSPIsTrue)) _
                            Then
                                glassBaseCost = "5.7"
                            Else
                                If ((glassOverall_Width > 11) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                                Or (glassOverall_Width > 8) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                                Or (glassOverall_Width > 22) And (blnSSPIsTrue) _
                                Or (glassSU_t = ".90625") _
                                Or (glassOverall_length > 82 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                                Or (glassOverall_length > 84 Or SectionOK41) And (blnSSPIsTrue)) _
                                Then
                                    glassBaseCost = "3.9"
                                Else
                                    If ((glassOverall_Width > 7) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                                    Or (glassOverall_Width > 5) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                                    Or (blnSSPIsTrue) Or (blnISDP50_34rTIsTrue) _
                                    Or (blnISHeatStrengthenedRIsTrue) Or (blnISSteel3_4IsTrue) Or (blnISDP40_34rTIsTrue) _
                                    Or (glassOverall_length > 72 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                                    Or (glassOverall_length > 72 Or SectionOK36) And (blnSSPIsTrue)) _
                                    Then
                                        glassBaseCost = "3.1"
                                    Else
                                        glassBaseCost = "2.2"
                                    End If
                                End If
                            End If
                        Else
                            ' LiftAndSlideFlag alone is enough to force the top 5.7 tier in this
                            ' branch, whatever the size.
                            If glassOverall_t = "65" Then ' could be a Load wall
                                If _
                                ((glassOverall_Width > 14) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                                Or (glassOverall_Width > 12) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                                Or (glassOverall_Width > 30) And (blnSSPIsTrue) _
                                 Or (LiftAndSlideFlag) _
                                Or (glassOverall_length > 90 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                                Or (glassOverall_length > 96 Or SectionOK57) And (blnSSPIsTrue)) _
                                Then
                                    glassBaseCost = "5.7"
                                Else
                                    If ((glassOverall_Width > 10) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                                    Or (glassOverall_Width > 7) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                                    Or (glassOverall_Width > 22) And (blnSSPIsTrue) _
                                    Or (glassSU_t = ".90625") _
                                    Or (glassOverall_length > 82 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                                    Or (glassOverall_length > 84 Or SectionOK41) And (blnSSPIsTrue)) _
                                    Then
                                        glassBaseCost = "3.9"
                                    Else
                                        If ((glassOverall_Width > 6) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                                        Or (glassOverall_Width > 5) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                                        Or (blnSSPIsTrue) Or (blnISDP50_34rTIsTrue) _
                                    Or (blnISHeatStrengthenedRIsTrue) Or (blnISSteel3_4IsTrue) Or (blnISDP40_34rTIsTrue) _
                                    Or (glassOverall_length > 72 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                                    Or (glassOverall_length > 72 Or SectionOK36) And (blnSSPIsTrue)) _
                                    Then
                                            glassBaseCost = "3.1"
                                        Else
                                            glassBaseCost = "2.2"
                                        End If
                                    End If
                                End If
                            Else
                                ' The thresholds here drop to 10/9, 7/6 and 4/3; the door
                                ' alternatives keep the same 30, 22 and length values as the
                                ' thinner branches.
                                If glassOverall_t = "80" Then
                                    If _
                                    ((glassOverall_Width > 10) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                                    Or (glassOverall_Width > 9) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                                    Or (glassOverall_Width > 30) And (blnSSPIsTrue) _
                                    Or (glassOverall_length > 90 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                                    Or (glassOverall_length > 96 Or SectionOK57) And (blnSSPIsTrue)) _
                                    Then
                                        glassBaseCost = "5.7"
                                    Else
                                        If ((glassOverall_Width > 7) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                                        Or (glassOverall_Width > 6) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                                        Or (glassOverall_Width > 22) And (blnSSPIsTrue) _
                                        Or (glassSU_t = ".90625") _
                                        Or (glassOverall_length > 82 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                                        Or (glassOverall_length > 84 Or SectionOK41) And (blnSSPIsTrue)) _
                                        Then
                                            glassBaseCost = "3.9"
                                        Else
                                            If ((glassOverall_Width > 4) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                                            Or (glassOverall_Width > 3) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                                            Or (blnSSPIsTrue) Or (blnISDP50_34rTIsTrue) _
                                            Or (blnISHeatStrengthenedRIsTrue) Or (blnISSteel3_4IsTrue) Or (blnISDP40_34rTIsTrue) _
                                            Or (glassOverall_length > 72 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                                            Or (glassOverall_length > 72 Or SectionOK36) And (blnSSPIsTrue)) _
                                            Then
                                                glassBaseCost = "3.1"
                                            Else
                                                glassBaseCost = "2.2"
                                            End If
                                        End If
                                    End If
                                Else
                                    ' This is the last thickness tested. Any other glassOverall_t
                                    ' value matches no branch, leaves glassBaseCost empty, and
                                    ' sends that empty tier to the lookup.
                                    If glassOverall_t = "85" Then
                                        If _
                                        ((glassOverall_Width > 9) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                                        Or (glassOverall_Width > 8) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                                        Or (glassOverall_Width > 30) And (blnSSPIsTrue) _
                                        Or (glassOverall_length > 90 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                                        Or (glassOverall_length > 96 Or SectionOK57) And (blnSSPIsTrue)) _
                                        Then
                                            glassBaseCost = "5.7"
                                        Else
                                            If ((glassOverall_Width > 6) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                                            Or (glassOverall_Width > 5) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                                            Or (glassOverall_Width > 22) And (blnSSPIsTrue) _
                                            Or (glassSU_t = ".90625") _
                                            Or (glassOverall_length > 82 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                                            Or (glassOverall_length > 84 Or SectionOK41) And (blnSSPIsTrue)) _
                                            Then
                                                glassBaseCost = "3.9"
                                            Else
                                                If ((glassOverall_Width > 4) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio <= 2) _
                                                Or (glassOverall_Width > 3) And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue) And ratio > 2) _
                                                Or (blnSSPIsTrue) Or (blnISDP50_34rTIsTrue) _
                                                Or (blnISHeatStrengthenedRIsTrue) Or (blnISSteel3_4IsTrue) Or (blnISDP40_34rTIsTrue) _
                                            Or (glassOverall_length > 72 And (Not (blnSSPIsTrue And Not blnISHeatStrengthenedTIsTrue And Not blnISTemperedTIsTrue))) _
                                            Or (glassOverall_length > 72 Or SectionOK36) And (blnSSPIsTrue)) _
                                                Then
                                                    glassBaseCost = "3.1"
                                                Else
                                                    glassBaseCost = "2.2"
                                                End If
                                            End If
                                        End If
                                    End If ' case "85"
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Because And binds before Or, the test reads as Flag4500, or WindquestFlag together with
        ' a High Performance glassLogic, or a glassCode match, all combined with a 2.2 tier. With
        ' the fixed glassLogic and glassCode values above, only Flag4500 can raise the tier to
        ' 3.1.
        If (Flag4500 Or WindquestFlag And glassLogic.Contains("High Performance") Or (glassCode.Contains("340") Or glassCode.Contains("Solar Advanced Control"))) And glassBaseCost = "2.2" Then
            glassBaseCost = "3.1"
        End If
        ' Moves a 3.1 tier up to 3.9 only when the top window is both a 4500 unit and a sliding
        ' door and glassSU_t is exactly ".996".
        If Flag4500 And IsSlidingDoor And glassSU_t = ".996" And glassBaseCost = "3.1" Then
            glassBaseCost = "3.9"
        End If
        ' For non-vinyl units, the thinner glassSU_t values listed, and "N/A", keep the 2.2 tier;
        ' any other value raises it to 3.1. With the default ".875", the traced 8.41 example
        ' therefore ends at 3.1.
        If Not IsVinyl And glassBaseCost = "2.2" Then ' lt .875
            Select Case glassSU_t
                Case ".5625"
                Case ".625"
                Case ".5"
                Case "N/A"
                Case Else
                    glassBaseCost = "3.1"
            End Select
        End If
        GlassCostNew = ""
        ' Attribute "248" is looked up with the class, tier and style as keys; a non-empty answer
        ' must convert with CSng or the call fails here.
        GlassCostNew = CommonConstants.PK_LookupAttribute(oGlassSU, "248", glassClass, glassBaseCost, glassStyle)
        If GlassCostNew <> "" Then
            glassOverall_Open = CSng(GlassCostNew)
        End If
        ' Returns rate times area. A looked-up rate of 10 for the 8.41 example gives 84.1.
        Return (glassOverall_Open * glassOverall_Width) ' $ / sqft X area
    End Function
#End Region

#Region "Special Hardware Extender Computations (Baldwin, AHH)"

    ''' <summary>
    ''' Returns a Single price. The hardware value chosen decides whether the kit price from the
    ''' price book is used or a thick-door kit name is built, and the special-order lookup that
    ''' follows can replace that price.
    ''' </summary>
    Private Shared Function GetSpecialHardwareExtenderCost(ByVal oWindow As AWindow, ByVal strWhichHardware As String) As Single
        Dim sngReturnVal As Single = 0.0
        Dim strPriceBook As String = ""
        ' CInt of the quote's PriceBook text throws if that text is not a whole number, before any
        ' question is read.
        Dim intPriceBook As Integer = CInt(oWindow.LibraryObject.Quote.PriceBook.ToString)
        Dim dblKITprice As Single
        ' Each answer is read as the back-end value of a question in the "Component Parts" group.
        Dim strComponent_Parts_DoorHandleType As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Door Handle Type", True)
        Dim s_GD_Color As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Color", True)
        Dim strComponent_Parts_Active_Panel As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Active Panel", True)
        Dim strComponent_Parts_Panel_Operation As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Unit Operation", True)
        Dim sKITswingDirection As String = ""
        Dim strComponent_Parts_ThickDoorKit As String = ""
        Dim strComponent_Parts_Panel_Thickness As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Thickness", True)
        Dim strComponent_Parts_DoorHingeing As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Panel Hinging", True)
        Dim strComponent_Parts_Escutcheon As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Door Escutcheon Plate", True)
        Dim myStandardHardwareSet As DataTable
        ' Any answer other than these two panel values leaves strPriceBook empty for the kit price
        ' lookup.
        If strComponent_Parts_Active_Panel = "Active Panel" Then
            strPriceBook = "Active"
        ElseIf strComponent_Parts_Active_Panel = "Inactive Panel" Then
            strPriceBook = "Inactive"
        End If
        ' Outswing is tested second, so an operation text containing both words ends as
        ' "Outswing".
        If strComponent_Parts_Panel_Operation.Contains("Inswing") Then
            sKITswingDirection = "Inswing"
        End If
        If strComponent_Parts_Panel_Operation.Contains("Outswing") Then
            sKITswingDirection = "Outswing"
        End If
        ' The kit price is looked up for every call, but it is returned only on the second
        ' hardware path.
        dblKITprice = oWindow.LookupPricingAttr(strPriceBook, "85", "-", "-", intPriceBook)
        ' Each colour group maps to one of three kit suffixes, with the third as the default. An
        ' operation that contains neither swing word leaves the kit name empty.
        If strWhichHardware = "Baldwin" Then
            If strComponent_Parts_Panel_Operation.Contains("Inswing") Then
                Select Case s_GD_Color
                    Case "Satin Brass", "Antique Brass", "Bright Brass - PVD"
                        strComponent_Parts_ThickDoorKit = "Inswing Thick Door Kit 040"
                    Case "Rustic Umber", "Matte Black", "Oil Rubbed"
                        strComponent_Parts_ThickDoorKit = "Inswing Thick Door Kit 112"
                    Case Else
                        strComponent_Parts_ThickDoorKit = "Inswing Thick Door Kit 264"
                End Select
            ElseIf strComponent_Parts_Panel_Operation.Contains("Outswing") Then
                Select Case s_GD_Color
                    Case "Satin Brass", "Antique Brass", "Bright Brass - PVD"
                        strComponent_Parts_ThickDoorKit = "Outswing Thick Door Kit 040"
                    Case "Rustic Umber", "Matte Black", "Oil Rubbed"
                        strComponent_Parts_ThickDoorKit = "Outswing Thick Door Kit 112"
                    Case Else
                        strComponent_Parts_ThickDoorKit = "Outswing Thick Door Kit 264"
                End Select
            End If
        ElseIf strWhichHardware = "AshleyNorton" Then ' Ashleynorton logic is simpler
            ' This path sets the return value to the kit price and leaves the kit name empty for
            ' the lookup that follows.
            sngReturnVal = dblKITprice
        End If
        myStandardHardwareSet = New DataTable()
        ' The lookup runs for every hardware choice, and when it returns a row, its Price replaces
        ' any value set above, including the kit price on the second path.
        myStandardHardwareSet = BOM_GetSpecialOrderHardware(oWindow.LibraryObject, "BHDDR", strComponent_Parts_ThickDoorKit)
        ' Only the first row is used; with no rows, the result stays 0 on the colour path, or
        ' stays the kit price on the second path.
        If (myStandardHardwareSet.Rows.Count > 0) Then
            Dim row As DataRow = myStandardHardwareSet.Rows(0)
            Dim dummy As String
            For i As Integer = 0 To myStandardHardwareSet.Columns.Count - 1
                dummy = ""
                Dim o As Object = row.Item(i)
                ' Nothing and DBNull cells both leave dummy empty, which the price test then
                ' treats as non-numeric.
                If (Not (o Is Nothing)) Then If Not IsDBNull(o) Then dummy = CType(o, String)
                Select Case myStandardHardwareSet.Columns(i).ColumnName
                    Case "Price"
                        ' A numeric non-zero price is kept. "12.5" formats to 12.50, compares
                        ' equal and returns 12.5, while "12.345" formats to 12.35, differs and is
                        ' returned unrounded as a Single.
                        If IsNumeric(dummy) AndAlso CDec(dummy) <> 0 Then
                            Dim dtePrice As Decimal = CDec(dummy)
                            If CType(dtePrice, Double) = CType(FormatNumber(dtePrice, 2), Double) Then
                                sngReturnVal = CSng(FormatNumber(dtePrice, 2))
                            Else
                                sngReturnVal = CType(dtePrice, Single)
                            End If
                        Else
                            ' A blank, non-numeric or zero Price gives 0.01 rather than 0.
                            sngReturnVal = CType("0.01", Single)
                        End If
                End Select
            Next i
        End If
        ' The return is 0 when neither hardware path sets a value and the lookup finds no row.
        Return sngReturnVal
    End Function
#End Region

End Class
