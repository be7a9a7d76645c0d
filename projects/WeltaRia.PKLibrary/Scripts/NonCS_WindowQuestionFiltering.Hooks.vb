' The configurator's hooks that the generated transform logic, the PK's transform logic
' and the grille rating script override, which no given file declares: the question, grille,
' wrapping, mull and transform events a PK class reacts to, the mull attribute values, the
' configuration steps, the ratings and the advanced drawing parametric's window steps. A PK class
' that does not override one leaves the configurator's work as it is.
Partial Public MustInherit Class NonCS_WindowQuestionFiltering

#Region " Question, grille and wrapping events "
    Public Overridable Sub BeforeWindowQuestionChangeLogic(ByVal NewQuestion As Question, ByVal OldQuestion As Question, ByVal window As AWindow)
    End Sub

    Public Overridable Sub AfterWindowQuestionChangeLogic(ByVal NewQuestion As Question, ByVal OldQuestion As Question, ByVal window As AWindow)
    End Sub

    Public Overridable Sub AfterWrappingQuestionChangeLogic(ByVal NewQuestion As Question, ByVal OldQuestion As Question, ByVal wrapping As AVSAWrapping)
    End Sub

    Public Overridable Sub BeforeGrilleAppQuestionChangeLogic(ByVal NewQuestion As Question, ByVal OldQuestion As Question, ByVal grilleapp As AGrilleApp)
    End Sub

    Public Overridable Sub AfterGrilleAppChangedLogic(ByVal NewApp As AGrilleApp, ByVal OldApp As AGrilleApp, ByVal SourceWindow As AWindow)
    End Sub

    Public Overridable Sub AfterGrillesApplied(ByVal SourceEngine As WeltaRia.Grille.AGrilleEngine)
    End Sub

    Public Overridable Sub AfterGrillesAppliedToWindow(ByVal SourceEngine As WeltaRia.Grille.AGrilleEngine, ByVal SourceWindow As AWindow)
    End Sub

    Public Overridable Sub AfterWindowsetFillWindows(ByVal SourceWindowset As AWindowset)
    End Sub

    ''' <summary>The unit's entry door group, which the PK's generated entry door group rules set.</summary>
    Public Overridable Sub SetEntryDoorGroupID(ByVal SourceWindow As AWindow)
    End Sub

    ''' <summary>Whether the window's answers may be accepted; a PK refuses those its rules do not allow.</summary>
    Public Overridable Function WindowQuestionValidation(ByVal SourceWindow As AWindow) As Boolean
        Return True
    End Function

    ''' <summary>The question filtering of a stile and rail door, run by the PK's door rules.</summary>
    Protected Overridable Sub StileRailDoorQuestionFiltering(ByVal SourceWindow As AWindow)
    End Sub

    ''' <summary>The grille filtering of a stile and rail door, run by the PK's door rules.</summary>
    Protected Overridable Sub StileRailDoorGrilleFiltering(ByVal SourceWindow As AWindow)
    End Sub
#End Region

#Region " Transform and configuration steps "
    ''' <summary>The step set the configurator walks for the window: the configurator's choice unless a PK picks one.</summary>
    Public Overridable Sub GetStepsForWindow(ByVal Params As GetStepsForConfigurationParams, ByVal Results As GetStepsForConfigurationResults, ByVal SourceWindow As AWindow)
    End Sub

    Public Overridable Sub WindowTransformRules(ByVal SourceWindow As AWindow)
    End Sub

    Public Overridable Sub AfterWindowTransform(ByVal window As AWindow, ByVal NewTemplates As WindowTemplateCombo, ByVal OldTemplates As WindowTemplateCombo)
    End Sub

    Public Overridable Sub StackingBeforeCopyQuestions(ByVal Params As StackingBeforeCopyQuestionsParameters)
    End Sub
#End Region

#Region " Mulls "
    Public Overridable Sub InitializeMull(ByVal mull As Mull, ByVal wg As AWindowGroup, ByVal wset As AWindowset)
    End Sub

    Public Overridable Sub MullFiltering(ByVal SourceWindowGroup As AWindowGroup, ByVal SourceWindowset As AWindowset, ByVal SourceMull As Mull)
    End Sub

    Public Overridable Sub BeforeMullQuestionChangeWG(ByVal windowgroup As AWindowGroup, ByVal mull As Mull, ByVal NewQuestion As ExtensibleMullQuestion, ByVal OldQuestion As ExtensibleMullQuestion)
    End Sub

    Public Overridable Sub BeforeMullQuestionChangeWS(ByVal windowset As AWindowset, ByVal mull As Mull, ByVal NewQuestion As ExtensibleMullQuestion, ByVal OldQuestion As ExtensibleMullQuestion)
    End Sub

    Public Overridable Sub BeforeChangeMullOption(ByVal OldMull As Mull, ByVal NewMull As Mull, ByVal SourceWindowGroup As AWindowGroup, ByVal SourceWindowSet As AWindowset)
    End Sub

    Public Overridable Sub BeforeChangeMullType(ByVal OldMull As Mull, ByVal NewMull As Mull, ByVal SourceWindowGroup As AWindowGroup, ByVal SourceWindowSet As AWindowset)
    End Sub

    Public Overridable Sub BeforeChangeMullWidth(ByVal OldMull As Mull, ByVal NewMull As Mull, ByVal SourceWindowGroup As AWindowGroup, ByVal SourceWindowSet As AWindowset)
    End Sub

    ''' <summary>The attribute value a mull's question looks up by: the current value unless a PK maps it.</summary>
    Public Overridable Function GetMullQuestionAttributeValue(ByVal CurrentValue As String, ByVal SourceMull As Mull, ByVal SourceQuestion As ExtensibleMullQuestion) As String
        Return CurrentValue
    End Function

    ''' <summary>The further attributes a mull's question looks up by: none unless a PK adds some.</summary>
    Public Overridable Function GetMullQuestionAdditionalAttributes(ByVal SourceMull As Mull, ByVal SourceQuestion As ExtensibleMullQuestion) As AdditionalAttribute()
        Return New AdditionalAttribute() {}
    End Function

    ''' <summary>The attribute value a mull's size looks up by: the current value unless a PK maps it.</summary>
    Public Overridable Function GetMullValueAttributeValue(ByVal CurrentValue As String, ByVal SourceMull As Mull) As String
        Return CurrentValue
    End Function

    ''' <summary>The further attributes a mull's size looks up by: none unless a PK adds some.</summary>
    Public Overridable Function GetMullValueAdditionalAttributes(ByVal SourceMull As Mull) As AdditionalAttribute()
        Return New AdditionalAttribute() {}
    End Function
#End Region

#Region " Ratings "
    ''' <summary>The NFRC fields the PK's NFRC rules set for the unit, by which its ratings are looked up: none unless a PK sets them.</summary>
    Public Overridable Function NFRCFieldSetting(ByVal SourceWindow As AWindow, ByRef oDictionary As Dictionary(Of NFRCFields, String)) As Boolean
        Return False
    End Function

    ''' <summary>As NFRCFieldSetting, for the dynamic NFRC ratings table: each field's value with its ID.</summary>
    Public Overridable Function NFRCFieldSettingDynamic(ByVal SourceWindow As AWindow, ByRef oDictionary As Dictionary(Of NFRCFields, NFRCFieldInfo)) As Boolean
        Return False
    End Function

    Public Overridable Sub FilterRatingQuestions(ByVal SourceWindow As AWindow)
    End Sub

    Public Overridable Sub CalculateActualRating(ByVal SourceWindow As AWindow)
    End Sub

    Public Overridable Sub SetCalculatedRatingValues(ByVal SourceWindow As AWindow, ByVal CurrentRatingRule As RatingRule, ByVal AllRequirementsMet As Boolean)
    End Sub

    ''' <summary>The window's rating type: its "Rating Type" answer (RatingHelperRoutines).</summary>
    Public Overridable Function GetRatingType(ByVal SourceWindow As AWindow) As String
        Return RatingHelperRoutines.GetRatingType(SourceWindow)
    End Function

    ''' <summary>The window's rating group: its "DP Rule ID" answer (RatingHelperRoutines).</summary>
    Public Overridable Function GetRatingGroupName(ByVal SourceWindow As AWindow) As String
        Return RatingHelperRoutines.GetRatingGroupName(SourceWindow)
    End Function
#End Region

#Region " Advanced drawing parametric "
    ''' <summary>
    ''' Takes the window's dimensions into the parametric before the drawing application runs;
    ''' True has UWDimensions run after it. Nothing to take unless a PK does.
    ''' </summary>
    Protected Overridable Function GFWDimensions(ByVal ADP As AAdvacnedDrawingParametric, ByVal window As AWindow) As Boolean
        Return False
    End Function

    ''' <summary>Takes the window's other answers into the parametric; True has them updated after the application.</summary>
    Protected Overridable Function GFWOther(ByVal ADP As AAdvacnedDrawingParametric, ByVal window As AWindow) As Boolean
        Return False
    End Function

    ''' <summary>Writes the parametric's dimensions back to the window after the drawing application ran.</summary>
    Protected Overridable Sub UWDimensions(ByVal ADP As AAdvacnedDrawingParametric, ByVal window As AWindow)
    End Sub

    ''' <summary>The parametric shape of a unit shape answer: the shape of its backend name without spaces, else none (0).</summary>
    Protected Overridable Function GetADPShapeFromAnswer(ByVal SourceAnswer As Answer) As ExtendedShapes
        Dim adpShape As ExtendedShapes
        If [Enum].TryParse(SourceAnswer.BackendName.Replace(" ", ""), adpShape) Then Return adpShape
        Return 0
    End Function
#End Region

End Class
