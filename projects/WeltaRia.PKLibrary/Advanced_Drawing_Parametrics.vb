' Provides concrete drawing parametrics built on the abstract parametric base. A special
' configuration hands recalculation to a callback and draws a list of child parametrics along with
' itself. A container wraps one child and re-raises its recalculation, and a general shape can be
' initialised from a window, a windowset, another parametric or another general shape. Frame, sash
' and slab shapes specialise the general shape by the Type they report, and the frame can also
' draw an optional inside component. Each class pairs a typed CopyFromExisting, which calls the
' base version first, with a Clone that copies into a fresh instance; the copies are shallow, so
' child lists, child items, dictionaries and inside components end up shared.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Drawing

Public Class SpecialConfigurationParametric
    Inherits AAdvacnedDrawingParametric

#Region " Events and Sub Classes "

    ''' <summary>
    ''' This is a parameterless callback, so the recalculation source and direction are not passed
    ''' to it.
    ''' </summary>
    Public Delegate Sub RecalculationRequired()

    ''' <summary>
    ''' Convenience function as many special items that commonly occur are standard, this allows for easy assignment 
    ''' of standard special types.  It should be noted, however, that the assignment of these types will not 
    '''assign specific values, such as overall length, or number of sides, adding specificity to standard specials
    ''' will require additional assignment.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum StandardSpecialTypes
        NotSpecified
        CrossBuck
        CircleInsert
        ThreeBottomTwoTop
        ClippedCorners
        Special
    End Enum

#End Region

#Region " Properties "

    ''' <summary>
    ''' Recalculate invokes this in place of any base recalculation; when it is Nothing, Recalculate
    ''' does nothing at all.
    ''' </summary>
    Private oRecalculationRequiredHandler As RecalculationRequired = Nothing
    Public Property RecalculationRequiredHandler() As RecalculationRequired
        Get
            Return oRecalculationRequiredHandler
        End Get
        Set(ByVal value As RecalculationRequired)
            oRecalculationRequiredHandler = value
            Me.OnPropertyChanged("RecalculationRequiredHandler")
        End Set
    End Property

    ''' <summary>
    ''' CopyFromExisting shares this dictionary by reference, so entries added through a copy are
    ''' seen by the source and the reverse.
    ''' </summary>
    Private oCustomProperties As New Dictionary(Of String, Object)
    Public Property CustomProperties() As Dictionary(Of String, Object)
        Get
            Return oCustomProperties
        End Get
        Set(ByVal value As Dictionary(Of String, Object))
            oCustomProperties = value
            Me.OnPropertyChanged("CustomProperties")
        End Set
    End Property

    ''' <summary>
    ''' These children are drawn after this parametric. CopyFromExisting shares this list by
    ''' reference, so adding or removing a child through a copy changes the source too.
    ''' </summary>
    Private oChildParametrics As New List(Of AAdvacnedDrawingParametric)
    Public Property ChildParametrics() As List(Of AAdvacnedDrawingParametric)
        Get
            Return oChildParametrics
        End Get
        Set(ByVal value As List(Of AAdvacnedDrawingParametric))
            oChildParametrics = value
            Me.OnPropertyChanged("ChildParametrics")
        End Set
    End Property

    ''' <summary>
    ''' This is overridable; this class itself always reports Special.
    ''' </summary>
    Public Overridable ReadOnly Property StandardSpecialPanelType() As StandardSpecialTypes
        Get
            Return StandardSpecialTypes.Special
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' All three arguments are ignored and the base Recalculate is not called; the only effect is
    ''' running the handler, if one is set.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        If Not IsNothing(Me.RecalculationRequiredHandler) Then
            Me.RecalculationRequiredHandler.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' This parametric's own layers come first, then each child's in list order. The same oALLayers
    ''' reference is passed to every call, so any change one call makes to it is visible to the
    ''' next.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Dim ALReturn As New System.Collections.ArrayList
        ALReturn.AddRange(MyBase.DrawMeLayers(oALLayers))
        For Each ChildParametric As AAdvacnedDrawingParametric In Me.ChildParametrics
            ALReturn.AddRange(ChildParametric.DrawMeLayers(oALLayers))
        Next
        Return ALReturn
    End Function

    ''' <summary>
    ''' Lays out this shape, then its children in a column to its right. Example with X=0, Y=100,
    ''' width 40 and children of height 20 and 30: the clone is drawn at (0,100) and X becomes 45.
    ''' The first child is placed at Y=75 and the second at Y=40, provided each child's breakout
    ''' returns X and Y as it found them. X then returns to 0, while Y stays at 40 for the caller.
    ''' </summary>
    Public Overrides Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double, ByVal DrawReporting As Boolean, ByVal ReportingSettings As StandardDimensionReportingLocations) As System.Collections.ArrayList
        Dim ALReturn As New System.Collections.ArrayList
        Dim NewClone As New SpecialConfigurationParametric
        NewClone.CopyFromExisting(Me)
        ' A fresh list replaces the one CopyFromExisting shared. Clearing it instead would empty
        ' this object's real children, and keeping it would draw the children once here and again
        ' in the loop below.
        NewClone.oChildParametrics = New List(Of AAdvacnedDrawingParametric)
        ' Moves the clone so its start point lands on the current breakout location.
        NewClone.Translate(New PointD(NewClone.StartX, NewClone.StartY), New PointD(XLocation, YLocation))
        ALReturn.AddRange(NewClone.DrawMeLayers(Nothing))
        XLocation += NewClone.Width + 5
        For Each ChildParametric As AAdvacnedDrawingParametric In Me.ChildParametrics
            YLocation -= ChildParametric.Height + 5
            ALReturn.AddRange(ChildParametric.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
        Next
        ' Only X is restored; Y keeps the total drop taken by the children.
        XLocation -= NewClone.Width + 5
        Return ALReturn
    End Function

    ''' <summary>
    ''' This is a shallow copy: the handler, dictionary and list are assigned by reference. The
    ''' fields are written directly, so no change notifications fire for them.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As SpecialConfigurationParametric)
        MyBase.CopyFromExisting(SourceObject)
        Me.oRecalculationRequiredHandler = SourceObject.oRecalculationRequiredHandler
        Me.oCustomProperties = SourceObject.oCustomProperties
        Me.oChildParametrics = SourceObject.oChildParametrics
    End Sub

    Public Overloads Function Clone() As SpecialConfigurationParametric
        Dim NewClone As New SpecialConfigurationParametric

        NewClone.CopyFromExisting(Me)

        Return NewClone
    End Function

#End Region

End Class

''' <summary>
''' Wraps a single child parametric and draws itself, the child or both according to two flags. It
''' turns the child's Recalculated event into its own ChildRecalculated.
''' </summary>
Public Class ContainerParametric
    Inherits AContainerParametric

#Region " Private Members "

    ''' <summary>
    ''' Because the field is WithEvents and has the Handles clause below, assigning a new child
    ''' moves the Recalculated subscription to it automatically.
    ''' </summary>
    Private WithEvents oChildItem As AAdvacnedDrawingParametric = Nothing

#End Region

#Region " Events "

    Public Event ChildRecalculated(ByVal sender As Object, ByVal e As System.EventArgs)

#End Region


#Region " Constructors "
    Public Sub New()
        MyBase.new()
    End Sub
#End Region

#Region " IDisposeable Methods "

    ''' <summary>
    ''' The child is treated as owned and is disposed with the container. ChildRecalculatedEvent is
    ''' the backing delegate VB generates for the event, so setting it to Nothing detaches every
    ''' subscriber.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        If Not Me.oChildItem Is Nothing Then
            Me.oChildItem.Dispose()
            Me.oChildItem = Nothing
        End If
        'Remove all the event handlers for us..
        Me.ChildRecalculatedEvent = Nothing
    End Sub
#End Region

#Region " Properties "

    Public Property ChildItem() As AAdvacnedDrawingParametric
        Get
            Return Me.oChildItem
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            ' Each assigned child is pointed back at this container through ParentParametric; the
            ' previously assigned child is not touched.
            Me.oChildItem = value
            If Me.oChildItem IsNot Nothing Then
                Me.oChildItem.ParentParametric = Me
            End If
            Me.OnPropertyChanged("ChildItem")
        End Set
    End Property

    Private bDrawContainer As Boolean = True
    Public Property DrawContainer() As Boolean
        Get
            Return bDrawContainer
        End Get
        Set(ByVal value As Boolean)
            bDrawContainer = value
            Me.OnPropertyChanged("DrawContainer")
        End Set
    End Property

    Private bDrawChild As Boolean = True
    Public Property DrawChild() As Boolean
        Get
            Return bDrawChild
        End Get
        Set(ByVal value As Boolean)
            bDrawChild = value
            Me.OnPropertyChanged("DrawChild")
        End Set
    End Property

    Private bIsChildAnchored As Boolean = True
    Public Property IsChildAnchored() As Boolean
        Get
            Return bIsChildAnchored
        End Get
        Set(ByVal value As Boolean)
            bIsChildAnchored = value
            Me.OnPropertyChanged("IsChildAnchored")
        End Set
    End Property

    ''' <summary>
    ''' Forwards a plain EventArgs with this container as sender, so subscribers do not receive the
    ''' child's recalculation details.
    ''' </summary>
    Protected Overridable Sub OnChildRecalculated(ByVal sender As Object, ByVal e As AAdvacnedDrawingParametric.RecalculatedEventArgs) Handles oChildItem.Recalculated
        RaiseEvent ChildRecalculated(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Returns Boolean True boxed as Object, the same answer the container base gives.
    ''' </summary>
    Public Overrides ReadOnly Property IsContainerParametric() As Object
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property ContainerType() As ContainerParametricTypes
        Get
            Return ContainerParametricTypes.GenericContainer
        End Get
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' The container's own layers come first when DrawContainer is set. The child is added only
    ''' when DrawChild is set, a child exists and the child reports itself valid for drawing. With
    ''' both flags off, the result is an empty list.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Dim ALReturn As New System.Collections.ArrayList
        If Me.DrawContainer Then
            ALReturn.AddRange(MyBase.DrawMeLayers(oALLayers))
        End If
        If Me.DrawChild AndAlso Not IsNothing(Me.ChildItem) AndAlso Me.ChildItem.ValidForDrawing() Then
            ALReturn.AddRange(Me.ChildItem.DrawMeLayers(oALLayers))
        End If
        Return ALReturn
    End Function

    ''' <summary>
    ''' The child object is shared, not copied. Because it is assigned through the ChildItem
    ''' property, the child's ParentParametric is repointed at this copy while the source still
    ''' holds the same child.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As ContainerParametric)

        'Copy Base Class Properties.
        MyBase.CopyFromExisting(SourceObject)
        'Copy new class variables and objects.
        Me.ChildItem = SourceObject.ChildItem
        Me.DrawContainer = SourceObject.DrawContainer
        Me.DrawChild = SourceObject.DrawChild
        Me.IsChildAnchored = SourceObject.IsChildAnchored
    End Sub
    Public Overloads Function Clone() As ContainerParametric
        Dim NewObject As New ContainerParametric
        NewObject.CopyFromExisting(Me)
        Return NewObject
    End Function
#End Region

End Class

''' <summary>
''' A generic shaped parametric whose constructors copy geometry from windows, windowsets or other
''' parametrics. Every other constructor chains to the parameterless one, so the standard
''' calculation specifications are always installed before any property is copied.
''' </summary>
Public Class GeneralShapeParametric
    Inherits AAdvacnedDrawingParametric

#Region " Constructors "
    Public Sub New()
        'Ensure that the calculation specifications are properly set for general shape types
        Me.CalculationSpecifications = New StandardCalculationSpecifications(Me)
    End Sub
    ''' <summary>
    ''' Position, facing and size are copied directly. Head length, short side and radius are read
    ''' from the window's reserved frame dimensions only when those exist; otherwise they keep the
    ''' values set before this point.
    ''' </summary>
    Public Sub New(ByVal SourceWindow As WeltaRia.AWindow)
        Me.New()
        'Assign basic props
        Me.StartX = SourceWindow.StartX
        Me.StartY = SourceWindow.StartY
        Me.Facing = SourceWindow.Facing
        Me.Width = SourceWindow.Width
        Me.Height = SourceWindow.Height
        ' The enum conversion maps WindowType to ExtendedShapes by underlying value.
        Me.Shape = CType(SourceWindow.WindowType, ExtendedShapes)
        ' Each reserved name is built for the window's type and looked up twice, once to test for
        ' Nothing and once to read Value.
        If Not IsNothing(SourceWindow.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SourceWindow.WindowType, WeltaRia.Dimension.ReservedDimensionTypes.FrameHead))) Then
            Me.HeadLength = SourceWindow.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SourceWindow.WindowType, WeltaRia.Dimension.ReservedDimensionTypes.FrameHead)).Value
        End If
        If Not IsNothing(SourceWindow.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SourceWindow.WindowType, WeltaRia.Dimension.ReservedDimensionTypes.FrameShortSide))) Then
            Me.ShortSide = SourceWindow.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SourceWindow.WindowType, WeltaRia.Dimension.ReservedDimensionTypes.FrameShortSide)).Value
        End If
        If Not IsNothing(SourceWindow.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SourceWindow.WindowType, WeltaRia.Dimension.ReservedDimensionTypes.FrameRadius))) Then
            Me.Radius = SourceWindow.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SourceWindow.WindowType, WeltaRia.Dimension.ReservedDimensionTypes.FrameRadius)).Value
        End If
    End Sub
    ''' <summary>
    ''' LoadFromTipToTipDimensions selects the tip-to-tip dimensions, but only when SharedLibrary
    ''' determines a tip-to-tip type for this windowset. Otherwise the windowset's own position,
    ''' size and overall frame dimensions are used.
    ''' </summary>
    Public Sub New(ByVal SourceWindowset As WeltaRia.AWindowset, ByVal LoadFromTipToTipDimensions As Boolean)
        Me.New()
        'Assign Basic Props
        If LoadFromTipToTipDimensions AndAlso SharedLibrary.GetTipToTipType(SourceWindowset) <> Dimension.ReservedDimensionTypes.UnDetermined Then
            Me.StartX = SourceWindowset.Dimensions.GetDimensionValue(Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SharedLibrary.GetTipToTipType(SourceWindowset), Dimension.ReservedDimensionTypes.TipToTipStartX))
            Me.StartY = SourceWindowset.Dimensions.GetDimensionValue(Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SharedLibrary.GetTipToTipType(SourceWindowset), Dimension.ReservedDimensionTypes.TipToTipStartY))
            Me.Width = SourceWindowset.Dimensions.GetDimensionValue(Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SharedLibrary.GetTipToTipType(SourceWindowset), Dimension.ReservedDimensionTypes.TipToTipWidth))
            Me.Height = SourceWindowset.Dimensions.GetDimensionValue(Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SharedLibrary.GetTipToTipType(SourceWindowset), Dimension.ReservedDimensionTypes.TipToTipHeight))
            Me.Facing = SourceWindowset.Facing
            Me.Shape = CType(SourceWindowset.Shape, ExtendedShapes)
            Me.ShortSide = SourceWindowset.Dimensions.GetDimensionValue(Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SharedLibrary.GetTipToTipType(SourceWindowset), Dimension.ReservedDimensionTypes.TipToTipFrameShortSide), Me.ShortSide)
            Me.HeadLength = SourceWindowset.Dimensions.GetDimensionValue(Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SharedLibrary.GetTipToTipType(SourceWindowset), Dimension.ReservedDimensionTypes.TipToTipFrameHead), Me.HeadLength)
            Me.Radius = SourceWindowset.Dimensions.GetDimensionValue(Dimension.ReservedDimensionNames.ApplyReservedDimensionName(SharedLibrary.GetTipToTipType(SourceWindowset), Dimension.ReservedDimensionTypes.TipToTipFrameRadius), Me.Radius)
        Else
            ' This path mirrors the window constructor, but the overall frame dimension names are
            ' not qualified by a window type.
            Me.StartX = SourceWindowset.StartX
            Me.StartY = SourceWindowset.StartY
            Me.Facing = SourceWindowset.Facing
            Me.Width = SourceWindowset.Width
            Me.Height = SourceWindowset.Height
            Me.Shape = CType(SourceWindowset.Shape, ExtendedShapes)
            If Not IsNothing(SourceWindowset.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(WeltaRia.Dimension.ReservedDimensionTypes.OverallFrameHead))) Then
                Me.HeadLength = SourceWindowset.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(WeltaRia.Dimension.ReservedDimensionTypes.OverallFrameHead)).Value
            End If
            If Not IsNothing(SourceWindowset.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(WeltaRia.Dimension.ReservedDimensionTypes.OverallFrameShortSide))) Then
                Me.ShortSide = SourceWindowset.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(WeltaRia.Dimension.ReservedDimensionTypes.OverallFrameShortSide)).Value
            End If
            If Not IsNothing(SourceWindowset.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(WeltaRia.Dimension.ReservedDimensionTypes.OverallFrameRadius))) Then
                Me.Radius = SourceWindowset.Dimensions.Item(WeltaRia.Dimension.ReservedDimensionNames.ApplyReservedDimensionName(WeltaRia.Dimension.ReservedDimensionTypes.OverallFrameRadius)).Value
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies every basic property through the interface; Components is assigned as is, with no
    ''' copy made here.
    ''' </summary>
    Public Sub New(ByVal SourceADP As IAdvancedDrawingParametric)
        Me.New()
        'Basic Props
        Me.StartX = SourceADP.StartX
        Me.StartY = SourceADP.StartY
        Me.Facing = SourceADP.Facing
        Me.Width = SourceADP.Width
        Me.Height = SourceADP.Height
        Me.HeadLength = SourceADP.HeadLength
        Me.ShortSide = SourceADP.ShortSide
        Me.Radius = SourceADP.Radius
        Me.Shape = SourceADP.Shape
        Me.Components = SourceADP.Components
    End Sub
    Public Sub New(ByVal SourceGeneralShape As GeneralShapeParametric)
        ' The DirectCast to the interface selects the interface constructor instead of this same
        ' overload. FillStyle is then added, and Components is assigned a second time.
        Me.New(DirectCast(SourceGeneralShape, IAdvancedDrawingParametric))

        Me.FillStyle = SourceGeneralShape.FillStyle
        Me.Components = SourceGeneralShape.Components
    End Sub
#End Region

#Region " Properties "
    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.GeneralShape
        End Get
    End Property
#End Region

#Region " IDrawMe Methods "

    ''' <summary>
    ''' Unlike the special configuration breakout, XLocation and YLocation are left unchanged, so
    ''' the caller decides where the next item goes.
    ''' </summary>
    Public Overrides Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double, ByVal DrawReporting As Boolean, ByVal ReportingSettings As StandardDimensionReportingLocations) As System.Collections.ArrayList
        Dim NewClone As New GeneralShapeParametric
        NewClone.CopyFromExisting(Me)
        NewClone.Translate(New PointD(NewClone.StartX, NewClone.StartY), New PointD(XLocation, YLocation))
        Return NewClone.DrawMeLayers(Nothing)
    End Function

#End Region


#Region " Methods "

    ''' <summary>
    ''' A plain general shape acts as its own inside and outside component: reading returns this
    ''' instance, and assigning copies the value's properties into it.
    ''' </summary>
    Public Overridable Property InsideComponent() As GeneralShapeParametric
        Get
            Return Me
        End Get
        Set(ByVal value As GeneralShapeParametric)
            Me.CopyFromExisting(value)
        End Set
    End Property

    Public Overridable Property OutsideComponent() As GeneralShapeParametric
        Get
            Return Me
        End Get
        Set(ByVal value As GeneralShapeParametric)
            Me.CopyFromExisting(value)
        End Set
    End Property

    ''' <summary>
    ''' Only forwards to the base copy; the frame, sash and slab overloads reach it through MyBase
    ''' because it is the most specific match.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As GeneralShapeParametric)
        MyBase.CopyFromExisting(SourceObject)
    End Sub

    Public Overloads Function Clone() As GeneralShapeParametric
        Dim NewClone As New GeneralShapeParametric

        NewClone.CopyFromExisting(Me)

        Return NewClone
    End Function

#End Region

End Class
''' <summary>
''' A general shape with an optional inside component. That component is drawn after the frame and
''' is returned by InsideComponent in place of the frame itself.
''' </summary>
Public Class StandardFrameParametric
    Inherits GeneralShapeParametric

#Region " Constructors "
    Public Sub New()
        MyBase.new()
    End Sub
    Public Sub New(ByVal SourceWindow As WeltaRia.AWindow)
        MyBase.new(SourceWindow)
    End Sub
#End Region

#Region " Private Members "
    ''' <summary>
    ''' This is Nothing by default. It is set through InsideFrameComponent, through InsideComponent
    ''' when one is already present, or by CopyFromExisting.
    ''' </summary>
    Private oInsideFrameComponent As GeneralShapeParametric
#End Region

#Region " IDrawme Methods "
    Public Overrides Function ValidForDrawing() As Boolean
        Return MyBase.ValidForDrawing()
    End Function
    ''' <summary>
    ''' The inside component is drawn with Nothing rather than oALLayers, and its layers follow the
    ''' frame's in the returned list.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Dim ALReturn As System.Collections.ArrayList = MyBase.DrawMeLayers(oALLayers)

        If Not IsNothing(oInsideFrameComponent) AndAlso oInsideFrameComponent.ValidForDrawing Then
            ALReturn.AddRange(oInsideFrameComponent.DrawMeLayers(Nothing))
        End If

        Return ALReturn
    End Function
#End Region

#Region " Properties "
    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.StandardFrame
        End Get
    End Property
    ''' <summary>
    ''' Falls back to the frame itself when no inside component is set, matching the general shape's
    ''' behaviour.
    ''' </summary>
    Public Overrides Property InsideComponent() As GeneralShapeParametric
        Get
            If Not IsNothing(oInsideFrameComponent) Then
                Return oInsideFrameComponent
            Else
                Return Me
            End If
        End Get
        Set(ByVal value As GeneralShapeParametric)
            ' An existing inside component is replaced, but none is created when it is absent;
            ' use InsideFrameComponent for that. Otherwise the value's properties are copied
            ' into this frame.
            If Not IsNothing(oInsideFrameComponent) Then
                ' Replacing the component here raises no change notification, unlike the
                ' InsideFrameComponent setter.
                oInsideFrameComponent = value
            Else
                MyBase.CopyFromExisting(value)
            End If
        End Set
    End Property
    Public Property InsideFrameComponent() As GeneralShapeParametric
        Get
            Return oInsideFrameComponent
        End Get
        Set(ByVal value As GeneralShapeParametric)
            oInsideFrameComponent = value
            Me.OnPropertyChanged("InsideFrameComponent")
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' The inside component is shared by reference, so a clone and its source draw the same inside
    ''' object.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As StandardFrameParametric)
        MyBase.CopyFromExisting(SourceObject)
        Me.InsideFrameComponent = SourceObject.InsideFrameComponent
    End Sub
    Public Overloads Function Clone() As StandardFrameParametric
        Dim NewClone As New StandardFrameParametric

        NewClone.CopyFromExisting(Me)

        Return NewClone
    End Function
#End Region

End Class

''' <summary>
''' Differs from the general shape only in the Type it reports; its ValidForDrawing and DrawMeLayers
''' overrides just defer to the base.
''' </summary>
Public Class StandardSashParametric
    Inherits GeneralShapeParametric

#Region " Constructors "
    Public Sub New()
        MyBase.new()
    End Sub
    Public Sub New(ByVal SourceWindow As WeltaRia.AWindow)
        MyBase.new(SourceWindow)
    End Sub
#End Region

#Region " IDrawme Methods "
    Public Overrides Function ValidForDrawing() As Boolean
        Return MyBase.ValidForDrawing()
    End Function
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Return MyBase.DrawMeLayers(oALLayers)
    End Function
#End Region

#Region " Properties "
    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.StandardSash
        End Get
    End Property
#End Region

#Region " Methods "
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As StandardSashParametric)
        MyBase.CopyFromExisting(SourceObject)
    End Sub
    Public Overloads Function Clone() As StandardSashParametric
        Dim NewClone As New StandardSashParametric

        NewClone.CopyFromExisting(Me)

        Return NewClone
    End Function
#End Region

End Class
''' <summary>
''' Like the sash, only the reported Type differs from the general shape.
''' </summary>
Public Class StandardSlabParametric
    Inherits GeneralShapeParametric

#Region " Constructors "
    Public Sub New()
        MyBase.new()
    End Sub
    Public Sub New(ByVal SourceWindow As WeltaRia.AWindow)
        MyBase.new(SourceWindow)
    End Sub
#End Region

#Region " IDrawme Methods "
    Public Overrides Function ValidForDrawing() As Boolean
        Return MyBase.ValidForDrawing()
    End Function
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Return MyBase.DrawMeLayers(oALLayers)
    End Function
#End Region

#Region " Properties "
    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.StandardSlab
        End Get
    End Property
#End Region

#Region " Methods "
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As StandardSlabParametric)
        MyBase.CopyFromExisting(SourceObject)
    End Sub
    Public Overloads Function Clone() As StandardSlabParametric
        Dim NewClone As New StandardSlabParametric

        NewClone.CopyFromExisting(Me)

        Return NewClone
    End Function
#End Region

End Class
