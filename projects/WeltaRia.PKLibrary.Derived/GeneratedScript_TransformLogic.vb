' Chooses which step set a configuration request uses, based on the web configurator context of
' the source window's window group. GetStepsForWindow lets the base class fill Results first, then
' walks from the window to its windowset and window group. It wraps the group in
' WindowGroupInfo_WSS, which reads the group's WebContext once when it is built. A series of
' independent checks on that context then overwrites Results.StepSetID. The nested *_WSS and *_WNT
' classes each hold the one object passed to their constructor.
Imports TormeVex
'------------------ required for Attribute for jitting
Imports WeltaRia
Imports WeltaRia.PKLibrary.Utilities
Imports WeltaRia.PKLibrary.PKCommon

'------------------

Imports ZALDETIA.Interface

Public Class GeneratedScript_TransformLogic
    Inherits GeneratedScript_WrappingQuestionFiltering

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub GetStepsForWindow(ByVal Params As WeltaRia.GetStepsForConfigurationParams, ByVal Results As WeltaRia.GetStepsForConfigurationResults, ByVal SourceWindow As WeltaRia.AWindow)
        ' The base call comes before the null checks, so it receives the arguments even when they
        ' are Nothing, and any StepSetID it sets stays unless a later branch matches.
        MyBase.GetStepsForWindow(Params, Results, SourceWindow)
        If Params Is Nothing Then Exit Sub
        If Results Is Nothing Then Exit Sub
        If SourceWindow Is Nothing Then Exit Sub
        Dim WindowGroupInfo As WindowGroupInfo_WSS = Nothing

        Dim oWindow As WeltaRia.AWindow = Nothing
        Dim oWrapping As WeltaRia.AVSAWrapping = Nothing
        Dim oGrilleApp As WeltaRia.AGrilleApp = Nothing
        Dim oWindowGroup As WeltaRia.AWindowGroup = Nothing
        Dim oWindowset As WeltaRia.AWindowset = Nothing

        oWindow = SourceWindow
        oWrapping = SourceWindow.ParentWrapping
        oGrilleApp = SourceWindow.Grilleapp
        oWindowset = SourceWindow.ParentWindowset
        ' Without a windowset, oWindowGroup stays Nothing, the context stays eNone, no branch
        ' matches and Results keeps what the base set.
        If oWindowset IsNot Nothing Then
            oWindowGroup = oWindowset.ParentWindowGroup
        End If

        'Preload needed info for Final Round
        WindowGroupInfo = New WindowGroupInfo_WSS(oWindowGroup)

        If clientInfo IsNot Nothing AndAlso Not clientInfo.IsClient(New Guid("c1f55e8f-981c-4141-8a75-fec883ba5dd7"), "290350", Nothing) AndAlso WindowGroupInfo.iConfiguratorContext = WebConfiguratorContext.eModelConstruction Then
            Results.StepSetID = 6
        End If
        If clientInfo IsNot Nothing AndAlso clientInfo.IsClient(New Guid("c1f55e8f-981c-4141-8a75-fec883ba5dd7"), "290350", Nothing) AndAlso WindowGroupInfo.iConfiguratorContext = WebConfiguratorContext.eModelConstruction Then
            Results.StepSetID = 10
        End If
        ' The two part configurator branches do not depend on clientInfo. For example, a context
        ' of eAutomationPartConfigurator gives StepSetID 8.
        If WindowGroupInfo.iConfiguratorContext = WebConfiguratorContext.e5SeriesPartConfigurator Then
            Results.StepSetID = 5
        End If
        If WindowGroupInfo.iConfiguratorContext = WebConfiguratorContext.eAutomationPartConfigurator Then
            Results.StepSetID = 8
        End If

    End Sub


    <WeltaRia.JitInPKCaching>
    Public Overrides Sub WindowTransformRules(ByVal SourceWindow As WeltaRia.AWindow)
        ' Adds no rules of its own; it only delegates to the base class.
        MyBase.WindowTransformRules(SourceWindow)
    End Sub

    ''' <summary>
    ''' Each of these holder classes stores only the object it is constructed with.
    ''' </summary>
    Private Class WindowInfo_WSS
        Public oWindow As WeltaRia.AWindow
        <WeltaRia.JitInPKCaching>
        Public Sub New(ByVal oWindow As WeltaRia.AWindow)
            Me.oWindow = oWindow
        End Sub
    End Class
    Private Class GrilleAppInfo_WSS
        Public ga As WeltaRia.AGrilleApp
        <WeltaRia.JitInPKCaching>
        Public Sub New(ByVal ga As WeltaRia.AGrilleApp)
            Me.ga = ga
        End Sub
    End Class
    Private Class WrapInfo_WSS
        Public oWrap As WeltaRia.AVSAWrapping

        <WeltaRia.JitInPKCaching>
        Public Sub New(ByVal oWrap As WeltaRia.AVSAWrapping)
            Me.oWrap = oWrap
        End Sub
    End Class
    Private Class WindowSetInfo_WSS
        Public windowSet As WeltaRia.AWindowset

        <WeltaRia.JitInPKCaching>
        Public Sub New(ByVal windowSet As WeltaRia.AWindowset)
            Me.windowSet = windowSet

        End Sub
    End Class

    Private Class WindowGroupInfo_WSS
        Public windowGroup As WeltaRia.AWindowGroup
        ''' <summary>
        ''' Defaults to eNone, so a group that is Nothing yields a context that no step set branch
        ''' matches.
        ''' </summary>
        Public iConfiguratorContext As TormeVex.WebConfiguratorContext = TormeVex.WebConfiguratorContext.eNone

        <WeltaRia.JitInPKCaching>
        Private Sub InitOtherFields()
            ' Leaves iConfiguratorContext at its eNone default when there is no group.
            If windowGroup Is Nothing Then Exit Sub
            Me.iConfiguratorContext = windowGroup.WebContext
        End Sub

        <WeltaRia.JitInPKCaching>
        Public Sub New(ByVal windowGroup As WeltaRia.AWindowGroup)
            Me.windowGroup = windowGroup
            ' Must follow the field assignment, because InitOtherFields reads windowGroup.
            InitOtherFields()
        End Sub

    End Class

    ''' <summary>
    ''' These *_WNT holders have the same shape as the *_WSS ones above.
    ''' </summary>
    Private Class WindowInfo_WNT
        Public oWindow As WeltaRia.AWindow
        <WeltaRia.JitInPKCaching>
        Public Sub New(ByVal oWindow As WeltaRia.AWindow)
            Me.oWindow = oWindow
        End Sub
    End Class

    Private Class GrilleAppInfo_WNT
        Public ga As WeltaRia.AGrilleApp

        <WeltaRia.JitInPKCaching>
        Public Sub New(ByVal ga As WeltaRia.AGrilleApp)
            Me.ga = ga
        End Sub
    End Class

    Private Class WrapInfo_WNT
        Public oWrap As WeltaRia.AVSAWrapping

        <WeltaRia.JitInPKCaching>
        Public Sub New(ByVal oWrap As WeltaRia.AVSAWrapping)
            Me.oWrap = oWrap
        End Sub
    End Class

    Private Class WindowSetInfo_WNT
        Public windowSet As WeltaRia.AWindowset

        <WeltaRia.JitInPKCaching>
        Public Sub New(ByVal windowSet As WeltaRia.AWindowset)
            Me.windowSet = windowSet
        End Sub
    End Class
End Class
