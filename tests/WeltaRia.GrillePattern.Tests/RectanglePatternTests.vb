' These xUnit tests build a one-pane window in memory, load a grille pattern by its id through the
' class factory, and check the bars and counts its layout produces. LoadPattern does the setup in
' a fixed order: it builds the glass, window, grille engine and grille application, applies the
' application and then the pattern, adds the questions the pattern reads, initializes the pattern,
' and then re-answers the pane's counts. Each test then changes answers, the library or the
' geometry and calls ApplyLayout. The stub library and data access return Nothing, zero or empty
' values, so the results depend only on the geometry and the answers. Option Strict Off allows the
' late-bound calls made on patterns held as Object.
Option Strict Off

Imports System.Drawing
Imports System.IO
Imports WeltaRia
Imports WeltaRia.Grille
Imports Xunit

Public Class RectanglePatternTests

    ''' <summary>
    ''' Goes up four folders from the test assembly's base directory and into "bin", with
    ''' GetFullPath resolving the ".." parts. NewFactory passes this folder twice to Initialize.
    ''' </summary>
    Private Shared ReadOnly BuildOutput As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"))

    ''' <summary>The PK library the pattern runs in: no functions, over a data access with no data.</summary>
    Private Class TestLibrary
        Inherits AVSALibrary

        ''' <summary>
        ''' Returns Nothing for every function name, so any library function the pattern runs gives
        ''' no value.
        ''' </summary>
        Public Overrides Function RunFunction(ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object
            Return Nothing
        End Function

        ''' <summary>
        ''' Every class function call returns Nothing here. The two brand libraries further down
        ''' override only this method so that chosen custom conditions come back True.
        ''' </summary>
        Public Overrides Function RunPKLibraryClassFunction(ByVal LibraryID As Integer, ByVal ClassName As String, ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Every member answers with a neutral value: Nothing for object lookups, zero for prices and
    ''' ids, empty strings, or new empty collections. The translation methods hand back the text
    ''' they were given.
    ''' </summary>
    Private Class TestDataAccess
        Implements WeltaRia.Data.IDataAccess

        ''' <summary>
        ''' The backend and the user measurement types are the same Imperial value. The bar sizes
        ''' the tests use, such as 3/4 and 7/8, are inch fractions.
        ''' </summary>
        Public ReadOnly Property BackendMeasurementType As TormeVex.ManufacturerMeasurementTypes = TormeVex.ManufacturerMeasurementTypes.Imperial Implements WeltaRia.Data.IDataAccess.BackendMeasurementType
        Public ReadOnly Property UserMeasurementType As TormeVex.ManufacturerMeasurementTypes = TormeVex.ManufacturerMeasurementTypes.Imperial Implements WeltaRia.Data.IDataAccess.UserMeasurementType
        Public Property ConfiguratorImagesRelativePath As String = "" Implements WeltaRia.Data.IDataAccess.ConfiguratorImagesRelativePath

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

        Public Function GetMullWindowGroupClass(ByVal ID As Integer) As Object Implements WeltaRia.Data.IDataAccess.GetMullWindowGroupClass
            Return Nothing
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
        ''' Builds a new empty Hashtable on every read, so nothing a caller adds to it is kept.
        ''' </summary>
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

        ''' <summary>
        ''' Also returns a new empty list on each call rather than Nothing, so callers can enumerate
        ''' it.
        ''' </summary>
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
        Public ReadOnly Property EffectiveOrCurrentDate As Date = Date.Today Implements WeltaRia.Data.IDataAccess.EffectiveOrCurrentDate
        ''' <summary>
        ''' Every product group applies, while IsClientInPKClientGrouping below puts the client in
        ''' no grouping.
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

        Public Function LookupAttribute(ByVal Attr1 As String, ByVal Attr2 As String, ByVal Attr3 As String, ByVal Group As String) As String Implements WeltaRia.Data.IDataAccess.LookupAttribute
            Return ""
        End Function

        Public Function GetLeadTimeCodeValue(ByVal LeadTimeCode As String) As Integer Implements WeltaRia.Data.IDataAccess.GetLeadTimeCodeValue
            Return 0
        End Function

        Public Function LookupAttributesByAttr1And2(ByVal Attr1 As String, ByVal Attr2 As String, ByVal GroupID As Integer) As System.Collections.Generic.IDictionary(Of String, String) Implements WeltaRia.Data.IDataAccess.LookupAttributesByAttr1And2
            Return New System.Collections.Generic.Dictionary(Of String, String)()
        End Function

        ''' <summary>
        ''' Returns the key itself, so messages stay in their untranslated form.
        ''' </summary>
        Public Function TranslateMessage(ByVal keyColumnValue As String, ByVal translationTable As WeltaRia.TranslationTables) As String Implements WeltaRia.Data.IDataAccess.TranslateMessage
            Return keyColumnValue
        End Function

        ''' <summary>
        ''' Returns the caller's default value unchanged. GetStandardPKMessageTranslation below does
        ''' the same.
        ''' </summary>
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

        ''' <summary>
        ''' Returns an empty offset list rather than Nothing, whatever the series, type, shape or
        ''' configuration.
        ''' </summary>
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

        ''' <summary>
        ''' Returns Nothing. LoadPattern creates its pattern through the class factory instead.
        ''' </summary>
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
        ''' There is nothing to release.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Builds and initializes a new factory on each call. LoadPattern and the grid filter test each
    ''' use their own instance.
    ''' </summary>
    Private Shared Function NewFactory() As TelvoTia
        Dim factory As New TelvoTia
        ' The arguments are positional. Besides the BuildOutput folder given twice, the "Company"
        ' name, the VBNET compiled type and the None cache log level, every argument is False,
        ' Nothing, -1 or empty.
        factory.Initialize(False, Nothing, BuildOutput, "Company", BuildOutput, Nothing, CompiledPKDLLTypes.VBNET, Nothing, Nothing,
                           -1, False, False, String.Empty, False, False, PKCacheLogLevels.None, False)
        Return factory
    End Function

    ''' <summary>
    ''' Gives the question and each of its answers the same backend and display name. When answers
    ''' are given, the first one becomes current and is marked answered.
    ''' </summary>
    Private Shared Function NewQuestion(name As String, type As QuestionTypes, ParamArray answers() As String) As Question
        Dim question As New Question With {.BackendName = name, .DisplayName = name, .QuestionType = type}
        For Each answer In answers
            question.Answers.Add(New Answer With {.BackendName = answer, .DisplayName = answer})
        Next
        ' For example, NewQuestion("Number Wide", PickList, "0", "1", "2", "3") starts answered
        ' "0". The numeric questions are built with no answers, so they have no current answer.
        If answers.Length > 0 Then question.SetCurrentAnswerAndAnsweredBy(question.Answers(0))
        Return question
    End Function

    ''' <summary>A one-pane window of the given daylight opening, with pattern n loaded through the class factory.</summary>
    Friend Shared Function LoadPattern(id As String, width As Single, height As Single, ParamArray otherQuestions() As String) As AGrillePattern
        ' The daylight opening and the overall glass size are set to the same width and height.
        Dim pane As New Glass With {.DOWidth = width, .DOHeight = height, .Width = width, .Height = height, .GlassShape = WindowTypes.Rectangle}
        ' The opening's sides as the glass parametric (WeltaRia.PKLibrary) lays them: left side, head, right side, sill.
        pane.DOSegments.AddLineSegment(0, 0, 0, height)
        ' Each segment starts where the previous one ends, so the outline closes back at the
        ' origin. For a 20 by 30 pane it runs (0,0), (0,30), (20,30), (20,0), (0,0).
        pane.DOSegments.AddLineSegment(0, height, width, height)
        pane.DOSegments.AddLineSegment(width, height, width, 0)
        pane.DOSegments.AddLineSegment(width, 0, 0, 0)
        ' Hands the finished pane to the overload below, which other callers can use with their
        ' own pane shapes.
        Return LoadPattern(id, pane, otherQuestions)
    End Function

    ''' <summary>A window of the one pane, with pattern n loaded through the class factory (and the pattern's other questions, "name=answer|other answers").</summary>
    Friend Shared Function LoadPattern(id As String, pane As Glass, ParamArray otherQuestions() As String) As AGrillePattern
        ' The window takes the pane's size. It gets an empty dimension list and a new windowset,
        ' so code that reads those finds objects; tests can add dimensions later.
        Dim window As New Window With {.Width = pane.Width, .Height = pane.Height, .Dimensions = New DimensionList, .ParentWindowset = New AWindowset}
        ' The pane is the window's only glass. The clone test checks that a copy still holds a
        ' GlassList and that its pattern reads the copy's list.
        window.glass = New GlassList
        window.glass.Add(pane)
        Dim engine As New clsGrilleEngine
        ' There is one engine step, pairing this window with its pane, and the engine is then
        ' attached to the window.
        engine.Steps.Add(New [Step](window, pane))
        window.GrilleEngine = engine
        ' A BarThickness of 0.75 is the bar width that the spacing checks rely on. For a 36 wide
        ' pane laid three lites wide, the daylight is (36 - 2 × 0.75) / 3 = 11.5, and the first
        ' bar's centre is 11.5 + 0.375 = 11.875.
        Dim app As New clsGrilleApp With {.BarThickness = 0.75F, .DisplayName = "Flat"}
        ' The only Bar Size answer is 3/4". The light speed test later swaps in a 7/8" answer.
        app.Questions.Add(NewQuestion("Bar Size", QuestionTypes.PickList, "3/4"""))
        ' The factory creates the pattern by the "grillepattern" kind and the id. If it returns
        ' Nothing, CType yields Nothing and the next line throws a NullReferenceException; any
        ' other type makes CType throw an InvalidCastException.
        Dim pattern = CType(NewFactory().GetObject("grillepattern", id, "", 0), AGrillePattern)
        pattern.DisplayName = "Two By Two"
        ' The library and data access are attached before the pattern is applied. The window is
        ' given the same two objects, so the pattern and the window share them.
        pattern.LibraryObject = New TestLibrary With {.DataAccess = New TestDataAccess}
        pattern.DataAccess = pattern.LibraryObject.DataAccess
        window.DataAccess = pattern.DataAccess
        window.LibraryObject = pattern.LibraryObject
        ' As the data load applies a window's grille preferences (WeltaRia.Data's ApplyGrillePreferences).
        engine.ApplyGrilleAppToWindow(window, app)
        ' The pattern is applied after the application, and only then are its questions added and
        ' Initialize called.
        engine.ApplyGrillePatternToWindow(window, pattern)
        ' Each list's first answer becomes current. The pattern therefore starts with Custom
        ' division, 0 wide and 0 high, No for bars through, True for equal spacing and Rectangle
        ' bars.
        pattern.Questions.Add(NewQuestion("Grille Division Type", QuestionTypes.PickList, "Custom", "Typical", "Custom Specify", "None", "Typical Perimeter"))
        pattern.Questions.Add(NewQuestion("Number Wide", QuestionTypes.PickList, "0", "1", "2", "3"))
        pattern.Questions.Add(NewQuestion("Number High", QuestionTypes.PickList, "0", "1", "2", "3"))
        For Each name In {"Bring Vertical Bars Through", "Bring Horizontal Bars Through"}
            pattern.Questions.Add(NewQuestion(name, QuestionTypes.YesNo, "No", "Yes", "Custom Aligned"))
        Next
        pattern.Questions.Add(NewQuestion("Equal Spacing", QuestionTypes.YesNo, "True", "False"))
        For Each name In {"Vertical Bar Type", "Horizontal Bar Type"}
            pattern.Questions.Add(NewQuestion(name, QuestionTypes.PickList, "Rectangle"))
        Next
        ' These numeric questions have no answers, so none of them is answered at the start.
        For Each name In {"Grille Bar Spacing", "Checkrail Bar Number", "Number of Lites", "Number of Rectangle Lites", "Number of Radius Lites", "Standard Number Wide", "Standard Number High", "Standard Number of Lites"}
            pattern.Questions.Add(NewQuestion(name, QuestionTypes.Numeric))
        Next
        pattern.Questions.Add(NewQuestion("Standard", QuestionTypes.YesNo, "No", "Yes"))
        pattern.Questions.Add(NewQuestion("Custom Specify Type", QuestionTypes.PickList, "Daylight Opening", "Outside to Outside", "Hub(s) Width", "CL Coordinates from Glass", "CL Coordinates from OS Unit"))
        pattern.Questions.Add(NewQuestion("Custom Specify Direction", QuestionTypes.PickList, "Left to Right, Bottom to Top"))
        ' Adds ten questions, Vertical Specify 1 to 5 and Horizontal Specify 1 to 5.
        For i = 1 To 5
            pattern.Questions.Add(NewQuestion("Vertical Specify " & i, QuestionTypes.Numeric))
            pattern.Questions.Add(NewQuestion("Horizontal Specify " & i, QuestionTypes.Numeric))
        Next
        For Each other In otherQuestions
            ' Each entry must contain "="; otherwise Split(...)(1) throws an
            ' IndexOutOfRangeException. The text before the first "=" is the name, and the text
            ' after it is split on "|" into answers. For example, "Hub Type=None|Open Hub" gives
            ' answers None and Open Hub, with None current.
            pattern.Questions.Add(NewQuestion(other.Split("="c)(0), QuestionTypes.PickList, other.Split("="c)(1).Split("|"c)))
        Next
        ' Runs only once every question, the library and the data access are in place. Tests that
        ' swap in another library call Initialize again.
        pattern.Initialize()
        ' The wizard answers each pane's counts with the answers the pattern picked for them.
        For Each name In {"Number Wide", "Number High"}
            ' Re-answers each count on the pane with its own current answer, which marks it as
            ' answered without changing its value.
            pane.Questions(name).SetCurrentAnswerAndAnsweredBy(pane.Questions(name).CurrentAnswer)
        Next
        Return pattern
    End Function

    <Fact>
    Public Sub LaysOutOneBarEachWayThroughTheMiddleOfEachGlassSize()
        ' Two sizes guard against a layout tied to one size. At 20 by 30 the horizontal bar lies
        ' at y 15 from x 0 to 20, and the vertical bar lies at x 10.
        For Each size In {New SizeF(20, 30), New SizeF(36, 48)}
            Dim pattern = LoadPattern("1325", size.Width, size.Height)
            pattern.ApplyLayout()

            ' Checks by full type name that the factory built the type this id maps to.
            Assert.Equal("WeltaRia.GrillePattern.GP1325", pattern.GetType().FullName)
            Assert.Equal(2, pattern.GrilleBars.Count)
            ' A bar counts as horizontal when its start and end Y differ by under 0.001. Single
            ' throws if no bar, or more than one, matches.
            Dim horizontal = pattern.GrilleBars.Single(Function(b) Math.Abs(b.DrawStartY - b.DrawEndY) < 0.001)
            Dim vertical = pattern.GrilleBars.Single(Function(b) Math.Abs(b.DrawStartX - b.DrawEndX) < 0.001)
            ' The precision of 3 compares the values to three decimal places.
            Assert.Equal(size.Height / 2, horizontal.DrawStartY, 3)
            Assert.Equal({0.0F, size.Width}, {horizontal.DrawStartX, horizontal.DrawEndX})
            Assert.Equal(size.Width / 2, vertical.DrawStartX, 3)
            ' Each bar is cut to the opening as an outline and a mesh of triangles over its corners.
            For Each bar In pattern.GrilleBars
                Assert.NotEmpty(bar.GrilleBarSegments)
                ' A shape of n positions gives n - 2 triangles of three indices each; for example,
                ' 6 positions give 12 indices.
                Assert.Equal((bar.Positions.Count - 2) * 3, bar.TriangleIndices.Count)
            Next
        Next
    End Sub

    <Fact>
    Public Sub LaysOutTheGrilleOfAWindowsCopyAsTheDataAccessCachesIt()
        Dim window As AWindow = LoadPattern("1325", 20, 30).window
        ' The copy is made with the source window's own data access.
        Dim copy = window.Clone(False, window.DataAccess)

        copy.Grillepattern.ApplyLayout()

        Assert.IsType(Of GlassList)(copy.glass)
        ' Same checks that the copy's pattern holds the copy's glass list itself, not a list equal
        ' to it.
        Assert.Same(copy.glass, copy.Grillepattern.glass)
        Assert.Equal(2, copy.Grillepattern.GrilleBars.Count)
    End Sub

    <Fact>
    Public Sub TheGridFilterCountsTheLitesOfTheBarsThePatternLaysOut()
        Dim pattern = LoadPattern("1325", 20, 30)
        pattern.ApplyLayout()
        ' The factory builds the filter from the "pklibrary" kind, id "1008" and the class name.
        ' DirectCast throws an InvalidCastException if it returns another type.
        Dim filter = DirectCast(NewFactory().GetObject("pklibrary", "1008", "GrilleAppQuestionFiltering_Grids", 0), WeltaRia.PKLibrary.GrilleAppQuestionFiltering_Grids)
        ' The three counts start at 0 and are filled by reference.
        Dim total, rectangles, shapes As Integer

        ' As WeltaRia.GrillePattern.CS's pricing asks it: the unit's total, rectangle (A) and shaped (B) lites.
        filter.GetABLiteCountInformation(DirectCast(pattern.window, Window), total, rectangles, shapes)

        ' One bar each way through the middle: four rectangle lites.
        Assert.Equal({4, 4, 0}, {total, rectangles, shapes})
    End Sub

    <Fact>
    Public Sub OffsetsALightSpeedGrilleByItsBarSize()
        ' Held as Object, so the joinery methods and their results are reached late bound under
        ' Option Strict Off.
        Dim pattern As Object = LoadPattern("1325", 20, 30)
        Dim window As AWindow = pattern.window
        Dim app As AGrilleApp = pattern.Grilleapp
        ' With GAI at 20, the joinery takes the light speed division. Setting it to 1 further down
        ' gives the None division.
        app.GAI = 20
        Dim joinery As Object = pattern.GetJoineryTypeClassForPattern()
        pattern.SetJoineryTypeForPattern(window, window.glass(0), joinery)
        ' Both offsets are -7/16, that is -0.4375, for the 3/4" bar. The 7/8" bar gives -5/16,
        ' which is 1/8 higher, the same as the difference between the two bar sizes.
        Assert.Equal(-7 / 16.0F, CSng(joinery.LightSpeedHeightOffset))
        Assert.Equal(-7 / 16.0F, CSng(joinery.LightSpeedWidthOffset))
        Assert.Equal("GrilleAppLightSpeed", joinery.DivisionType.ToString())

        ' The new answer is not one of the question's answers; only its backend name is set.
        app.Questions("Bar Size").SetCurrentAnswerAndAnsweredBy(New Answer With {.BackendName = "7/8"""})
        ' Runs again on the same joinery object, so its offsets are overwritten rather than a new
        ' object being built.
        pattern.SetJoineryTypeForPattern(window, window.glass(0), joinery)
        Assert.Equal(-5 / 16.0F, CSng(joinery.LightSpeedHeightOffset))

        ' Another grille application keeps the standard division.
        app.GAI = 1
        pattern.SetJoineryTypeForPattern(window, window.glass(0), joinery)
        Assert.Equal("None", joinery.DivisionType.ToString())
    End Sub

    <Fact>
    Public Sub SpacesTwoBarsEachWayForEqualDaylightsAndCountsTheNineLitesTheyMake()
        Dim pattern = LoadPattern("1325", 36, 48)
        For Each name In {"Number Wide", "Number High"}
            Dim question = pattern.glass(0).Questions(name)
            ' The clone keeps the answer from before the change, and QuestionChangeLogic receives
            ' it as the previous state.
            Dim original = question.Clone()
            ' An answer of "3" asks for three lites each way, which the assertions below meet with
            ' two bars each way.
            question.SetCurrentAnswerAndAnsweredBy(question.Answers("3"))
            pattern.QuestionChangeLogic(question, original)
        Next
        pattern.ApplyLayout()

        ' Three daylights each way between bars of 3/4: (36 - 1.5) / 3 = 11.5 wide, (48 - 1.5) / 3 = 15.5 high.
        Assert.Equal({11.875F, 24.125F}, pattern.GrilleBars.Where(Function(b) Math.Abs(b.DrawStartX - b.DrawEndX) < 0.001).Select(Function(b) CSng(Math.Round(b.DrawStartX, 3))).OrderBy(Function(x) x))
        ' High: 15.5 + 0.375 = 15.875 and 2 × 15.5 + 0.75 + 0.375 = 32.125.
        Assert.Equal({15.875F, 32.125F}, pattern.GrilleBars.Where(Function(b) Math.Abs(b.DrawStartY - b.DrawEndY) < 0.001).Select(Function(b) CSng(Math.Round(b.DrawStartY, 3))).OrderBy(Function(y) y))
        ' The lite count the brand's pricing reads: three by three (it counted the answers plus one each way, 16).
        Assert.Equal(9.0F, pattern.glass(0).Questions("Number of Lites").CurrentFloatValue)
        ' Both the total lite count and the rectangle lite count are checked, as Single values.
        Assert.Equal(9.0F, pattern.glass(0).Questions("Number of Rectangle Lites").CurrentFloatValue)
    End Sub

    <Fact>
    Public Sub LaysTheCountTheWizardPicks()
        Dim pattern = LoadPattern("1325", 36, 48)
        Dim numberWide = pattern.glass(0).Questions("Number Wide")

        ' As the grille wizard (WeltaRia.Grille) answers a pattern's pick list on a pane, then lays the pattern out again.
        pattern.TrackQuestionChange(numberWide, numberWide.Answers("3"))
        pattern.ApplyLayout()

        ' Only bars whose X ends differ by under 0.001 are counted, that is the vertical ones.
        Assert.Equal(2, pattern.GrilleBars.Cast(Of GrilleBar).Count(Function(b) Math.Abs(b.DrawStartX - b.DrawEndX) < 0.001))

        ' And as the configurator answers it (WeltaRia.BusinessLogic's answer applier, WeltaRia.Client's first unanswered), recording who answered.
        pattern.TrackQuestionChange(numberWide, numberWide.Answers("1"), TormeVex.AnsweredBy.User)
        pattern.ApplyLayout()

        Assert.Equal(0, pattern.GrilleBars.Cast(Of GrilleBar).Count(Function(b) Math.Abs(b.DrawStartX - b.DrawEndX) < 0.001))
        Assert.Equal(TormeVex.AnsweredBy.User, numberWide.AnsweredBy)
    End Sub

    ''' <summary>A brand's library whose custom conditions (WeltaRia.UI's CustomCondition) hold for a vinyl double hung.</summary>
    Private Class VinylDoubleHungLibrary
        Inherits TestLibrary

        Public Overrides Function RunPKLibraryClassFunction(ByVal LibraryID As Integer, ByVal ClassName As String, ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object
            ' Returns True only when the function is "CustomCondition" and its first parameter is
            ' "IsDoubleHung" or "IsVinyl". Because AndAlso short-circuits, Parameters(0) is read
            ' only for that function name; every other call returns False.
            Return FunctionName = "CustomCondition" AndAlso {"IsDoubleHung", "IsVinyl"}.Contains(CStr(Parameters(0)))
        End Function
    End Class

    <Fact>
    Public Sub TheStandardDivisionTakesTheDefaultLitesOfTheProductAndGlassSize()
        ' Uses a 24 by 30 pane, which falls inside the table ranges given below.
        Dim pattern = LoadPattern("1301", 24, 30)
        ' Replaces the library after LoadPattern has already initialized the pattern. The window
        ' gets the same library, so both run the same conditions.
        pattern.LibraryObject = New VinylDoubleHungLibrary With {.DataAccess = pattern.DataAccess}
        pattern.window.LibraryObject = pattern.LibraryObject
        ' Initialized again over the brand's library, as the data load initializes a pattern over the window's library.
        pattern.Initialize()
        Dim division = pattern.glass(0).Questions("Grille Division Type")
        ' As the grille wizard answers the pane's division with the standard one.
        pattern.TrackQuestionChange(division, division.Answers("Typical"))
        pattern.ApplyLayout()

        ' GP1301's vinyl double hung table: 3 wide up to a 31 7/16 wide glass, 3 high from 27 1/4 to 30 1/4 high.
        Assert.Equal({"3", "3"}, {"Number Wide", "Number High"}.Select(Function(name) pattern.glass(0).Questions(name).CurrentAnswer.BackendName))
        ' Three lites each way take two bars each way, four in all.
        Assert.Equal(4, pattern.GrilleBars.Count)
    End Sub

    ''' <summary>A brand's library whose custom conditions hold for an exterior door.</summary>
    Private Class ExteriorDoorLibrary
        Inherits TestLibrary

        Public Overrides Function RunPKLibraryClassFunction(ByVal LibraryID As Integer, ByVal ClassName As String, ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object
            ' Only the "IsExteriorDoor" condition holds; every other call returns False.
            Return FunctionName = "CustomCondition" AndAlso CStr(Parameters(0)) = "IsExteriorDoor"
        End Function
    End Class

    <Fact>
    Public Sub AColonialDoorPanelThatNamesNoLiteCountsKeepsTheStandardCounts()
        Dim pattern = LoadPattern("1301", 24, 30)
        pattern.LibraryObject = New ExteriorDoorLibrary With {.DataAccess = pattern.DataAccess}
        pattern.window.LibraryObject = pattern.LibraryObject
        ' A fiberglass door whose panel style reads "COLONIAL" with no "3W4H" after it.
        Dim unit As New QuestionGroup With {.BackendName = "Unit"}
        ' The unit group holds Fiberglass as the sash material and Colonial as the panel style.
        ' The style's help description is set to the upper-case text the pattern reads.
        unit.Questions.Add(NewQuestion("Sash Material", QuestionTypes.PickList, "Fiberglass"))
        unit.Questions.Add(NewQuestion("Panel Style", QuestionTypes.PickList, "Colonial"))
        unit.Questions("Panel Style").CurrentAnswer.HelpDescription = "COLONIAL"
        ' The group is added to the window before Initialize, so the pattern sees it when it
        ' initializes.
        pattern.window.QuestionGroups.Add(unit)
        pattern.Initialize()
        Dim division = pattern.glass(0).Questions("Grille Division Type")
        pattern.TrackQuestionChange(division, division.Answers("Typical"))
        pattern.ApplyLayout()

        ' The standard division leaves both counts at "0", so no lite counts come from the panel
        ' style.
        Assert.Equal({"0", "0"}, {"Number Wide", "Number High"}.Select(Function(name) pattern.glass(0).Questions(name).CurrentAnswer.BackendName))
    End Sub

    <Fact>
    Public Sub LaysNoBarsOverAGlassOfNegativeSize()
        Dim pattern = LoadPattern("1325", 20, 30)
        ' Only the daylight width is negative; the pane's Width stays 20.
        pattern.glass(0).DOWidth = -1
        pattern.ApplyLayout()
        Assert.Empty(pattern.GrilleBars)
    End Sub

    <Fact>
    Public Sub TheStandardCountsComeFromTheSashOfThePaneAndANameIsNoCount()
        ' The window's first sash holds the pane (and a screen of its own), the second is another sash with grilles: the
        ' first sash's standard counts are the pane's (the screen's search had dropped the find, and the last sash's stood).
        Dim pattern As Object = LoadPattern("1325", 20, 30)
        Dim window As AWindow = pattern.window
        ' Builds two sashes in order. The first has "2" as its current wide answer (with "None"
        ' also offered) and the second has "1"; both have "3" high. Each is added to the window's
        ' sub units inside the lambda. ToList runs the lambda once now, which adds the sashes and
        ' allows indexing by position.
        Dim sashes = {"2", "1"}.Select(Function(count)
                                           Dim sash As New Window With {.SubUnitType = SubUnitTypes.Sash, .glass = New GlassList}
                                           Dim group As New QuestionGroup
                                           group.Questions.Add(NewQuestion("Standard Grille Number Wide", QuestionTypes.Dropdown, count, "None"))
                                           group.Questions.Add(NewQuestion("Standard Grille Number High", QuestionTypes.Dropdown, "3"))
                                           sash.QuestionGroups.Add(group)
                                           window.SubUnits.Add(sash)
                                           Return sash
                                       End Function).ToList()
        ' Only the first sash holds the pane. It also gets a screen sub unit with an empty glass
        ' list.
        sashes(0).glass.Add(window.glass(0))
        sashes(0).SubUnits.Add(New Window With {.SubUnitType = SubUnitTypes.Screen, .glass = New GlassList})

        Dim standard As Object = pattern.GetStandardPatternProperties(window.glass(0))
        ' The expected 2 is the first sash's wide answer, not the second sash's 1.
        Assert.Equal({2, 3}, {CInt(standard.NumberWide), CInt(standard.NumberHigh)})
        Assert.True(standard.UseStandardPattern)

        ' An answer that names no count is no standard (it was read as 0 wide).
        Dim wide = sashes(0).QuestionGroups.FindQuestion("Standard Grille Number Wide")
        ' Switching the wide answer to "None" leaves a value that names no count, so the standard
        ' pattern no longer applies.
        wide.SetCurrentAnswerAndAnsweredBy(wide.Answers("None"))
        Assert.False(pattern.GetStandardPatternProperties(window.glass(0)).UseStandardPattern)
    End Sub

End Class
