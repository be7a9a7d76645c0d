' Exposes the bar builders of GetGrilleBarRoutines as extension methods on Glass, so that a caller
' can write oGlass.GetLineGrilleBar(...) instead of passing the glass in. Each method forwards its
' arguments unchanged and in the same order, and returns whatever the routine builds. All
' geometry, clipping and failure behaviour therefore lives in GetGrilleBarRoutines. Overloads of a
' builder add optional trailing inputs, such as an internal bar thickness and touch information,
' or a springline segment for gothics.
Imports System.Runtime.CompilerServices

Namespace GlassBars

    ''' <summary>
    ''' The glass's bar builders as GP25 calls them (oGlass.GetLineGrilleBar(x, y, angle, thickness...)):
    ''' each hands on to GetGrilleBarRoutines, which holds them as shared functions taking the glass first.
    ''' </summary>
    Public Module GlassGrilleBars

        ''' <summary>
        ''' The Extension attribute makes the first parameter the receiver. Calling this on a
        ''' Nothing glass does not fail at the call itself, because an extension call does not
        ''' dereference its receiver. Nothing is simply passed on to the routine.
        ''' </summary>
        <Extension()> Public Function GetLineGrilleBar(ByVal glass As Glass, ByVal xPoint As Single, ByVal yPoint As Single, ByVal angle As Single, ByVal barThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetLineGrilleBar(glass, xPoint, yPoint, angle, barThickness)
        End Function

        ''' <summary>
        ''' In every overload that takes it, internalBarThickness comes last, which matches the
        ''' parameter order of the routine it forwards to.
        ''' </summary>
        <Extension()> Public Function GetLineGrilleBar(ByVal glass As Glass, ByVal xPoint As Single, ByVal yPoint As Single, ByVal angle As Single, ByVal barThickness As Single, ByVal internalBarThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetLineGrilleBar(glass, xPoint, yPoint, angle, barThickness, internalBarThickness)
        End Function

        ''' <summary>
        ''' When the sixth argument has the static type Boolean, overload resolution picks this
        ''' overload over the one that takes start and end objects. A Boolean held in an Object
        ''' variable goes to that other overload instead.
        ''' </summary>
        <Extension()> Public Function GetLineGrilleBar(ByVal glass As Glass, ByVal xPoint As Single, ByVal yPoint As Single, ByVal angle As Single, ByVal barThickness As Single, ByVal startTouch As Boolean, ByVal touchObj As Object) As GrilleBar
            Return GetGrilleBarRoutines.GetLineGrilleBar(glass, xPoint, yPoint, angle, barThickness, startTouch, touchObj)
        End Function

        <Extension()> Public Function GetLineGrilleBar(ByVal glass As Glass, ByVal xPoint As Single, ByVal yPoint As Single, ByVal angle As Single, ByVal barThickness As Single, ByVal startTouch As Boolean, ByVal touchObj As Object, ByVal internalBarThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetLineGrilleBar(glass, xPoint, yPoint, angle, barThickness, startTouch, touchObj, internalBarThickness)
        End Function

        ''' <summary>
        ''' In this form, both touch values are typed Object and are passed on without checks, so
        ''' Nothing is allowed here.
        ''' </summary>
        <Extension()> Public Function GetLineGrilleBar(ByVal glass As Glass, ByVal xPoint As Single, ByVal yPoint As Single, ByVal angle As Single, ByVal barThickness As Single, ByVal startTouch As Object, ByVal endTouch As Object) As GrilleBar
            Return GetGrilleBarRoutines.GetLineGrilleBar(glass, xPoint, yPoint, angle, barThickness, startTouch, endTouch)
        End Function

        <Extension()> Public Function GetLineGrilleBar(ByVal glass As Glass, ByVal xPoint As Single, ByVal yPoint As Single, ByVal angle As Single, ByVal barThickness As Single, ByVal startTouch As Object, ByVal endTouch As Object, ByVal internalBarThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetLineGrilleBar(glass, xPoint, yPoint, angle, barThickness, startTouch, endTouch, internalBarThickness)
        End Function

        ''' <summary>
        ''' The first two radius overloads name their angle startAngle and the touch overloads name
        ''' it middleAngle. In every case the value goes to the same argument position of the
        ''' routine.
        ''' </summary>
        <Extension()> Public Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal startAngle As Single, ByVal barThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetRadiusGrilleBar(glass, centerX, centerY, radius, startAngle, barThickness)
        End Function

        <Extension()> Public Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal startAngle As Single, ByVal barThickness As Single, ByVal internalBarThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetRadiusGrilleBar(glass, centerX, centerY, radius, startAngle, barThickness, internalBarThickness)
        End Function

        <Extension()> Public Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal middleAngle As Single, ByVal barThickness As Single, ByVal startTouch As Boolean, ByVal touchObj As Object) As GrilleBar
            Return GetGrilleBarRoutines.GetRadiusGrilleBar(glass, centerX, centerY, radius, middleAngle, barThickness, startTouch, touchObj)
        End Function

        <Extension()> Public Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal middleAngle As Single, ByVal barThickness As Single, ByVal startTouch As Boolean, ByVal touchObj As Object, ByVal internalBarThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetRadiusGrilleBar(glass, centerX, centerY, radius, middleAngle, barThickness, startTouch, touchObj, internalBarThickness)
        End Function

        <Extension()> Public Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal middleAngle As Single, ByVal barThickness As Single, ByVal startTouch As Object, ByVal endTouch As Object) As GrilleBar
            Return GetGrilleBarRoutines.GetRadiusGrilleBar(glass, centerX, centerY, radius, middleAngle, barThickness, startTouch, endTouch)
        End Function

        <Extension()> Public Function GetRadiusGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal middleAngle As Single, ByVal barThickness As Single, ByVal startTouch As Object, ByVal endTouch As Object, ByVal internalBarThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetRadiusGrilleBar(glass, centerX, centerY, radius, middleAngle, barThickness, startTouch, endTouch, internalBarThickness)
        End Function

        ''' <summary>
        ''' The scallop builder has only this one form, with no internal thickness or touch
        ''' variants.
        ''' </summary>
        <Extension()> Public Function GetScallopGrilleBar(ByVal glass As Glass, ByVal startX As Single, ByVal startY As Single, ByVal endX As Single, ByVal endY As Single, ByVal radius As Single, ByVal barThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetScallopGrilleBar(glass, startX, startY, endX, endY, radius, barThickness)
        End Function

        ''' <summary>
        ''' This returns a GrilleBarList rather than a single GrilleBar. The Direction and Gothic
        ''' values are forwarded untouched.
        ''' </summary>
        <Extension()> Public Function GetGothicGrilleBar(ByVal glass As Glass, ByVal pointX As Single, ByVal pointY As Single, ByVal centerX As Single, ByVal centerY As Single, ByVal barThickness As Single, ByVal dDirection As Glass.Direction, ByVal gType As Glass.Gothic) As GrilleBarList
            Return GetGrilleBarRoutines.GetGothicGrilleBar(glass, pointX, pointY, centerX, centerY, barThickness, dDirection, gType)
        End Function

        ''' <summary>
        ''' The springline segment is appended after the gothic type, as the routine's last
        ''' argument.
        ''' </summary>
        <Extension()> Public Function GetGothicGrilleBar(ByVal glass As Glass, ByVal pointX As Single, ByVal pointY As Single, ByVal centerX As Single, ByVal centerY As Single, ByVal barThickness As Single, ByVal dDirection As Glass.Direction, ByVal gType As Glass.Gothic, ByVal sprLineBar As LineSegment) As GrilleBarList
            Return GetGrilleBarRoutines.GetGothicGrilleBar(glass, pointX, pointY, centerX, centerY, barThickness, dDirection, gType, sprLineBar)
        End Function

        ' The generic line and the full circle are drawn whole, not cut to a glass: the builders take none.
        <Extension()> Public Function GetGenericLineGrilleBar(ByVal glass As Glass, ByVal startX As Single, ByVal startY As Single, ByVal endX As Single, ByVal endY As Single, ByVal barThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetGenericLineGrilleBar(startX, startY, endX, endY, barThickness)
        End Function

        <Extension()> Public Function GetGenericLineGrilleBar(ByVal glass As Glass, ByVal startX As Single, ByVal startY As Single, ByVal endX As Single, ByVal endY As Single, ByVal barThickness As Single, ByVal internalBarThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetGenericLineGrilleBar(startX, startY, endX, endY, barThickness, internalBarThickness)
        End Function

        <Extension()> Public Function GetFullCircleGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal barThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetFullCircleGrilleBar(centerX, centerY, radius, barThickness)
        End Function

        <Extension()> Public Function GetFullCircleGrilleBar(ByVal glass As Glass, ByVal centerX As Single, ByVal centerY As Single, ByVal radius As Single, ByVal barThickness As Single, ByVal internalBarThickness As Single) As GrilleBar
            Return GetGrilleBarRoutines.GetFullCircleGrilleBar(centerX, centerY, radius, barThickness, internalBarThickness)
        End Function

    End Module

End Namespace
