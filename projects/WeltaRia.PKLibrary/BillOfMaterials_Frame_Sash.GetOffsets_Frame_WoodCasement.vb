' Builds the wood casement frame stop parts of a bill of materials and holds the profile and
' offset lookups for frame jambs and stops. CreateBOMParts_CasementStops rotates the stop
' segments, names each one by orientation and hinging, and turns that name into a profile code
' through GetPartProfile_Stops_WoodCasement. GetOffsets_Stops_WoodCasement then supplies offsets,
' an overlay width and corner construction for that orientation and profile, and the part is
' created with these numbers. A second pass fills geometry and extra instructions into every
' assembly part that still has no "Cut Length" instruction. GetPartProfile_Frame_WoodCasement and
' GetOffsets_Frame_WoodCasement follow the same profile-then-offsets pattern for frame jambs.
Imports System.Data.OleDb
Imports System.Math
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.PK2Library
Imports ZALDETIA.PK3Library
Imports ZALDETIA.PK200Library
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.Interface
Imports ZALDETIA.UserLibrary
Imports PK2CompLibrary
Imports PK2Library
Imports PK3Library.CalculateParts
Imports PKGlassCalculate
Imports ZALDETIA.Library
Imports WeltaRia.PKLibrary.SharedLibrary
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Common Library"
#Region "Get Part Information"
#Region "Casement"
    ''' <summary>
    ''' Starts from zero offsets, zero overlay and Miter corners, and changes them only for profile
    ''' 2002 on the head or sides and profile 2011 on the sill; any other orientation or profile
    ''' returns those defaults. For example, ("Head", "2002") gives HeadT = 1.0625, SillO = HeadO =
    ''' 1.0625, side offsets 0, RectHead = LapHeadThrough and RectSill = LapSillThrough.
    ''' </summary>
    Private Function GetOffsets_Frame_WoodCasement(ByVal Common As VSACommon, ByVal strOrientaion As String, ByVal strProfile As String) As CompSettings
        Dim MilledComps As New CompSettings
        ' Common.Windows(0) must exist, so Common needs at least one window before this is called.
        Dim PartSeriesName As String = Common.Windows(0).SeriesName
        Dim overlay As Single = 0
        Dim RectHead As String = "Miter"
        Dim RectSill As String = "Miter"

        Select Case strOrientaion
            Case "Head"
                Select Case strProfile
                    Case "2002" 'Heritage Series
                        overlay = 1.0625
                        MilledComps.SillO = 1.0625
                        MilledComps.HeadO = 1.0625
                        MilledComps.LeftSideO = 0.0R
                        MilledComps.RightSideO = 0.0R
                        RectHead = "LapHeadThrough"
                        RectSill = "LapSillThrough"

                    Case ""
                End Select
            ' Both side jambs share one value set here: with 2002 the sill and head offsets are
            ' negative (-0.46875 and -1.0625), unlike the positive values the head receives.
            Case "LeftSide", "RightSide"
                Select Case strProfile
                    Case "2002" 'Heritage Series
                        overlay = 1.0625
                        MilledComps.SillO = -0.46875
                        MilledComps.HeadO = -1.0625
                        MilledComps.LeftSideO = 0.0R
                        MilledComps.RightSideO = 0.0R
                        RectHead = "LapHeadThrough"
                        RectSill = "LapSillThrough"

                    Case ""
                End Select
            Case "Sill"
                Select Case strProfile
                    Case "2011" 'Heritage Series
                        overlay = 0.46875
                        MilledComps.SillO = 0.0R
                        MilledComps.HeadO = 1.0625
                        MilledComps.LeftSideO = 0.0R
                        MilledComps.RightSideO = 0.0R
                        RectHead = "LapHeadThrough"
                        RectSill = "LapSillThrough"

                    Case ""
                End Select

        End Select

        ' The overlay goes only into the T field of the requested orientation, so callers must
        ' read the T matching the orientation they passed; the other T fields keep their
        ' CompSettings defaults.
        Select Case strOrientaion
            Case "Head"
                MilledComps.HeadT = overlay

            Case "Sill"
                MilledComps.SillT = overlay

            Case "LeftSide"
                MilledComps.LeftSideT = overlay

            Case "RightSide"
                MilledComps.RightSideT = overlay
        End Select

        ' Turns the construction name back into a ConstructionType; any name not listed falls back
        ' to Miter, as does the Miter default when no profile matched.
        Select Case RectHead
            Case "LapHeadThrough"
                MilledComps.RectHead = ConstructionType.LapHeadThrough
            Case "LapSillThrough"
                MilledComps.RectHead = ConstructionType.LapSillThrough
            Case "LapSideThrough"
                MilledComps.RectHead = ConstructionType.LapSideThrough
            Case "Miter"
                MilledComps.RectHead = ConstructionType.Miter
            Case Else
                MilledComps.RectHead = ConstructionType.Miter
        End Select

        Select Case RectSill
            Case "LapHeadThrough"
                MilledComps.RectSill = ConstructionType.LapHeadThrough

            Case "LapSillThrough"
                MilledComps.RectSill = ConstructionType.LapSillThrough

            Case "LapSideThrough"
                MilledComps.RectSill = ConstructionType.LapSideThrough

            Case "Miter"
                MilledComps.RectSill = ConstructionType.Miter

            Case Else
                MilledComps.RectSill = ConstructionType.Miter
        End Select

        Return MilledComps
    End Function

    ''' <summary>
    ''' Returns "" when the series or description is not listed, so an unknown series gives an empty
    ''' profile and the offset lookups then find no case and fall back to zeros and Miter.
    ''' </summary>
    Private Function GetPartProfile_Frame_WoodCasement(ByVal oWindow As AWindow, ByVal strPartDescription As String) As String
        GetPartProfile_Frame_WoodCasement = ""
        Select Case oWindow.SeriesName
            Case "Heritage Series"
                Select Case strPartDescription
                    Case "Frame Head Jamb", "Frame LeftSide Jamb", "Frame RightSide Jamb"
                        GetPartProfile_Frame_WoodCasement = "2002"
                    Case "Frame Sill Jamb"
                        GetPartProfile_Frame_WoodCasement = "2011"
                End Select
            Case "Classic Series"
                Select Case strPartDescription
                    Case "Frame Head Jamb", "Frame LeftSide Jamb", "Frame RightSide Jamb"
                        GetPartProfile_Frame_WoodCasement = "2030"
                    Case "Frame Sill Jamb"
                        GetPartProfile_Frame_WoodCasement = "2028"
                End Select
            Case "Ultra Series"
                Select Case strPartDescription
                    Case "Frame Head Jamb", "Frame Sill Jamb"
                        GetPartProfile_Frame_WoodCasement = "2098"
                        'flat jamb only for rectangle or rectangle flush shape
                        If strPartDescription = "Frame Head Jamb" And oWindow.Shape <> WindowTypes.Rectangular Then
                            ' Example for Ultra Series: a Rectangular window keeps 2098 on the
                            ' head, while a Rectangle_flush window gets 2099 here because its
                            ' shape is not Rectangular.
                            GetPartProfile_Frame_WoodCasement = "2099"
                        End If
                        ' The sill switches to 2099 only for Rectangle_flush, so a Rectangular
                        ' window keeps 2098 on both head and sill, and a Rectangle_flush window
                        ' gets 2099 on both.
                        If strPartDescription = "Frame Sill Jamb" And oWindow.Shape = WindowTypes.Rectangle_flush Then
                            GetPartProfile_Frame_WoodCasement = "2099"
                        End If
                    Case "Frame LeftSide Jamb", "Frame RightSide Jamb"
                        GetPartProfile_Frame_WoodCasement = "2099"
                End Select
        End Select
    End Function
#End Region
#End Region
#Region "Create BOM Parts"
#Region "Casement"
    ''' <summary>
    ''' Makes one stop part per segment, numbers them from 1 in rotated order, and then completes
    ''' every part that lacks a cut length.
    ''' </summary>
    Private Sub CreateBOMParts_CasementStops(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal StopsSegments() As CompSegment)
        Dim Common As VSACommon = CType(oWindow.ParentCommon, VSACommon)
        Dim StopsCompSettings As CompSettings
        Dim strOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim strHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        Dim nPartNum As Integer = 0
        Dim bdlStops As New MultilevelBomInstructionList()

        ' The rotated array replaces the parameter and is reused in the second pass, so part
        ' numbers and length calculation follow the same segment order.
        StopsSegments = CSSharedFunctions.RotateCompSegments(StopsSegments)
        For Each CompSegment As CompSegment In StopsSegments
            Dim strPartProfile As String = ""
            Dim rect_width As Single = 0
            Dim sill_offset As Single = 0
            Dim head_offset As Single = 0
            Dim left_side_offset As Single = 0
            Dim right_side_offset As Single = 0
            Dim WoodRectHead As String = "Miter"
            Dim WoodRectSill As String = "Miter"

            ' The part name comes from the Orientation enum name, for example "Frame Head Stop" or
            ' "Frame LeftSide Stop".
            Dim strFramePartDesc As String = "Frame " & CType(CompSegment.Orientation, Orientation).ToString & " Stop"
            ' With hinging L, R or V the sill piece becomes the operator cover, which maps to 4056
            ' (Heritage, Classic) or 4061 (Ultra). A sill with other hinging keeps "Frame Sill
            ' Stop" and profile 4058 or 4060, which the sill branch of
            ' GetOffsets_Stops_WoodCasement does not list, so it receives zero offsets and Miter
            ' corners.
            If CType(CompSegment.Orientation, Orientation).ToString = "Sill" And (strHinging = "L" Or strHinging = "R" Or strHinging = "V") Then
                strFramePartDesc = "Frame Operator Cover"
            End If
            strPartProfile = GetPartProfile_Stops_WoodCasement(oWindow, strFramePartDesc)
            StopsCompSettings = GetOffsets_Stops_WoodCasement(Common, CType(CompSegment.Orientation, Orientation).ToString(), strPartProfile)

            sill_offset = StopsCompSettings.SillO
            head_offset = StopsCompSettings.HeadO
            left_side_offset = StopsCompSettings.LeftSideO
            right_side_offset = StopsCompSettings.RightSideO


            ' The corner types are passed on as their enum names because CreatePartsWithDimensions
            ' receives them as text.
            WoodRectHead = StopsCompSettings.RectHead.ToString()
            WoodRectSill = StopsCompSettings.RectSill.ToString()

            ' Only the T field of this segment's own orientation is set by the offset lookup, so
            ' the width is read from that field alone; for example, a Heritage operator cover on
            ' the sill gets 1.21875.
            Select Case CompSegment.Orientation
                Case Orientation.Sill
                    rect_width = StopsCompSettings.SillT
                Case Orientation.Head
                    rect_width = StopsCompSettings.HeadT
                Case Orientation.LeftSide
                    rect_width = StopsCompSettings.LeftSideT
                Case Orientation.RightSide
                    rect_width = StopsCompSettings.RightSideT
            End Select

            ' The same orientation also produces the "<orientation> Jamb" name passed as the last
            ' descriptive argument.
            CreatePartsWithDimensions(strFramePartDesc, strPartProfile, CType(CompSegment.Orientation, Orientation).ToString(), rect_width, sill_offset, left_side_offset, head_offset, right_side_offset, WoodRectHead, WoodRectSill, CType(CompSegment.Orientation, Orientation).ToString() & " Jamb", oWindow, oAssembly, bdlStops)
            nPartNum = nPartNum + 1
            ' Tags the last part in oAssembly.Parts, which relies on the part just created being
            ' appended at the end of the list.
            AddBomPartInstruction(oAssembly.Parts(oAssembly.Parts.Count - 1), oAssembly, "Part Identifier", CStr(nPartNum))
        Next
        ' Covers every part in the assembly without a "Cut Length" instruction, including any
        ' already present before this call, not only the stops created above.
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            If oPart.Instructions.Item("Cut Length") Is Nothing Then
                ' Lengths come from the rotated stop segments and the settings
                ' WoodGetFrameCompSettings returns for this part; the result is rotated again
                ' before the instruction values are filled in.
                Dim FrameSegments() As CompSegment = CalcComLengthHelpers.CalcCompLengths(StopsSegments, WoodGetFrameCompSettings(oAssembly, oPart))
                Dim SegmentArray() As CompSegment = CSSharedFunctions.RotateCompSegments(FrameSegments)
                WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, oPart, SegmentArray)

                ' "Parent Assembly" = "Frame" is added only to the parts completed in this pass.
                Dim newInstruction As New MultilevelBomInstruction("Parent Assembly", "Frame")
                oPart.Instructions.Add(newInstruction)

                ' "Part Class" is added only when it is missing and a "Profile" instruction
                ' exists, so parts without a profile stay unclassified.
                If (oPart.Instructions.Item("Part Class") Is Nothing) And (oPart.Instructions.Item("Profile") IsNot Nothing) Then
                    AddNewPartInstruction(oPart, "Part Class", "Wood Part")
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Heritage and Classic share one set of stop profiles; any other series or description returns
    ''' "".
    ''' </summary>
    Private Function GetPartProfile_Stops_WoodCasement(ByVal oWindow As AWindow, ByVal strPartDescription As String) As String
        GetPartProfile_Stops_WoodCasement = ""
        Select Case oWindow.SeriesName
            Case "Heritage Series", "Classic Series"
                Select Case strPartDescription
                    Case "Frame Head Stop", "Frame LeftSide Stop", "Frame RightSide Stop", "Frame Sill Stop"
                        GetPartProfile_Stops_WoodCasement = "4058"
                    Case "Frame Operator Cover"
                        GetPartProfile_Stops_WoodCasement = "4056"
                End Select
            Case "Ultra Series"
                Select Case strPartDescription
                    Case "Frame Head Stop", "Frame LeftSide Stop", "Frame RightSide Stop", "Frame Sill Stop"
                        GetPartProfile_Stops_WoodCasement = "4060"
                    Case "Frame Operator Cover"
                        GetPartProfile_Stops_WoodCasement = "4061"
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Sets values only for profiles 4058 (head and sides) and 4056 (sill); 4060, 4061 and any
    ''' other profile keep zero offsets, zero overlay and Miter corners. For example, ("LeftSide",
    ''' "4058") gives LeftSideT = 1.09375, sill and head offsets of -1.25, side offsets of -2.15625,
    ''' and LapSideThrough at both ends.
    ''' </summary>
    Private Function GetOffsets_Stops_WoodCasement(ByVal Common As VSACommon, ByVal strOrientaion As String, ByVal strProfile As String) As CompSettings
        Dim MilledComps As New CompSettings
        Dim PartSeriesName As String = Common.Windows(0).SeriesName
        Dim Overlay As Single = 0
        Dim RectHead As String = "Miter"
        Dim RectSill As String = "Miter"
        Dim SideNib As Single = 0

        Select Case strOrientaion
            Case "Head"
                Select Case strProfile
                    Case "4058" 'Heritage Series
                        Overlay = 1.09375
                        MilledComps.SillO = -2.65625
                        MilledComps.HeadO = -2.15625
                        MilledComps.LeftSideO = -1.5625
                        MilledComps.RightSideO = -1.5625

                        RectHead = "LapHeadThrough"
                        RectSill = "LapSillThrough"

                    Case "4060" 'Ultra Series
                End Select
            Case "LeftSide", "RightSide"
                Select Case strProfile
                    Case "4058" 'Heritage Series
                        SideNib = 0.875
                        Overlay = 1.09375
                        MilledComps.SillO = -1.25
                        MilledComps.HeadO = -1.25
                        MilledComps.LeftSideO = -2.15625
                        MilledComps.RightSideO = -2.15625

                        RectHead = "LapSideThrough"
                        RectSill = "LapSideThrough"

                    Case "4060" 'Ultra Series
                End Select
            Case "Sill"
                Select Case strProfile
                    Case "4056"
                        Overlay = 1.21875
                        MilledComps.SillO = -2.65625
                        MilledComps.HeadO = -2.15625
                        MilledComps.LeftSideO = -1.5625
                        MilledComps.RightSideO = -1.5625
                        RectHead = "LapHeadThrough"
                        RectSill = "LapSillThrough"
                    Case "4061"
                End Select
        End Select

        ' As in the frame lookup, only the T field of the requested orientation receives the
        ' overlay.
        Select Case strOrientaion
            Case "Head"
                MilledComps.HeadT = Overlay
            Case "Sill"
                MilledComps.SillT = Overlay
            Case "LeftSide"
                MilledComps.LeftSideT = Overlay
            Case "RightSide"
                MilledComps.RightSideT = Overlay
        End Select

        ' Maps the construction names to ConstructionType; anything unlisted becomes Miter.
        Select Case RectHead
            Case "LapHeadThrough"
                MilledComps.RectHead = ConstructionType.LapHeadThrough
            Case "LapSillThrough"
                MilledComps.RectHead = ConstructionType.LapSillThrough
            Case "LapSideThrough"
                MilledComps.RectHead = ConstructionType.LapSideThrough
            Case "Miter"
                MilledComps.RectHead = ConstructionType.Miter
            Case Else
                MilledComps.RectHead = ConstructionType.Miter
        End Select

        Select Case RectSill
            Case "LapHeadThrough"
                MilledComps.RectSill = ConstructionType.LapHeadThrough

            Case "LapSillThrough"
                MilledComps.RectSill = ConstructionType.LapSillThrough

            Case "LapSideThrough"
                MilledComps.RectSill = ConstructionType.LapSideThrough

            Case "Miter"
                MilledComps.RectSill = ConstructionType.Miter

            Case Else
                MilledComps.RectSill = ConstructionType.Miter
        End Select

        Return MilledComps
    End Function
#End Region
#End Region
#End Region
End Class
