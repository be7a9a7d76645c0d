''' <summary>
''' Lays out a circle insert: a wood panel copied from the parent parametric with a glass circle
''' centred in the visible opening between head and sill.
''' </summary>
Public Class CircleInsertConfigurationParametric
    Inherits SpecialConfigurationParametric

#Region " Local Variables "
    Private oParentWoodPanel As SnRWoodPanelParametric = Nothing
    Private oCirclePanel As AAdvacnedDrawingParametric = Nothing
    ''' <summary>
    ''' Zero or less means no user radius, and Recalculate then derives one from the visible
    ''' opening.
    ''' </summary>
    Private dCirclePanelRadius As Double = 0
#End Region

#Region " Constructors "
    Sub New()
        MyBase.New()
        ' The base stores the specifications; the shadowed CalculationSpecifications property
        ' below reads them back as this typed class.
        MyBase.CalculationSpecifications = New CircleInsetConfigurationCalculationSpecifications(Me)
    End Sub
#End Region

#Region " Properties "
    Public Property ParentWoodPanel As SnRWoodPanelParametric
        Get
            Return oParentWoodPanel
        End Get
        Set(value As SnRWoodPanelParametric)
            oParentWoodPanel = value
            Me.OnPropertyChanged("ParentWoodPanel")
        End Set
    End Property

    Public Property CirclePanel As AAdvacnedDrawingParametric
        Get
            Return oCirclePanel
        End Get
        Set(value As AAdvacnedDrawingParametric)
            oCirclePanel = value
            Me.OnPropertyChanged("CirclePanel")
        End Set
    End Property

    Public Property CirclePanelRadius As Double
        Get
            Return dCirclePanelRadius
        End Get
        Set(value As Double)
            dCirclePanelRadius = value
            Me.OnPropertyChanged("CirclePanelRadius")
        End Set
    End Property

    Public Overrides ReadOnly Property StandardSpecialPanelType As StandardSpecialTypes
        Get
            Return StandardSpecialTypes.CircleInsert
        End Get
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' The circle and wood panel references are cleared after disposal so a later Recalculate
    ''' builds new ones.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()

        If Not (oCirclePanel Is Nothing) Then
            oCirclePanel.Dispose()
            oCirclePanel = Nothing
        End If

        If Not (oParentWoodPanel Is Nothing) Then
            oParentWoodPanel.Dispose()
            oParentWoodPanel = Nothing
        End If
    End Sub

    'Default method for recalculating the parametrics
    Public Overrides Sub Recalculate(RecalculationSource As AAdvacnedDrawingParametric, LastRecalculationSource As AAdvacnedDrawingParametric, RecalculationDirection As RecalculationDirections)
        ' Without a parent there is nothing to size against, so only OnRecalculated runs.
        If Not IsNothing(ParentParametric) Then
            'Create two new GeneralShapeParametric to hold all of the components from the component locations sill, and head
            Dim oSillParametric As New GeneralShapeParametric
            Dim oHeadParametric As New GeneralShapeParametric

            Dim dSillTop As Double = 0
            Dim dHeadBottom As Double = 0
            Dim dLeft As Double = 0
            Dim dRight As Double = 0

            Dim dVsbWidth As Double = 0
            Dim dVsbHeight As Double = 0

            'Now add all of the components from the sill and head so that we get all
            'of the outer limits of the parent parametric
            For Each oComponent As IComponent In ParentParametric.Components
                ' Only head and sill components bound the opening vertically; sides are not
                ' collected because the width comes from the parent's StartX and Width.
                Select Case oComponent.ComponentLocation
                    Case ComponentLocations.LeftSill, ComponentLocations.RightSill, ComponentLocations.Sill
                        'Add to the sill
                        oSillParametric.Components.Add(oComponent)
                    Case ComponentLocations.Head, ComponentLocations.LeftHead, ComponentLocations.RightHead
                        'Add to the head
                        oHeadParametric.Components.Add(oComponent)
                End Select
            Next

            'Figure out the outer limits so that we can create the still and head for the parent parametric
            dLeft = ParentParametric.StartX
            dRight = ParentParametric.StartX + ParentParametric.Width

            dHeadBottom = SharedLibrary.DrawingHelpers.GetBottomLeftPoint(oHeadParametric.GetAllVerticies(True, 10)).Y
            dSillTop = SharedLibrary.DrawingHelpers.GetTopLeftPoint(oSillParametric.GetAllVerticies(True, 10)).Y

            dVsbWidth = dRight - dLeft
            ' Head bottom minus sill top assumes Y grows upward; the opening is the gap
            ' between the lowest head vertex and the highest sill vertex.
            dVsbHeight = dHeadBottom - dSillTop

            Dim oVisibleBrabeRen As New PointD(dLeft + (dVsbWidth / 2), dSillTop + (dVsbHeight / 2))

            Dim dRadiusToUse As Double = 0
            If CirclePanelRadius > 0 Then
                'Use the user set radius
                dRadiusToUse = CirclePanelRadius
            Else
                ' Default radius is a quarter of the smaller opening dimension, so the
                ' circle's diameter is half of it. For a 40 by 60 opening the radius is 10 and
                ' the diameter 20.
                If dVsbWidth < dVsbHeight Then
                    dRadiusToUse = dVsbWidth / 4
                Else
                    dRadiusToUse = dVsbHeight / 4
                End If
            End If

            'Now that we have the sill thickness and head height we can generate the bottom and top panel for this special
            'set the two components
            If IsNothing(ParentWoodPanel) Then
                ParentWoodPanel = New SnRWoodPanelParametric
                ParentWoodPanel.CalculationSpecifications = Me.CalculationSpecifications.WoodPanelSpecifications
                OnSubParametricAdded(Me, ParentWoodPanel)
            End If

            If IsNothing(oCirclePanel) Then
                oCirclePanel = New SnRGlassPanelParametric
                OnSubParametricAdded(Me, oCirclePanel)
            End If


            'Lets set the common properites
            ParentWoodPanel.SimpleCopyFromExisting(ParentParametric)

            'Lets now set up the circle
            oCirclePanel.Shape = ExtendedShapes.FullCircle
            ' StartX and StartY are the lower-left of the circle's bounding square, so
            ' subtracting the radius centres the circle on the opening.
            oCirclePanel.StartX = oVisibleBrabeRen.X - dRadiusToUse
            oCirclePanel.StartY = oVisibleBrabeRen.Y - dRadiusToUse
            oCirclePanel.Radius = dRadiusToUse
            oCirclePanel.Recalculate()

            ' Children are cleared and refilled on each pass so repeated recalculations do not
            ' pile up duplicates; the wood panel goes first, then the circle.
            Me.ChildParametrics.Clear()
            Me.ChildParametrics.Add(ParentWoodPanel)
            Me.ChildParametrics.Add(oCirclePanel)
        End If

        'Last step on any recalculate is call the OnRecalculated
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub

    Public Overloads Sub CopyFromExisting(SourceObject As CircleInsertConfigurationParametric)

        'Lets now run the base object copy from existing
        MyBase.CopyFromExisting(SourceObject)

        '--------------------------------------------------------------------
        'Copy all local object properties of this object below this line
        '--------------------------------------------------------------------
        If Not IsNothing(SourceObject.oCirclePanel) Then
            Me.oCirclePanel = SourceObject.oCirclePanel.Clone()
        Else
            Me.oCirclePanel = Nothing
        End If

        Me.dCirclePanelRadius = SourceObject.dCirclePanelRadius

    End Sub

    Public Function Clone() As CircleInsertConfigurationParametric
        Dim oNewSpecialConfigurationParametric As New CircleInsertConfigurationParametric

        oNewSpecialConfigurationParametric.CopyFromExisting(Me)

        Return oNewSpecialConfigurationParametric
    End Function

    ''' <summary>
    ''' Shadows the base property with the typed specifications; the value is still stored in
    ''' the base, so both views return the same object.
    ''' </summary>
    Public Shadows Property CalculationSpecifications As CircleInsetConfigurationCalculationSpecifications
        Get
            Return MyBase.CalculationSpecifications
        End Get
        Set(value As CircleInsetConfigurationCalculationSpecifications)
            MyBase.CalculationSpecifications = value
        End Set
    End Property

#End Region
End Class
