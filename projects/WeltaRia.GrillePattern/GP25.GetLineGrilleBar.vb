' Builds the grille bars of a pattern: straight bars by point and angle, arcs, full circles,
' straight bars between two points, and scallops. Each builder asks Glass objects for geometry and
' merges the results into one GrilleBar, always in the same order. First oGlass gives the main
' bar, using the internal bar width when internal grilles have a positive thickness. A surround
' glass, if given, then replaces the main segments. A spacer glass fills the internal segment list
' when internal grilles are drawn to cut length, and exterior grilles fill the airspace segment
' list. Where a bar meets another bar, the touching bar is passed through CloneMe with its
' segments swapped for its internal or airspace list, so the spacer or exterior pass receives that
' bar's matching layer.
Imports System
Imports System.Math
Imports System.Collections
Imports WeltaRia.Geometry
Imports WeltaRia.Common
Imports WeltaRia.Models
Imports WeltaRia.Enumerations


Partial Public Class GP25
       Inherits clsGrillePattern


#Region "   Grille Geometery Generators   "

#Region "     Normal Line Grilles    "

       ''' <summary>
       ''' Builds a straight bar through (xPoint, yPoint) at angle that meets one other bar,
       ''' TouchObj, at one end; startTouch selects which end of the result is flagged as touching.
       ''' JoineryType is passed ByRef but is only read here. The result is the oGlass bar, possibly
       ''' with its main, internal and airspace segment lists replaced by the later glass passes.
       ''' </summary>
       Public Function GetLineGrilleBar( _
                   ByVal xPoint As Single, _
                   ByVal yPoint As Single, _
                   ByVal angle As Single, _
                   ByVal BarThickness As Single, _
                   ByVal startTouch As Boolean, _
                   ByVal TouchObj As Object, _
                   ByVal oGlass As Glass, _
                   ByVal oSurroundGlass As Glass, _
                   ByVal oSpacerGlass As Glass, _
                   ByRef JoineryType As GP25.JoineryInfo) As GrilleBar

           Dim returnGB As GrilleBar
           Dim returnSurroundGB As GrilleBar

           ' -1 means no internal grilles. Every later internal step tests internalBarWidth > 0,
           ' so it also fails when InternalGrilles.BarThickness is zero or negative, and the
           ' checkrail override below is then never looked at.
           Dim internalBarWidth As Single = -1
           If JoineryType.InternalGrilles.BarThickness > 0 Then
               internalBarWidth = JoineryType.InternalGrilles.BarThickness

               ' A bar whose thickness matches the checkrail thickness within 0.0001 (Single
               ' values rarely compare exactly) takes the checkrail internal width. Example:
               ' internal 0.75, checkrail internal 1.0, CheckrailThickness 2.0 and BarThickness
               ' 2.0 give 1.0, while BarThickness 1.5 keeps 0.75. With no checkrail, or
               ' CheckRailBarThickness at 0, the width stays 0.75.
               If JoineryType.HasCheckrail = True And _
                   Math.Abs(BarThickness - JoineryType.CheckrailThickness) < 0.0001 And _
                   JoineryType.InternalGrilles.CheckRailBarThickness > 0 Then internalBarWidth = JoineryType.InternalGrilles.CheckRailBarThickness

           End If

           'Internal
           If internalBarWidth > 0 Then
               ' This request uses the touch object as given. Its result stands only when TouchObj
               ' cannot be turned into an internal-layer clone below; otherwise the call at the
               ' second request replaces it.
               returnGB = oGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, _
                                       startTouch, TouchObj, internalBarWidth)

               ' The new GrilleBar is replaced inside the Try. If TouchObj is Nothing, CloneMe on
               ' Nothing raises NullReferenceException; if TouchObj is not a GrilleBar, CType
               ' raises InvalidCastException. Either exception leaves the variable Nothing and
               ' skips the second request.
               Dim spacerTouchObj As New GrilleBar
               Try
                   spacerTouchObj = CType(TouchObj, GrilleBar).CloneMe
                   ' The clone's main segments become the touching bar's internal segments, so
                   ' oGlass meets the internal layer of the other bar rather than its face layer.
                   spacerTouchObj.GrilleBarSegments = CType(TouchObj, GrilleBar).GrilleBarSegmentsInternal
               Catch ex As Exception
                   spacerTouchObj = Nothing
               End Try
               If Not IsNothing(spacerTouchObj) Then
                   ' Replaces the result of the first oGlass request whenever the clone succeeded.
                   returnGB = oGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, _
                                                                           startTouch, spacerTouchObj, internalBarWidth)
               End If
           Else
               ' Without internal grilles, the overload with no internal width is used, and the
               ' touch object is passed unchanged.
               returnGB = oGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, _
                                       startTouch, TouchObj)
           End If

           ' Exactly one end is flagged as touching. For example, startTouch False marks only the
           ' end as touching.
           returnGB.StartTouch = startTouch
           returnGB.EndTouch = Not startTouch

           ' The type is reconsidered only when it contradicts the drawn endpoints by more than
           ' 0.0001: a "vertical" bar whose X values differ, or a "horizontal" bar whose Y values
           ' differ. Sloped bars and consistent bars keep the type oGlass gave them.
           If (returnGB.GrilleBarType = GrilleBarTypes.gbstVertical And Math.Abs(returnGB.DrawStartX - returnGB.DrawEndX) > 0.0001) Or _
               (returnGB.GrilleBarType = GrilleBarTypes.gbstHorizontal And Math.Abs(returnGB.DrawStartY - returnGB.DrawEndY) > 0.0001) Then
               ' Pi/180 radians is one degree, about 0.01745. It is the half-width of each angle
               ' band below.
               Dim tolerance As Single = Math.PI / 180
               ' The horizontal bands are [0, tol), the band around Pi, and (2Pi - tol, 2Pi].
               ' Example: angle 0.01 is below 0.01745, so the bar becomes horizontal. A negative
               ' angle such as -0.005 fails angle >= 0 and falls through to sloped, so the bands
               ' assume angles in the 0 to 2Pi range.
               If (angle >= 0 And angle < tolerance) Or (angle < Math.PI + tolerance And angle > Math.PI - tolerance) Or _
               (angle > Math.PI * 2 - tolerance And angle <= Math.PI * 2) Then
                   returnGB.GrilleBarType = GrilleBarTypes.gbstHorizontal
               ElseIf (angle > Math.PI / 2 - tolerance And angle < Math.PI / 2 + tolerance) Or _
                           (angle < 4.71238898038469 + tolerance And angle > 4.71238898038469 - tolerance) Then
                   ' Reached when the angle is within tolerance of Pi/2 or of the fixed value
                   ' 4.71238898038469. Example: Pi/2 + 0.01, about 1.5808, lies inside the first
                   ' band and gives vertical.
                   returnGB.GrilleBarType = GrilleBarTypes.gbstVertical
               Else
                   ' Any angle outside every band, for example 0.5, is reclassified as sloped,
                   ' even if the bar was flagged vertical or horizontal.
                   returnGB.GrilleBarType = GrilleBarTypes.gbstSloped
               End If
           End If

           'SurroundGlass (SemiDivides Only)
           If Not (oSurroundGlass Is Nothing) Then
               ' Semi-divide case. Only the main segment list comes from the surround glass. The
               ' type, touch flags, internal and airspace lists stay as oGlass produced them. The
               ' original TouchObj is used here, not an internal-layer clone.
               returnSurroundGB = oSurroundGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, _
                                                          startTouch, TouchObj)
               returnGB.GrilleBarSegments = returnSurroundGB.GrilleBarSegments
           End If

           ' The spacer pass needs all three conditions: a positive internal width, internal
           ' grilles drawn to cut length, and a spacer glass.
           If internalBarWidth > 0 And JoineryType.InternalGrilles.DrawToCutLength = True Then
               If Not oSpacerGlass Is Nothing Then

                   ' Like the main pass, this first request with the plain touch object is kept
                   ' only if the internal-layer clone cannot be made.
                   returnSurroundGB = oSpacerGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, _
                                                      startTouch, TouchObj, internalBarWidth)

                   Dim spacerTouchObj As New GrilleBar
                   Try
                       ' Same clone step as for oGlass: the clone receives the touching bar's
                       ' internal segments, and a bad TouchObj leaves the variable Nothing.
                       spacerTouchObj = CType(TouchObj, GrilleBar).CloneMe
                       spacerTouchObj.GrilleBarSegments = CType(TouchObj, GrilleBar).GrilleBarSegmentsInternal
                   Catch ex As Exception
                       spacerTouchObj = Nothing
                   End Try
                   If Not IsNothing(spacerTouchObj) Then
                       returnSurroundGB = oSpacerGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, _
                                                           startTouch, spacerTouchObj, internalBarWidth)
                   End If

                   ' Only a non-empty spacer list is copied, so an empty result leaves the
                   ' internal list that oGlass produced. The .Count call needs the spacer glass to
                   ' return a bar with a non-Nothing internal list.
                   If returnSurroundGB.GrilleBarSegmentsInternal.Count > 0 Then
                       returnGB.GrilleBarSegmentsInternal = returnSurroundGB.GrilleBarSegmentsInternal
                   End If
               End If
           End If

           ' Exterior grilles fill the airspace list. This uses the exterior bar thickness, not
           ' BarThickness or the internal width.
           If JoineryType.ExteriorGrilles.DrawGrilleBars Then
               ' Drawing to cut length with a dedicated exterior glass uses that glass. Otherwise
               ' oGlass is asked again, at the exterior thickness.
               If JoineryType.ExteriorGrilles.DrawToCutLength = True And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then

                   'Get Glass Line Grille Data
                   returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetLineGrilleBar(xPoint, yPoint, angle, JoineryType.ExteriorGrilles.BarThickness, _
                                                      startTouch, TouchObj)

                   Dim airSpaceTouchObj As New GrilleBar
                   Try
                       ' The clone carries the touching bar's airspace segments, so the exterior
                       ' glass meets the other bar's exterior layer. On failure the plain TouchObj
                       ' request above stands.
                       airSpaceTouchObj = CType(TouchObj, GrilleBar).CloneMe
                       airSpaceTouchObj.GrilleBarSegments = CType(TouchObj, GrilleBar).GrilleBarSegmentsAirSpace
                   Catch ex As Exception
                       airSpaceTouchObj = Nothing
                   End Try

                   If Not IsNothing(airSpaceTouchObj) Then
                       returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetLineGrilleBar(xPoint, yPoint, angle, JoineryType.ExteriorGrilles.BarThickness, _
                                                       startTouch, airSpaceTouchObj)
                   End If

               Else
                   returnSurroundGB = oGlass.GetLineGrilleBar(xPoint, yPoint, angle, _
                                           JoineryType.ExteriorGrilles.BarThickness, _
                                                startTouch, TouchObj)
               End If

               ' The main segments of the exterior result are stored as the airspace list. An
               ' empty result leaves whatever airspace list oGlass returned.
               If returnSurroundGB.GrilleBarSegments.Count > 0 Then
                   returnGB.GrilleBarSegmentsAirSpace = returnSurroundGB.GrilleBarSegments
               End If
           End If

           Return returnGB
       End Function

       ''' <summary>
       ''' Builds a straight bar through (xPoint, yPoint) at angle that runs between two touching
       ''' objects. Unlike the single-touch overload, it does not set StartTouch or EndTouch and
       ''' never reclassifies the bar type. The main oGlass request receives the touch objects
       ''' unchanged, even when internal grilles are in use.
       ''' </summary>
       Public Function GetLineGrilleBar( _
                   ByVal xPoint As Single, _
                   ByVal yPoint As Single, _
                   ByVal angle As Single, _
                   ByVal BarThickness As Single, _
                   ByVal startTouch As Object, _
                   ByVal endTouch As Object, _
                   ByVal oGlass As Glass, _
                   ByVal oSurroundGlass As Glass, _
                   ByVal oSpacerGlass As Glass, _
                   ByRef JoineryType As GP25.JoineryInfo) As GrilleBar

           Dim returnGB As GrilleBar
           Dim returnSurroundGB As GrilleBar

           ' Same width choice as the single-touch overload. -1 means no internal grilles, and a
           ' bar matching the checkrail thickness within 0.0001 takes the checkrail internal width
           ' when that width is positive.
           Dim internalBarWidth As Single = -1
           If JoineryType.InternalGrilles.BarThickness > 0 Then
               internalBarWidth = JoineryType.InternalGrilles.BarThickness

               If JoineryType.HasCheckrail = True And _
                   Math.Abs(BarThickness - JoineryType.CheckrailThickness) < 0.0001 And _
                   JoineryType.InternalGrilles.CheckRailBarThickness > 0 Then internalBarWidth = JoineryType.InternalGrilles.CheckRailBarThickness

           End If

           'Internal
           If internalBarWidth > 0 Then
               ' Only the width argument differs between the two branches. Both pass startTouch
               ' and endTouch as they arrived.
               returnGB = oGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, _
                                       startTouch, endTouch, internalBarWidth)
           Else
               returnGB = oGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, _
                                       startTouch, endTouch)
           End If

           'SurroundGlass (SemiDivides Only)
           If Not (oSurroundGlass Is Nothing) Then
               ' Only the main segments are taken from the surround glass. Both touch objects are
               ' passed unchanged.
               returnSurroundGB = oSurroundGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, _
                                                          startTouch, endTouch)
               returnGB.GrilleBarSegments = returnSurroundGB.GrilleBarSegments
           End If

           If internalBarWidth > 0 And JoineryType.InternalGrilles.DrawToCutLength = True Then
               If Not oSpacerGlass Is Nothing Then

                   ' This result stands if either touch object fails to clone below.
                   returnSurroundGB = oSpacerGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, _
                                                       startTouch, endTouch, internalBarWidth)

                   ' Both clones are built in one Try. If either cast or CloneMe fails, both are
                   ' set to Nothing, so a good start touch is discarded when the end touch is bad.
                   Dim spacerTouchObjA As New GrilleBar
                   Dim spacerTouchObjB As New GrilleBar
                   Try
                       spacerTouchObjA = CType(startTouch, GrilleBar).CloneMe
                       ' Each clone's main segments are replaced by that same clone's internal
                       ' list.
                       spacerTouchObjA.GrilleBarSegments = spacerTouchObjA.GrilleBarSegmentsInternal
                       spacerTouchObjB = CType(endTouch, GrilleBar).CloneMe
                       spacerTouchObjB.GrilleBarSegments = spacerTouchObjB.GrilleBarSegmentsInternal
                   Catch ex As Exception
                       spacerTouchObjA = Nothing
                       spacerTouchObjB = Nothing
                   End Try
                   ' VB And evaluates both operands. Both clones must exist before the spacer
                   ' glass is asked again with internal-layer touches.
                   If Not IsNothing(spacerTouchObjA) And Not IsNothing(spacerTouchObjB) Then
                       returnSurroundGB = oSpacerGlass.GetLineGrilleBar(xPoint, yPoint, angle, BarThickness, _
                                                          spacerTouchObjA, spacerTouchObjB, internalBarWidth)
                   End If

                   ' As in the single-touch overload, an empty spacer result keeps oGlass's
                   ' internal list.
                   If returnSurroundGB.GrilleBarSegmentsInternal.Count > 0 Then
                       returnGB.GrilleBarSegmentsInternal = returnSurroundGB.GrilleBarSegmentsInternal
                   End If

               End If
           End If

           If JoineryType.ExteriorGrilles.DrawGrilleBars Then
               ' Exterior segments come from the exterior glass when drawing to cut length,
               ' otherwise from oGlass at the exterior thickness.
               If JoineryType.ExteriorGrilles.DrawToCutLength = True And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then

                   'Get Glass Line Grille Data
                   returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetLineGrilleBar(xPoint, yPoint, angle, JoineryType.ExteriorGrilles.BarThickness, _
                                                      startTouch, endTouch)

                   ' Both touches are cloned with their airspace segments as main segments. A
                   ' failure on either one keeps the plain-touch exterior result.
                   Dim airSpaceTouchObjA As New GrilleBar
                   Dim airSpaceTouchObjB As New GrilleBar
                   Try
                       airSpaceTouchObjA = CType(startTouch, GrilleBar).CloneMe
                       airSpaceTouchObjA.GrilleBarSegments = airSpaceTouchObjA.GrilleBarSegmentsAirSpace
                       airSpaceTouchObjB = CType(endTouch, GrilleBar).CloneMe
                       airSpaceTouchObjB.GrilleBarSegments = airSpaceTouchObjB.GrilleBarSegmentsAirSpace
                   Catch ex As Exception
                       airSpaceTouchObjA = Nothing
                       airSpaceTouchObjB = Nothing
                   End Try

                   If Not IsNothing(airSpaceTouchObjA) And Not IsNothing(airSpaceTouchObjB) Then
                       returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetLineGrilleBar(xPoint, yPoint, angle, JoineryType.ExteriorGrilles.BarThickness, _
                                                       airSpaceTouchObjA, airSpaceTouchObjB)
                   End If

               Else
                   returnSurroundGB = oGlass.GetLineGrilleBar(xPoint, yPoint, angle, _
                                           JoineryType.ExteriorGrilles.BarThickness, startTouch, endTouch)
               End If

               ' The exterior result's main segments become the airspace list, but only when
               ' non-empty.
               If returnSurroundGB.GrilleBarSegments.Count > 0 Then
                   returnGB.GrilleBarSegmentsAirSpace = returnSurroundGB.GrilleBarSegments
               End If

           End If

           Return returnGB

       End Function

#End Region  'Normal Line Grille Generator

#Region "     Normal Radius Grilles    "

       ''' <summary>
       ''' Builds an arc through the given centre, radius and start angle, with no touching bars.
       ''' The internal width is always InternalGrilles.BarThickness, with no checkrail override. A
       ''' bar as thick as the checkrail therefore still uses the ordinary internal width here.
       ''' </summary>
       Public Function GetRadiusGrilleBar( _
           ByVal CenterX As Single, _
           ByVal CenterY As Single, _
           ByVal radius As Single, _
           ByVal startAngle As Single, _
           ByVal BarThickness As Single, _
           ByVal oGlass As Glass, _
           ByVal oSurroundGlass As Glass, _
           ByVal oSpacerGlass As Glass, _
           ByRef JoineryType As GP25.JoineryInfo) As GrilleBar

           Dim returnGB As GrilleBar
           Dim returnSurroundGB As GrilleBar

           'Internal
           If JoineryType.InternalGrilles.BarThickness > 0 Then
               ' A positive internal thickness selects the overload with an internal width
               ' argument.
               returnGB = oGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, BarThickness, JoineryType.InternalGrilles.BarThickness)
           Else
               returnGB = oGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, BarThickness)
           End If

           'SurroundGlass (SemiDivides Only)
           If Not (oSurroundGlass Is Nothing) Then
               ' The surround glass replaces only the main segment list.
               returnSurroundGB = oSurroundGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, BarThickness)
               returnGB.GrilleBarSegments = returnSurroundGB.GrilleBarSegments
           End If

           ' The spacer pass needs a positive internal thickness, drawing to cut length, and a
           ' spacer glass.
           If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength = True Then
               If Not oSpacerGlass Is Nothing Then

                   returnSurroundGB = oSpacerGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, _
                                                  BarThickness, JoineryType.InternalGrilles.BarThickness)

                   ' An empty internal list from the spacer glass leaves oGlass's internal list
                   ' unchanged.
                   If returnSurroundGB.GrilleBarSegmentsInternal.Count > 0 Then
                       returnGB.GrilleBarSegmentsInternal = returnSurroundGB.GrilleBarSegmentsInternal
                   End If

               End If
           End If

           If JoineryType.ExteriorGrilles.DrawGrilleBars Then
               ' The exterior glass is used when drawing to cut length; otherwise oGlass is used
               ' at the exterior thickness.
               If JoineryType.ExteriorGrilles.DrawToCutLength = True And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then

                   'Get Glass Line Grille Data
                   returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, _
                                                      JoineryType.ExteriorGrilles.BarThickness)

               Else
                   returnSurroundGB = oGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, JoineryType.ExteriorGrilles.BarThickness)
               End If

               ' Non-empty exterior segments become the airspace list.
               If returnSurroundGB.GrilleBarSegments.Count > 0 Then
                   returnGB.GrilleBarSegmentsAirSpace = returnSurroundGB.GrilleBarSegments
               End If
           End If

           Return returnGB
       End Function

       ''' <summary>
       ''' Builds an arc that meets one touching object. startTouch is forwarded to every Glass
       ''' call, but this method sets no touch flags on the result. The internal width is
       ''' InternalGrilles.BarThickness, with no checkrail override.
       ''' </summary>
       Public Function GetRadiusGrilleBar( _
                   ByVal CenterX As Single, _
                   ByVal CenterY As Single, _
                   ByVal radius As Single, _
                   ByVal startAngle As Single, _
                   ByVal BarThickness As Single, _
                   ByVal startTouch As Boolean, _
                   ByVal touchObject As Object, _
                   ByVal oGlass As Glass, _
                   ByVal oSurroundGlass As Glass, _
                   ByVal oSpacerGlass As Glass, _
                   ByRef JoineryType As GP25.JoineryInfo) As GrilleBar

           Dim returnGB As GrilleBar
           Dim returnSurroundGB As GrilleBar

           'Internal
           If JoineryType.InternalGrilles.BarThickness > 0 Then
               ' The main oGlass request always receives touchObject unchanged.
               returnGB = oGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, BarThickness, startTouch, touchObject, JoineryType.InternalGrilles.BarThickness)
           Else
               returnGB = oGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, BarThickness, startTouch, touchObject)
           End If

           'SurroundGlass (SemiDivides Only)
           If Not (oSurroundGlass Is Nothing) Then
               ' Only the main segments come from the surround glass.
               returnSurroundGB = oSurroundGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, BarThickness, startTouch, touchObject)
               returnGB.GrilleBarSegments = returnSurroundGB.GrilleBarSegments
           End If

           If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength = True Then
               If Not oSpacerGlass Is Nothing Then

                   ' This spacer result stands if the internal-layer clone fails.
                   returnSurroundGB = oSpacerGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, _
                                                       BarThickness, startTouch, touchObject, JoineryType.InternalGrilles.BarThickness)

                   Dim spacerTouchObj As New GrilleBar
                   Try
                       ' A touchObject that is Nothing or not a GrilleBar makes the clone Nothing.
                       ' Otherwise the clone's own internal list becomes its main segments.
                       spacerTouchObj = CType(touchObject, GrilleBar).CloneMe
                       spacerTouchObj.GrilleBarSegments = spacerTouchObj.GrilleBarSegmentsInternal
                   Catch ex As Exception
                       spacerTouchObj = Nothing
                   End Try
                   If Not IsNothing(spacerTouchObj) Then
                       returnSurroundGB = oSpacerGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, BarThickness, _
                                              startTouch, spacerTouchObj, JoineryType.InternalGrilles.BarThickness)
                   End If

                   ' Only a non-empty spacer internal list replaces oGlass's internal list.
                   If returnSurroundGB.GrilleBarSegmentsInternal.Count > 0 Then
                       returnGB.GrilleBarSegmentsInternal = returnSurroundGB.GrilleBarSegmentsInternal
                   End If

               End If
           End If

           If JoineryType.ExteriorGrilles.DrawGrilleBars Then
               ' The exterior glass is used when drawing to cut length; otherwise oGlass is used
               ' at the exterior thickness.
               If JoineryType.ExteriorGrilles.DrawToCutLength = True And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then

                   'Get Glass Line Grille Data
                   returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, JoineryType.ExteriorGrilles.BarThickness, _
                                                      startTouch, touchObject)

                   Dim airSpaceTouchObj As New GrilleBar
                   Try
                       ' The clone carries the touching bar's airspace segments. On failure the
                       ' plain-touch exterior request stands.
                       airSpaceTouchObj = CType(touchObject, GrilleBar).CloneMe
                       airSpaceTouchObj.GrilleBarSegments = airSpaceTouchObj.GrilleBarSegmentsAirSpace
                   Catch ex As Exception
                       airSpaceTouchObj = Nothing
                   End Try

                   If Not IsNothing(airSpaceTouchObj) Then
                       returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetRadiusGrilleBar(CenterX, CenterY, radius, _
                                                       startAngle, JoineryType.ExteriorGrilles.BarThickness, startTouch, airSpaceTouchObj)
                   End If

               Else
                   returnSurroundGB = oGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, _
                                       JoineryType.ExteriorGrilles.BarThickness, startTouch, touchObject)
               End If

               ' Non-empty exterior segments become the airspace list.
               If returnSurroundGB.GrilleBarSegments.Count > 0 Then
                   returnGB.GrilleBarSegmentsAirSpace = returnSurroundGB.GrilleBarSegments
               End If
           End If

           Return returnGB
       End Function

       ''' <summary>
       ''' Builds an arc that runs between two touching objects. Both touch flags on the result are
       ''' cleared, and the internal width is InternalGrilles.BarThickness, with no checkrail
       ''' override.
       ''' </summary>
       Public Function GetRadiusGrilleBar( _
                       ByVal CenterX As Single, _
                       ByVal CenterY As Single, _
                       ByVal radius As Single, _
                       ByVal startAngle As Single, _
                       ByVal BarThickness As Single, _
                       ByVal startTouch As Object, _
                       ByVal endTouch As Object, _
                       ByVal oGlass As Glass, _
                       ByVal oSurroundGlass As Glass, _
                       ByVal oSpacerGlass As Glass, _
                       ByRef JoineryType As GP25.JoineryInfo) As GrilleBar

           Dim returnGB As GrilleBar
           Dim returnSurroundGB As GrilleBar

           'Internal
           If JoineryType.InternalGrilles.BarThickness > 0 Then
               returnGB = oGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, BarThickness, _
                                                    startTouch, endTouch, JoineryType.InternalGrilles.BarThickness)
           Else
               returnGB = oGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, _
                                       BarThickness, startTouch, endTouch)
           End If

           ' Both ends are flagged as not touching, whatever oGlass returned. The flag writes are
           ' skipped when oGlass returns Nothing.
           If Not returnGB Is Nothing Then
               returnGB.StartTouch = False
               returnGB.EndTouch = False
           End If

           'SurroundGlass (SemiDivides Only)
           If Not (oSurroundGlass Is Nothing) Then
               ' The surround glass receives both touch objects unchanged and replaces only the
               ' main segments.
               returnSurroundGB = oSurroundGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, BarThickness, _
                                                                    startTouch, endTouch)
               returnGB.GrilleBarSegments = returnSurroundGB.GrilleBarSegments
           End If

           If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength = True Then
               If Not oSpacerGlass Is Nothing Then

                   returnSurroundGB = oSpacerGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, BarThickness, _
                                                                       startTouch, endTouch, JoineryType.InternalGrilles.BarThickness)

                   ' If either touch fails to cast or clone, both clones become Nothing and the
                   ' plain-touch spacer result stands.
                   Dim spacerTouchObjA As New GrilleBar
                   Dim spacerTouchObjB As New GrilleBar
                   Try
                       spacerTouchObjA = CType(startTouch, GrilleBar).CloneMe
                       spacerTouchObjA.GrilleBarSegments = spacerTouchObjA.GrilleBarSegmentsInternal
                       spacerTouchObjB = CType(endTouch, GrilleBar).CloneMe
                       spacerTouchObjB.GrilleBarSegments = spacerTouchObjB.GrilleBarSegmentsInternal
                   Catch ex As Exception
                       spacerTouchObjA = Nothing
                       spacerTouchObjB = Nothing
                   End Try
                   If Not IsNothing(spacerTouchObjA) And Not IsNothing(spacerTouchObjB) Then
                       returnSurroundGB = oSpacerGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, BarThickness, _
                                                              spacerTouchObjA, spacerTouchObjB, JoineryType.InternalGrilles.BarThickness)
                   End If

                   ' Only a non-empty spacer internal list replaces oGlass's internal list.
                   If returnSurroundGB.GrilleBarSegmentsInternal.Count > 0 Then
                       returnGB.GrilleBarSegmentsInternal = returnSurroundGB.GrilleBarSegmentsInternal
                   End If

               End If
           End If

           If JoineryType.ExteriorGrilles.DrawGrilleBars Then
               If JoineryType.ExteriorGrilles.DrawToCutLength = True And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then

                   'Get Glass Line Grille Data
                   returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, _
                                                               JoineryType.ExteriorGrilles.BarThickness, startTouch, endTouch)

                   ' Airspace clones of both touches. A failure on either one keeps the
                   ' plain-touch exterior result.
                   Dim airSpaceTouchObjA As New GrilleBar
                   Dim airSpaceTouchObjB As New GrilleBar
                   Try
                       airSpaceTouchObjA = CType(startTouch, GrilleBar).CloneMe
                       airSpaceTouchObjA.GrilleBarSegments = airSpaceTouchObjA.GrilleBarSegmentsAirSpace
                       airSpaceTouchObjB = CType(endTouch, GrilleBar).CloneMe
                       airSpaceTouchObjB.GrilleBarSegments = airSpaceTouchObjB.GrilleBarSegmentsAirSpace
                   Catch ex As Exception
                       airSpaceTouchObjA = Nothing
                       airSpaceTouchObjB = Nothing
                   End Try

                   If Not IsNothing(airSpaceTouchObjA) And Not IsNothing(airSpaceTouchObjB) Then
                       returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, _
                                                       JoineryType.ExteriorGrilles.BarThickness, airSpaceTouchObjA, airSpaceTouchObjB)
                   End If
               Else
                   returnSurroundGB = oGlass.GetRadiusGrilleBar(CenterX, CenterY, radius, startAngle, _
                                                                   JoineryType.ExteriorGrilles.BarThickness, startTouch, endTouch)
               End If

               ' Non-empty exterior segments become the airspace list.
               If returnSurroundGB.GrilleBarSegments.Count > 0 Then
                   returnGB.GrilleBarSegmentsAirSpace = returnSurroundGB.GrilleBarSegments
               End If
           End If

           Return returnGB
       End Function

#End Region  'Normal Radius Grilles

#Region "     Full Circles   "

       ''' <summary>
       ''' Builds a full circle from centre and radius, with no touches or start angle. It follows
       ''' the same pass order, then caps radius end angles in the segment lists.
       ''' </summary>
       Public Function GetFullCircleGrilleBar( _
                   ByVal CenterX As Single, _
                   ByVal CenterY As Single, _
                   ByVal radius As Single, _
                   ByVal BarThickness As Single, _
                   ByVal oGlass As Glass, _
                   ByVal oSurroundGlass As Glass, _
                   ByVal oSpacerGlass As Glass, _
                   ByRef JoineryType As GP25.JoineryInfo) As GrilleBar

           Dim returnGB As GrilleBar
           Dim returnSurroundGB As GrilleBar


           'Internal
           If JoineryType.InternalGrilles.BarThickness > 0 Then
               ' A positive internal thickness selects the overload with an internal width
               ' argument.
               returnGB = oGlass.GetFullCircleGrilleBar(CenterX, CenterY, radius, BarThickness, JoineryType.InternalGrilles.BarThickness)
           Else
               returnGB = oGlass.GetFullCircleGrilleBar(CenterX, CenterY, radius, BarThickness)
           End If

           'SurroundGlass (SemiDivides Only)
           If Not (oSurroundGlass Is Nothing) Then
               returnSurroundGB = oSurroundGlass.GetFullCircleGrilleBar(CenterX, CenterY, radius, BarThickness)
               ' The surround glass replaces only the main segment list.
               returnGB.GrilleBarSegments = returnSurroundGB.GrilleBarSegments
           End If

           If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength = True Then
               If Not oSpacerGlass Is Nothing Then

                   ' The spacer glass is asked at the internal thickness. Only a non-empty
                   ' internal list is copied across.
                   returnSurroundGB = oSpacerGlass.GetFullCircleGrilleBar(CenterX, CenterY, radius, BarThickness, JoineryType.InternalGrilles.BarThickness)
                   If returnSurroundGB.GrilleBarSegmentsInternal.Count > 0 Then
                       returnGB.GrilleBarSegmentsInternal = returnSurroundGB.GrilleBarSegmentsInternal
                   End If

               End If
           End If

           If JoineryType.ExteriorGrilles.DrawGrilleBars Then
               ' The exterior glass is used when drawing to cut length; otherwise oGlass is used
               ' at the exterior thickness. Non-empty results become the airspace list.
               If JoineryType.ExteriorGrilles.DrawToCutLength = True And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                   returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetFullCircleGrilleBar(CenterX, CenterY, _
                                       radius, JoineryType.ExteriorGrilles.BarThickness)
               Else
                   returnSurroundGB = oGlass.GetFullCircleGrilleBar(CenterX, CenterY, radius, JoineryType.ExteriorGrilles.BarThickness)
               End If

               If returnSurroundGB.GrilleBarSegments.Count > 0 Then
                   returnGB.GrilleBarSegmentsAirSpace = returnSurroundGB.GrilleBarSegments
               End If
           End If

           'Trap 6.28 Angles
           If Not returnGB.GrilleBarSegments Is Nothing Then
               Dim i As Integer
               Dim seg As ISegment
               Dim sL As SegmentList
               Dim rSeg As RadiusSegment
               ' The four lists are visited in a fixed order: main, airspace, BOM, internal. A
               ' list that is Nothing is skipped.
               For i = 0 To 3
                   sL = Nothing
                   If i = 0 Then
                       sL = returnGB.GrilleBarSegments
                   ElseIf i = 1 Then
                       sL = returnGB.GrilleBarSegmentsAirSpace
                   ElseIf i = 2 Then
                       sL = returnGB.GrilleBarSegmentsForBOM
                   ElseIf i = 3 Then
                       sL = returnGB.GrilleBarSegmentsInternal
                   End If
                   If Not sL Is Nothing Then
                       For Each seg In sL
                           ' Only radius segments are examined; other segment types pass through
                           ' untouched.
                           If seg.SegmentType = SegmentTypes.stRadius Then
                               rSeg = CType(seg, RadiusSegment)
                               ' The end angle is capped at 6.281439977927592. Example: an end
                               ' angle of 6.2832 is written back as 6.281439977927592, while 6.0
                               ' is left as is.
                               If rSeg.EndAngle >= 6.281439977927592 Then
                                   rSeg.EndAngle = 6.281439977927592
                               End If
                           End If
                       Next
                   End If
               Next i
           End If

           Return returnGB
       End Function

#End Region  'Circles

#Region "     Miscellaneous Grilles   "

       ''' <summary>
       ''' Launches a specified generic line grille to the grilleBar,
       ''' returns it.
       ''' </summary>
       Public Function GetGenericLineGrilleBar( _
           ByVal startX As Single, _
           ByVal startY As Single, _
           ByVal endX As Single, _
           ByVal endY As Single, _
           ByVal BarThickness As Single, _
           ByVal oGlass As Glass, _
           ByVal oSurroundGlass As Glass, _
           ByVal oSpacerGlass As Glass, _
           ByRef JoineryType As GP25.JoineryInfo) As GrilleBar

           ' Builds a straight bar between two given points with the usual pass order. The drawn
           ' endpoints are forced to the given coordinates.
           Dim returnGB As GrilleBar
           Dim returnSurroundGB As GrilleBar


           'Internal
           If JoineryType.InternalGrilles.BarThickness > 0 Then
               ' A positive internal thickness selects the overload with an internal width
               ' argument.
               returnGB = oGlass.GetGenericLineGrilleBar(startX, startY, endX, endY, BarThickness, JoineryType.InternalGrilles.BarThickness)
           Else
               returnGB = oGlass.GetGenericLineGrilleBar(startX, startY, endX, endY, BarThickness)
           End If

           ' The drawn start and end are overwritten with the requested points, whatever oGlass
           ' computed. No later pass changes them.
           returnGB.DrawStartX = startX
           returnGB.DrawStartY = startY
           returnGB.DrawEndX = endX
           returnGB.DrawEndY = endY

           'SurroundGlass (SemiDivides Only)
           If Not (oSurroundGlass Is Nothing) Then
               ' The surround glass replaces only the main segment list.
               returnSurroundGB = oSurroundGlass.GetGenericLineGrilleBar(startX, startY, endX, endY, BarThickness)
               returnGB.GrilleBarSegments = returnSurroundGB.GrilleBarSegments
           End If

           If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength = True Then
               If Not oSpacerGlass Is Nothing Then

                   ' The spacer glass is asked at the internal thickness. A non-empty internal
                   ' list replaces oGlass's.
                   returnSurroundGB = oSpacerGlass.GetGenericLineGrilleBar(startX, startY, endX, endY, BarThickness, JoineryType.InternalGrilles.BarThickness)

                   If returnSurroundGB.GrilleBarSegmentsInternal.Count > 0 Then
                       returnGB.GrilleBarSegmentsInternal = returnSurroundGB.GrilleBarSegmentsInternal
                   End If

               End If
           End If

           If JoineryType.ExteriorGrilles.DrawGrilleBars Then
               ' The exterior glass is used when drawing to cut length; otherwise oGlass is used
               ' at the exterior thickness. Non-empty results become the airspace list.
               If JoineryType.ExteriorGrilles.DrawToCutLength = True And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                   returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetGenericLineGrilleBar(startX, startY, endX, endY, JoineryType.ExteriorGrilles.BarThickness)
               Else
                   returnSurroundGB = oGlass.GetGenericLineGrilleBar(startX, startY, endX, endY, JoineryType.ExteriorGrilles.BarThickness)
               End If

               If returnSurroundGB.GrilleBarSegments.Count > 0 Then
                   returnGB.GrilleBarSegmentsAirSpace = returnSurroundGB.GrilleBarSegments
               End If
           End If

           Return returnGB
       End Function

       ''' <summary>
       ''' Launches a specified generic Scallop grille to the grilleBar,
       ''' returns it.
       ''' </summary>
       Public Function GetScallopGrilleBar( _
           ByVal startX As Single, _
           ByVal startY As Single, _
           ByVal endX As Single, _
           ByVal endY As Single, _
           ByVal radius As Single, _
           ByVal barThickness As Single, _
           ByVal oGlass As Glass, _
           ByVal oSurroundGlass As Glass, _
           ByVal oSpacerGlass As Glass, _
           ByRef JoineryType As GP25.JoineryInfo) As GrilleBar

           ' Builds a scallop between two points with the given radius. Internal segments here
           ' come from separate requests at the internal thickness, not from an internal-width
           ' argument.
           Dim returnGB As GrilleBar
           Dim returnSurroundGB As GrilleBar


           'Internal
           If JoineryType.InternalGrilles.BarThickness > 0 Then
               ' The main bar is requested at barThickness alone.
               returnGB = oGlass.GetScallopGrilleBar(startX, startY, endX, endY, radius, barThickness)
               ' A second scallop at the internal thickness supplies the internal list. Its main
               ' segments are taken, because this Glass overload receives no separate internal
               ' width.
               Dim scallopGB As GrilleBar = oGlass.GetScallopGrilleBar(startX, startY, endX, endY, radius, JoineryType.InternalGrilles.BarThickness)
               returnGB.GrilleBarSegmentsInternal = scallopGB.GrilleBarSegments
           Else
               returnGB = oGlass.GetScallopGrilleBar(startX, startY, endX, endY, radius, barThickness)
           End If

           'SurroundGlass (SemiDivides Only)
           If Not (oSurroundGlass Is Nothing) Then
               returnSurroundGB = oSurroundGlass.GetScallopGrilleBar(startX, startY, endX, endY, radius, barThickness)
               ' The surround glass replaces only the main segment list.
               returnGB.GrilleBarSegments = returnSurroundGB.GrilleBarSegments
           End If

           If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength = True Then
               If Not oSpacerGlass Is Nothing Then

                   ' The spacer glass is asked at the internal thickness. Its main segments, when
                   ' non-empty, replace the internal list set above.
                   returnSurroundGB = oSpacerGlass.GetScallopGrilleBar(startX, startY, endX, endY, radius, JoineryType.InternalGrilles.BarThickness)

                   If returnSurroundGB.GrilleBarSegments.Count > 0 Then
                       returnGB.GrilleBarSegmentsInternal = returnSurroundGB.GrilleBarSegments
                   End If

               End If
           End If


           If JoineryType.ExteriorGrilles.DrawGrilleBars Then
               ' The exterior glass is used when drawing to cut length; otherwise oGlass is used
               ' at the exterior thickness.
               If JoineryType.ExteriorGrilles.DrawToCutLength = True And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then

                   returnSurroundGB = JoineryType.ExteriorGrilles.Glass.GetScallopGrilleBar(startX, startY, endX, endY, radius, JoineryType.ExteriorGrilles.BarThickness)

               Else
                   returnSurroundGB = oGlass.GetScallopGrilleBar(startX, startY, endX, endY, radius, JoineryType.ExteriorGrilles.BarThickness)
               End If

               ' Non-empty exterior segments become the airspace list. An empty result leaves the
               ' list oGlass returned.
               If returnSurroundGB.GrilleBarSegments.Count > 0 Then
                   returnGB.GrilleBarSegmentsAirSpace = returnSurroundGB.GrilleBarSegments
               End If
           End If

           Return returnGB
       End Function

#End Region

#End Region

   End Class
