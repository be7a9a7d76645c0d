Option Explicit On

Imports WeltaRia.Drawing

Public Class ClippedCornersConfigurationParametric
    Inherits WeltaRia.PKLibrary.SpecialConfigurationParametric

#Region " Enumeration"

    ''' <summary>
    ''' Values are stored as the underlying integers, so renumbering members changes how saved or
    ''' compared types are read.
    ''' </summary>
    Public Enum ClippedCornersTypes
        NotSpecified = 0
        Rectangular = 1
        Radius = 2
        Scalloped = 3
        Custom = 4
    End Enum

#End Region

#Region " Private Fields"

    ''' <summary>
    ''' Until a type is chosen, Recalculate builds no corner shape and the corners are copied from
    ''' an empty template.
    ''' </summary>
    Private oClippedCornersType As ClippedCornersTypes = ClippedCornersTypes.NotSpecified
    Private oInsidePanel As AAdvacnedDrawingParametric = Nothing
    Private oTopLeftCorner As AAdvacnedDrawingParametric = Nothing
    Private oTopRightCorner As AAdvacnedDrawingParametric = Nothing
    Private oBottomLeftCorner As AAdvacnedDrawingParametric = Nothing
    Private oBottomRightCorner As AAdvacnedDrawingParametric = Nothing
    ''' <summary>
    ''' All four corners are copied from this one template on every recalculation, so it must stay
    ''' set up for the bottom left corner at StartX, StartY.
    ''' </summary>
    Private oCornerTemplate As New GeneralShapeParametric
    Private dCornerWidth As Double = 0
    Private dCornerHeight As Double = 0
    Private dCornerRadius As Double = 0

#End Region

#Region " Constructors"

    Public Sub New()

        MyBase.New()

        'calculations taylored to the corner shape
        CalculationSpecifications = New ClippedCornerConfigurationCalculationSpecifications(Me)

    End Sub

#End Region

#Region " Public Methods"

    ''' <summary>
    ''' The base is disposed first, then each child. Clearing a child goes through its property
    ''' setter, so a PropertyChanged notification is raised for it during disposal.
    ''' </summary>
    Public Overrides Sub Dispose()

        MyBase.Dispose()

        If Not IsNothing(InsidePanel) Then
            InsidePanel.Dispose()
            InsidePanel = Nothing
        End If

        If Not IsNothing(TopLeftCorner) Then
            TopLeftCorner.Dispose()
            TopLeftCorner = Nothing
        End If

        If Not IsNothing(TopRightCorner) Then
            TopRightCorner.Dispose()
            TopRightCorner = Nothing
        End If

        If Not IsNothing(BottomLeftCorner) Then
            BottomLeftCorner.Dispose()
            BottomLeftCorner = Nothing
        End If

        If Not IsNothing(BottomRightCorner) Then
            BottomRightCorner.Dispose()
            BottomRightCorner = Nothing
        End If

        If Not IsNothing(oCornerTemplate) Then
            oCornerTemplate.Dispose()
            oCornerTemplate = Nothing
        End If

    End Sub

#End Region

#Region " Public Properties"

    ''' <summary>
    ''' Any assignment, even of the same type, zeroes all three corner dimensions. Each reset raises
    ''' its own change before ClippedCornersType does, so a new type always starts by asking for
    ''' defaults.
    ''' </summary>
    Public Property ClippedCornersType() As ClippedCornersTypes
        Get
            Return oClippedCornersType
        End Get
        Set(ByVal Value As ClippedCornersTypes)
            oClippedCornersType = Value

            'reset the corner dimensions
            CornerWidth = 0
            CornerHeight = 0
            CornerRadius = 0

            OnPropertyChanged("ClippedCornersType")
        End Set
    End Property

    Public Property InsidePanel() As AAdvacnedDrawingParametric
        Get
            Return oInsidePanel
        End Get
        Set(ByVal Value As AAdvacnedDrawingParametric)
            oInsidePanel = Value

            OnPropertyChanged("InsidePanel")
        End Set
    End Property

    Public Property TopLeftCorner() As AAdvacnedDrawingParametric
        Get
            Return oTopLeftCorner
        End Get
        Set(ByVal Value As AAdvacnedDrawingParametric)
            oTopLeftCorner = Value

            OnPropertyChanged("TopLeftCorner")
        End Set
    End Property

    Public Property TopRightCorner() As AAdvacnedDrawingParametric
        Get
            Return oTopRightCorner
        End Get
        Set(ByVal Value As AAdvacnedDrawingParametric)
            oTopRightCorner = Value

            OnPropertyChanged("TopRightCorner")
        End Set
    End Property

    Public Property BottomLeftCorner() As AAdvacnedDrawingParametric
        Get
            Return oBottomLeftCorner
        End Get
        Set(ByVal Value As AAdvacnedDrawingParametric)
            oBottomLeftCorner = Value

            OnPropertyChanged("BottomLeftCorner")
        End Set
    End Property

    Public Property BottomRightCorner() As AAdvacnedDrawingParametric
        Get
            Return oBottomRightCorner
        End Get
        Set(ByVal Value As AAdvacnedDrawingParametric)
            oBottomRightCorner = Value

            OnPropertyChanged("BottomRightCorner")
        End Set
    End Property

    Public Property CornerWidth() As Double
        Get
            Return dCornerWidth
        End Get
        Set(ByVal Value As Double)
            dCornerWidth = Value

            OnPropertyChanged("CornerWidth")
        End Set
    End Property

    Public Property CornerHeight() As Double
        Get
            Return dCornerHeight
        End Get
        Set(ByVal Value As Double)
            dCornerHeight = Value

            OnPropertyChanged("CornerHeight")
        End Set
    End Property

    Public Property CornerRadius() As Double
        Get
            Return dCornerRadius
        End Get
        Set(ByVal Value As Double)
            dCornerRadius = Value

            OnPropertyChanged("CornerRadius")
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base property with the typed version. Reading it throws InvalidCastException if
    ''' the base holds any other specification type.
    ''' </summary>
    Public Shadows Property CalculationSpecifications() As ClippedCornerConfigurationCalculationSpecifications
        Get
            Return CType(MyBase.CalculationSpecifications, ClippedCornerConfigurationCalculationSpecifications)
        End Get
        Set(ByVal Value As ClippedCornerConfigurationCalculationSpecifications)
            MyBase.CalculationSpecifications = Value
        End Set
    End Property

#End Region

#Region " Public Methods"

    ''' <summary>
    ''' Runs the base recalculation before copying from the parent, then rebuilds the template, the
    ''' four corners, the inside panel and the child list, in that order.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As PKLibrary.AAdvacnedDrawingParametric, ByVal LastRecalculationSource As PKLibrary.AAdvacnedDrawingParametric, ByVal RecalculationDirection As PKLibrary.RecalculationDirections)
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'copy from existing any child and associate ADPs so that they are properly related to this one
        CopyFromExisting(ParentParametric)

        Dim lstMissingMeasurementNames As List(Of String)
        Dim arMissingMeasurementTypes() As ExtendedMeasurementTypes

        ' Each case first asks handlers for missing dimensions and only then reads them again,
        ' because a handler may fill them in during the request.
        Select Case ClippedCornersType
            Case Is = ClippedCornersTypes.Rectangular

                'check to make sure that we have all NECESSARY Measurements 
                'if not let's try to get defaults
                If CornerWidth <= 0 Or CornerHeight <= 0 Then

                    'clear Array
                    ReDim arMissingMeasurementTypes(-1)

                    ' Only names are reported; the type array is always passed empty.
                    lstMissingMeasurementNames = New List(Of String)

                    If CornerWidth <= 0 Then
                        lstMissingMeasurementNames.Add("CornerWidth")
                    End If

                    If CornerHeight <= 0 Then
                        lstMissingMeasurementNames.Add("CornerHeight")
                    End If

                    OnDefaultPropertyRequested(arMissingMeasurementTypes, lstMissingMeasurementNames.ToArray)

                End If

                'update the corner template

                oCornerTemplate.StartX = Me.StartX
                oCornerTemplate.StartY = Me.StartY

                ' The fallback uses an eighth of the shorter side for both dimensions, e.g. 800 x
                ' 400 gives a 50 x 50 cut. It only shapes the template and leaves the corner
                ' properties at zero.
                If CornerWidth > 0 And CornerHeight > 0 Then
                    oCornerTemplate.Width = CornerWidth
                    oCornerTemplate.Height = CornerHeight

                ElseIf Me.Width > Me.Height Then
                    oCornerTemplate.Width = Me.Height / 8
                    oCornerTemplate.Height = Me.Height / 8

                Else
                    oCornerTemplate.Width = Me.Width / 8
                    oCornerTemplate.Height = Me.Width / 8
                End If

                oCornerTemplate.Shape = ExtendedShapes.Rectangle

                oCornerTemplate.Recalculate()

            Case Is = ClippedCornersTypes.Radius

                'check to make sure that we have all NECESSARY Measurements 
                'if not let's try to get defaults
                If CornerWidth <= 0 Or CornerHeight <= 0 Or CornerRadius <= 0 Then

                    'clear Array
                    ReDim arMissingMeasurementTypes(-1)

                    lstMissingMeasurementNames = New List(Of String)

                    If CornerWidth <= 0 Then
                        lstMissingMeasurementNames.Add("CornerWidth")
                    End If

                    If CornerHeight <= 0 Then
                        lstMissingMeasurementNames.Add("CornerHeight")
                    End If

                    If CornerRadius <= 0 Then
                        lstMissingMeasurementNames.Add("CornerRadius")
                    End If

                    OnDefaultPropertyRequested(arMissingMeasurementTypes, lstMissingMeasurementNames.ToArray)

                End If

                'update the corner template

                oCornerTemplate.StartX = Me.StartX
                oCornerTemplate.StartY = Me.StartY

                ' A radius cut needs all three values; if any one is missing, all three fall back
                ' to an eighth of the shorter side, e.g. 400 x 600 gives 50.
                If CornerWidth > 0 And CornerHeight > 0 And CornerRadius > 0 Then
                    oCornerTemplate.Width = CornerWidth
                    oCornerTemplate.Height = CornerHeight
                    oCornerTemplate.Radius = CornerRadius

                ElseIf Me.Width > Me.Height Then
                    oCornerTemplate.Width = Me.Height / 8
                    oCornerTemplate.Height = Me.Height / 8
                    oCornerTemplate.Radius = Me.Height / 8

                Else
                    oCornerTemplate.Width = Me.Width / 8
                    oCornerTemplate.Height = Me.Width / 8
                    oCornerTemplate.Radius = Me.Width / 8
                End If

                oCornerTemplate.Facing = FacingTypes.Out
                oCornerTemplate.Shape = ExtendedShapes.QuarterRound

                oCornerTemplate.Recalculate()

            Case Is = ClippedCornersTypes.Scalloped

                'check to make sure that we have all NECESSARY Measurements 
                'if not let's try to get defaults
                If CornerWidth <= 0 Or CornerHeight <= 0 Or CornerRadius <= 0 Then

                    'clear Array
                    ReDim arMissingMeasurementTypes(-1)

                    lstMissingMeasurementNames = New List(Of String)

                    If CornerWidth <= 0 Then
                        lstMissingMeasurementNames.Add("CornerWidth")
                    End If

                    If CornerHeight <= 0 Then
                        lstMissingMeasurementNames.Add("CornerHeight")
                    End If

                    If CornerRadius <= 0 Then
                        lstMissingMeasurementNames.Add("CornerRadius")
                    End If

                    OnDefaultPropertyRequested(arMissingMeasurementTypes, lstMissingMeasurementNames.ToArray)

                End If

                'update the corner template

                'if all corner Parametric were not specified then set defaults
                If CornerWidth <= 0 And CornerHeight <= 0 And CornerRadius <= 0 Then

                    ' Defaults are written to the properties themselves, raising change
                    ' notifications, and only when all three are unset; any positive value keeps
                    ' the others at zero. For 800 x 400 this gives 200 x 100, for 400 x 800 it
                    ' gives 50 x 100; the radius is always 50.
                    If Me.Width > Me.Height Then
                        Me.CornerWidth = (Me.Width / 4)
                        Me.CornerHeight = (Me.Height / 4)
                        Me.CornerRadius = 50
                    Else
                        Me.CornerWidth = (Me.Width / 8)
                        Me.CornerHeight = (Me.Height / 8)
                        Me.CornerRadius = 50
                    End If
                End If

                oCornerTemplate.Shape = ExtendedShapes.NotSpecified

                'create the area line
                Dim oAreaLine As New LineComponent(New PointD(StartX, StartY + CornerHeight), New PointD(StartX + CornerWidth, StartY), ComponentLocations.Head, False)
                ' The diagonal runs from the top of the cut down to its right end, e.g. (0,100) to
                ' (200,0) for a 200 x 100 corner.
                Dim oAreaVector As VectorComponent = oAreaLine.GetVector

                Dim colComponents As New List(Of IComponent)

                'create a panel with a NICE SCALLOP
                Dim oScallopPanel As New GeneralShapeParametric
                oScallopPanel.Shape = ExtendedShapes.FrenchOgeeOutRectIn
                oScallopPanel.StartX = StartX
                oScallopPanel.StartY = StartY
                ' The scallop is built flat with a length equal to the diagonal, about 223.6 for
                ' 200 x 100, so that after rotation it spans the cut exactly.
                oScallopPanel.Width = oAreaLine.Length
                oScallopPanel.FaceDimension = CornerHeight
                oScallopPanel.Radius = CornerRadius
                oScallopPanel.Facing = FacingTypes.Out
                oScallopPanel.Recalculate()

                'create new outside components for the cornerADP
                For Each Component As IComponent In oScallopPanel.Components
                    'add all components that are NOT IN the Area line
                    Select Case Component.ComponentLocation
                        ' Only these edges are kept; each is rotated about the top of the diagonal
                        ' onto its direction, so the scallop follows the cut.
                        Case Is = ComponentLocations.Head, ComponentLocations.RightSide, ComponentLocations.Sill
                            Component.Rotate(New PointD(StartX, StartY + CornerHeight), oAreaVector.Direction)
                            colComponents.Add(Component)
                    End Select
                Next

                'assign the components from the scallop panel to the Corner Template
                oCornerTemplate.Components.Clear()
                ' The outline is assembled as a loop: from the corner up to the diagonal, along
                ' the scallop, then from the diagonal end back to the corner.
                oCornerTemplate.Components.Add(New LineComponent(New PointD(StartX, StartY), oAreaLine.StartPoint, ComponentLocations.LeftSide, False))
                oCornerTemplate.Components.AddRange(colComponents)
                oCornerTemplate.Components.Add(New LineComponent(oAreaLine.EndPoint, New PointD(StartX, StartY), ComponentLocations.Sill, False))

                oCornerTemplate.Recalculate()

            ' The template keeps whatever components it already holds, so the corners repeat the
            ' last built shape or stay empty.
            Case Is = ClippedCornersTypes.Custom
                'do nothing

            Case Else
                'do nothing

        End Select

        'if any of the required corner groups have not been set up
        'then lets add them
        If IsNothing(oTopLeftCorner) Then oTopLeftCorner = New GeneralShapeParametric
        ' Missing children are created once and then reused, so later recalculations update the
        ' same objects held by callers.
        If IsNothing(oTopRightCorner) Then oTopRightCorner = New GeneralShapeParametric
        If IsNothing(oBottomLeftCorner) Then oBottomLeftCorner = New GeneralShapeParametric
        If IsNothing(oBottomRightCorner) Then oBottomRightCorner = New GeneralShapeParametric
        If IsNothing(oInsidePanel) Then oInsidePanel = New GeneralShapeParametric

        Dim oReversedComponents() As IComponent = Nothing

        'BOTTOM LEFT CORNER

        'these templates will simply be copies from the corner template
        oBottomLeftCorner.SimpleCopyFromExisting(oCornerTemplate)

        'be sure to assign any missing location information so that the greater function can handle the objects
        SharedLibrary.DrawingHelpers.AssignGenericComponentLocations(oBottomLeftCorner.Components.ToArray)

        oBottomLeftCorner.RecalcuatePropertiesFromComponents()

        'BOTTOM RIGHT CORNER
        'these templates will simply be copies from the corner template
        oBottomRightCorner.SimpleCopyFromExisting(oCornerTemplate)

        For Each component As IComponent In oBottomRightCorner.Components
            ' Mirroring about the start point and moving that point to the right edge gives the
            ' bottom right corner.
            component.FlipHorizontally(New PointD(StartX, StartY))
            component.Translate(New PointD(StartX, StartY), New PointD(StartX + Width, StartY))
        Next

        ' A mirror reverses the winding of the outline, so the order is reversed to keep all
        ' pieces running the same way.
        oReversedComponents = oBottomRightCorner.GetReversedComponents()
        oBottomRightCorner.Components.Clear()
        oBottomRightCorner.Components.AddRange(oReversedComponents)

        'be sure to assign any missing location information so that the greater function can handle the objects
        SharedLibrary.DrawingHelpers.AssignGenericComponentLocations(oBottomRightCorner.Components.ToArray)

        oBottomRightCorner.RecalcuatePropertiesFromComponents()

        'TOP LEFT CORNER
        'these templates will simply be copies from the corner template
        oTopLeftCorner.SimpleCopyFromExisting(oCornerTemplate)

        For Each component As IComponent In oTopLeftCorner.Components
            ' Mirroring vertically and moving the start point to the top edge gives the top left
            ' corner; its order is reversed for the same reason.
            component.FlipVertically(New PointD(StartX, StartY))
            component.Translate(New PointD(StartX, StartY), New PointD(StartX, StartY + Height))
        Next

        oReversedComponents = oTopLeftCorner.GetReversedComponents()
        oTopLeftCorner.Components.Clear()
        oTopLeftCorner.Components.AddRange(oReversedComponents)

        'be sure to assign any missing location information so that the greater function can handle the objects
        SharedLibrary.DrawingHelpers.AssignGenericComponentLocations(oTopLeftCorner.Components.ToArray)

        oTopLeftCorner.RecalcuatePropertiesFromComponents()

        'TOP RIGHT CORNER
        'these templates will simply be copies from the corner template
        oTopRightCorner.SimpleCopyFromExisting(oCornerTemplate)

        For Each component As IComponent In oTopRightCorner.Components
            ' Two mirrors equal a half turn, which keeps the winding, so this corner is not
            ' reversed.
            component.FlipVertically(New PointD(StartX, StartY))
            component.FlipHorizontally(New PointD(StartX, StartY))
            component.Translate(New PointD(StartX, StartY), New PointD(StartX + Width, StartY + Height))
        Next

        'be sure to assign any missing location information so that the greater function can handle the objects
        SharedLibrary.DrawingHelpers.AssignGenericComponentLocations(oTopRightCorner.Components.ToArray)

        oTopRightCorner.RecalcuatePropertiesFromComponents()

        'INSIDE PANEL

        'dont go through the trouble of try to figure out the correct order and the correct components
        'just get the total components and then the filled object and assign the components to the panel

        Dim colTotalComponents As New List(Of IComponent)
        ' The panel's own outline is added reversed together with every corner edge, so the filled
        ' region between them is the inside panel.
        colTotalComponents.AddRange(GetReversedComponents)

        colTotalComponents.AddRange(oBottomLeftCorner.Components.ToArray)
        colTotalComponents.AddRange(oBottomRightCorner.Components.ToArray)
        colTotalComponents.AddRange(oTopLeftCorner.Components.ToArray)
        colTotalComponents.AddRange(oTopRightCorner.Components.ToArray)

        ' The fill is seeded at the panel centre, e.g. StartX 0 and Width 800 give x 400, so
        ' corners must not reach the centre.
        oInsidePanel.SimpleCopyFromExisting(GetFilledObject(colTotalComponents.ToArray, New PointD(StartX + (Width / 2), StartY + (Height / 2))))

        oInsidePanel.Recalculate()

        'be sure to assign any missing location information so that the greater function can handle the objects
        SharedLibrary.DrawingHelpers.AssignGenericComponentLocations(oInsidePanel.Components.ToArray, True)

        'clear the child parametrics and add the appropriate parametric
        ChildParametrics.Clear()
        ' The list is rebuilt in this fixed order on every recalculation, so the same child is
        ' never added twice.
        ChildParametrics.Add(BottomLeftCorner)
        ChildParametrics.Add(BottomRightCorner)
        ChildParametrics.Add(TopLeftCorner)
        ChildParametrics.Add(TopRightCorner)
        ChildParametrics.Add(InsidePanel)

    End Sub

#End Region

End Class
