' Finds the grille settings that best fit a window by trying progressively less specific
' combinations of five identifying values: series, product type, base product type, shape and
' product configuration. GenerateOrderedList builds 32 copies of the current instance, each
' keeping a different subset of those values and leaving the rest at the Blank constants.
' GetMatchedTypicalGrilleSettings walks those copies from most to least specific and returns the
' first source entry whose key one of them matches. Every property setter raises PropertyChanged.
Imports System.ComponentModel
Imports TormeVex
Imports System.Runtime.CompilerServices
Imports ZALDETIA.WindowLibrary
Imports ZALDETIA.RenderControl
Imports System.Drawing

Public Class TemplateOrderingHelper
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The Blank constants are the values that mean "unassigned" for each field. Nothing on an enum
    ''' constant is that enum's zero value. Fields start at these values, and
    ''' GenerateHelperByGeneralAssignment leaves any field it does not copy at them.
    ''' </summary>
    Public Const BlankSeries As Integer = 0
    Public Const BlankProductType As ProductTypes = Nothing

    Public Const BlankShape As WindowTypes = Nothing

    Public Const BlankProductConfiguration As ProductConfigurations = Nothing

#Region "Constructors"

    ''' <summary>
    ''' Leaves all five fields at their Blank defaults, which GenerateHelperByGeneralAssignment
    ''' depends on when it builds partial helpers.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The parameters come in the order series, product type, base product type, shape,
    ''' configuration, which differs from the order GetTemplateComboID receives them in Matches.
    ''' </summary>
    Public Sub New(ByVal NewSeriesID As Integer, ByVal NewProductType As ProductTypes, ByVal NewBaseProductType As ProductTypes, ByVal NewShape As WindowTypes, ByVal NewProductConfiguration As ProductConfigurations)
        Me.New()
        SeriesID = NewSeriesID
        ProductType = NewProductType
        BaseProductType = NewBaseProductType
        Shape = NewShape
        ProductConfiguration = NewProductConfiguration
    End Sub

    ''' <summary>
    ''' Copies the window's five identifying values; the window's WindowType becomes Shape.
    ''' </summary>
    Public Sub New(ByVal SourceWindow As AWindow)
        Me.New()
        SeriesID = SourceWindow.SeriesID
        ProductType = SourceWindow.ProductType
        BaseProductType = SourceWindow.BaseProductType
        Shape = SourceWindow.WindowType

        ProductConfiguration = SourceWindow.ProductConfiguration


    End Sub

#End Region

    ''' <summary>
    ''' Returns the inner dictionary of the first SourceList entry matched by the most specific
    ''' helper, or Nothing. SourceList keys are compared as strings through Matches(String), so they
    ''' must be built the same way GetTemplateComboID builds them.
    ''' </summary>
    Public Function GetMatchedTypicalGrilleSettings(SourceList As Dictionary(Of String, Dictionary(Of GrillePatternStandardProperties, SortedDictionary(Of Single, Object)))) As Dictionary(Of GrillePatternStandardProperties, SortedDictionary(Of Single, Object))

        Dim oRet As New SortedDictionary(Of Single, Object)
        Dim myHelpers = GenerateOrderedList()
        Dim myCandidates As New List(Of String)

        ' Helpers form the outer loop, so specificity outranks dictionary order. If SourceList
        ' holds both an all-five key and a series-only key for this window, helper 0 finds the
        ' all-five key first, whatever position it has in the dictionary.
        For helperindex = 0 To myHelpers.Count - 1
            For Each kvp In SourceList
                If myHelpers(helperindex).Matches(kvp.Key) Then
                    Return kvp.Value
                End If
            Next
        Next

        ' Reached when no helper matches any key, including when SourceList is empty.
        Return Nothing

    End Function

    ''' <summary>
    ''' Produces every one of the 2^5 subsets of the five fields, ordered by how many fields are
    ''' kept: 1 with all five, then 5 with four, 10 with three, 10 with two, 5 with one and 1 with
    ''' none. Inserting or reordering lines changes which template wins in
    ''' GetMatchedTypicalGrilleSettings.
    ''' </summary>
    Public Function GenerateOrderedList() As List(Of TemplateOrderingHelper)

        Dim OutputList As New List(Of TemplateOrderingHelper)
        OutputList.Add(GenerateHelperByGeneralAssignment(True, True, True, True, True))
        ' Four-field tier: drops configuration first, then shape, base product type, product type
        ' and finally series, so series is kept the longest.
        OutputList.Add(GenerateHelperByGeneralAssignment(True, True, True, True, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, True, True, False, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, True, False, True, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, False, True, True, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, True, True, True, True))
        ' Three-field tier; within each tier, helpers that keep series come before those that do
        ' not.
        OutputList.Add(GenerateHelperByGeneralAssignment(True, True, True, False, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, True, False, True, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, True, False, False, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, False, True, True, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, False, True, False, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, False, False, True, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, True, True, True, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, True, True, False, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, True, False, True, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, False, True, True, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, True, False, False, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, False, True, False, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, False, False, True, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(True, False, False, False, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, True, True, False, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, True, False, True, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, True, False, False, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, False, True, True, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, False, True, False, True))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, False, False, True, True))
        ' Single-field tier, in the order series, product type, base product type, shape,
        ' configuration.
        OutputList.Add(GenerateHelperByGeneralAssignment(True, False, False, False, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, True, False, False, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, False, True, False, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, False, False, True, False))
        OutputList.Add(GenerateHelperByGeneralAssignment(False, False, False, False, True))
        ' All-blank helper, the final fallback; it matches only a key built from the Blank values.
        OutputList.Add(GenerateHelperByGeneralAssignment(False, False, False, False, False))
        Return OutputList

    End Function

    ''' <summary>
    ''' Builds this helper's combo ID with GetTemplateComboID and compares it to TemplateComboID
    ''' using an ordinary String equality test.
    ''' </summary>
    Public Function Matches(TemplateComboID As String) As Boolean
        Return GetTemplateComboID(SeriesID, ProductType, Shape, BaseProductType, ProductConfiguration) = TemplateComboID
    End Function


    ''' <summary>
    ''' Requires all five fields to be exactly equal and stops at the first mismatch. A Blank field
    ''' is not a wildcard here: it matches only a Blank value in SourceLimitationValue.
    ''' </summary>
    Public Function Matches(SourceLimitationValue As LimitationValue) As Boolean
        If SeriesID <> SourceLimitationValue.SeriesID Then
            Return False
        ElseIf ProductType <> SourceLimitationValue.ProductType Then
            Return False
        ElseIf BaseProductType <> SourceLimitationValue.BaseProductType Then
            Return False
        ElseIf Shape <> SourceLimitationValue.Shape Then
            Return False
        ElseIf ProductConfiguration <> SourceLimitationValue.ProductConfiguration Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns a new helper that copies only the flagged fields from this instance; the others keep
    ''' the new object's Blank defaults. For example, flags (True, False, False, False, False) on
    ''' series 7 give a helper with SeriesID 7 and the other four fields blank.
    ''' </summary>
    Private Function GenerateHelperByGeneralAssignment(ByVal AssignSeries As Boolean, ByVal AssignProductType As Boolean, ByVal AssignBaseProductType As Boolean, ByVal AssignShape As Boolean, ByVal AssignProductConfiguration As Boolean) As TemplateOrderingHelper
        Dim OutputHelper As New TemplateOrderingHelper
        If AssignSeries Then OutputHelper.SeriesID = SeriesID
        If AssignProductType Then OutputHelper.ProductType = ProductType
        If AssignBaseProductType Then OutputHelper.BaseProductType = BaseProductType
        If AssignShape Then OutputHelper.Shape = Shape
        If AssignProductConfiguration Then OutputHelper.ProductConfiguration = ProductConfiguration
        Return OutputHelper
    End Function

    ''' <summary>
    ''' Starts at BlankSeries, which is 0.
    ''' </summary>
    Private iSeriesID As Integer = BlankSeries
    ''' <value>Series ID as Integer: default is <see cref="BlankSeries"></see>
    ''' <para>Primary ElementID: 84, Access Value ID: 9044, Parent ElementID: Nothing, Access Value ManagerType: SeriesManager</para>
    ''' </value>

    Public Property SeriesID() As Integer
        Get
            Return iSeriesID
        End Get
        Set(ByVal value As Integer)
            iSeriesID = value
            OnPropertyChanged("SeriesID")
        End Set
    End Property

    Private oProductType As ProductTypes = BlankProductType
    ''' <value>ProductType as ProductTypes (Renovation, Remodel, etc): default is <see cref="BlankProductType"></see>
    ''' <para>Primary ElementID: 2544908, Access Value ID: 21011994, Parent ElementID: 84, Access Value ManagerType: SeriesManager</para>
    ''' </value>
    Public Property ProductType() As ProductTypes
        Get
            Return oProductType
        End Get
        Set(ByVal value As ProductTypes)
            oProductType = value
            OnPropertyChanged("ProductType")
        End Set
    End Property

    Private oBaseProductType As ProductTypes = BlankProductType
    ''' <value>BaseProductType as ProductTypes (Renovation, Remodel, etc): default is <see cref="BlankProductType"></see>
    ''' </value>
    Public Property BaseProductType() As ProductTypes
        Get
            Return oBaseProductType
        End Get
        Set(ByVal value As ProductTypes)
            oBaseProductType = value
            OnPropertyChanged("BaseProductType")
        End Set
    End Property

    Private oShape As WindowTypes = BlankShape
    ''' <value>Shape as WindowTypes (Arch, D-Shape, etc): default is <see cref="BlankShape"></see>
    ''' <para>Primary ElementID: 2544909, Access Value ID: 21022011, Parent ElementID: 2544908, Access Value ManagerType: SeriesManager</para>
    ''' </value>
    Public Property Shape() As WindowTypes
        Get
            Return oShape
        End Get
        Set(ByVal value As WindowTypes)
            oShape = value
            OnPropertyChanged("Shape")
        End Set
    End Property

    Private oProductConfiguration As ProductConfigurations = BlankProductConfiguration
    ''' <value>ProductConfiguration as ProductConfigurations (Primary, Secondary, etc): default is <see cref="BlankProductConfiguration"></see>
    ''' <para>Primary ElementID: 2555437, Access Value ID: 21042011, Parent ElementID: 2544909, Access Value ManagerType: SeriesManager</para>
    ''' </value>
    Public Property ProductConfiguration() As ProductConfigurations
        Get
            Return oProductConfiguration
        End Get
        Set(ByVal value As ProductConfigurations)
            oProductConfiguration = value
            OnPropertyChanged("ProductConfiguration")
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Called by every setter, including when the new value equals the old one, so listeners may
    ''' receive events that carry no actual change.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
End Class
