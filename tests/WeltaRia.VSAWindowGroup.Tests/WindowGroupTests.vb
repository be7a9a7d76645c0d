' Checks the product window group's mulling rule, its filtering of inclusion limitations, its bill
' of materials hand-off and its description. Each test runs against a TestLibrary that records
' every PK library class call with its arguments and answers only CustomCondition and
' SetWrappingOverallDimensionValues. Mulling is checked through MullCheckGroup, which calls
' MullSplitsWrapping on a group built by GroupWithUnitAnswer. The description test adds
' TestDataAccess, whose only object answer is a new TestWrapping. It checks the overall values the
' library writes onto the mull wrapping, how they end up in the group's Dimensions, and that the
' library's links from window sets to the wrapping are gone afterwards.
Imports WeltaRia
Imports Xunit
Imports ProductWindowGroup = WeltaRia.VSAWindowGroup.WindowGroup

Public Class WindowGroupTests

    ''' <summary>
    ''' The PK library the program hands in: answers IsFieldService, fills the overall dimensions
    ''' of the wrapping it is given (attaching it to its windowsets, as a wrapping is), and
    ''' records each call.
    ''' </summary>
    Private Class TestLibrary
        Inherits AVSALibrary

        ''' <summary>
        ''' Read only when CustomCondition is asked: the condition is True only when this flag is
        ''' set and the condition named is IsFieldService.
        ''' </summary>
        Public FieldService As Boolean
        ''' <summary>
        ''' Each entry is "library class.function", e.g. "200 CSSharedFunctions.CustomCondition", so
        ''' tests compare exact call sequences.
        ''' </summary>
        Public ReadOnly Calls As New List(Of String)
        ''' <summary>
        ''' The parameter array of each call, in the same order as Calls, so one index reads both.
        ''' </summary>
        Public ReadOnly Arguments As New List(Of Object())

        ''' <summary>
        ''' Functions run by name are not recorded and give Nothing.
        ''' </summary>
        Public Overrides Function RunFunction(ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object
            Return Nothing
        End Function

        Public Overrides Function RunPKLibraryClassFunction(ByVal LibraryID As Integer, ByVal ClassName As String, ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object
            Calls.Add(LibraryID & " " & ClassName & "." & FunctionName)
            Arguments.Add(Parameters)
            ' With FieldService False this is False for every condition, so the mulling rule then
            ' falls back to the unit type answer.
            If FunctionName = "CustomCondition" Then Return FieldService And Parameters(0) = "IsFieldService"
            ' Acts as the dimension logic would. It first attaches the wrapping to each of its
            ' window sets, then writes fixed overall values, the width 36.5 per unit: two units
            ' give 73.
            If FunctionName = "SetWrappingOverallDimensionValues" Then
                Dim wrapping As AVSAWrapping = Parameters(0)
                For Each ws As AWindowset In wrapping.WindowSets
                    ' These links let the description test see that the group removes them again
                    ' afterwards.
                    ws.ParentWrapping.Add(wrapping)
                Next
                Dim overall As QuestionGroup = wrapping.QuestionGroups("Overall Dimensions")
                overall.Questions("Overall Width").CurrentFloatValue = 36.5F * wrapping.Windows.Count
                overall.Questions("Overall Height").CurrentFloatValue = 48.25F
                ' Written even though the test hides this question, so a value here must not reach
                ' the group's dimensions.
                overall.Questions("Overall Rough Opening Width").CurrentFloatValue = 99
            End If
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' An empty subclass, so a wrapping can be created for the group's mull window groups and
    ''' returned by the data access.
    ''' </summary>
    Private Class TestWrapping
        Inherits AVSAWrapping
    End Class

    ''' <summary>
    ''' Every IDataAccess member answers Nothing, zero, an empty string or a new empty collection,
    ''' except the ones that say otherwise: GetMullWindowGroupClass, ProductGroupApplies, the
    ''' measurement types, the date and the translations.
    ''' </summary>
    Private Class TestDataAccess
        Implements WeltaRia.Data.IDataAccess

        Public Function GetPKLibrary(ByVal ID As Integer, ByVal ClassName As String) As Object Implements WeltaRia.Data.IDataAccess.GetPKLibrary
            Return Nothing
        End Function

        Public Function GetWindowCallSizeAnswers(ByVal ShortDescription As String) As WeltaRia.CallWidthToCallHeightList Implements WeltaRia.Data.IDataAccess.GetWindowCallSizeAnswers
            Return Nothing
        End Function

        Public Function GetParametric(ByVal [Class] As String) As Object Implements WeltaRia.Data.IDataAccess.GetParametric
            Return Nothing
        End Function

        Public Function GetWindowSetVMulls(ByVal WSID As Integer, ByVal NumberWide As Integer, ByVal NumberHigh As Integer) As Object Implements WeltaRia.Data.IDataAccess.GetWindowSetVMulls
            Return Nothing
        End Function

        Public Function GetCommonObject() As Object Implements WeltaRia.Data.IDataAccess.GetCommonObject
            Return Nothing
        End Function

        Public Function GetAllWindowsets() As ArrayList Implements WeltaRia.Data.IDataAccess.GetAllWindowsets
            Return Nothing
        End Function

        Public Function GetTransformationMappings(ByVal SourceWSIDs As System.Collections.Generic.List(Of Integer)) As System.Collections.Generic.List(Of WeltaRia.Data.TransformationMapping) Implements WeltaRia.Data.IDataAccess.GetTransformationMappings
            Return Nothing
        End Function

        Public ReadOnly Property AppPath As String = "" Implements WeltaRia.Data.IDataAccess.AppPath

        ''' <summary>
        ''' The only lookup that returns an object: a new TestWrapping on each call.
        ''' </summary>
        Public Function GetMullWindowGroupClass(ByVal ID As Integer) As Object Implements WeltaRia.Data.IDataAccess.GetMullWindowGroupClass
            Return New TestWrapping
        End Function

        Public Function GetMullWindowGroup(ByVal WrapID As Integer, ByVal WID As Integer, ByVal WSID As Integer) As Object Implements WeltaRia.Data.IDataAccess.GetMullWindowGroup
            Return Nothing
        End Function

        Public Property DebugMode As Boolean Implements WeltaRia.Data.IDataAccess.DebugMode
        Public Property CreatingPKCache As Boolean Implements WeltaRia.Data.IDataAccess.CreatingPKCache

        Public ReadOnly Property CurrentBrandID As Integer Implements WeltaRia.Data.IDataAccess.CurrentBrandID
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Both the backend and the user measurement types report Imperial.
        ''' </summary>
        Public ReadOnly Property BackendMeasurementType As TormeVex.ManufacturerMeasurementTypes = TormeVex.ManufacturerMeasurementTypes.Imperial Implements WeltaRia.Data.IDataAccess.BackendMeasurementType
        Public ReadOnly Property UserMeasurementType As TormeVex.ManufacturerMeasurementTypes = TormeVex.ManufacturerMeasurementTypes.Imperial Implements WeltaRia.Data.IDataAccess.UserMeasurementType
        Public Property ConfiguratorImagesRelativePath As String = "" Implements WeltaRia.Data.IDataAccess.ConfiguratorImagesRelativePath

        Public ReadOnly Property ProductGroups As Hashtable Implements WeltaRia.Data.IDataAccess.ProductGroups
            Get
                Return New Hashtable
            End Get
        End Property

        Public ReadOnly Property ConnectionString As String Implements WeltaRia.Data.IDataAccess.ConnectionString
            Get
                Return ""
            End Get
        End Property

        Public Function GetStainedGlassList() As ArrayList Implements WeltaRia.Data.IDataAccess.GetStainedGlassList
            Return New ArrayList
        End Function

        Public ReadOnly Property PKVersion As Integer Implements WeltaRia.Data.IDataAccess.PKVersion
        Public ReadOnly Property PKPath As String = "" Implements WeltaRia.Data.IDataAccess.PKPath
        Public ReadOnly Property ConfiguratorPath As String = "" Implements WeltaRia.Data.IDataAccess.ConfiguratorPath
        Public ReadOnly Property DataAccessSQLConnectionType As WeltaRia.Data.SQLConnectionType Implements WeltaRia.Data.IDataAccess.DataAccessSQLConnectionType

        Public Function LookupPricingAttr(ByVal PriceCode As String, ByVal PriceGroup As String, ByVal Attr1 As String, ByVal Attr2 As String) As Single Implements WeltaRia.Data.IDataAccess.LookupPricingAttr
            Return 0
        End Function

        Public Function LookupPricingAttr(ByVal PriceCode As String, ByVal PriceGroup As String, ByVal Attr1 As String, ByVal Attr2 As String, ByVal priceBook As Integer) As Single Implements WeltaRia.Data.IDataAccess.LookupPricingAttr
            Return 0
        End Function

        Public Function LookupPricingDim(ByVal PriceCode As String, ByVal PriceGroup As String, ByVal Width As Single, ByVal Height As Single, ByRef ReturnCode As WeltaRia.Data.PricingReturnCodes, ByVal priceBook As Integer) As Single Implements WeltaRia.Data.IDataAccess.LookupPricingDim
            Return 0
        End Function

        Public Function LookupDimAttrBestFit(ByVal Code As String, ByVal Group As String, ByVal Width As Single, ByVal Height As Single, ByRef ReturnCode As WeltaRia.Data.PricingReturnCodes) As String Implements WeltaRia.Data.IDataAccess.LookupDimAttrBestFit
            Return ""
        End Function
        Public Function LookupLimitationDimAttr(ByVal TableName As String, ByVal GroupID As String, ByVal Width As Single, ByVal Height As Single, ByVal ReturnCode As WeltaRia.Data.PricingReturnCodes, ByVal roundFirst As WeltaRia.Data.RoundFirst) As String Implements WeltaRia.Data.IDataAccess.LookupLimitationDimAttr
            Return ""
        End Function
        Public Function LookupLimitationDimAttr(ByVal TableName As String, ByVal GroupID As String, ByVal Width As Single, ByVal Height As Single, ByVal ReturnCode As WeltaRia.Data.PricingReturnCodes, ByVal roundFirst As WeltaRia.Data.RoundFirst, ByVal IsMessageNeedToTranslate As Boolean) As String Implements WeltaRia.Data.IDataAccess.LookupLimitationDimAttr
            Return ""
        End Function
        ''' <summary>
        ''' The initializer runs once, when the object is built, so the date stays fixed for its
        ''' lifetime.
        ''' </summary>
        Public ReadOnly Property EffectiveOrCurrentDate As Date = Date.Today Implements WeltaRia.Data.IDataAccess.EffectiveOrCurrentDate
        Public Function ProductGroupApplies(ByVal productGroupID As Integer) As Boolean Implements WeltaRia.Data.IDataAccess.ProductGroupApplies
            ' Every product group applies.
            Return True
        End Function
        Public Function IsClientInPKClientGrouping(ByVal groupID As Integer) As Boolean Implements WeltaRia.Data.IDataAccess.IsClientInPKClientGrouping
            Return False
        End Function
        Public Function LookupDimAttr(ByVal Code As String, ByVal Group As String, ByVal Width As Single, ByVal Height As Single, ByRef ReturnCode As WeltaRia.Data.PricingReturnCodes) As String Implements WeltaRia.Data.IDataAccess.LookupDimAttr
            Return ""
        End Function

        Public Function LookupAttribute(ByVal Attr1 As String, ByVal Attr2 As String, ByVal Attr3 As String, ByVal Group As String) As String Implements WeltaRia.Data.IDataAccess.LookupAttribute
            Return ""
        End Function

        Public Function GetLeadTimeCodeValue(ByVal LeadTimeCode As String) As Integer Implements WeltaRia.Data.IDataAccess.GetLeadTimeCodeValue
            Return 0
        End Function

        Public Function LookupAttributesByAttr1And2(ByVal Attr1 As String, ByVal Attr2 As String, ByVal GroupID As Integer) As System.Collections.Generic.IDictionary(Of String, String) Implements WeltaRia.Data.IDataAccess.LookupAttributesByAttr1And2
            Return New System.Collections.Generic.Dictionary(Of String, String)()
        End Function

        Public Function TranslateMessage(ByVal keyColumnValue As String, ByVal translationTable As WeltaRia.TranslationTables) As String Implements WeltaRia.Data.IDataAccess.TranslateMessage
            ' Translations hand back the key or default unchanged, so messages stay as written.
            Return keyColumnValue
        End Function

        Public Function TranslateMessage(ByVal defaultValue As String, ByVal keyColumnValue As String, ByVal translationTable As WeltaRia.TranslationTables, ByVal toTranslateColumnName As String) As String Implements WeltaRia.Data.IDataAccess.TranslateMessage
            Return defaultValue
        End Function

        Public Function GetStandardPKMessageTranslation(ByVal messageId As Integer, ByVal defaultValue As String) As String Implements WeltaRia.Data.IDataAccess.GetStandardPKMessageTranslation
            Return defaultValue
        End Function

        Public ReadOnly Property WorkingPath As String Implements WeltaRia.Data.IDataAccess.WorkingPath
            Get
                Return ""
            End Get
        End Property

        Public Function GetDrawingOffsets(ByVal SeriesID As Integer, ByVal PType As WeltaRia.ProductTypes, ByVal Shape As WeltaRia.WindowTypes, ByVal BasePType As WeltaRia.ProductTypes, ByVal PConf As WeltaRia.ProductConfigurations) As WeltaRia.DrawingOffsetList Implements WeltaRia.Data.IDataAccess.GetDrawingOffsets
            Return New WeltaRia.DrawingOffsetList()
        End Function

        Public Function GetPreferences(ByVal Brands As System.Collections.Generic.List(Of Integer)) As TormeVex.Preferences.clsPreferencesList Implements WeltaRia.Data.IDataAccess.GetPreferences
            Return New TormeVex.Preferences.clsPreferencesList()
        End Function

        Public Function GetSGDimension(ByRef type As String) As Double Implements WeltaRia.Data.IDataAccess.GetSGDimension
            Return 0
        End Function

        Public Function GetGrilleAppClass(ByVal GAI As Integer, ByVal monikeranddll As String) As Object Implements WeltaRia.Data.IDataAccess.GetGrilleAppClass
            Return Nothing
        End Function

        Public Function GetGrillePatternClass(ByVal GPI As Integer, ByVal monikeranddll As String) As Object Implements WeltaRia.Data.IDataAccess.GetGrillePatternClass
            Return Nothing
        End Function

        Public ReadOnly Property ConfiguratorImagesPath As String = "" Implements WeltaRia.Data.IDataAccess.ConfiguratorImagesPath
        Public Property ReportsCulture As System.Globalization.CultureInfo Implements WeltaRia.Data.IDataAccess.ReportsCulture

        Public Function GetLibrary() As Object Implements WeltaRia.Data.IDataAccess.GetLibrary
            Return Nothing
        End Function

        Public Function GetGrilleEngine() As Object Implements WeltaRia.Data.IDataAccess.GetGrilleEngine
            Return Nothing
        End Function

        Public Function GetTokenNodeID(ByVal tokenNodeName As String) As Integer Implements WeltaRia.Data.IDataAccess.GetTokenNodeID
            Return 0
        End Function

        Public Function GetWindowGroupStandardObject() As Object Implements WeltaRia.Data.IDataAccess.GetWindowGroupStandardObject
            Return Nothing
        End Function

        Public Function GetWindowSet(ByVal WSID As Integer) As Object Implements WeltaRia.Data.IDataAccess.GetWindowSet
            Return Nothing
        End Function

        Public Function GetWindowSet(ByVal WSID As Integer, ByVal checkProductFilters As Boolean) As Object Implements WeltaRia.Data.IDataAccess.GetWindowSet
            Return Nothing
        End Function

        Public Function GetWindowSetHMull(ByVal WSID As Integer) As Object Implements WeltaRia.Data.IDataAccess.GetWindowSetHMull
            Return Nothing
        End Function

        Public Function GetWindowSetVMull(ByVal WSID As Integer) As Object Implements WeltaRia.Data.IDataAccess.GetWindowSetVMull
            Return Nothing
        End Function

        ''' <summary>
        ''' Holds nothing to release.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Reaches the mulling hook that the program calls on the group.</summary>
    Private Class MullCheckGroup
        Inherits ProductWindowGroup

        ''' <summary>
        ''' A public wrapper that calls MullSplitsWrapping with False as its second argument, so
        ''' tests can ask the check directly.
        ''' </summary>
        Public Function MayMull(ByVal mull As Mull) As Boolean
            Return MullSplitsWrapping(mull, False)
        End Function
    End Class

    ''' <summary>
    ''' Builds a group with one set holding one unit, whose Unit group has a single visible question
    ''' answered with the given string. The answer's own Visible flag is the optional argument,
    ''' which the hidden-answer test turns off.
    ''' </summary>
    Private Shared Function GroupWithUnitAnswer(ByVal library As TestLibrary, ByVal question As String, ByVal answer As String, Optional ByVal answerVisible As Boolean = True) As MullCheckGroup
        Dim unit As New QuestionGroup With {.BackendName = "Unit"}
        unit.Questions.Add(New Question With {.BackendName = question, .Visible = True, .CurrentAnswer = New Answer With {.StringValue = answer, .Visible = answerVisible}})
        Dim window As New Window
        window.QuestionGroups.Add(unit)
        Dim windowset As New AWindowset
        windowset.Windows.Add(window)
        ' The library is the group's only route to CustomCondition, so every condition the check
        ' asks appears in Calls.
        Dim group As New MullCheckGroup With {.LibraryObject = library}
        group.WindowSets.Add(windowset)
        Return group
    End Function

    ''' <summary>
    ''' One shared mull of type MULL, passed to each group, which the tests never change.
    ''' </summary>
    Private Shared ReadOnly MullOfWindows As New Mull With {.MullType = MullTypes.MULL}

    <Fact>
    Public Sub FieldServiceWindowMullsOnlyAsCompleteUnit()
        ' A field service library: a Sash Only replacement may not be mulled, and a Complete Unit
        ' may.
        Dim library As New TestLibrary With {.FieldService = True}
        Dim sash = GroupWithUnitAnswer(library, "Replacement Item", "Sash Only")

        Assert.False(sash.MayMull(MullOfWindows))
        ' The check asks library 200's shared functions for the IsFieldService condition, passing
        ' the group's one unit.
        Assert.Equal("200 CSSharedFunctions.CustomCondition", library.Calls(0))
        Assert.Equal(New Object() {"IsFieldService", sash.WindowSets(0).Windows(0)}, library.Arguments(0))
        ' The same library is reused, so this check appends a second entry after the first.
        Assert.True(GroupWithUnitAnswer(library, "Replacement Item", "Complete Unit").MayMull(MullOfWindows))
    End Sub

    <Fact>
    Public Sub OtherWindowMullsAsCompleteUnitOrFrameOnly()
        ' FieldService stays False, so the unit type rules: Frame Only may mull, Sash Only may
        ' not.
        Dim library As New TestLibrary

        Assert.True(GroupWithUnitAnswer(library, "Unit Type", "Frame Only").MayMull(MullOfWindows))
        Assert.False(GroupWithUnitAnswer(library, "Unit Type", "Sash Only").MayMull(MullOfWindows))
    End Sub

    <Fact>
    Public Sub HiddenAnswerOrOtherMullTypeLeavesMullingAllowed()
        Dim library As New TestLibrary
        ' Sash Only with its answer hidden is allowed. A separate library keeps this call out of
        ' the one checked below.
        Assert.True(GroupWithUnitAnswer(New TestLibrary, "Unit Type", "Sash Only", False).MayMull(MullOfWindows))

        ' A field mull is allowed without asking the library anything, so that library's Calls
        ' stays empty.
        Assert.True(GroupWithUnitAnswer(library, "Unit Type", "Sash Only").MayMull(New Mull With {.MullType = MullTypes.FieldMull}))
        Assert.Empty(library.Calls)
    End Sub

    <Fact>
    Public Sub InclusionLimitationsLeaveOutMullingMessages()
        Dim group As New ProductWindowGroup
        Dim kept As New Limitations With {.Message = "Width exceeds 96 in."}
        ' A message about a unit that cannot be mulled is left out, and the other limitation is
        ' kept.
        group.InclusionLimitations.Add(New Limitations With {.Message = "Unit 2 cannot be mulled to the unit 1"})
        group.InclusionLimitations.Add(kept)

        ' The result holds just the kept instance, in a one-element collection.
        Assert.Equal({kept}, group.CalcCustomInclusionLimitations())
    End Sub

    <Fact>
    Public Sub CalculateBOMHandsTheGroupToTheLineItemSetup()
        Dim library As New TestLibrary
        Dim group As New ProductWindowGroup With {.LibraryObject = library}

        ' The group's bill of materials is one call to library 205's CreateAdditionalLineItems,
        ' passing the group and its WindowSets collection.
        group.CalculateBOM()

        Assert.Equal({"205 WindowsetInitialSetup.CreateAdditionalLineItems"}, library.Calls)
        Assert.Equal(New Object() {group, group.WindowSets}, library.Arguments(0))
    End Sub

    <Fact>
    Public Sub DescriptionStoresTheVisibleOverallDimensionsOnTheGroup()
        Dim library As New TestLibrary
        Dim overall As New QuestionGroup With {.BackendName = "Overall Dimensions"}
        overall.Questions.Add(New Question With {.BackendName = "Overall Width", .Visible = True})
        overall.Questions.Add(New Question With {.BackendName = "Overall Height", .Visible = True})
        ' Hidden, so the rough opening width the library writes is left off the group.
        overall.Questions.Add(New Question With {.BackendName = "Overall Rough Opening Width", .Visible = False})
        Dim mullWrapping As New TestWrapping
        mullWrapping.QuestionGroups.Add(overall)
        Dim group As New ProductWindowGroup With {.LibraryObject = library, .DataAccess = New TestDataAccess}
        ' The wrapping that holds Overall Dimensions sits on the group's mull window groups.
        group.mullWindowGroups.Add(New AMullWindowGroup With {.WrappingDLL = mullWrapping})
        ' Two sets with one unit each, so TestLibrary writes 2 × 36.5 = 73 for Overall Width.
        For i As Integer = 1 To 2
            Dim windowset As New AWindowset With {.WSID = i}
            windowset.Windows.Add(New Window With {.ParentWindowset = windowset})
            group.WindowSets.Add(windowset)
        Next
        ' The group already has an Overall Height, displayed as Height. The description must
        ' update this object rather than add a second one.
        Dim height As New Dimension With {.BackendName = "Overall Height", .DisplayName = "Height"}
        group.Dimensions.Add(height)

        group.GenerateDescription()

        ' One call only, to library 215's dimension logic.
        Assert.Equal({"215 WindowDimensionLogic.SetWrappingOverallDimensionValues"}, library.Calls)
        ' Its second argument is True.
        Assert.Equal(True, library.Arguments(0)(1))
        ' Width is added and height is reused, while the hidden rough opening width is not added,
        ' giving 2.
        Assert.Equal(2, group.Dimensions.Count)
        Assert.Equal(73.0F, group.Dimensions("Overall Width").Value)
        ' A newly added dimension takes the question's name as its display name.
        Assert.Equal("Overall Width", group.Dimensions("Overall Width").DisplayName)
        Assert.Same(height, group.Dimensions("Overall Height"))
        Assert.Equal(48.25F, height.Value)
        ' The links from each set to the wrapping that the library added are removed by the end of
        ' the description.
        Assert.All(group.WindowSets, Sub(ws) Assert.Empty(ws.ParentWrapping))
    End Sub

End Class
