Imports System.Math
Imports WeltaRia.VB.Utilities
Imports TormeVex
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    Private Function CheckIfGeometricWrapping(ByVal oSMG As MullHelpers.SubMullGroup) As Boolean
        'Return value
        Dim bGeometricWrap As Boolean = False
        ' Returns on the first geometric window. An empty group gives False.
        For Each oWindow As AWindow In oSMG.WIDs
            If CC_IsGeometric(oWindow) Then
                Return True
            End If
        Next
        Return bGeometricWrap
    End Function

    Private Function CheckIfAccessoryPartCutInAccessoriesDepartment(ByVal Common As VSACommon, _
                                                                    ByVal oWrappingAssembly As MultilevelBom, _
                                                                    ByVal oWrappingPart As MultilevelBomPart, _
                                                                    ByVal bIsGeometricWrapping As Boolean, _
                                                                    ByVal bIsRadiusWrapping As Boolean) As Boolean

        'Return value
        Dim bIsAssyInsAccessoriesDept As Boolean = True

        ' Assemblies other than exterior casing/accessories are always treated as cut in the
        ' accessories department.
        If oWrappingAssembly.Name <> "Exterior Casing/Accessories" Then
            Return True
        End If

        ' CSI-717 getting screwed as blockhead - if Radius offset value is not specified
        ' Special Order in Specials department
        If bIsRadiusWrapping Then
            ' The only False result is a radius wrap whose part carries a "Radius"
            ' instruction. Geometric wraps and radius wraps without it stay in accessories.
            If Not oWrappingPart.Instructions("Radius") Is Nothing Then
                bIsAssyInsAccessoriesDept = False
            Else
                bIsAssyInsAccessoriesDept = True
            End If
        ElseIf bIsGeometricWrapping Then
            bIsAssyInsAccessoriesDept = True
        End If

        Return bIsAssyInsAccessoriesDept
    End Function

    Private Function CheckIfAccessoryPartCutInSpecials(ByVal Common As VSACommon, _
                                                       ByVal oWrappingAssembly As MultilevelBom, _
                                                       ByVal oWrappingPart As MultilevelBomPart, _
                                                       ByVal bIsGeometricWrapping As Boolean, _
                                                       ByVal bIsRadiusWrapping As Boolean) As Boolean

        'Return value
        Dim bIsAccessoryPartCutInSpec As Boolean = True

        ' Non-casing assemblies, and casing parts that are neither radius nor geometric wraps,
        ' default to True.
        If oWrappingAssembly.Name <> "Exterior Casing/Accessories" Then
            Return True
        End If

        If bIsRadiusWrapping Then
            ' A "Radius" instruction on the part puts it in specials. Without it, the
            ' assembly's "Apply Exterior Casing/Accessories" answer decides. A missing answer
            ' keeps the default True, and any value other than exactly "Yes" gives False.
            If Not oWrappingPart.Instructions("Radius") Is Nothing Then
                bIsAccessoryPartCutInSpec = True
            ElseIf Not oWrappingAssembly.Instructions("Apply Exterior Casing/Accessories") Is Nothing Then
                bIsAccessoryPartCutInSpec = False
                If oWrappingAssembly.Instructions("Apply Exterior Casing/Accessories").Value = "Yes" Then
                    bIsAccessoryPartCutInSpec = True
                End If
            End If
        ElseIf bIsGeometricWrapping Then
            If Not oWrappingAssembly.Instructions("Apply Exterior Casing/Accessories") Is Nothing Then
                bIsAccessoryPartCutInSpec = False
                If oWrappingAssembly.Instructions("Apply Exterior Casing/Accessories").Value = "Yes" Then
                    bIsAccessoryPartCutInSpec = True
                End If
            End If
        End If

        Return bIsAccessoryPartCutInSpec
    End Function

    Private Function CheckIfAnyRectangularUnits(ByVal oSMG As MullHelpers.SubMullGroup) As Boolean
        'Return value
        Dim bIsRectangular As Boolean = False
        ' Returns on the first rectangular window. An empty group gives False.
        For Each oWindow As AWindow In oSMG.WIDs
            If oWindow.Shape = WindowTypes.Rectangular Then
                Return True
            End If
        Next
        Return bIsRectangular
    End Function

    Private Function CheckIfStockParts(ByVal oAssembly As MultilevelBom) As Boolean
        'Return value
        Dim bIsStockPart As Boolean = True

        'Here there are some parts that have stock part as no. We need to return no in the case of those assemblies
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            ' Only an explicit "No" marks a non-stock part. A missing instruction counts as
            ' stock, and an assembly with no parts returns True.
            If Not oPart.Instructions("Stock Part") Is Nothing AndAlso oPart.Instructions("Stock Part").Value = "No" Then
                Return False
            End If
        Next

        Return bIsStockPart
    End Function

    Private Function CheckIfOversizedVinylUnit(ByVal oWindow As AWindow) As Boolean
        '**************************************************************************************
        '* Name           : CheckIfOversizedVinylUnit
        '* Arguments      : 1. oWindow: Window object
        '*                : Returns a boolean value stating whether the given window is an oversized unit or not
        '**************************************************************************************
        ' Modified for the change CSI-7 on 24th July 2013
        Dim bIsOversizedUnit As Boolean = False
        ' Teutonic and Forgent units are judged by their common frame box size, everything
        ' else by CC_IsOversized. The limit is strict in both paths, so exactly 95.5 is not
        ' oversized.
        If Not (oWindow.SeriesName = "Teutonic Series" Or oWindow.SeriesName = "Forgent Series") Then
            bIsOversizedUnit = CC_IsOversized(oWindow)

            Dim sProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
            ' For units other than sliding doors, CC_IsOversized alone is not enough. Width or
            ' height must also exceed 95.5, so a 96 x 60 unit stays oversized while 90 x 90 is
            ' cleared. Sliding doors keep the CC_IsOversized result.
            If bIsOversizedUnit = True And sProductName.EndsWith("SlidingDoor") = False Then
                If oWindow.Width > 95.5 Or oWindow.Height > 95.5 Then
                    bIsOversizedUnit = True
                Else
                    bIsOversizedUnit = False
                End If
            End If

        Else
            Dim sWidth As Single = CalculateCommonFrameBoxSize(oWindow.ParentCommon, oWindow, "Width")
            Dim sHeight As Single = CalculateCommonFrameBoxSize(oWindow.ParentCommon, oWindow, "Height")
            If sWidth > 95.5 Or sHeight > 95.5 Then
                bIsOversizedUnit = True
            End If
        End If
        Return bIsOversizedUnit
    End Function

    Private Function CheckIfAssemblyNeedsExteriorCoating(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom) As Boolean
        'Return value
        Dim bNeedsExteriorCoating As Boolean = False

        Dim sCurrentAssemblyName As String = oAssembly.Name
        ' Any name containing "Sash" is matched as "Sash". Every other name must equal a case
        ' label exactly to need coating.
        If sCurrentAssemblyName.Contains("Sash") Then
            sCurrentAssemblyName = "Sash"
        End If
        ' This test reads the raw assembly name, so a name containing both "Sash" and a bar
        ' name ends up as "Exterior Grille Bars".
        If oAssembly.Name.Contains("Exterior Grille Bars") Or oAssembly.Name.Contains("Exterior PDL Bars") Then
            sCurrentAssemblyName = "Exterior Grille Bars"
        End If
        'Get the appropriate products for the assembly
        Dim sMatchAllExteriorCoatingColors As String
        Dim sCoatingFrameColorSelected As String
        Dim sCoatingSashColorSelected As String
        Dim sCoatingGrillesColorSelected As String
        Dim sCoatingCasingColorSelected As String
        Dim sErrMsg As String = Nothing

        'Assemblies:
        'Window Nail Fin- Frame, Sash, Grilles, Casing/Accessories,  Bow/Bay Accessories, Mull Components, Unit
        'Window Flanged Frame- Frame, Sash, Grilles, Casing/Accessories,  Bow/Bay Accessories, Mull Components, Unit
        'Patio Door Frame Or Sill- Frame, Sash, Grilles, Casing/Accessories, Mull Components, Bow/Bay Accessories, Unit
        'Patio Door Flanged Frame- Frame, Sash, Grilles, Casing/Accessories, Mull Components,  Bow/Bay Accessories, Unit
        'Multiple Sash Window Nail Fin- Frame, Sash, Grilles, Casing/Accessories, Mull Components,  Bow/Bay Accessories, Unit
        'Multiple Sash Window Flanged Head- Frame, Sash, Grilles, Casing/Accessories, Mull Components, Bow/Bay Accessories, Unit
        'Fixed Picture Frame- Frame, Grilles, Casing/Accessories, Mull Components, Bow/Bay Accessories, Unit
        'French/Gliding/Pair Door Sash,  Grilles, Casing/Accessories, Mull Components, Bow/Bay Accessories, Unit

        'Assemblies that typically need to be coated / painted with exterior type finishes before "Glazing Prep"
        '- generally speaking, if it gets to "Glazing Prep" it gets painted. the two exception are exterior grille bars and casing/accessories
        '(when casing/accessories are part of the metal brickmold wrap bow assembly), these parts get to glazing prep and don't always need to be painted
        'Outlined in red are the assemblies that need to be prepped and coated on the Exterior. Colors for window level sub-assemblies (Frame, Sash, Outside Grilles, and Casing/Accessories)
        'must match their respective window level colors. Additional parts (nonstock) added at the assembly level (Accessories, Mull Components, Glass Misc, and Exterior CMBrickmold) must match
        '****SO On this assembly level, no matter how much "overage" (parts) are added after the last questions are answered (SPC, PPC, ISC, EXC, and CASC), the system knows that the accessories are 
        'different from the unit color, so the accessories will automatically display on the appropriate WO Print under the unit color. If the accessories are of the same color of the unit (revised on
        'Jan-24-2013 on change request CSI-200), any assembly level parts added (additional mullions, connectors, and screws, as well as brickmold, plastic glass bars, etc...) will have to be manually be moved to 
        'the Unit Color section of the WO Print, just like the current system when we do our break down and add razor, tape, screws, caulk, and leftover parts to the unit in order to do our UPC label printing.
        Dim sCurrentBackEndValue As String

        Select Case True
            Case True
                ' All answers are read from the first window of the order, so every assembly
                ' is judged by that window's finish choices.
                sCurrentBackEndValue = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating", True, sErrMsg)
                sMatchAllExteriorCoatingColors = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Match All Exterior Coating Colors", True, sErrMsg)
                ' The assembly never needs coating unless "Exterior Coating" is "Yes". It also
                ' returns False when the match-all answer is anything other than "Yes", "No"
                ' or empty.
                If sCurrentBackEndValue = "Yes" And sMatchAllExteriorCoatingColors = "Yes" Then
                    'The assembly needs exterior coating
                    Select Case sCurrentAssemblyName
                        Case "Frame", "Sash", "Exterior Grille Bars", "Exterior Casing/Accessories", "Mull Components", "Bow/Bay Accessories", "Unit"
                            bNeedsExteriorCoating = True
                    End Select
                ElseIf sCurrentBackEndValue = "Yes" And (sMatchAllExteriorCoatingColors = "No" Or sMatchAllExteriorCoatingColors = "") Then
                    'Coating colors can be different for every window. Display the part only if the appropriate color is chosen for that window
                    Select Case sCurrentAssemblyName
                        Case "Frame", "Mull Components", "Bow/Bay Accessories"
                            'the assembly may need exterior coatings - check if the assembly color is chosen
                            sCoatingFrameColorSelected = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color", True, sErrMsg)
                            ' An empty answer or "None" both mean no colour was chosen.
                            If sCoatingFrameColorSelected <> "" And sCoatingFrameColorSelected <> "None" Then
                                bNeedsExteriorCoating = True
                            End If
                        Case "Sash"
                            sCoatingSashColorSelected = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Sash Color", True, sErrMsg)
                            If sCoatingSashColorSelected <> "" And sCoatingSashColorSelected <> "None" Then
                                bNeedsExteriorCoating = True
                            End If
                        Case "Exterior Grille Bars", "Exterior PDL Bars"
                            sCoatingGrillesColorSelected = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color", True, sErrMsg)
                            If sCoatingGrillesColorSelected <> "" And sCoatingGrillesColorSelected <> "None" Then
                                bNeedsExteriorCoating = True
                            End If
                        Case "Exterior Casing/Accessories"
                            sCoatingCasingColorSelected = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Casing/Accessories Color", True, sErrMsg)
                            ' Only an empty casing colour falls back to the frame colour. An
                            ' explicit "None" does not fall back and means no coating.
                            If sCoatingCasingColorSelected = "" Then
                                'if the accessories assembly can be spec'd by itself then, we should display accessories do default to "frame" coating color if they are left empty
                                sCoatingCasingColorSelected = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color", True, sErrMsg)
                            End If
                            If sCoatingCasingColorSelected <> "" And sCoatingCasingColorSelected <> "None" Then
                                bNeedsExteriorCoating = True
                            End If
                        Case "Unit"
                            'if match all exterior coating colors is yes the display unit part only when needs exterior coating yes
                            If sCurrentBackEndValue = "Yes" Then
                                bNeedsExteriorCoating = True
                            End If
                    End Select
                End If
        End Select
        Return bNeedsExteriorCoating
    End Function

    Private Function CheckIfAssemblyContainsSpecialOrderExtrusionPart(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom) As Boolean
        'Return value
        Dim bIsSpecialOrder As Boolean = False

        For Each oPart As MultilevelBomPart In oAssembly.Parts
            If oPart.SpecialOrder = True Then
                ' Only a special-order part whose "Part Class" is exactly "Aluminum Extrusion"
                ' counts.
                If Not oPart.Instructions("Part Class") Is Nothing AndAlso oPart.Instructions("Part Class").Value = "Aluminum Extrusion" Then
                    Return True
                End If
            End If
        Next

        Return bIsSpecialOrder
    End Function

    Private Function CheckIfAssemblyContainsSpecialOrderGrille(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom) As Boolean
        'Return value
        Dim bIsSpecialOrderGrille As Boolean = False

        For Each oPart As MultilevelBomPart In oAssembly.Parts
            If oPart.SpecialOrder = True Then
                ' A part ID of Nothing is skipped. IDs are matched on the "Grille" prefix
                ' only.
                If Not oPart.ID Is Nothing AndAlso oPart.ID.StartsWith("Grille") Then
                    Return True
                End If
            End If
        Next

        Return bIsSpecialOrderGrille
    End Function

    Private Function CheckIfGrillesAssembledInRadiusDepartment(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom) As Boolean
        'Return value
        Dim bGrillesAssembledInRadiusDept As Boolean = False
        Dim bIsGeometricWrap As Boolean
        Dim bIsRadiusWrap As Boolean
        Dim bHasSegment As Boolean
        Dim oGB As GrilleBar
        Dim sGrillePattern As String
        Dim sGBA As String = GetGrilleAppBackEndValue(oWindow.Grilleapp)

        ' Check the assembly name whether the Grille Bars are included in the assembly
        If Not oAssembly.Name.Contains("Grille Bars") And Not oAssembly.Name.Contains("PDL Bars") And Not oAssembly.Name.Contains("Wood Removable Bars") Then
            Return False
        Else
            bIsRadiusWrap = CC_IsRadiusHead(oWindow)
            bIsGeometricWrap = CC_IsGeometric(oWindow)
            sGrillePattern = ""
            If Not oWindow.Grillepattern Is Nothing Then
                sGrillePattern = oWindow.Grillepattern.DisplayName
            End If
            ' Special grille pattern with performance divided lites needs to be assembled in the Specials department
            If sGrillePattern = "Special" AndAlso (sGBA = "Performance Divided Lites" And Not oAssembly.Name.Contains("Special")) Then
                Return True
            End If
            Select Case sGBA
                Case "Performance Divided Lites"
                    Dim bPVCPDLInterior As Boolean = CC_CheckIfPVCPDLBars(oWindow, "Interior")    'Check If Interior PVC PDL Lites
                    Dim bPVCPDLExterior As Boolean = CC_CheckIfPVCPDLBars(oWindow, "Exterior")    'Check If Exterior PVC PDL Lites
                    ' Performance divided lites do not geometric wrap here-Fix
                    If oAssembly.Name.Contains("Interior") And bPVCPDLInterior = True Then
                        Return True
                    ElseIf oAssembly.Name.Contains("Exterior") And bPVCPDLExterior = True Then
                        Return True
                    ElseIf sGrillePattern = "Diamond" Then ' Added for CSI-1186
                        Return True
                    ElseIf sGrillePattern = "Colonial" Then
                        Return False
                    Else
                        ' Any other performance divided lite pattern with no radius or
                        ' geometric wrap falls through to the coped-segment test below.
                        If bIsRadiusWrap Or bIsGeometricWrap Then
                            Return True
                        End If
                    End If
                ' Wood removable and true divided lites have no rule of their own. They are
                ' decided only by the coped-segment test.
                Case "Wood Removable", "True Divided Lites"
                    'PDL Bars are assembled in Radius or will be assembled there
            End Select

            'Here we are checking if any of the grillebars have a horn in them
            If Not oWindow.Grillepattern Is Nothing AndAlso oWindow.Grillepattern.GrilleBars.Count > 0 Then
                For Each oGB In oWindow.Grillepattern.GrilleBars
                    If oGB.GrilleBarType = GrilleBarTypes.VRoll Then
                        'Here the grillebar is a vroll and we are assuming that the vroll is between two rails in which case the vroll will always have a cope,among other things.
                        'If the vroll is at the end of any of the two rails then we would need to check for a coped segment but the assumption is that the verticles will always have a coped segment 
                        'at either end among other things,so the code is checking for the largest Piece of the vroll that has a coped segment at either of its ends.And as am easier way to implement
                        'this I am checking any grillebar which is a Vroll and has a segment of type coped ANDed with the condition of any of its Vrolls,does it have a horn. Basically I am only checking
                        'if any of its vrolls has a horn no matter what shape, vroll or coped.
                        'Code not sure if it is perfect but what it says it does is good enough for the purpose of what is required but not good enough for any grille bar with a distinct vroll
                        'or coped segments and any other grillebar object or subobject but the purpose is served and does justice.
                        If Not oGB.GrilleBarSegments(0) Is Nothing AndAlso oGB.GrilleBarSegments(0).SegmentType = SegmentTypes.Coped Then
                            bHasSegment = True
                            Return bHasSegment
                        ElseIf Not oGB.GrilleBarSegments(1) Is Nothing AndAlso oGB.GrilleBarSegments(1).SegmentType = SegmentTypes.Coped Then
                            bHasSegment = True
                            Return bHasSegment
                        ElseIf Not oGB.GrilleBarSegments(2) Is Nothing AndAlso oGB.GrilleBarSegments(2).SegmentType = SegmentTypes.Coped Then
                            bHasSegment = True
                            Return bHasSegment
                        ElseIf Not oGB.GrilleBarSegments(3) Is Nothing AndAlso oGB.GrilleBarSegments(3).SegmentType = SegmentTypes.Coped Then
                            bHasSegment = True
                            Return bHasSegment
                        End If
                    End If
                Next
            End If

        End If
        ' Still False here, so reaching this line means the grilles are not assembled in the
        ' radius department.
        Return bGrillesAssembledInRadiusDept
    End Function

    ''' <summary>
    ''' Both outputs are reset to 0 first, so any early exit for a missing window, windowset or
    ''' wrapping returns 0 x 0.
    ''' </summary>
    Private Sub ReturnPerWindowRODimensions(ByVal oWindow As AWindow, ByRef sROWidth As Single, ByRef sROHeight As Single)
        'Initialize 
        sROWidth = 0
        sROHeight = 0

        ' Check for the owning objects
        If oWindow Is Nothing Then Exit Sub
        If oWindow.ParentWindowset Is Nothing Then Exit Sub
        If oWindow.ParentWrapping Is Nothing Then Exit Sub

        ' A wrapping that holds only this window is handed to the dimension logic. The overall
        ' rough opening it computes is then the size of this one window, not of the whole
        ' mulled group.
        Dim oAWPrint As AVSAWrapping
        oAWPrint = DataAccess.GetMullWindowGroupClass(1)
        oAWPrint.Windows.Add(oWindow)
        oAWPrint.WindowSets.Add(oWindow.ParentWindowset)
        oAWPrint.QuestionGroups = New QuestionGroupList
        oAWPrint.QuestionGroups.AddRange(oWindow.ParentWrapping.QuestionGroups.Clone())
        oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "SetWrappingOverallDimensionValues", New Object() {oAWPrint, False})

        If Not oAWPrint Is Nothing Then
            Dim tQG As QuestionGroup = oAWPrint.QuestionGroups("Overall Dimensions")
            ' A missing or hidden question leaves the output at 0. Callers cannot tell "not
            ' shown" from a real zero.
            If Not tQG.Questions("Overall Rough Opening Width") Is Nothing AndAlso tQG.Questions("Overall Rough Opening Width").Visible Then
                sROWidth = tQG.Questions("Overall Rough Opening Width").CurrentFloatValue
            End If
            If Not tQG.Questions("Overall Rough Opening Height") Is Nothing AndAlso tQG.Questions("Overall Rough Opening Height").Visible Then
                sROHeight = tQG.Questions("Overall Rough Opening Height").CurrentFloatValue
            End If
        End If

        ' clear 
        For Each tWS As AWindowset In oAWPrint.WindowSets
            tWS.ParentWrapping.Remove(oAWPrint)
        Next

    End Sub

    ''' <summary>
    ''' Returns how far a radius head rises over its chord. Width and short side come from the
    ''' window's own position and its "Frame Short Side" dimension. A missing dimension counts
    ''' as 0.
    ''' </summary>
    Private Function GetClimbDistanceFromChordLength(ByVal oWindow As AWindow)
        Dim sClimbDist As Single = 0
        Dim sChordLength As Single
        Dim sXStart As Single = oWindow.StartX
        Dim sXEnd As Single = oWindow.EndX
        Dim sYStart As Single = oWindow.StartY
        Dim sYEnd As Single = oWindow.EndY
        Dim sSSW As Single = 0
        Dim sRadius As Single = 0

        If Not IsNothing(oWindow.Dimensions.Item("Frame Short Side")) Then
            sSSW = oWindow.Dimensions.Item("Frame Short Side").Value
        End If

        If Not IsNothing(oWindow.Dimensions.Item("Frame Radius")) Then
            sRadius = oWindow.Dimensions.Item("Frame Radius").Value
        End If

        ' Half the chord, measured from the frame's horizontal span and from EndY less the
        ' short side. StartY plays no part. For example, StartX 0, EndX 48 and EndY equal to
        ' the short side give a half chord of 24.
        sChordLength = Sqrt((sXStart - sXEnd) ^ 2 + (sYEnd - sSSW) ^ 2) / 2
        ' The climb is the sagitta of the arc, r - Sqrt(r^2 - c^2). With radius 30 and half
        ' chord 24 that is 30 - Sqrt(900 - 576) = 30 - 18 = 12. A half chord longer than the
        ' radius, or a missing radius with a non-zero chord, makes Sqrt return NaN.
        sClimbDist = sRadius - Sqrt(sRadius ^ 2 - sChordLength ^ 2)
        Return sClimbDist

    End Function

    Private Function DataLookupAttr(ByVal sqlStatement As String, ByVal WhichAttr As String) As String
        Dim sRetCode As String = ""
        Dim oDT As DataTable = Nothing

        FillAttributeDataset(sqlStatement, oDT)
        If oDT Is Nothing Then Return sRetCode

        ' Returns the named column of the first non-null row. No rows gives "".
        For Each oDR As DataRow In oDT.Rows
            If Not oDR Is Nothing Then
                If IsDBNull(oDR.Item(WhichAttr)) Then Return sRetCode
                Return CType(oDR.Item(WhichAttr), String)
            End If
        Next

        Return sRetCode
    End Function

    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        Dim fromDatabase As Boolean = True

        ' Query results are cached in the property bag keyed by the exact SQL text. SQL that
        ' differs only in spacing or case is cached and queried separately.
        Dim oDS As Object = GetDataSet(strSQL)
        If Not IsNothing(oDS) Then
            Try
                ' A cached entry that is not a DataTable fails the cast. That cast error is
                ' caught, so the query runs again and the entry is overwritten.
                oDT = CType(oDS, DataTable)
                fromDatabase = False
            Catch ex As Exception
            End Try
        End If

        If fromDatabase Then
            Dim oPKDataAccess As New PKDataAccess(Me)
            Dim ds As DataSet = oPKDataAccess.ExecuteQuery(strSQL)
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then oDT = ds.Tables(0)
            ' The result is stored even when the query returned no table. A stored Nothing is
            ' looked up as missing, so that SQL is queried on every call.
            AddToPropertyBag(Me.PropertyBag, strSQL, oDT)

        End If

    End Sub

    Private Function GetDataSet(ByVal Model As String) As Object
        Dim oResult As Object = FindProperty(Me.PropertyBag, Model)
        Return oResult
    End Function

    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        ' Hashtable.Add throws on a key that already exists, so an existing key is overwritten
        ' instead.
        If APropertyBag.Contains(Key) Then
            APropertyBag.Item(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim rtnObject As Object = Nothing
        ' A missing bag or a missing key both return Nothing.
        If Not IsNothing(APropertyBag) Then
            rtnObject = APropertyBag.Item(FindKey)
        End If
        Return rtnObject
    End Function
    '*****************************************************************************************
    'Name: Get All Parts
    'Purpose: Returns all the parts that exists in the order
    'Note: Enhanced change for recalculating glass dimensions
    '*****************************************************************************************
    Private Function GetAllParts(ByVal oMLB As MultilevelBom) As MultilevelBomPartList
        Dim oMLBPartList As New MultilevelBomPartList
        ' The assembly's own parts come before those of its sub-assemblies. Each child's parts
        ' are appended depth first, in child order.
        oMLBPartList.AddRange(oMLB.Parts)

        For Each omlb1 As MultilevelBom In oMLB
            Dim oMLBPartListChild As MultilevelBomPartList
            oMLBPartListChild = GetAllParts(omlb1)
            If oMLBPartListChild IsNot Nothing AndAlso oMLBPartListChild.Count > 0 Then
                oMLBPartList.AddRange(oMLBPartListChild)
            End If

        Next

        Return oMLBPartList
    End Function

End Class
