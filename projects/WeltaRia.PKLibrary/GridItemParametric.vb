''' <summary>
''' Holds one cell of a grid layout as a container. It stores its row, column and the hold-width,
''' hold-height and fill-child flags, and raises a change notification on each set. The grid layout
''' passed to the constructor becomes ParentParametric. ParentGridLayout casts it back, and
''' GetCombinedParametric passes it to GetIntersectionObject. When a child recalculates, the base
''' handling runs first and GridItemRecalculated is then raised with this item as the sender, so
''' listeners see the state after the base has processed the change. The setters only store and
''' notify; they do not reposition anything themselves.
''' </summary>
Public Class GridItemParametric
    Inherits ContainerParametric

    Public Event GridItemRecalculated(ByVal sender As Object, ByVal e As EventArgs)


#Region "Fields"
    Private iRow As Integer = 0
    Private iColumn As Integer = 0

    Private bHoldWidth As Boolean = False
    Private bHoldHeight As Boolean = False
    Private bFillChild As Boolean = False

#End Region


#Region "Constructors"
    Public Sub New(ByVal SourceParentGridLayout As GridLayoutParametric)
        MyBase.New()
        ParentParametric = SourceParentGridLayout
    End Sub

#End Region

#Region "Properties"
    Public Property Row As Integer
        Get
            Return iRow
        End Get
        Set(ByVal value As Integer)
            iRow = value
            OnPropertyChanged("Row")
        End Set
    End Property
    Public Property Column As Integer
        Get
            Return iColumn
        End Get
        Set(ByVal value As Integer)
            iColumn = value
            OnPropertyChanged("Column")
        End Set
    End Property

    Public Property HoldWidth As Boolean
        Get
            Return bHoldWidth
        End Get
        Set(ByVal value As Boolean)
            bHoldWidth = value
            OnPropertyChanged("HoldWidth")
        End Set
    End Property
    Public Property HoldHeight As Boolean
        Get
            Return bHoldHeight
        End Get
        Set(ByVal value As Boolean)
            bHoldHeight = value
            OnPropertyChanged("HoldHeight")
        End Set
    End Property

    Public Property FillChild As Boolean
        Get
            Return bFillChild
        End Get
        Set(ByVal value As Boolean)
            bFillChild = value
            OnPropertyChanged("FillChild")
        End Set
    End Property

    Public ReadOnly Property ParentGridLayout As GridLayoutParametric
        Get
            Return CType(ParentParametric, GridLayoutParametric)
        End Get
    End Property
#End Region

#Region "Functions"
    Public Function GetCombinedParametric() As AAdvacnedDrawingParametric
        Return GetIntersectionObject(ParentGridLayout)
    End Function

#End Region

#Region "Helper Object"
    Public Overrides ReadOnly Property ContainerType() As ContainerParametricTypes
        Get
            Return ContainerParametricTypes.GridItem
        End Get
    End Property

    Protected Overrides Sub OnChildRecalculated(sender As Object, e As AAdvacnedDrawingParametric.RecalculatedEventArgs)
        MyBase.OnChildRecalculated(sender, e)

        RaiseEvent GridItemRecalculated(Me, New EventArgs)
    End Sub
#End Region

End Class
