' Tests drawing and setup classes that a TelvoTia factory loads from PK libraries 1020, 205 and
' 220 in the build output folder. Each test builds windowsets, units or question groups in memory,
' calls one method and checks the dimension lines, default answers or drawing parameters it
' writes. ImperialDataAccess implements IDataAccess with imperial units on both sides and fixed
' empty results. The exceptions are attribute lookups, served from its Attributes dictionary, and
' the mull window group, returned from its public field. The FullName checks confirm that the
' factory loaded the class that was named.
Imports System.IO
Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports ZALDETIA.Controls.RenderControl.Primes
Imports Xunit

''' <summary>
''' The C# drawing logic (in PK library 1020) and the VB classes built over the C# bases
''' (PK library 205), created by the class factory as the configurator does.
''' </summary>
Public Class DimensionLineTests

    ''' <summary>
    ''' The path goes four levels above the test's base directory into bin, resolved to an absolute
    ''' path.
    ''' </summary>
    Private Shared ReadOnly BuildOutput As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"))

    ''' <summary>
    ''' Each call creates and initialises a new factory, so tests share no factory state.
    ''' </summary>
    Private Shared Function NewFactory() As TelvoTia
        Dim factory As New TelvoTia
        factory.Initialize(False, Nothing, BuildOutput, "Company", BuildOutput, Nothing, CompiledPKDLLTypes.VBNET, Nothing, Nothing,
                           -1, False, False, String.Empty, False, False, PKCacheLogLevels.None, False)
        Return factory
    End Function

    ''' <summary>
    ''' Places a unit at StartX with the given width and height and adds it to the windowset; its
    ''' vertical position keeps its default.
    ''' </summary>
    Private Shared Function Unit(ByVal windowset As AWindowset, ByVal x As Single, ByVal width As Single, ByVal height As Single) As Window
        Dim oWindow As New Window
        Dim asUnit As AWindow = oWindow
        asUnit.StartX = x
        asUnit.Width = width
        asUnit.Height = height
        windowset.Windows.Add(oWindow)
        Return oWindow
    End Function

    ''' <summary>
    ''' Two units side by side, spanning 0 to 30 and 30 to 70.5 and both 50 high, should yield width
    ''' lines for each unit and for the whole set, plus one height line.
    ''' </summary>
    <Fact>
    Public Sub StandardDimensionsMeasureEachUnitAndTheWindowsetInEvenlySpacedRows()
        Dim drawing As AVSAPKLibrary = DirectCast(NewFactory().GetObject("pklibrary", "1020", "NonCS_DrawingLogic", 0), AVSAPKLibrary)
        ' With imperial units the dimension texts read in inches, so 40.5 becomes 40 1/2".
        drawing.DataAccess = New ImperialDataAccess
        ' The drawing writes into the wrap's oPC, whose first layer the test then reads.
        Dim wrap As New VSAWrapping
        Dim windowset As New Windowset
        wrap.WindowSets.Add(windowset)
        Unit(windowset, 0, 30, 50)
        Unit(windowset, 30, 40.5, 50)

        DirectCast(drawing, NonCS_DrawingLogic).DrawStandardWindowDimensions(wrap)

        ' DirectCast fails unless the first layer is a LayerContainer.
        Dim layer = DirectCast(wrap.oPC.oLayers(0), LayerContainer)
        Assert.Equal("Dimensions", layer.sLayerName)
        ' Cast throws on the first prime that is not a DrawDimensionLine, so the layer must hold
        ' only dimension lines.
        Dim lines = layer.oPrimes.Cast(Of DrawDimensionLine)().ToList()
        ' The units' widths share the first row above the units (top 50, gap 6); the overall width
        ' overlaps them and takes the next row. The units' heights and the overall height span the
        ' same 0..50, so one height line stands, right of the units.
        Assert.Equal(New String() {"30""", "40 1/2""", "70 1/2""", "50"""}, lines.Select(Function(l) l.DimensionText).ToArray())
        ' The top of 50 plus the gap of 6 gives 56 for both unit widths, and another 6 gives 62
        ' for the overall width.
        Assert.Equal(New Single() {56, 56, 62}, lines.Take(3).Select(Function(l) l.Y1).ToArray())
        ' The height line stands 6 to the right of the units' 70.5 edge, at 76.5.
        Assert.Equal(76.5F, lines(3).X1)
        Assert.Equal(DimensionOrientation.Vertical, lines(3).Orientation)
    End Sub

    ''' <summary>
    ''' A Historic unit at the Left location should get "L" as both its default and current hinging,
    ''' while a FarLeft unit keeps the answer it already has.
    ''' </summary>
    <Fact>
    Public Sub WindowsetSetupFromItsOwnLibraryDefaultsTheHingingOfAHistoricLeftUnit()
        Dim setup As Object = NewFactory().GetObject("pklibrary", "205", "WindowsetInitialSetup", 0)
        ' The full name shows that the factory returned library 205's own WindowsetInitialSetup
        ' class.
        Assert.Equal("WeltaRia.PKLibrary.WindowsetInitialSetup", setup.GetType().FullName)
        Dim hinging As New Question With {.BackendName = "Hinging"}
        hinging.Answers.Add(New Answer With {.BackendName = "S"})
        hinging.Answers.Add(New Answer With {.BackendName = "L"})
        Dim group As New QuestionGroup With {.BackendName = "Unit"}
        group.Questions.Add(hinging)
        Dim oWindow As AWindow = New Window With {.BaseProductType = ProductTypes.Historic, .WindowLocation = StandardWindowLocations.Left}
        oWindow.QuestionGroups.Add(group)

        setup.WindowQuestionDefaulting(oWindow)

        Assert.Equal("L", hinging.DefaultAnswer)
        Assert.Equal("L", hinging.CurrentAnswer.BackendName)
        ' A unit of another location keeps its answer.
        oWindow.WindowLocation = StandardWindowLocations.FarLeft
        ' Answers(0) is "S", so the current answer is reset before the second call.
        hinging.CurrentAnswer = hinging.Answers(0)
        setup.WindowQuestionDefaulting(oWindow)
        Assert.Equal("S", hinging.CurrentAnswer.BackendName)
    End Sub

    ''' <summary>
    ''' A Section E casement hinged L keeps "L" as its operation and spells the parameter out as
    ''' "Left", while a Section awning's parameter stays "L".
    ''' </summary>
    <Fact>
    Public Sub WindowDrawingFromItsOwnLibraryNamesASectionECasementsOperationByItsHinging()
        Dim drawing As Object = NewFactory().GetObject("pklibrary", "220", "WindowDrawing", 0)
        Assert.Equal("WeltaRia.PKLibrary.WindowDrawing", drawing.GetType().FullName)
        Dim hinging As New Question With {.BackendName = "Hinging"}
        hinging.Answers.Add(New Answer With {.BackendName = "L"})
        hinging.CurrentAnswer = hinging.Answers(0)
        Dim group As New QuestionGroup With {.BackendName = "Unit"}
        group.Questions.Add(hinging)
        Dim oWindow As AWindow = New Window With {.ProductType = ProductTypes.SectionECasement}
        oWindow.QuestionGroups.Add(group)
        ' The method fills this object's Operation and its Parameters list.
        Dim info As New DrawingInformation

        drawing.GetOperationParameters(oWindow, info)

        ' The base names the operation by the hinging answer; a Section E casement spells it out.
        Assert.Equal("L", info.Operation)
        Assert.Equal("Left", info.Parameters("Operation").StringValue)
        oWindow.ProductType = ProductTypes.SectionAwning2
        ' A new DrawingInformation keeps the first call's parameters out of the second check.
        info = New DrawingInformation
        drawing.GetOperationParameters(oWindow, info)
        Assert.Equal("L", info.Parameters("Operation").StringValue)
    End Sub

    ''' <summary>The brand's data access as the configurator hands it to a library: inches, backend and user.</summary>
    Friend Class ImperialDataAccess
        Implements WeltaRia.Data.IDataAccess

        ''' <summary>The unit the data access hands a window group for a wrap ID.</summary>
        Public MullWindowGroup As AMullWindowGroup

        ''' <summary>
        ''' Both the backend and the user measurement types are Imperial; these read-only auto
        ''' properties take their values from the initializers.
        ''' </summary>
        Public ReadOnly Property BackendMeasurementType As TormeVex.ManufacturerMeasurementTypes = TormeVex.ManufacturerMeasurementTypes.Imperial Implements WeltaRia.Data.IDataAccess.BackendMeasurementType
        Public ReadOnly Property UserMeasurementType As TormeVex.ManufacturerMeasurementTypes = TormeVex.ManufacturerMeasurementTypes.Imperial Implements WeltaRia.Data.IDataAccess.UserMeasurementType
        Public Property ConfiguratorImagesRelativePath As String = "" Implements WeltaRia.Data.IDataAccess.ConfiguratorImagesRelativePath
        Public Property DebugMode As Boolean Implements WeltaRia.Data.IDataAccess.DebugMode
        Public Property CreatingPKCache As Boolean Implements WeltaRia.Data.IDataAccess.CreatingPKCache
        ''' <summary>
        ''' CurrentBrandID, PKVersion and DataAccessSQLConnectionType keep their type defaults.
        ''' </summary>
        Public ReadOnly Property CurrentBrandID As Integer Implements WeltaRia.Data.IDataAccess.CurrentBrandID
        ''' <summary>
        ''' Each instance owns its own empty ProductGroups table.
        ''' </summary>
        Public ReadOnly Property ProductGroups As New Hashtable Implements WeltaRia.Data.IDataAccess.ProductGroups
        Public ReadOnly Property ConnectionString As String = "" Implements WeltaRia.Data.IDataAccess.ConnectionString
        Public ReadOnly Property PKVersion As Integer Implements WeltaRia.Data.IDataAccess.PKVersion
        Public ReadOnly Property PKPath As String = "" Implements WeltaRia.Data.IDataAccess.PKPath
        Public ReadOnly Property ConfiguratorPath As String = "" Implements WeltaRia.Data.IDataAccess.ConfiguratorPath
        Public ReadOnly Property WorkingPath As String = "" Implements WeltaRia.Data.IDataAccess.WorkingPath
        Public ReadOnly Property DataAccessSQLConnectionType As WeltaRia.Data.SQLConnectionType Implements WeltaRia.Data.IDataAccess.DataAccessSQLConnectionType

        ''' <summary>
        ''' The stained glass list comes back as a new empty list on each call.
        ''' </summary>
        Public Function GetStainedGlassList() As ArrayList Implements WeltaRia.Data.IDataAccess.GetStainedGlassList
            Return New ArrayList
        End Function

        ''' <summary>
        ''' Gives 0 for any type and leaves the ByRef argument as passed.
        ''' </summary>
        Public Function GetSGDimension(ByRef type As String) As Double Implements WeltaRia.Data.IDataAccess.GetSGDimension
            Return 0
        End Function

        ''' <summary>
        ''' Returns Nothing for any grille app ID and moniker, as the grille pattern getter below
        ''' does.
        ''' </summary>
        Public Function GetGrilleAppClass(ByVal GAI As Integer, ByVal monikeranddll As String) As Object Implements WeltaRia.Data.IDataAccess.GetGrilleAppClass
            Return Nothing
        End Function

        Public Function GetGrillePatternClass(ByVal GPI As Integer, ByVal monikeranddll As String) As Object Implements WeltaRia.Data.IDataAccess.GetGrillePatternClass
            Return Nothing
        End Function

        ''' <summary>
        ''' No PK library, call size list or parametric class is handed out; each of these returns
        ''' Nothing.
        ''' </summary>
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

        ''' <summary>
        ''' No common object, windowset list or transformation mappings are available; each returns
        ''' Nothing.
        ''' </summary>
        Public Function GetCommonObject() As Object Implements WeltaRia.Data.IDataAccess.GetCommonObject
            Return Nothing
        End Function

        Public Function GetAllWindowsets() As ArrayList Implements WeltaRia.Data.IDataAccess.GetAllWindowsets
            Return Nothing
        End Function

        Public Function GetTransformationMappings(ByVal SourceWSIDs As System.Collections.Generic.List(Of Integer)) As System.Collections.Generic.List(Of WeltaRia.Data.TransformationMapping) Implements WeltaRia.Data.IDataAccess.GetTransformationMappings
            Return Nothing
        End Function

        ''' <summary>
        ''' AppPath, like the other path properties, is an empty string.
        ''' </summary>
        Public ReadOnly Property AppPath As String = "" Implements WeltaRia.Data.IDataAccess.AppPath

        Public Function GetMullWindowGroupClass(ByVal WrapID As Integer) As Object Implements WeltaRia.Data.IDataAccess.GetMullWindowGroupClass
            Return Nothing
        End Function

        ''' <summary>
        ''' Ignores all three IDs and returns the MullWindowGroup field, which stays Nothing until a
        ''' test assigns it.
        ''' </summary>
        Public Function GetMullWindowGroup(ByVal WrapID As Integer, ByVal WID As Integer, ByVal WSID As Integer) As Object Implements WeltaRia.Data.IDataAccess.GetMullWindowGroup
            Return MullWindowGroup
        End Function

        ''' <summary>
        ''' Both pricing attribute overloads price everything at 0, with or without a price book.
        ''' </summary>
        Public Function LookupPricingAttr(ByVal PriceCode As String, ByVal PriceGroup As String, ByVal Attr1 As String, ByVal Attr2 As String) As Single Implements WeltaRia.Data.IDataAccess.LookupPricingAttr
            Return 0
        End Function

        Public Function LookupPricingAttr(ByVal PriceCode As String, ByVal PriceGroup As String, ByVal Attr1 As String, ByVal Attr2 As String, ByVal priceBook As Integer) As Single Implements WeltaRia.Data.IDataAccess.LookupPricingAttr
            Return 0
        End Function

        ''' <summary>
        ''' ReturnCode is ByRef but left as passed, and the price is 0.
        ''' </summary>
        Public Function LookupPricingDim(ByVal PriceCode As String, ByVal PriceGroup As String, ByVal Width As Single, ByVal Height As Single, ByRef ReturnCode As WeltaRia.Data.PricingReturnCodes, ByVal priceBook As Integer) As Single Implements WeltaRia.Data.IDataAccess.LookupPricingDim
            Return 0
        End Function

        ''' <summary>
        ''' The best-fit and limitation lookups here return an empty string for any size.
        ''' </summary>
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
        ''' The effective date is fixed to the current day when the instance is created.
        ''' </summary>
        Public ReadOnly Property EffectiveOrCurrentDate As Date = Date.Today Implements WeltaRia.Data.IDataAccess.EffectiveOrCurrentDate
        ''' <summary>
        ''' Every product group applies, and the client belongs to no client grouping.
        ''' </summary>
        Public Function ProductGroupApplies(ByVal productGroupID As Integer) As Boolean Implements WeltaRia.Data.IDataAccess.ProductGroupApplies
            Return True
        End Function
        Public Function IsClientInPKClientGrouping(ByVal groupID As Integer) As Boolean Implements WeltaRia.Data.IDataAccess.IsClientInPKClientGrouping
            Return False
        End Function
        Public Function LookupDimAttr(ByVal Code As String, ByVal Group As String, ByVal Width As Single, ByVal Height As Single, ByRef ReturnCode As WeltaRia.Data.PricingReturnCodes) As String Implements WeltaRia.Data.IDataAccess.LookupDimAttr
            Return ""
        End Function

        ''' <summary>The attribute rows the brand holds, keyed "group|Attr1|Attr2".</summary>
        Public ReadOnly Attributes As New Dictionary(Of String, String)

        ''' <summary>
        ''' The key joins Group, Attr1 and Attr2 with pipes, so Group "G", Attr1 "A" and Attr2 "B"
        ''' read Attributes("G|A|B"). Attr3 plays no part, and a missing key yields "" instead of
        ''' Nothing.
        ''' </summary>
        Public Function LookupAttribute(ByVal Attr1 As String, ByVal Attr2 As String, ByVal Attr3 As String, ByVal Group As String) As String Implements WeltaRia.Data.IDataAccess.LookupAttribute
            Dim value As String = Nothing
            Attributes.TryGetValue(Group & "|" & Attr1 & "|" & Attr2, value)
            Return If(value, "")
        End Function

        ''' <summary>
        ''' Every lead time code is worth 0.
        ''' </summary>
        Public Function GetLeadTimeCodeValue(ByVal LeadTimeCode As String) As Integer Implements WeltaRia.Data.IDataAccess.GetLeadTimeCodeValue
            Return 0
        End Function

        ''' <summary>
        ''' Returns a new empty dictionary on each call, so a caller adding to it does not affect
        ''' later calls.
        ''' </summary>
        Public Function LookupAttributesByAttr1And2(ByVal Attr1 As String, ByVal Attr2 As String, ByVal GroupID As Integer) As IDictionary(Of String, String) Implements WeltaRia.Data.IDataAccess.LookupAttributesByAttr1And2
            Return New Dictionary(Of String, String)
        End Function

        ''' <summary>
        ''' Translation returns its input unchanged: the key column value here, and the default
        ''' value in the overload below and in the standard message lookup.
        ''' </summary>
        Public Function TranslateMessage(ByVal keyColumnValue As String, ByVal translationTable As TranslationTables) As String Implements WeltaRia.Data.IDataAccess.TranslateMessage
            Return keyColumnValue
        End Function

        Public Function TranslateMessage(ByVal defaultValue As String, ByVal keyColumnValue As String, ByVal translationTable As TranslationTables, ByVal toTranslateColumnName As String) As String Implements WeltaRia.Data.IDataAccess.TranslateMessage
            Return defaultValue
        End Function

        Public Function GetStandardPKMessageTranslation(ByVal messageId As Integer, ByVal defaultValue As String) As String Implements WeltaRia.Data.IDataAccess.GetStandardPKMessageTranslation
            Return defaultValue
        End Function

        ''' <summary>
        ''' Gives a new empty offset list for any series, product type, shape or configuration.
        ''' </summary>
        Public Function GetDrawingOffsets(ByVal SeriesID As Integer, ByVal PType As ProductTypes, ByVal Shape As WindowTypes, ByVal BasePType As ProductTypes, ByVal PConf As ProductConfigurations) As DrawingOffsetList Implements WeltaRia.Data.IDataAccess.GetDrawingOffsets
            Return New DrawingOffsetList
        End Function

        ''' <summary>
        ''' Gives an empty preferences list for any set of brands.
        ''' </summary>
        Public Function GetPreferences(ByVal Brands As System.Collections.Generic.List(Of Integer)) As TormeVex.Preferences.clsPreferencesList Implements WeltaRia.Data.IDataAccess.GetPreferences
            Return New TormeVex.Preferences.clsPreferencesList
        End Function

        Public ReadOnly Property ConfiguratorImagesPath As String = "" Implements WeltaRia.Data.IDataAccess.ConfiguratorImagesPath
        ''' <summary>
        ''' ReportsCulture is Nothing until it is set.
        ''' </summary>
        Public Property ReportsCulture As System.Globalization.CultureInfo Implements WeltaRia.Data.IDataAccess.ReportsCulture

        ''' <summary>
        ''' The library, grille engine, window group standard object and windowset getters below
        ''' return Nothing, and token node IDs are 0.
        ''' </summary>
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
        ''' Dispose has nothing to release.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
        End Sub
    End Class

End Class
