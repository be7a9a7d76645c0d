Option Strict Off
Option Explicit On

Imports WeltaRia
Imports Str = System.String
Imports WeltaRia.SAA

Public Class GeneratedScript_Drawing 

    Inherits NonCS_DrawingLogic

    '-------------------------------------
    'Name:  GetParametricName
    'PURPOSE:   The parametric name is used to save and retrieve a parametric drawing, Unique drawing names 
    'are unique for the same parametric name.  
    'For a given parametric name and unique drawing name, a unique drawing number is assigned to the drawing 
    'when it is created.  Then, when the same drawing is re-used at another time, the drawing number from 
    'the first time the drawing was created is used again.  This way, the drawing number stays constant for 
    'a given parametric name-unique name combination.
    '-------------------------------------
    Public Overrides Sub GetParametricName(ByVal SourceWindow As WeltaRia.AWindow, ByRef DrawingInfo As WeltaRia.DrawingInformation)

        MyBase.GetParametricName(SourceWindow, DrawingInfo)

    End Sub

    Public Overrides Sub GetParameters(ByVal SourceWindow As WeltaRia.AWindow, ByRef DrawingInfo As WeltaRia.DrawingInformation, ByVal DetailDrawingID As Integer)

        'create the standard parameters class
        MyBase.GetParameters(SourceWindow, DrawingInfo, DetailDrawingID)

    End Sub

    Public Overrides Function GetDetailDrawings(ByVal SourceWindow As WeltaRia.AWindow) As WeltaRia.DrawingSectionList
        Dim windowInfo As WindowInfo_GDD
        Dim wrapInfo As WrapInfo_GDD
        Dim grilleAppInfo As GrilleAppInfo_GDD
        Dim windowSetInfo As WindowSetInfo_GDD
        Dim windowGroupInfo As WindowGroupInfo_GDD
        Dim isDebugMode As Boolean
        Dim oWindow As WeltaRia.AWindow = Nothing
        Dim oWrap As WeltaRia.AVSAWrapping = Nothing
        Dim ga As WeltaRia.AGrilleApp = Nothing
        Dim wGroup As WeltaRia.AWindowGroup
        Dim wSet As WeltaRia.AWindowset = Nothing
        wGroup = Nothing

        'Standard recommended variables:
        oWindow = SourceWindow
        oWrap = SourceWindow.ParentWrapping
        ga = SourceWindow.Grilleapp

        'Whenever including a MessageBox or InfoBox in your code, you should always wrap it in an "If DebugMode Then" statement.
        '   Otherwise, if the user has errors in their data, they can get a flood of messages.
        isDebugMode = Me.DebugMode

        wSet = SourceWindow.ParentWindowset
        If Not (wSet Is Nothing) Then
            wGroup = wSet.ParentWindowGroup
        End If

        '****************MODAL SKETCH CODE START (DO NOT EDIT)******************
        'Creates instances of window, wrapping, and other standard objects inside the jit engine.
        windowInfo = New WindowInfo_GDD(oWindow)
        wrapInfo = New WrapInfo_GDD(oWrap)
        grilleAppInfo = New GrilleAppInfo_GDD(ga)
        windowSetInfo = New WindowSetInfo_GDD(wSet)
        windowGroupInfo = New WindowGroupInfo_GDD(wGroup)
        '****************MODAL SKETCH CODE END (DO NOT EDIT)******************

        'Run the base implementation to get the list of details.
        GetDetailDrawings = MyBase.GetDetailDrawings(SourceWindow)
        If GetDetailDrawings Is Nothing Then GetDetailDrawings = New DrawingSectionList

    End Function

    '****************MODAL SKETCH CODE START (DO NOT EDIT)******************
    'Each JIT Class below stores window, wrapping, and other standard items for a given scope.
    'Scope semantics may vary between different function (i.e. definitions for Magic or Parametric drawing may differ).
    '   Each scope below is a grouping of variables relevant to an object type (e.g. object type = window). 
    '   Within each scope, any functions that take or return that object (e.g. functions related to window)
    '       should retrieve the instance stored in JIT.
    '   If a function has multiple params or return values of same object type which should be held in JIT, 
    '       create a new scope for each param/return value.
    '       Assign a unique name to each scope based on the variable naming convention in the function. 
    '       For example, if we had an addColumns function where there were "source" and "target" windows, 
    '       you would create scopes named "SourceWindow" and "TargetWindow", each of the object type window.
    Private Class WindowInfo_GPN
        <JitInPKCaching()> Public Sub New(ByVal oWindow As WeltaRia.AWindow)
            Me.oWindow = oWindow
        End Sub
        Public oWindow As WeltaRia.AWindow
    End Class
    Private Class GrilleAppInfo_GPN
        <JitInPKCaching()> Public Sub New(ByVal ga As WeltaRia.AGrilleApp)
            Me.ga = ga
        End Sub
        Public ga As WeltaRia.AGrilleApp
    End Class
    Private Class WrapInfo_GPN
        <JitInPKCaching()> Public Sub New(ByVal oWrap As WeltaRia.AVSAWrapping)
            Me.oWrap = oWrap
        End Sub
        Public oWrap As WeltaRia.AVSAWrapping
    End Class
    Private Class WindowSetInfo_GPN
        <JitInPKCaching()> Public Sub New(ByVal windowSet As WeltaRia.AWindowset)
            Me.windowSet = windowSet
        End Sub
        Public windowSet As WeltaRia.AWindowset
    End Class
    Private Class WindowGroupInfo_GPN
        <JitInPKCaching()> Public Sub New(ByVal windowGroup As WeltaRia.AWindowGroup)
            Me.windowGroup = windowGroup
        End Sub
        Public windowGroup As WeltaRia.AWindowGroup
    End Class
    Private Class WindowInfo_GPS
        <JitInPKCaching()> Public Sub New(ByVal oWindow As WeltaRia.AWindow)
            Me.oWindow = oWindow
        End Sub
        Public oWindow As WeltaRia.AWindow
    End Class
    Private Class GrilleAppInfo_GPS
        <JitInPKCaching()> Public Sub New(ByVal ga As WeltaRia.AGrilleApp)
            Me.ga = ga
        End Sub
        Public ga As WeltaRia.AGrilleApp
    End Class
    Private Class WrapInfo_GPS
        <JitInPKCaching()> Public Sub New(ByVal oWrap As WeltaRia.AVSAWrapping)
            Me.oWrap = oWrap
        End Sub
        Public oWrap As WeltaRia.AVSAWrapping
    End Class
    Private Class WindowSetInfo_GPS
        <JitInPKCaching()> Public Sub New(ByVal windowSet As WeltaRia.AWindowset)
            Me.windowSet = windowSet
        End Sub
        Public windowSet As WeltaRia.AWindowset
    End Class
    Private Class WindowGroupInfo_GPS
        <JitInPKCaching()> Public Sub New(ByVal windowGroup As WeltaRia.AWindowGroup)
            Me.windowGroup = windowGroup
        End Sub
        Public windowGroup As WeltaRia.AWindowGroup
    End Class
    Private Class WindowInfo_GDD
        <JitInPKCaching()> Public Sub New(ByVal oWindow As WeltaRia.AWindow)
            Me.oWindow = oWindow
        End Sub
        Public oWindow As WeltaRia.AWindow
    End Class
    Private Class GrilleAppInfo_GDD
        <JitInPKCaching()> Public Sub New(ByVal ga As WeltaRia.AGrilleApp)
            Me.ga = ga
        End Sub
        Public ga As WeltaRia.AGrilleApp
    End Class
    Private Class WrapInfo_GDD
        <JitInPKCaching()> Public Sub New(ByVal oWrap As WeltaRia.AVSAWrapping)
            Me.oWrap = oWrap
        End Sub
        Public oWrap As WeltaRia.AVSAWrapping
    End Class
    Private Class WindowSetInfo_GDD
        <JitInPKCaching()> Public Sub New(ByVal windowSet As WeltaRia.AWindowset)
            Me.windowSet = windowSet
        End Sub
        Public windowSet As WeltaRia.AWindowset
    End Class
    Private Class WindowGroupInfo_GDD
        <JitInPKCaching()> Public Sub New(ByVal windowGroup As WeltaRia.AWindowGroup)
            Me.windowGroup = windowGroup
        End Sub
        Public windowGroup As WeltaRia.AWindowGroup
    End Class
    '****************MODAL SKETCH CODE END (DO NOT EDIT)******************

End Class
