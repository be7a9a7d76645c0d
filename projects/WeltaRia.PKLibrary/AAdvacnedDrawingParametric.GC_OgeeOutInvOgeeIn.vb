' Builds the closed outline of several moulding profiles as line and arc components. Each private
' GC_ function reads the shared measurements (StartX, StartY, Width, FaceDimension, Radius and,
' for some profiles, Height, HorizontalDistance and Facing) and appends pieces to the component
' list. The outline is laid down as one loop: up the left side, across the head from left to
' right, down the right side, then back along the sill from right to left, so each piece starts
' where the previous one ended. Arcs are placed by tangent-circle geometry, by chord-and-radius
' fitting or by a shared curve helper, and several profiles then lift every piece by the depth of
' the sill curve. The Boolean result is False only where a Facing value or an intersection test
' leaves the outline unbuilt.
Imports System.Xml.Serialization
Imports System.ComponentModel

Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP
    Implements IAdvancedDrawingParametric, INotifyPropertyChanged

#Region " Component Variables "
#End Region

#Region " Measurement Group Properties "


#Region " Standard Properties "


#End Region

#Region " Extended Properties "


#End Region

#Region " Read Only Properties "


#End Region

#End Region

#Region " Shared Properties "

#Region " Standard Drawing Properties "



#End Region

#Region " Extended Drawing Properties "


#End Region

#Region " Shadow Box Properties "


#End Region

#End Region

#Region " Components "


#End Region

#Region " Common Routines "


#End Region

#Region " Drawing Components "

#Region " Regular Components "


#Region " Ogee Components "
    ''' <summary>
    ''' Ogee head over an inverted ogee sill. Each edge uses three arcs of equal Radius: left and
    ''' right arcs centred on the side lines, and a middle arc centred at mid-width. Neighbouring
    ''' centres are exactly 2*Radius apart, so the arcs meet tangentially.
    ''' </summary>
    Private Function GC_OgeeOutInvOgeeIn() As Boolean
        ' The vertical gap between a side centre and the middle centre is sqrt((2R)^2 - (W/2)^2),
        ' which puts the centres 2R apart. For Width 6 and Radius 2.5: asin(3/5) gives a cosine of
        ' 0.8, so the offset is 4, and sqrt(3^2+4^2)=5. If Width/2 exceeds 2*Radius, Math.Asin
        ' yields NaN and every derived point becomes NaN.
        Dim tempHeadOffset As Double = Math.Cos(Math.Asin((Width / 2) / (Radius + Radius))) * (Radius + Radius)
        ' This centre sits Radius above the top of the left side, so angle 3π/2 on the circle
        ' lands on (StartX, StartY+FaceDimension), where the left side line ends.
        Dim tempHeadLeftCenter As New PointD(StartX, StartY + FaceDimension + Radius)
        ' The middle head centre drops below the side centres, so the middle arc bulges upward.
        ' With Width 6 and Radius 2.5 it peaks 1 above the face top.
        Dim tempHeadMiddleCenter As New PointD(StartX + (Width / 2), tempHeadLeftCenter.Y - tempHeadOffset)
        Dim tempHeadRightCenter As New PointD(StartX + Width, StartY + FaceDimension + Radius)
        Dim tempHeadLeftVector As New VectorComponent
        ' The tangent point of two touching circles lies on the line joining their centres, so the
        ' direction from the left centre to the middle centre is where the left arc must end.
        tempHeadLeftVector.GenerateFromStartPointEndPoint(tempHeadLeftCenter, tempHeadMiddleCenter)
        Dim tempHeadLeftEndAngle As Double = tempHeadLeftVector.AbsoluteDirection
        ' Turning the vector by π gives the direction from the middle centre back to the same
        ' tangent point. Read through AbsoluteDirection, this is the middle arc's start angle.
        tempHeadLeftVector.Direction += Math.PI
        Dim tempHeadMiddleStartAngle As Double = tempHeadLeftVector.AbsoluteDirection
        Dim tempHeadRightVector As New VectorComponent
        ' The right side mirrors the left. The direction toward the middle centre is where the
        ' right arc starts, and its reverse is where the middle arc ends, so the three head arcs
        ' run left to right.
        tempHeadRightVector.GenerateFromStartPointEndPoint(tempHeadRightCenter, tempHeadMiddleCenter)
        Dim tempHeadRightStartAngle As Double = tempHeadRightVector.AbsoluteDirection
        tempHeadRightVector.Direction += Math.PI
        Dim tempHeadMiddleEndAngle As Double = tempHeadRightVector.AbsoluteDirection

        ' The offset is the same as for the head. The sill is the head flipped vertically: side
        ' centres sit Radius below StartY and the middle centre is raised above them, so the
        ' middle sill arc sags below StartY.
        Dim tempSillOffset As Double = Math.Cos(Math.Asin((Width / 2) / (Radius + Radius))) * (Radius + Radius)
        Dim tempSillLeftCenter As New PointD(StartX, StartY - Radius)
        Dim tempSillMiddleCenter As New PointD(StartX + (Width / 2), tempSillLeftCenter.Y + tempSillOffset)
        Dim tempSillRightCenter As New PointD(StartX + Width, StartY - Radius)
        Dim tempSillLeftVector As New VectorComponent
        tempSillLeftVector.GenerateFromStartPointEndPoint(tempSillLeftCenter, tempSillMiddleCenter)
        Dim tempSillLeftStartAngle As Double = tempSillLeftVector.AbsoluteDirection
        tempSillLeftVector.Direction += Math.PI
        Dim tempSillMiddleEndAngle As Double = tempSillLeftVector.AbsoluteDirection
        Dim tempSillRightVector As New VectorComponent
        tempSillRightVector.GenerateFromStartPointEndPoint(tempSillRightCenter, tempSillMiddleCenter)
        Dim tempSillRightEndAngle As Double = tempSillRightVector.AbsoluteDirection
        tempSillRightVector.Direction += Math.PI
        Dim tempSillMiddleStartAngle As Double = tempSillRightVector.AbsoluteDirection

        ' The sill's depth below StartY is the bounding-box height of the right arc (from its top
        ' at π/2 down to the tangent point) plus that of the middle arc. For Width 6 and Radius
        ' 2.5, relative to StartX and StartY: the right centre is (6,-2.5), the middle centre
        ' (3,1.5), the tangent point (4.5,-0.5) and the middle low point -1, so 0.5 + 0.5 gives 1.
        Dim tempSillRightHeight As Double = Math.Abs(New RadiusComponent(Radius, tempSillRightCenter, Math.PI / 2, tempSillRightEndAngle, ComponentLocations.Sill).GetRadiusBox().Height)
        Dim tempSillMiddleHeight As Double = Math.Abs(New RadiusComponent(Radius, tempSillMiddleCenter, tempSillMiddleStartAngle, tempSillMiddleEndAngle, ComponentLocations.Sill).GetRadiusBox().Height)
        Dim tempSillHeight As Double = tempSillRightHeight + tempSillMiddleHeight

        ' Every centre, including the head centres, is raised by the sill depth, so the lowest
        ' sill point lands on StartY. The side lines below get the same shift, so the gap between
        ' head and sill stays FaceDimension.
        tempSillLeftCenter.Y += tempSillHeight
        tempSillMiddleCenter.Y += tempSillHeight
        tempSillRightCenter.Y += tempSillHeight
        tempHeadLeftCenter.Y += tempSillHeight
        tempHeadMiddleCenter.Y += tempSillHeight
        tempHeadRightCenter.Y += tempSillHeight

        oComponents.Add(New LineComponent(New PointD(StartX, StartY + tempSillHeight), New PointD(StartX, StartY + FaceDimension + tempSillHeight), ComponentLocations.LeftSide, False)) 'Left Side 
        ' Head arcs are added left to right. The left arc starts straight below its centre, at the
        ' top of the left side, and the right arc ends at the same angle on its own side.
        oComponents.Add(New RadiusComponent(Radius, tempHeadLeftCenter, 3 * Math.PI / 2, tempHeadLeftEndAngle, ComponentLocations.Head))
        oComponents.Add(New RadiusComponent(Radius, tempHeadMiddleCenter, tempHeadMiddleStartAngle, tempHeadMiddleEndAngle, ComponentLocations.Head))
        oComponents.Add(New RadiusComponent(Radius, tempHeadRightCenter, tempHeadRightStartAngle, 3 * Math.PI / 2, ComponentLocations.Head))
        oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY + FaceDimension + tempSillHeight), New PointD(StartX + Width, StartY + tempSillHeight), ComponentLocations.RightSide, False)) 'Right Side 
        ' Sill arcs go right to left. The right arc starts at π/2, straight above its centre at
        ' the lifted bottom of the right side, and the left arc ends at π/2 at the bottom of the
        ' left side, closing the loop.
        oComponents.Add(New RadiusComponent(Radius, tempSillRightCenter, Math.PI / 2, tempSillRightEndAngle, ComponentLocations.Sill))
        oComponents.Add(New RadiusComponent(Radius, tempSillMiddleCenter, tempSillMiddleStartAngle, tempSillMiddleEndAngle, ComponentLocations.Sill))
        oComponents.Add(New RadiusComponent(Radius, tempSillLeftCenter, tempSillLeftStartAngle, Math.PI / 2, ComponentLocations.Sill))

        Return True
    End Function

    ''' <summary>
    ''' Inverted ogee head over an ogee sill, the vertical mirror of the previous builder. Head side
    ''' centres sit Radius below the face top with the middle centre above them; sill side centres
    ''' sit Radius above StartY with the middle centre below. Both curves dip into the face, so no
    ''' vertical shift is applied.
    ''' </summary>
    Private Function GC_InvOgeeOutOgeeIn() As Boolean
        Dim tempHeadOffset As Double = Math.Cos(Math.Asin((Width / 2) / (Radius + Radius))) * (Radius + Radius)
        ' Angle π/2 on this circle lands on the top of the left side, which is why the head arcs
        ' here start and end at π/2 instead of 3π/2.
        Dim tempHeadLeftCenter As New PointD(StartX, StartY + FaceDimension - Radius)
        ' With Width 6 and Radius 2.5 the middle centre is 4 above the side centres, and its arc
        ' bottoms out 1 below the face top, giving the downward dip.
        Dim tempHeadMiddleCenter As New PointD(StartX + (Width / 2), tempHeadLeftCenter.Y + tempHeadOffset)
        Dim tempHeadRightCenter As New PointD(StartX + Width, StartY + FaceDimension - Radius)
        Dim tempHeadLeftVector As New VectorComponent
        tempHeadLeftVector.GenerateFromStartPointEndPoint(tempHeadLeftCenter, tempHeadMiddleCenter)
        Dim tempHeadLeftEndAngle As Double = tempHeadLeftVector.AbsoluteDirection
        tempHeadLeftVector.Direction += Math.PI
        Dim tempHeadMiddleStartAngle As Double = tempHeadLeftVector.AbsoluteDirection
        Dim tempHeadRightVector As New VectorComponent
        tempHeadRightVector.GenerateFromStartPointEndPoint(tempHeadRightCenter, tempHeadMiddleCenter)
        Dim tempHeadRightStartAngle As Double = tempHeadRightVector.AbsoluteDirection
        tempHeadRightVector.Direction += Math.PI
        Dim tempHeadMiddleEndAngle As Double = tempHeadRightVector.AbsoluteDirection

        Dim tempSillOffset As Double = Math.Cos(Math.Asin((Width / 2) / (Radius + Radius))) * (Radius + Radius)
        Dim tempSillLeftCenter As New PointD(StartX, StartY + Radius)
        ' The sill's middle centre lies below the side centres, so its arc rises into the face.
        ' With the same numbers it reaches 1 above StartY.
        Dim tempSillMiddleCenter As New PointD(StartX + (Width / 2), tempSillLeftCenter.Y - tempSillOffset)
        Dim tempSillRightCenter As New PointD(StartX + Width, StartY + Radius)
        Dim tempSillLeftVector As New VectorComponent
        tempSillLeftVector.GenerateFromStartPointEndPoint(tempSillLeftCenter, tempSillMiddleCenter)
        Dim tempSillLeftStartAngle As Double = tempSillLeftVector.AbsoluteDirection
        tempSillLeftVector.Direction += Math.PI
        Dim tempSillMiddleEndAngle As Double = tempSillLeftVector.AbsoluteDirection
        Dim tempSillRightVector As New VectorComponent
        tempSillRightVector.GenerateFromStartPointEndPoint(tempSillRightCenter, tempSillMiddleCenter)
        Dim tempSillRightEndAngle As Double = tempSillRightVector.AbsoluteDirection
        tempSillRightVector.Direction += Math.PI
        Dim tempSillMiddleStartAngle As Double = tempSillRightVector.AbsoluteDirection

        oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False)) 'Left Side 
        oComponents.Add(New RadiusComponent(Radius, tempHeadLeftCenter, Math.PI / 2, tempHeadLeftEndAngle, ComponentLocations.Head))
        oComponents.Add(New RadiusComponent(Radius, tempHeadMiddleCenter, tempHeadMiddleStartAngle, tempHeadMiddleEndAngle, ComponentLocations.Head))
        oComponents.Add(New RadiusComponent(Radius, tempHeadRightCenter, tempHeadRightStartAngle, Math.PI / 2, ComponentLocations.Head))
        oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY + FaceDimension), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False)) 'Right Side 
        ' Sill arcs start and end at 3π/2, directly below their centres on StartY, which matches
        ' the ends of the side lines.
        oComponents.Add(New RadiusComponent(Radius, tempSillRightCenter, 3 * Math.PI / 2, tempSillRightEndAngle, ComponentLocations.Sill))
        oComponents.Add(New RadiusComponent(Radius, tempSillMiddleCenter, tempSillMiddleStartAngle, tempSillMiddleEndAngle, ComponentLocations.Sill))
        oComponents.Add(New RadiusComponent(Radius, tempSillLeftCenter, tempSillLeftStartAngle, 3 * Math.PI / 2, ComponentLocations.Sill))

        Return True
    End Function

    ''' <summary>
    ''' Half ogee on both head and sill. Each edge uses two tangent arcs spanning the full Width,
    ''' one centred on each side line, and Facing decides which end is raised. Only Left and Right
    ''' build anything.
    ''' </summary>
    Private Function GC_HalfOgeeOutHalfOgeeIn() As Boolean
        Dim tempSuccess As Boolean = False
        Dim tempVector As VectorComponent

        Select Case Facing
            Case FacingTypes.Left
                ' The offset uses the full Width, so the two centres are 2*Radius apart across the
                ' piece. Width must not exceed 2*Radius, or Math.Asin gives NaN. For Width 3 and
                ' Radius 2.5 the offset is 4.
                Dim tempHeadOffset As Double = Math.Cos(Math.Asin(Width / (Radius + Radius))) * (Radius + Radius)
                Dim tempHeadLeftCenter As New PointD(StartX, StartY + FaceDimension + Radius)
                ' The right centre sits one offset below the left one. In the example, the head
                ' therefore climbs from the face top at the left side to 1 above it at the right
                ' side.
                Dim tempHeadRightCenter As New PointD(StartX + Width, tempHeadLeftCenter.Y - tempHeadOffset)
                Dim tempHeadVector As New VectorComponent
                tempHeadVector.GenerateFromStartPointEndPoint(tempHeadLeftCenter, tempHeadRightCenter)
                Dim tempHeadLeftEndAngle As Double = tempHeadVector.AbsoluteDirection
                tempVector = tempHeadVector
                ' Turning the vector by π gives the angle at which the shared tangent point lies
                ' from the right centre, which is where the right head arc starts.
                tempHeadVector.Direction = tempVector.Direction + Math.PI
                Dim tempHeadRightStartAngle As Double = tempHeadVector.AbsoluteDirection

                Dim tempSillOffset As Double = Math.Cos(Math.Asin(Width / (Radius + Radius))) * (Radius + Radius)
                Dim tempSillLeftCenter As New PointD(StartX, StartY + Radius)
                Dim tempSillRightCenter As New PointD(StartX + Width, tempSillLeftCenter.Y - tempSillOffset)
                Dim tempSillVector As New VectorComponent
                tempSillVector.GenerateFromStartPointEndPoint(tempSillLeftCenter, tempSillRightCenter)
                Dim tempSillLeftStartAngle As Double = tempSillVector.AbsoluteDirection
                tempVector = tempSillVector
                tempSillVector.Direction = tempVector.Direction + Math.PI
                Dim tempSillRightEndAngle As Double = tempSillVector.AbsoluteDirection

                oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False)) 'Left Side 
                oComponents.Add(New RadiusComponent(Radius, tempHeadLeftCenter, 3 * Math.PI / 2, tempHeadLeftEndAngle, ComponentLocations.Head))
                oComponents.Add(New RadiusComponent(Radius, tempHeadRightCenter, tempHeadRightStartAngle, Math.PI / 2, ComponentLocations.Head))
                ' This right side is not fixed at StartY and the face top. It joins the end of the
                ' right head arc (at π/2) to the start of the right sill arc (also at π/2); with
                ' Width 3 and Radius 2.5 it runs from 1 above the face top down to 1 above StartY.
                ' The temporary arcs are built only to read those endpoints, and identical arcs
                ' are added next.
                oComponents.Add(New LineComponent(New RadiusComponent(Radius, tempHeadRightCenter, tempHeadRightStartAngle, Math.PI / 2, ComponentLocations.Head).EndPoint, New RadiusComponent(Radius, tempSillRightCenter, Math.PI / 2, tempSillRightEndAngle, ComponentLocations.Sill).StartPoint, ComponentLocations.RightSide, False)) 'Right Side 
                oComponents.Add(New RadiusComponent(Radius, tempSillRightCenter, Math.PI / 2, tempSillRightEndAngle, ComponentLocations.Sill))
                oComponents.Add(New RadiusComponent(Radius, tempSillLeftCenter, tempSillLeftStartAngle, 3 * Math.PI / 2, ComponentLocations.Sill))

                tempSuccess = True
            ' Facing Right mirrors the construction. The right centres keep the usual heights and
            ' the left ones drop by the offset, so here it is the left side that is raised and
            ' built from the endpoints of temporary arcs.
            Case FacingTypes.Right
                Dim tempHeadOffset As Double = Math.Cos(Math.Asin(Width / (Radius + Radius))) * (Radius + Radius)
                Dim tempHeadRightCenter As New PointD(StartX + Width, StartY + FaceDimension + Radius)
                Dim tempHeadLeftCenter As New PointD(StartX, tempHeadRightCenter.Y - tempHeadOffset)
                Dim tempHeadVector As New VectorComponent
                tempHeadVector.GenerateFromStartPointEndPoint(tempHeadRightCenter, tempHeadLeftCenter)
                Dim tempHeadRightStartAngle As Double = tempHeadVector.AbsoluteDirection
                tempVector = tempHeadVector
                tempHeadVector.Direction = tempVector.Direction + Math.PI
                Dim tempHeadLeftEndAngle As Double = tempHeadVector.AbsoluteDirection

                Dim tempSillOffset As Double = Math.Cos(Math.Asin(Width / (Radius + Radius))) * (Radius + Radius)
                Dim tempSillRightCenter As New PointD(StartX + Width, StartY + Radius)
                Dim tempSillLeftCenter As New PointD(StartX, tempSillRightCenter.Y - tempSillOffset)
                Dim tempSillVector As New VectorComponent
                tempSillVector.GenerateFromStartPointEndPoint(tempSillRightCenter, tempSillLeftCenter)
                Dim tempSillRightEndAngle As Double = tempSillVector.AbsoluteDirection
                tempVector = tempSillVector
                tempSillVector.Direction = tempVector.Direction + Math.PI
                Dim tempSillLeftStartAngle As Double = tempSillVector.AbsoluteDirection

                oComponents.Add(New LineComponent(New RadiusComponent(Radius, tempSillLeftCenter, tempSillLeftStartAngle, Math.PI / 2, ComponentLocations.Sill).EndPoint, New RadiusComponent(Radius, tempHeadLeftCenter, Math.PI / 2, tempHeadLeftEndAngle, ComponentLocations.Head).StartPoint, ComponentLocations.LeftSide, False)) 'Left Side 
                oComponents.Add(New RadiusComponent(Radius, tempHeadLeftCenter, Math.PI / 2, tempHeadLeftEndAngle, ComponentLocations.Head))
                oComponents.Add(New RadiusComponent(Radius, tempHeadRightCenter, tempHeadRightStartAngle, 3 * Math.PI / 2, ComponentLocations.Head))
                oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY + FaceDimension), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False)) 'Right Side 
                oComponents.Add(New RadiusComponent(Radius, tempSillRightCenter, 3 * Math.PI / 2, tempSillRightEndAngle, ComponentLocations.Sill))
                oComponents.Add(New RadiusComponent(Radius, tempSillLeftCenter, tempSillLeftStartAngle, Math.PI / 2, ComponentLocations.Sill))

                tempSuccess = True
        End Select

        ' Stays False for any Facing other than Left or Right, in which case nothing was added.
        Return tempSuccess
    End Function

    ''' <summary>
    ''' French ogee head and sill from the shared helper, which is given a horizontal span of Width
    ''' and tempCurveCount. Facing picks the flip flag passed to it: Left gives False, while Right
    ''' or any other value keeps True.
    ''' </summary>
    Private Function GC_FrenchOgeeOutFrenchOgeeIn() As Boolean
        Dim tempFlipCurves As Boolean = True
        Dim tempCurveCount As Integer = 2
        Dim tempHeadCurves(), tempSillCurves() As RadiusComponent

        Select Case Facing
            Case FacingTypes.Left
                tempFlipCurves = False
            Case FacingTypes.Right
                tempFlipCurves = True
        End Select

        ' Head curves follow the face top from StartX to StartX+Width, and sill curves follow
        ' StartY over the same span. Both use the same count and flip, so the two edges have the
        ' same shape.
        tempHeadCurves = SharedLibrary.DrawingHelpers.GenerateUniformTraversingCurveList(New LineComponent(New PointD(StartX, StartY + FaceDimension), New PointD(StartX + Width, StartY + FaceDimension), False), tempCurveCount, 0, tempFlipCurves)
        tempSillCurves = SharedLibrary.DrawingHelpers.GenerateUniformTraversingCurveList(New LineComponent(New PointD(StartX, StartY), New PointD(StartX + Width, StartY), False), tempCurveCount, 0, tempFlipCurves)
        ' Reversing the array puts the sill arcs in right-to-left order, matching the direction
        ' the outline travels along the sill. After this, index 0 holds the rightmost arc and
        ' Length-1 the leftmost.
        Array.Reverse(tempSillCurves)

        For Each tempComponent As IComponent In tempSillCurves
            ' Every sill arc is moved up by the Top minus Bottom of the second sill arc's box,
            ' re-read on each pass. Index 1 needs at least two arcs, which a tempCurveCount of 2
            ' provides.
            tempComponent.Translate(tempComponent.StartPoint, New PointD(tempComponent.StartPoint.X, tempComponent.StartPoint.Y + (tempSillCurves(1).GetRadiusBox().Top - tempSillCurves(1).GetRadiusBox().Bottom)))
        Next

        For Each tempComponent As IComponent In tempHeadCurves
            ' Head arcs get the same lift, measured from the sill, so the gap between head and
            ' sill stays FaceDimension.
            tempComponent.Translate(tempComponent.StartPoint, New PointD(tempComponent.StartPoint.X, tempComponent.StartPoint.Y + (tempSillCurves(1).GetRadiusBox().Top - tempSillCurves(1).GetRadiusBox().Bottom)))
        Next

        ' The left side joins the start of the leftmost sill arc (the last one after the reversal)
        ' to the start of the first head arc.
        oComponents.Add(New LineComponent(tempSillCurves(tempSillCurves.Length - 1).StartPoint, tempHeadCurves(0).StartPoint, ComponentLocations.LeftSide, False)) 'Left Side 

        For Each tempRadius As RadiusComponent In tempHeadCurves
            tempRadius.ComponentLocation = ComponentLocations.Head
            oComponents.Add(tempRadius)
        Next

        ' The right side drops from the end of the last head arc to the end of the rightmost sill
        ' arc, which is index 0 after the reversal.
        oComponents.Add(New LineComponent(tempHeadCurves(tempHeadCurves.Length - 1).EndPoint, tempSillCurves(0).EndPoint, ComponentLocations.RightSide, False)) 'Right Side 

        For Each tempRadius As RadiusComponent In tempSillCurves
            tempRadius.ComponentLocation = ComponentLocations.Sill
            ' Each sill arc is added as its reversed copy, so it runs right to left, continuing
            ' from the right side and ending where the left side starts.
            oComponents.Add(tempRadius.GenerateReverseLine)
        Next

        Return True
    End Function

    ''' <summary>
    ''' French ogee head on a rectangular body. The head arcs come from the same helper and flip
    ''' rule, while the sides and sill stay straight at StartX, StartX+Width and StartY, with no
    ''' vertical shift.
    ''' </summary>
    Private Function GC_FrenchOgeeOutRectIn() As Boolean
        Dim tempFlipCurves As Boolean = True
        Dim tempCurveCount As Integer = 2

        Select Case Facing
            Case FacingTypes.Left
                tempFlipCurves = False
            Case FacingTypes.Right
                tempFlipCurves = True
        End Select

        Dim tempHeadCurves() As RadiusComponent = SharedLibrary.DrawingHelpers.GenerateUniformTraversingCurveList(New LineComponent(New PointD(StartX, StartY + FaceDimension), New PointD(StartX + Width, StartY + FaceDimension), False), tempCurveCount, 0, tempFlipCurves)

        oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False)) 'Left Side 

        For Each tempRadius As RadiusComponent In tempHeadCurves
            tempRadius.ComponentLocation = ComponentLocations.Head
            oComponents.Add(tempRadius)
        Next

        oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY + FaceDimension), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False)) 'Right Side 
        ' The sill runs right to left and closes the outline at (StartX, StartY), where the left
        ' side began.
        Me.Components.Add(New LineComponent(New PointD(StartX + Width, StartY), New PointD(StartX, StartY), ComponentLocations.Sill, False)) 'Sill 

        Return True
    End Function

    ''' <summary>
    ''' Rectangular top over a French ogee sill. The sill arcs are built, reversed and lifted
    ''' exactly as in the double French ogee, and the straight sides and head are then placed
    ''' relative to the lifted sill ends.
    ''' </summary>
    Private Function GC_RectOutFrenchOgeeIn() As Boolean
        Dim tempFlipCurves As Boolean = True
        Dim tempCurveCount As Integer = 2
        Dim tempSillCurves() As RadiusComponent

        Select Case Facing
            Case FacingTypes.Left
                tempFlipCurves = False
            Case FacingTypes.Right
                tempFlipCurves = True
        End Select

        tempSillCurves = SharedLibrary.DrawingHelpers.GenerateUniformTraversingCurveList(New LineComponent(New PointD(StartX, StartY), New PointD(StartX + Width, StartY), False), tempCurveCount, 0, tempFlipCurves)
        Array.Reverse(tempSillCurves)

        For Each tempComponent As IComponent In tempSillCurves
            tempComponent.Translate(tempComponent.StartPoint, New PointD(tempComponent.StartPoint.X, tempComponent.StartPoint.Y + (tempSillCurves(1).GetRadiusBox().Top - tempSillCurves(1).GetRadiusBox().Bottom)))
        Next

        ' The left side rises FaceDimension from the start of the leftmost sill arc, so its
        ' position follows the lift instead of StartY.
        oComponents.Add(New LineComponent(tempSillCurves(tempSillCurves.Length - 1).StartPoint, New PointD(tempSillCurves(tempSillCurves.Length - 1).StartPoint.X, tempSillCurves(tempSillCurves.Length - 1).StartPoint.Y + FaceDimension), ComponentLocations.LeftSide, False)) 'Left Side 
        ' The head runs straight from the top of the left side to the point FaceDimension above
        ' the end of the rightmost sill arc.
        Me.Components.Add(New LineComponent(New PointD(tempSillCurves(tempSillCurves.Length - 1).StartPoint.X, tempSillCurves(tempSillCurves.Length - 1).StartPoint.Y + FaceDimension), New PointD(tempSillCurves(0).EndPoint.X, tempSillCurves(0).EndPoint.Y + FaceDimension), ComponentLocations.Head, False)) 'Head 
        oComponents.Add(New LineComponent(New PointD(tempSillCurves(0).EndPoint.X, tempSillCurves(0).EndPoint.Y + FaceDimension), tempSillCurves(0).EndPoint, ComponentLocations.RightSide, False)) 'Right Side 

        For Each tempRadius As RadiusComponent In tempSillCurves
            tempRadius.ComponentLocation = ComponentLocations.Sill
            oComponents.Add(tempRadius.GenerateReverseLine)
        Next

        Return True
    End Function
#End Region

#Region " Bullet Rail Components "
    ''' <summary>
    ''' Bullet rail. A circle of Radius placed in the middle of the face box is cut by the head and
    ''' sill lines. Arcs between the cuts replace the middle of each edge, and straight pieces run
    ''' out to the corners.
    ''' </summary>
    Private Function GC_BulletRail() As Boolean
        Dim tempSuccess As Boolean = False

        ' A Radius of half the Width or more is rejected. It is reset to zero and the default for
        ' the Radius measurement is requested through OnDefaultPropertyRequested, after which
        ' building continues with the new value.
        If Radius >= Width / 2 Then
            Radius = 0
            OnDefaultPropertyRequested(New ExtendedMeasurementTypes() {ExtendedMeasurementTypes.Radius})
        End If

        ' Angles 0 to 2π make this a full circle. It is used only to find the cuts and is not
        ' itself added to the outline.
        Dim tempCircle As New RadiusComponent(Radius, New PointD(StartX + (Width / 2), StartY + (FaceDimension / 2)), 0, 2 * Math.PI, ComponentLocations.NotSpecified)
        ' The head and sill lines sit FaceDimension/2 above and below the circle's BrabeRen Y and
        ' span the full Width, so they mark where the circle is cut.
        Dim tempHeadLine As New LineComponent(New PointD(StartX, tempCircle.BrabeRen.Y + (FaceDimension / 2)), New PointD(StartX + Width, tempCircle.BrabeRen.Y + (FaceDimension / 2)), False)
        Dim tempSillLine As New LineComponent(New PointD(StartX, tempCircle.BrabeRen.Y - (FaceDimension / 2)), New PointD(StartX + Width, tempCircle.BrabeRen.Y - (FaceDimension / 2)), False)
        Dim tempHeadIntersections() As PointD = tempHeadLine.GetIntersectionPoints(tempCircle).ToArray
        Dim tempSillIntersections() As PointD = tempSillLine.GetIntersectionPoints(tempCircle).ToArray
        Dim tempHeadRadius, tempSillRadius As RadiusComponent

        ' Both lines must cut the circle at least twice. Otherwise nothing is added and the method
        ' returns False.
        If tempHeadIntersections.Length >= 2 And tempSillIntersections.Length >= 2 Then
            oComponents.Add(New LineComponent(New PointD(StartX, tempCircle.BrabeRen.Y - (FaceDimension / 2)), New PointD(StartX, tempCircle.BrabeRen.Y + (FaceDimension / 2)), ComponentLocations.LeftSide, False)) 'Left Side 
            ' Each LineComponent given the previous component continues from it. Index 1 of the
            ' head intersections is used as the left cut and index 0 as the right.
            oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), tempHeadIntersections(1), ComponentLocations.LeftHead, False)) 'Left Head 

            tempHeadRadius = New RadiusComponent(ComponentLocations.Head)
            tempHeadRadius.CalculateFromStartPointEndPointRadius(tempHeadIntersections(0), tempHeadIntersections(1), Radius)
            ' The arc is fitted from cut 0 to cut 1 and then reversed, so it runs from the left
            ' cut to the right one, continuing from the left head piece.
            tempHeadRadius = tempHeadRadius.GenerateReverseLine
            oComponents.Add(tempHeadRadius) 'Head 

            ' The right head piece continues from the end of the head arc to the right edge; the
            ' right side and right sill then chain down and inward.
            oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, tempCircle.BrabeRen.Y + (FaceDimension / 2)), ComponentLocations.RightHead, False)) 'Right Head 
            oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, tempCircle.BrabeRen.Y - (FaceDimension / 2)), ComponentLocations.RightSide, False)) 'Right Side 
            oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), tempSillIntersections(0), ComponentLocations.RightSill, False)) 'Right Sill 

            tempSillRadius = New RadiusComponent(ComponentLocations.Sill)
            ' The sill arc is fitted from cut 1 to cut 0 and reversed, so it runs from the right
            ' cut, where the right sill piece ends, to the left cut.
            tempSillRadius.CalculateFromStartPointEndPointRadius(tempSillIntersections(1), tempSillIntersections(0), Radius)
            tempSillRadius = tempSillRadius.GenerateReverseLine
            oComponents.Add(tempSillRadius) 'Sill 

            oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX, tempCircle.BrabeRen.Y - (FaceDimension / 2)), ComponentLocations.LeftSill, False)) 'Left Sill 

            For Each tempComponent As IComponent In Me.Components
                ' Every component is then moved up by the absolute box height of the sill arc, the
                ' same depth-based lift used by the ogee builders.
                tempComponent.Translate(New PointD(0, StartY), New PointD(0, StartY + Math.Abs(tempSillRadius.GetRadiusBox().Height)))
            Next

            tempSuccess = True
        End If

        Return tempSuccess
    End Function
#End Region

#Region " ArchDefRect Components "
    ''' <summary>
    ''' Rectangle with a circular arc of Radius set into the middle of both head and sill. Each arc
    ''' runs from HorizontalDistance in from the left to HorizontalDistance in from the right,
    ''' leaving flats of that length at each end. For Width 10 and HorizontalDistance 2, the flats
    ''' cover 0 to 2 and 8 to 10, and the arc chord is 6.
    ''' </summary>
    Private Function GC_ArchDefRectOutArchDefRectIn() As Boolean
        oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False)) 'Left Side 
        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + HorizontalDistance, StartY + FaceDimension), ComponentLocations.LeftHead, False)) 'Left Head 

        Dim tempHeadRadius As New RadiusComponent(ComponentLocations.Head)
        tempHeadRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width - HorizontalDistance, StartY + FaceDimension), New PointD(StartX + HorizontalDistance, StartY + FaceDimension), Radius)
        ' The head arc is fitted from right to left and then reversed, so it runs left to right
        ' after the left head flat.
        tempHeadRadius = tempHeadRadius.GenerateReverseLine
        oComponents.Add(tempHeadRadius) 'Head 

        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY + FaceDimension), ComponentLocations.RightHead, False)) 'Right Head 
        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False)) 'Right Side 
        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width - HorizontalDistance, StartY), ComponentLocations.RightSill, False)) 'Right Sill 

        Dim tempSillRadius As New RadiusComponent(ComponentLocations.Sill)
        ' The sill arc is fitted right to left and kept that way, since the outline already
        ' travels right to left along the sill.
        tempSillRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width - HorizontalDistance, StartY), New PointD(StartX + HorizontalDistance, StartY), Radius)
        oComponents.Add(tempSillRadius) 'Sill 

        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX, StartY), ComponentLocations.LeftSill, False)) 'Left Sill 

        Return True
    End Function
#End Region

#Region " French Ogee Component "
#End Region

#Region " True Arch Component "

    ''' <summary>
    ''' Circle rail. One circle of Radius, with BrabeRen at mid-width and Radius above StartY for
    ''' both arcs, is met by vertical sides at StartX and StartX+Width. The upper arc is the head
    ''' and the lower arc the sill, joined by straight sides.
    ''' </summary>
    Private Function GC_TrueCircleRail() As Boolean
        Dim tempPoint As PointD
        Dim tempStartingRadius As New RadiusComponent(ComponentLocations.Head)
        Dim tempEndingRadius As New RadiusComponent(ComponentLocations.Sill)

        tempPoint = New PointD(StartX + (Width / 2), StartY + Radius)

        tempStartingRadius.BrabeRen = tempPoint
        tempStartingRadius.Radius = Radius
        ' With a = Acos((Width/2)/Radius), the angles π-a and a reach the left and right sides.
        ' For Width 6 and Radius 5, a ≈ 0.927 and cos(a)*5 = 3, so these angles land 3 either side
        ' of BrabeRen's X. If Width/2 exceeds Radius, Math.Acos returns NaN.
        tempStartingRadius.StartAngle = Math.PI - Math.Acos((Width / 2) / Radius)
        tempStartingRadius.EndAngle = Math.Acos((Width / 2) / Radius)

        tempEndingRadius.BrabeRen = tempPoint
        tempEndingRadius.Radius = Radius
        ' Sill angles mirror the head's below the horizontal, 2π-a on the right and π+a on the
        ' left, so the sill arc runs right to left.
        tempEndingRadius.StartAngle = 2 * Math.PI - Math.Acos((Width / 2) / Radius)
        tempEndingRadius.EndAngle = Math.PI + Math.Acos((Width / 2) / Radius)

        ' The left side joins the sill's left end to the head's start. It is vertical because
        ' angles π+a and π-a share the same horizontal offset; the right side is vertical for the
        ' same reason.
        oComponents.Add(New LineComponent(tempEndingRadius.EndPoint, tempStartingRadius.StartPoint, ComponentLocations.LeftSide, False)) 'Left Side 
        oComponents.Add(tempStartingRadius) 'Head 
        oComponents.Add(New LineComponent(tempStartingRadius.EndPoint, tempEndingRadius.StartPoint, ComponentLocations.RightSide, False)) 'Right Side 

        ' The sill arc is added last and ends where the left side began.
        Me.Components.Add(tempEndingRadius) 'Sill 

        Return True
    End Function

#End Region

#Region " Peaked Component "
    ''' <summary>
    ''' Peaked profile made of six straight lines. The side lines are FaceDimension long and centred
    ''' on half the Height, and the head and sill each come to a point at mid-width. For Width 4,
    ''' Height 10 and FaceDimension 6, relative to StartX and StartY, the sides run from 2 to 8, the
    ''' head peak is at (2, 10) and the sill point at (2, 0).
    ''' </summary>
    Private Function GC_PeakedOutInvPeakedIn() As Boolean
        oComponents.Add(New LineComponent(New PointD(StartX, StartY + (Height / 2) - (FaceDimension / 2)), New PointD(StartX, StartY + (Height / 2) + (FaceDimension / 2)), ComponentLocations.LeftSide, False)) 'Left Side 
        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + (Width / 2), StartY + Height), ComponentLocations.LeftHead, False)) 'Left Head 
        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY + (Height / 2) + (FaceDimension / 2)), ComponentLocations.RightHead, False)) 'Right Head 
        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY + (Height / 2) - (FaceDimension / 2)), ComponentLocations.RightSide, False)) 'Right Side 
        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + (Width / 2), StartY), ComponentLocations.RightSill, False)) 'Right Sill 
        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX, StartY + (Height / 2) - (FaceDimension / 2)), ComponentLocations.LeftSill, False)) 'Left Sill 

        Return True
    End Function
#End Region

#Region " Scallop Component "
    ''' <summary>
    ''' Scallop. Straight sides of full Height are combined with two arcs of Radius, one fitted
    ''' through the ends of each side. The two points where these arcs cross split them into upper
    ''' pieces for the head and lower pieces for the sill.
    ''' </summary>
    Private Function GC_ScallopOutInvScallopIn() As Boolean
        Dim tempLeftSide, tempRightSide As New LineComponent
        Dim tempUpperLeftRadius As New RadiusComponent(ComponentLocations.LeftHead)
        Dim tempUpperRightRadius As New RadiusComponent(ComponentLocations.RightHead)
        Dim tempLowerLeftRadius As New RadiusComponent(ComponentLocations.LeftSill)
        Dim tempLowerRightRadius As New RadiusComponent(ComponentLocations.RightSill)
        Dim tempRightUpperOgeeControlArc As New RadiusComponent
        Dim tempLeftUpperOgeeControlArc As New RadiusComponent
        Dim tempIntersectionPointCollection As New List(Of PointD)
        Dim tempTopIntersectionPoint As PointD
        Dim tempMiddleIntersectionPoint As PointD

        tempLeftSide.ComponentLocation = ComponentLocations.LeftSide
        tempLeftSide.StartPoint = New PointD(StartX, StartY)
        tempLeftSide.EndPoint = New PointD(StartX, StartY + Height)
        tempRightSide.ComponentLocation = ComponentLocations.RightSide
        tempRightSide.StartPoint = New PointD(StartX + Width, StartY + Height)
        tempRightSide.EndPoint = New PointD(StartX + Width, StartY)

        tempRightUpperOgeeControlArc.ComponentLocation = ComponentLocations.Head
        tempLeftUpperOgeeControlArc.ComponentLocation = ComponentLocations.Head

        ' The arc named RightUpper is fitted from the top of the left side to its bottom, and the
        ' one on the next line from the top of the right side to its bottom.
        tempRightUpperOgeeControlArc.CalculateFromStartPointEndPointRadius(tempLeftSide.EndPoint, tempLeftSide.StartPoint, Radius)
        tempLeftUpperOgeeControlArc.CalculateFromStartPointEndPointRadius(tempRightSide.StartPoint, tempRightSide.EndPoint, Radius)
        ' EndAngle is shifted by -2π before intersecting, which changes the angle range passed on
        ' to GetIntersectionPoints.
        tempRightUpperOgeeControlArc.EndAngle -= (2 * Math.PI)
        tempIntersectionPointCollection = tempRightUpperOgeeControlArc.GetIntersectionPoints(tempLeftUpperOgeeControlArc)

        ' The four arcs are computed only when there are exactly two crossings. Otherwise they are
        ' still added below, carrying only their location.
        If tempIntersectionPointCollection.Count = 2 Then
            'They have two intersections 
            If tempIntersectionPointCollection(0).Y > tempIntersectionPointCollection(1).Y Then
                'My intersections are going from top to bottom, I need to assign the top most and then the lower most 
                tempTopIntersectionPoint = tempIntersectionPointCollection(0)
                tempMiddleIntersectionPoint = tempIntersectionPointCollection(1)
            Else
                tempTopIntersectionPoint = tempIntersectionPointCollection(1)
                tempMiddleIntersectionPoint = tempIntersectionPointCollection(0)
            End If

            ' The upper-left arc is fitted between the top crossing and the start point of the arc
            ' through the left side, then reversed so it runs from the side toward the crossing.
            tempUpperLeftRadius.CalculateFromStartPointEndPointRadius(tempTopIntersectionPoint, tempRightUpperOgeeControlArc.StartPoint, tempRightUpperOgeeControlArc.Radius)
            tempUpperLeftRadius = tempUpperLeftRadius.GenerateReverseLine

            tempUpperRightRadius.CalculateFromStartPointEndPointRadius(tempLeftUpperOgeeControlArc.StartPoint, tempTopIntersectionPoint, tempLeftUpperOgeeControlArc.Radius)
            tempUpperRightRadius = tempUpperRightRadius.GenerateReverseLine

            ' The lower arcs use the middle crossing. The lower-right arc joins it to the end of
            ' the arc through the right side, and the lower-left arc joins the end of the arc
            ' through the left side to it; each is reversed.
            tempLowerRightRadius.CalculateFromStartPointEndPointRadius(tempMiddleIntersectionPoint, tempLeftUpperOgeeControlArc.EndPoint, tempLeftUpperOgeeControlArc.Radius)
            tempLowerRightRadius = tempLowerRightRadius.GenerateReverseLine

            tempLowerLeftRadius.CalculateFromStartPointEndPointRadius(tempRightUpperOgeeControlArc.EndPoint, tempMiddleIntersectionPoint, tempRightUpperOgeeControlArc.Radius)
            tempLowerLeftRadius = tempLowerLeftRadius.GenerateReverseLine
        End If

        ' The order follows the outline loop: left side, the two head arcs, right side, then the
        ' two sill arcs.
        oComponents.Add(tempLeftSide)
        oComponents.Add(tempUpperLeftRadius)
        oComponents.Add(tempUpperRightRadius)
        oComponents.Add(tempRightSide)
        oComponents.Add(tempLowerRightRadius)
        oComponents.Add(tempLowerLeftRadius)

        Return True
    End Function
#End Region

#Region " Double Arch Component "
    ''' <summary>
    ''' Rectangular top over a sill with an arc of Radius at each end, joined by a straight sill run
    ''' of HorizontalDistance.
    ''' </summary>
    Private Function GC_RectOutDoubleArchIn() As Boolean
        Dim tempLeftRadius As New RadiusComponent
        Dim tempRightRadius As New RadiusComponent
        ' Each arc spans half of the Width left over after the straight run. For Width 10 and
        ' HorizontalDistance 4, each arc spans 3, covering 0 to 3 and 7 to 10, with the straight
        ' sill running from 7 back to 3.
        Dim tempArchWidth As Double = (Width - HorizontalDistance) / 2

        tempLeftRadius.ComponentLocation = ComponentLocations.Sill
        ' Both arcs are fitted from their right end to their left end, matching the right-to-left
        ' travel along the sill.
        tempLeftRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + tempArchWidth, StartY), New PointD(StartX, StartY), Radius)
        tempRightRadius.ComponentLocation = ComponentLocations.Sill
        tempRightRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY), New PointD(StartX + Width - tempArchWidth, StartY), Radius)

        oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False)) 'Left Side 
        ' The head is a single straight line across the full Width at the face top.
        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY + FaceDimension), ComponentLocations.Head, False)) 'Head 
        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False)) 'Right Side 
        oComponents.Add(tempRightRadius)
        ' The straight sill joins the right arc's end to the left arc's start, and the left arc
        ' then ends at (StartX, StartY), where the left side begins.
        oComponents.Add(New LineComponent(tempRightRadius.EndPoint, tempLeftRadius.StartPoint, ComponentLocations.Sill, False)) 'Sill 
        oComponents.Add(tempLeftRadius)

        Return True
    End Function
#End Region

#End Region
#End Region

End Class
