''' <summary>
''' Overrides both defaulting hooks of NonCS_WindowsetInitialSetup and passes each argument on
''' unchanged, so results match the base class.
''' </summary>
Public Class GeneratedScript_Defaulting
    Inherits WeltaRia.PKLibrary.NonCS_WindowsetInitialSetup


    <JitInPKCaching()>
    Public Overrides Sub WindowQuestionDefaulting(ByVal SourceWindow As WeltaRia.AWindow)
        ' This override sets nothing itself, so dropping this call would leave window
        ' questions without the base defaults.
        MyBase.WindowQuestionDefaulting(SourceWindow)
    End Sub

    <JitInPKCaching()>
    Public Overrides Sub GrilleAppDefaulting(ByVal SourceGA As WeltaRia.AGrilleApp)
        ' The base call is the only place grid applications get defaults here.
        MyBase.GrilleAppDefaulting(SourceGA)
    End Sub


    ''' <summary>
    ''' Each wrapper stores the one reference given to its constructor. The _GAD classes repeat
    ''' these _WND classes field for field.
    ''' </summary>
    Private Class WindowInfo_WND

        Public oWindow As AWindow

        <JitInPKCaching()>
        Sub New(ByVal oWindow As AWindow)

            Me.oWindow = oWindow

        End Sub

    End Class

    Private Class GrilleAppInfo_WND

        Public ga As AGrilleApp

        <JitInPKCaching()>
        Sub New(ByVal ga As AGrilleApp)

            Me.ga = ga

        End Sub

    End Class

    Private Class WrapInfo_WND

        Public oWrap As AVSAWrapping

        <JitInPKCaching()>
        Sub New(ByVal oWrap As AVSAWrapping)

            Me.oWrap = oWrap

        End Sub

    End Class

    Private Class WindowSetInfo_WND

        Public windowSet As AWindowset

        <JitInPKCaching()>
        Sub New(ByVal windowSet As AWindowset)

            Me.windowSet = windowSet

        End Sub

    End Class


    Private Class WindowInfo_GAD

        Public oWindow As AWindow

        <JitInPKCaching()>
        Sub New(ByVal oWindow As AWindow)

            Me.oWindow = oWindow

        End Sub

    End Class

    Private Class GrilleAppInfo_GAD

        Public ga As AGrilleApp

        <JitInPKCaching()>
        Sub New(ByVal ga As AGrilleApp)

            Me.ga = ga

        End Sub

    End Class

    Private Class WrapInfo_GAD

        Public oWrap As AVSAWrapping

        <JitInPKCaching()>
        Sub New(ByVal oWrap As AVSAWrapping)

            Me.oWrap = oWrap

        End Sub

    End Class

    Private Class WindowSetInfo_GAD

        Public windowSet As AWindowset

        <JitInPKCaching()>
        Sub New(ByVal windowSet As AWindowset)

            Me.windowSet = windowSet

        End Sub

    End Class

End Class
