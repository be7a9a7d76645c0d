' Applies panel-style filtering to a window, with one entry point for questions and one for
' dimensions. Each entry point may time itself, sets up the panel-style standard for the window,
' applies current answers to its sub-units, and finally replaces both shared default lists with
' new empty ones. The question path also hides five named question groups, while the dimension
' path unlocks intermediate rail locations.
Imports WeltaRia
Imports TormeVex

Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits VSAPKLibrary

#Region "Declare and Initialize Public Variables"
    Public lPanelDefaults As List(Of PanelDefaults)
    Public lDimensionDefaults As List(Of PanelDefaults)
    ''' <summary>
    ''' Timing happens only when this flag is True; it starts as False.
    ''' </summary>
    Private bRunPerformance As Boolean = False
#End Region

#Region "Question Filters - Panel Style"
    Public Function QuestionFilters_PanelStyle(ByVal SourceWindow As AWindow) As Boolean

        Dim SourceCommon As Common = Nothing
        Dim ParadigmPerformance As ParadigmPerformance = Nothing

        ' performance counter
        If Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing Then SourceCommon = SourceWindow.ParentCommon
        ' A counter is created only if the parent Common exists, has a performance list and the
        ' flag is set; otherwise ParadigmPerformance stays Nothing, and the stop step below checks
        ' for that.
        If Not SourceCommon Is Nothing AndAlso bRunPerformance Then
            ParadigmPerformance = SourceCommon.paradigmPerformanceList.AddCounter("PK Library 1009", "QuestionFilters_PanelStyle")
            ParadigmPerformance.Start()
        End If

        Dim ParentWindow As Window = SourceWindow
        While Not ParentWindow.ParentWindow Is Nothing
            ParentWindow = ParentWindow.ParentWindow
        End While

        'Initial all QuestionGroup in current Window.
        DefineStandard_PanelStyle(SourceWindow)
        ' This result becomes the function's return value; hiding the groups afterwards does not
        ' change it.
        Dim bRetVal = Set_All_SubUnitQuestionCurrentAnswer(SourceWindow)

        ClearPanelDefaultValues()

        ' Each group is looked up by its exact name and hidden only when the lookup gives a group,
        ' so a window without that group is skipped.
        Dim qg As QuestionGroup = SourceWindow.QuestionGroups("General Sash Or Slab Options")
        If Not qg Is Nothing Then HideAllQuestionsfromCommon(qg)

        qg = SourceWindow.QuestionGroups("Door System")
        If Not qg Is Nothing Then HideAllQuestionsfromCommon(qg)

        qg = SourceWindow.QuestionGroups("Intermediate Stiles and Panels")
        If Not qg Is Nothing Then HideAllQuestionsfromCommon(qg)

        qg = SourceWindow.QuestionGroups("Intermediate Rails")
        If Not qg Is Nothing Then HideAllQuestionsfromCommon(qg)

        qg = SourceWindow.QuestionGroups("Continuous Intermediate Rail")
        If Not qg Is Nothing Then HideAllQuestionsfromCommon(qg)

        ' Stop performance counters
        If Not ParadigmPerformance Is Nothing Then
            ParadigmPerformance.Stop()
        End If

        Return bRetVal

    End Function
#End Region

#Region "Dimension Filters - Panel Style"
    Public Sub DimensionFilters_PanelStyle(ByVal SourceWindow As Window)
        Dim SourceCommon As Common = Nothing
        Dim ParadigmPerformance As ParadigmPerformance = Nothing

        ' performance counter
        If Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing Then SourceCommon = SourceWindow.ParentCommon
        If Not SourceCommon Is Nothing AndAlso bRunPerformance Then
            ParadigmPerformance = SourceCommon.paradigmPerformanceList.AddCounter("PK Library 1009", "DimensionFilters_PanelStyle")
            ParadigmPerformance.Start()
        End If

        DefineStandard_PanelStyle(SourceWindow)
        Dim status As Boolean = Set_All_SubUnitDimensionCurrentAnswer(SourceWindow)

        UnlockIntermediateRailLocations(SourceWindow)

        ClearPanelDefaultValues()

        If Not ParadigmPerformance Is Nothing Then
            ParadigmPerformance.Stop()
        End If
    End Sub
#End Region

#Region "Reset Default arrays"
    ''' <summary>
    ''' New lists are assigned rather than cleared, so any code still holding the old lists keeps
    ''' their contents.
    ''' </summary>
    Private Sub ClearPanelDefaultValues()
        lPanelDefaults = New List(Of PanelDefaults)
        lDimensionDefaults = New List(Of PanelDefaults)
    End Sub

#End Region
End Class
