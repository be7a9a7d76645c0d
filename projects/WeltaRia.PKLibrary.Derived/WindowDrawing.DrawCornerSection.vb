' Builds a corner-section cutout outline for each qualifying window and attaches it to that
' window's drawing as an image-filled layer. DrawCornerSection walks SourceCommon.Windows and
' keeps only windows that CC_IsCornerSection accepts. It picks one branch by window kind, testing
' multi-slide first, then exterior door, casement and double hung. Each branch sets its offset
' values, traces a closed seven-segment outline from the window's StartX/StartY/EndX/EndY into a
' new DrawRegion, applies the shared cutout image, and adds the region to oWindow.oPC.oLayers
' inside a new LayerContainer. The offset variables are shared across loop iterations and
' branches, so each branch must assign every value it reads before drawing.
Option Strict Off
Option Explicit On
Imports WeltaRia
Imports WeltaRia.InterfaceFunctions
Imports ZALDETIA.Controls.RenderControl
Imports ZALDETIA.Controls.RenderControl.Primes
Imports ZALDETIA.Controls

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

#Region "Draw Corner Section"
    ''' <summary>
    ''' Only reads SourceCommon.Windows and never reassigns SourceCommon. Each call appends new
    ''' layers, so calling it twice on the same windows leaves two cutout layers on every corner
    ''' window.
    ''' </summary>
    Private Sub DrawCornerSection(ByRef SourceCommon As AVSACommon)
        '--------------------------------------------------------
        'Purpose: Variables
        '--------------------------------------------------------

        Dim oShapeLayer As LayerContainer
        ' Declared As Object, so the AddLine and SetImage calls on the DrawRegion bind at run
        ' time, which Option Strict Off allows.
        Dim ActualCut As Object
        ' Image applied by SetImage in every branch, so all cutouts share one fill whatever the
        ' window type.
        Dim CornerSectionCutout As String = "\\fileserver.example\Milenix\Images\General\CornerSectionCutout.jpg"
        ' Every layer created here gets this same name, so layers from different branches cannot
        ' be told apart by name.
        Dim CornerSectionCutoutLayerName As String = "Corner Section Cutout"
        Dim oWindow As AWindow

        ' Recomputed for each corner window before any branch is chosen, so values left over from
        ' an earlier window never steer the choice.
        Dim IsCasement As Boolean
        Dim IsDoor As Boolean
        Dim IsDoubleHung As Boolean
        Dim IsMultiSlide As Boolean

        'vinyl casement
        Dim CasementCutLength As Single 'Depth
        Dim CasementCenterToCorn As Single 'Width
        Dim CasementRotation As Single 'Rotation

        'door

        Dim DoorCutLength As Single 'Depth
        Dim DoorCenterToCorn As Single 'Width
        Dim DoorRotation As Single 'Rotation

        'double hung
        Dim DoubleHungCutLength As Single 'Depth
        Dim DoubleHungCenterToCorn As Single 'Width
        Dim DoubleHungRotation As Single 'Rotation

        'door
        Dim oShapeLayer_D As LayerContainer

        'vinyl casement
        Dim oShapeLayer_C As LayerContainer

        'double hung
        Dim oShapeLayer_DH As LayerContainer

        Dim DoorOperation As String

        'QUESTION NAME: Operation


        'Draw Corner Section Cut
        For Each oWindow In SourceCommon.Windows
            ' Windows that fail this test get no cutout layer at all.
            If CC_IsCornerSection(oWindow) Then


                '-----------------------------------------
                'Check which window type this is
                '-----------------------------------------
                IsMultiSlide = CC_IsMultiSlide(oWindow)
                IsDoor = CC_IsExteriorDoor(oWindow)
                IsCasement = CC_IsCasement(oWindow)
                IsDoubleHung = CC_IsDoubleHung(oWindow)


                ' The ElseIf chain makes multi-slide win over the other kinds. A window that is
                ' both multi-slide and a door takes this path, and a corner window matching none
                ' of the four kinds gets no layer.
                If IsMultiSlide Then
                    '-------------------------------------------
                    'Vinyl Fixed Geometric
                    '-------------------------------------------

                    ActualCut = New DrawRegion

                    ' Worked example: with StartX=0, StartY=0, EndX=30 and EndY=40, the outline
                    ' visits (30,0), (30,40), (0,40), (0,38.6875), (21.640625,38.6875),
                    ' (25.890625,5.078125), (25.890625,0) and back to (30,0).
                    CasementCutLength = 1.3125
                    DoubleHungCenterToCorn = 4.109375
                    CasementCenterToCorn = 8.359375
                    DoubleHungCutLength = 5.078125

                    ' Only three offsets are overridden for this series; CasementCutLength keeps
                    ' 1.3125 for every multi-slide window.
                    If oWindow.SeriesName = "VistaLuxe Collection" Then
                        DoubleHungCenterToCorn = 3.9375
                        CasementCenterToCorn = 8.0078125
                        DoubleHungCutLength = 5.546875
                    End If

                    '---------------------------
                    'Now place the cutout
                    '---------------------------

                    'top line
                    ActualCut.AddLine(oWindow.EndX, oWindow.StartY, oWindow.EndX, oWindow.EndY)
                    'mirror image
                    ActualCut.AddLine(oWindow.EndX, oWindow.EndY, oWindow.StartX, oWindow.EndY)

                    'even more to go
                    ActualCut.AddLine(oWindow.StartX, oWindow.EndY, oWindow.StartX, oWindow.EndY - CasementCutLength)

                    ' Runs parallel to the bottom edge at the cut depth, stopping
                    ' CasementCenterToCorn in from EndX.
                    ActualCut.AddLine(oWindow.StartX, oWindow.EndY - CasementCutLength, oWindow.EndX - CasementCenterToCorn, oWindow.EndY - CasementCutLength)

                    ' The one slanted edge, from the bottom step up to a point DoubleHungCutLength
                    ' below StartY.
                    ActualCut.AddLine(oWindow.EndX - CasementCenterToCorn, oWindow.EndY - CasementCutLength, oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY + DoubleHungCutLength)


                    ' These last two segments return to (EndX, StartY), where the first line
                    ' began, which closes the outline.
                    ActualCut.AddLine(oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY + DoubleHungCutLength, oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY)

                    'mirror
                    ActualCut.AddLine(oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY, oWindow.EndX, oWindow.StartY)

                    'set the shape for the cutout
                    ActualCut.SetImage(CornerSectionCutout)

                    '----------------------------
                    'Create and place layer
                    '----------------------------
                    oShapeLayer = New LayerContainer(CornerSectionCutoutLayerName)
                    oShapeLayer.AddPrime(ActualCut)
                    ' The layer is owned by the window's own drawing, so the cutout is drawn only
                    ' for that window.
                    oWindow.oPC.oLayers.Add(oShapeLayer)

                    'since this is a fixed geometric handled seperately
                ElseIf IsDoor Then

                    '-------------------------------------------
                    'Handle the door and drawing of cut out
                    '-------------------------------------------
                    ActualCut = New DrawRegion

                    '----------------------------
                    'Get value of Operation
                    '----------------------------

                    DoorOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")

                    ' Overwritten on both arms of the If just below, so 0 never reaches the
                    ' drawing.
                    DoorRotation = 0 'ignored
                    DoorCutLength = 20.625
                    DoorCenterToCorn = 20.625
                    DoubleHungCutLength = 20.625

                    'now set value based on operation
                    If DoorOperation = "Outswing" Then
                        ' Only an exact "Outswing" takes this value. Any other answer, including
                        ' an empty one, gets 68.8125.
                        DoorRotation = 68.6875
                    Else
                        DoorRotation = 68.8125
                    End If

                    '---------------------------
                    'Now place the cutout
                    '---------------------------

                    'top line
                    ActualCut.AddLine(oWindow.EndX, oWindow.StartY, oWindow.EndX, oWindow.EndY)
                    'mirror image
                    ActualCut.AddLine(oWindow.EndX, oWindow.EndY, oWindow.StartX, oWindow.EndY)

                    'even more to go
                    ActualCut.AddLine(oWindow.StartX, oWindow.EndY, oWindow.StartX, oWindow.EndY - DoorRotation)

                    ' DoorRotation sets the depth of the bottom step. For an outswing door with
                    ' EndY=100, the step sits at Y=31.3125.
                    ActualCut.AddLine(oWindow.StartX, oWindow.EndY - DoorRotation, oWindow.EndX - DoorCenterToCorn, oWindow.EndY - DoorRotation)

                    ' DoorCenterToCorn and DoorCutLength are both 20.625, so this edge is vertical
                    ' rather than slanted. It ends 20.625 below StartY because DoubleHungCutLength
                    ' is set to the same value.
                    ActualCut.AddLine(oWindow.EndX - DoorCenterToCorn, oWindow.EndY - DoorRotation, oWindow.EndX - DoorCutLength, oWindow.StartY + DoubleHungCutLength)


                    ActualCut.AddLine(oWindow.EndX - DoorCutLength, oWindow.StartY + DoubleHungCutLength, oWindow.EndX - DoorCutLength, oWindow.StartY)

                    'mirror
                    ActualCut.AddLine(oWindow.EndX - DoorCutLength, oWindow.StartY, oWindow.EndX, oWindow.StartY)

                    'set the shape for the cutout
                    ActualCut.SetImage(CornerSectionCutout)

                    '----------------------------
                    'Create and place layer
                    '----------------------------
                    oShapeLayer_D = New LayerContainer(CornerSectionCutoutLayerName)
                    ' Same layer assembly as the other branches, using its own layer variable.
                    oShapeLayer_D.AddPrime(ActualCut)
                    oWindow.oPC.oLayers.Add(oShapeLayer_D)

                ElseIf IsCasement Then

                    '-------------------------------------------
                    'Handle the casement and drawing of cut out
                    '-------------------------------------------
                    ActualCut = New DrawRegion

                    '----------------------------
                    'Get value of Hinging
                    '----------------------------
                    Dim strHinging As String
                    ' The answer decides which side of the window the cut is traced from.
                    strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

                    ' "L" and "S" give the left-hand outline. Every other value, including an
                    ' empty answer, falls to the right-hand outline.
                    If strHinging = "L" Or strHinging = "S" Then
                        'aka Left Corner Cut
                        DoubleHungRotation = 8.5
                        DoubleHungCenterToCorn = 2.5
                        CasementCenterToCorn = 17.5
                        CasementRotation = 0.0

                        '---------------------------
                        'Now place the cutout
                        '---------------------------

                        'top line
                        ActualCut.AddLine(oWindow.EndX, oWindow.StartY, oWindow.EndX, oWindow.EndY)
                        'mirror image
                        ActualCut.AddLine(oWindow.EndX, oWindow.EndY, oWindow.StartX, oWindow.EndY)


                        ActualCut.AddLine(oWindow.StartX, oWindow.EndY, oWindow.StartX, oWindow.EndY - DoubleHungRotation)


                        ActualCut.AddLine(oWindow.StartX, oWindow.EndY - DoubleHungRotation, oWindow.EndX - CasementCenterToCorn, oWindow.EndY - DoubleHungRotation)

                        ' With CasementRotation at 0, this slanted edge ends on the top edge, so
                        ' the next vertical segment has no length.
                        ActualCut.AddLine(oWindow.EndX - CasementCenterToCorn, oWindow.EndY - DoubleHungRotation, oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY + CasementRotation)

                        ' Kept so the outline has the same seven segments as the other branches.
                        ActualCut.AddLine(oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY + CasementRotation, oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY)

                        ActualCut.AddLine(oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY, oWindow.EndX, oWindow.StartY)

                    Else
                        'aka right corner cut
                        DoubleHungRotation = 8.5
                        ' Same numbers as the left cut. Only the direction changes: offsets are
                        ' measured from StartX instead of EndX.
                        DoubleHungCenterToCorn = 2.5
                        CasementCenterToCorn = 17.5
                        CasementRotation = 0.0

                        '---------------------------
                        'Now place the cutout
                        '---------------------------

                        'top line
                        ActualCut.AddLine(oWindow.StartX, oWindow.StartY, oWindow.StartX, oWindow.EndY)
                        'mirror image
                        ActualCut.AddLine(oWindow.StartX, oWindow.EndY, oWindow.EndX, oWindow.EndY)

                        ' Mirror of the left cut: the full-height edge is at StartX and the step
                        ' is cut from the EndX side.
                        ActualCut.AddLine(oWindow.EndX, oWindow.EndY, oWindow.EndX, oWindow.EndY - DoubleHungRotation)

                        ActualCut.AddLine(oWindow.EndX, oWindow.EndY - DoubleHungRotation, oWindow.StartX + CasementCenterToCorn, oWindow.EndY - DoubleHungRotation)

                        ' Example: with StartX=0, the slant runs from X=17.5 at the step to X=2.5
                        ' on the top edge.
                        ActualCut.AddLine(oWindow.StartX + CasementCenterToCorn, oWindow.EndY - DoubleHungRotation, oWindow.StartX + DoubleHungCenterToCorn, oWindow.StartY + CasementRotation)

                        ActualCut.AddLine(oWindow.StartX + DoubleHungCenterToCorn, oWindow.StartY + CasementRotation, oWindow.StartX + DoubleHungCenterToCorn, oWindow.StartY)

                        ActualCut.AddLine(oWindow.StartX + DoubleHungCenterToCorn, oWindow.StartY, oWindow.StartX, oWindow.StartY)


                    End If
                    'set the shape for the cutout
                    ActualCut.SetImage(CornerSectionCutout)

                    '----------------------------
                    'Create and place layer
                    '----------------------------
                    oShapeLayer_C = New LayerContainer(CornerSectionCutoutLayerName)
                    ' Built after the If/Else, so both hinging outlines get the same image and
                    ' layer.
                    oShapeLayer_C.AddPrime(ActualCut)
                    oWindow.oPC.oLayers.Add(oShapeLayer_C)
                ElseIf IsDoubleHung Then

                    '-------------------------------------------
                    'Handle the double hung and drawing of cut out
                    '-------------------------------------------
                    ActualCut = New DrawRegion


                    ' Example: with StartX=0, StartY=0, EndX=30 and EndY=40, the step sits at Y=20
                    ' from X=0 to X=12.5, then slants to (27.5,0).
                    DoubleHungCutLength = 20.0
                    DoubleHungCenterToCorn = 2.5
                    CasementCenterToCorn = 17.5
                    DoubleHungRotation = 0.0



                    '---------------------------
                    'Now place the cutout
                    '---------------------------

                    'top line
                    ActualCut.AddLine(oWindow.EndX, oWindow.StartY, oWindow.EndX, oWindow.EndY)
                    'mirror image
                    ActualCut.AddLine(oWindow.EndX, oWindow.EndY, oWindow.StartX, oWindow.EndY)


                    ActualCut.AddLine(oWindow.StartX, oWindow.EndY, oWindow.StartX, oWindow.EndY - DoubleHungCutLength)


                    ActualCut.AddLine(oWindow.StartX, oWindow.EndY - DoubleHungCutLength, oWindow.EndX - CasementCenterToCorn, oWindow.EndY - DoubleHungCutLength)

                    ' DoubleHungRotation is 0, so this edge ends on StartY, like the casement cut.
                    ActualCut.AddLine(oWindow.EndX - CasementCenterToCorn, oWindow.EndY - DoubleHungCutLength, oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY + DoubleHungRotation)

                    ActualCut.AddLine(oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY + DoubleHungRotation, oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY)

                    ActualCut.AddLine(oWindow.EndX - DoubleHungCenterToCorn, oWindow.StartY, oWindow.EndX, oWindow.StartY)


                    'set the shape for the cutout
                    ActualCut.SetImage(CornerSectionCutout)

                    '----------------------------
                    'Create and place layer
                    '----------------------------
                    oShapeLayer_DH = New LayerContainer(CornerSectionCutoutLayerName)
                    ' The last step for a double-hung window; the loop then moves on to the next
                    ' window.
                    oShapeLayer_DH.AddPrime(ActualCut)
                    oWindow.oPC.oLayers.Add(oShapeLayer_DH)
                End If
            End If
        Next
    End Sub
#End Region

End Class
