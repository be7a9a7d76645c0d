' Holds the geometric state of an advanced drawing parametric: the start corner, width and height,
' several radii, the face dimensions, shape flags and the window it is assigned to. Most numeric
' and enum properties share one pattern: the setter returns early when the value is unchanged,
' otherwise it stores the value, calls OnDimensionChanged and then OnPropertyChanged with the same
' property name. The constructor adds Width and Height entries to MeasurementsInfo. Dispose tears
' down in a set order: it logs which subunit is being released, disposes adorners and calculation
' specifications, drops the window and parent references, and finally detaches every event
' handler.
Imports WeltaRia.PKLibrary.SharedLibrary
''' <summary>
''' Provides basic parametric definition for windows.  This should be inherited by a specific
''' type of window based on how the parametric is to be defined
''' </summary>
Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP
    Implements IAdvancedDrawingParametric, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' These events, like the shared change events, are detached in Dispose by clearing their
    ''' hidden delegate fields, so no handler attached earlier is invoked after disposal.
    ''' </summary>
    Public Event ResettingPropertyBindings As ResettingPropertyBindingsEventHandler
    Public Event SyncingFromAssignedDimension As SyncingFromAssignedDimensionEventHandler
    Public Event SyncingFromAssignedQuestion As SyncingFromAssignedQuestionEventHandler
    Public Event SyncingFromAssignedOther As SyncingFromAssignedOtherEventHandler
    Public Event SyncingToAssignedDimension As SyncingToAssignedDimensionEventHandler
    Public Event SyncingToAssignedQuestion As SyncingToAssignedQuestionEventHandler
    Public Event SyncingToAssignedOther As SyncingToAssignedOtherEventHandler
    Public Event DeterminingSyncingRequiredForDimension As DeterminingSyncingRequiredForDimensionEventHandler
    Public Event DeterminingSyncingRequiredForQuestion As DeterminingSyncingRequiredForQuestionEventHandler
    Public Event DeterminingSyncingRequiredForOther As DeterminingSyncingRequiredForOtherEventHandler

    ''' <summary>
    ''' Reads the window's subunit name for the log before oAssignedWindow is cleared further down,
    ''' because clearing it first would always log "Nothing".
    ''' </summary>
    Public Overrides Sub Dispose()
        'Windows should also be responsible for calling this dispose method of the ADP
        Dim WindowDescription As String = Nothing
        ' With no window assigned, WindowDescription stays Nothing and the If coalescing below
        ' swaps in the literal text "Nothing" for the log message.
        If Not IsNothing(oAssignedWindow) Then
            WindowDescription = oAssignedWindow.SubUnitName
        End If

        WindowDescription = If(WindowDescription, "Nothing")

        StatusLogging.WriteSimpleLogMessage($"Disposing of ADP for subunit {WindowDescription}")

        ' Each adorner is disposed before the dictionary is emptied, so no adorner is dropped
        ' without its own Dispose running.
        For Each AdornerItr In oAdorners
            AdornerItr.Value.Dispose()
        Next

        oAdorners.Clear()

        CalculationSpecifications.Dispose()

        ' Clearing these references lets a disposed parametric stop holding its window and parent
        ' container alive.
        oAssignedWindow = Nothing
        oParentParametric = Nothing

        ' Visual Basic backs each event with a hidden field named after the event plus "Event".
        ' Setting that field to Nothing removes every subscriber at once, so a disposed parametric
        ' no longer keeps handler targets reachable.
        PropertyChangedEvent = Nothing
        DimensionChangedEvent = Nothing
        RecalculatedEvent = Nothing
        SubParametricAddedEvent = Nothing
        DefaultPropertyRequestedEvent = Nothing
        ResettingPropertyBindingsEvent = Nothing
        SyncingFromAssignedDimensionEvent = Nothing
        SyncingFromAssignedQuestionEvent = Nothing
        SyncingFromAssignedOtherEvent = Nothing
        SyncingToAssignedDimensionEvent = Nothing
        SyncingToAssignedQuestionEvent = Nothing
        SyncingToAssignedOtherEvent = Nothing
        DeterminingSyncingRequiredForDimensionEvent = Nothing
        DeterminingSyncingRequiredForQuestionEvent = Nothing
        DeterminingSyncingRequiredForOtherEvent = Nothing
    End Sub


    ''' <summary>
    ''' Field initializers run before this body, so every field below already holds its default
    ''' here. Each new instance therefore starts with a StandardMeasurementInfo for both Width and
    ''' Height.
    ''' </summary>
    Public Sub New()
        MeasurementsInfo.Add(ExtendedMeasurementTypes.Width, New StandardMeasurementInfo())
        MeasurementsInfo.Add(ExtendedMeasurementTypes.Height, New StandardMeasurementInfo())
    End Sub

#Region "Fields"

    ''' <summary>
    ''' StartX and StartY give the lower-left corner. EndX and EndY are derived from them by adding
    ''' Width and Height.
    ''' </summary>
    Protected dStartX As Double = 0    'X coordinate of lower left corner of rectangle
    Protected dStartY As Double = 0    'Y coordinate of lower left corner of rectangle
    Protected oFacing As FacingTypes = FacingTypes.ViewedFromInside
    Protected dWidth As Double = 0     'Width of the Rectangle
    Protected dHeight As Double = 0    'Height of the Rectangle
    Protected dHeadLength As Double = 0
    Protected dShortSide As Double = 0   'Shortside of rectangle.  Used primarily for shapes that are contained in a rectangle
    Protected dRadius As Double = 0   'radius of shape (used for circular shapes)
    Protected dMajorRadius As Double = 0  'Radius to use for Major axis (used for ellipse shapes)
    Protected dMinorRadius As Double = 0  'Radius to use for Minor axis (used for ellipse shapes)
    Protected dHeadRadius As Double = 0  'radius of shape head (used for circular shapes)
    Protected dHeadMinorRadius As Double = 0  'Radius to use for Minor axis (used for ellipse shapes) in the head
    Protected dHeadMajorRadius As Double = 0  'Radius to use for Major axis (used for ellipse shapes) in the head
    Protected dSillRadius As Double = 0  'radius of shape sill (used for circular shapes)
    Protected dSillMinorRadius As Double = 0  'Radius to use for Minor axis (used for ellipse shapes) in the sill
    Protected dSillMajorRadius As Double = 0  'Radius to use for Major axis (used for ellipse shapes) in the sill
    Protected dHorizontalDistance As Double = 0 'Horizontal distance measured from a general orientation
    Protected dVerticalFaceDimension As Double = 0 'Variables to store the vertical and horizontal face dimensions
    Protected dHorizontalFaceDimension As Double = 0
    Protected dInsideFaceDimension As Double = 0

    Protected oShape As ExtendedShapes = ExtendedShapes.NotSpecified
    ''' <summary>
    ''' Each instance gets a fresh Guid when it is created. The ID setter can replace it, for
    ''' example when an identity has to be restored.
    ''' </summary>
    Protected oID As Guid = Guid.NewGuid
    Protected oGeneralOrientation As GeneralOrientations = GeneralOrientations.NotSpecified
    Protected bAutoCalculateShape As Boolean = True
    Protected bHoldSize As Boolean = False
    Protected bHoldLocation As Boolean = False
    Protected bDrawParametric As Boolean = True

    ''' <summary>
    ''' These stay Guid.Empty until they are assigned. AssignedWindowID returns oAssignedWindowID
    ''' only while no window object is attached.
    ''' </summary>
    Protected oAssignedWindowID As Guid = Guid.Empty
    Protected oAssignedWindowsetID As Guid = Guid.Empty
    Protected oAssignedMullID As Guid = Guid.Empty


    Protected bCloseShape As Boolean = True

    Protected bAutoGenerateComponents As Boolean = False
    Protected oAssignedOffsetSettings As New OffsetSettings


    Protected oComponents As New List(Of IComponent)

    Protected bAddReportingLayers As Boolean = False

    Protected oShapeLookupList As TwoDimensionalShapeMetadataLists = TwoDimensionalShapeMetadataLists.NotSpecified
    ''' <summary>
    ''' This initializer passes Me while the object is still under construction. It runs before the
    ''' constructor body and before any derived constructor, so the specification receives an
    ''' instance whose subclass state is not yet set.
    ''' </summary>
    Protected oCalculationSpecifications As ACalculationSpecification = New StandardCalculationSpecifications(Me)

    Protected bDrawChildrenParametrics As Boolean = False

    ''' <summary>
    ''' Adorners are keyed by string, and the parametric owns them: Dispose disposes every value and
    ''' then empties the dictionary.
    ''' </summary>
    Protected oAdorners As New Dictionary(Of String, AADPAdorner)

    Protected oDrawingDetails As New Dictionary(Of String, AADPDrawingDetail)
    Protected oDrawingSettings As New ADPDrawingSettings

    Protected bSyncingEnabled As Boolean = False
    Protected oAssignmentInfo As ADPAssignedDimensionInfo
    Protected oRecalculationMethod As RecalculationMethods = RecalculationMethods.Standard

    Protected oSubUnitCreationAttributes As New ADPSubUnitCreationAttributes

    ''' <summary>
    ''' These three string-keyed maps link a key to an assigned Dimension, Question or arbitrary
    ''' object.
    ''' </summary>
    Protected oPropertyToDimension As New Dictionary(Of String, Dimension)
    Protected oPropertyToQuestion As New Dictionary(Of String, Question)
    Protected oPropertyToOther As New Dictionary(Of String, Object)

    Protected oMeasurementsInfo As New Dictionary(Of ExtendedMeasurementTypes, IMeasurementInfo)


#End Region

#Region "Properties"

    ''' <summary>
    ''' The equality guard means assigning the current value raises nothing. When the value does
    ''' change, listeners of the dimension change hear about it before PropertyChanged subscribers.
    ''' The comparison is exact Double equality, so even a tiny difference counts as a change.
    ''' </summary>
    Public Overridable Property Height As Double Implements IAdvancedDrawingParametric.Height
        Get
            Return dHeight
        End Get
        Set(value As Double)
            If dHeight <> value Then
                dHeight = value
                OnDimensionChanged("Height")
                OnPropertyChanged("Height")
            End If
        End Set
    End Property

    Public Overridable Property Width As Double Implements IAdvancedDrawingParametric.Width
        Get
            Return dWidth
        End Get
        Set(value As Double)
            If dWidth <> value Then
                dWidth = value
                OnDimensionChanged("Width")
                OnPropertyChanged("Width")
            End If
        End Set
    End Property

    Public Overridable Property StartX As Double Implements IAdvancedDrawingParametric.StartX
        Get
            Return dStartX
        End Get
        Set(value As Double)
            If dStartX <> value Then
                dStartX = value
                OnDimensionChanged("StartX")
                OnPropertyChanged("StartX")
            End If
        End Set
    End Property

    Public Overridable Property StartY As Double Implements IAdvancedDrawingParametric.StartY
        Get
            Return dStartY
        End Get
        Set(value As Double)
            If dStartY <> value Then
                dStartY = value
                OnDimensionChanged("StartY")
                OnPropertyChanged("StartY")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Computed through the overridable StartX and Width properties, so any subclass override of
    ''' those is applied; for example StartX 10 and Width 36 give EndX 46.
    ''' </summary>
    Public ReadOnly Property EndX As Double
        Get
            Return StartX + Width
        End Get
    End Property

    ''' <summary>
    ''' Like EndX, this value is derived on every read and is never stored, so it cannot fall out of
    ''' step with StartY or Height.
    ''' </summary>
    Public ReadOnly Property EndY As Double
        Get
            Return StartY + Height
        End Get
    End Property

    Public Overridable Property Radius As Double Implements IAdvancedDrawingParametric.Radius
        Get
            Return dRadius
        End Get
        Set(value As Double)
            If dRadius <> value Then
                dRadius = value
                OnDimensionChanged("Radius")
                OnPropertyChanged("Radius")
            End If
        End Set
    End Property

    Public Overridable Property MajorRadius As Double
        Get
            Return dMajorRadius
        End Get
        Set(value As Double)
            If dMajorRadius <> value Then
                dMajorRadius = value
                OnDimensionChanged("MajorRadius")
                OnPropertyChanged("MajorRadius")
            End If
        End Set
    End Property

    Public Overridable Property MinorRadius As Double
        Get
            Return dMinorRadius
        End Get
        Set(value As Double)
            If dMinorRadius <> value Then
                dMinorRadius = value
                OnDimensionChanged("MinorRadius")
                OnPropertyChanged("MinorRadius")
            End If
        End Set
    End Property

    Public Overridable Property HeadRadius As Double
        Get
            Return dHeadRadius
        End Get
        Set(value As Double)
            If dHeadRadius <> value Then
                dHeadRadius = value
                OnDimensionChanged("HeadRadius")
                OnPropertyChanged("HeadRadius")
            End If
        End Set
    End Property

    Public Overridable Property HeadMinorRadius As Double
        Get
            Return dHeadMinorRadius
        End Get
        Set(value As Double)
            If dHeadMinorRadius <> value Then
                dHeadMinorRadius = value
                OnDimensionChanged("HeadMinorRadius")
                OnPropertyChanged("HeadMinorRadius")
            End If
        End Set
    End Property

    Public Overridable Property HeadMajorRadius As Double
        Get
            Return dHeadMajorRadius
        End Get
        Set(value As Double)
            If dHeadMajorRadius <> value Then
                dHeadMajorRadius = value
                OnDimensionChanged("HeadMajorRadius")
                OnPropertyChanged("HeadMajorRadius")
            End If
        End Set
    End Property

    Public Overridable Property SillRadius As Double
        Get
            Return dSillRadius
        End Get
        Set(value As Double)
            If dSillRadius <> value Then
                dSillRadius = value
                OnDimensionChanged("SillRadius")
                OnPropertyChanged("SillRadius")
            End If
        End Set
    End Property

    Public Overridable Property SillMinorRadius As Double
        Get
            Return dSillMinorRadius
        End Get
        Set(value As Double)
            If dSillMinorRadius <> value Then
                dSillMinorRadius = value
                OnDimensionChanged("SillMinorRadius")
                OnPropertyChanged("SillMinorRadius")
            End If
        End Set
    End Property

    Public Overridable Property SillMajorRadius As Double
        Get
            Return dSillMajorRadius
        End Get
        Set(value As Double)
            If dSillMajorRadius <> value Then
                dSillMajorRadius = value
                OnDimensionChanged("SillMajorRadius")
                OnPropertyChanged("SillMajorRadius")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The guard here is an enum comparison, so assigning the same facing again raises no
    ''' notification.
    ''' </summary>
    Public Overridable Property Facing As FacingTypes Implements IAdvancedDrawingParametric.Facing
        Get
            Return oFacing
        End Get
        Set(value As FacingTypes)
            If oFacing <> value Then
                oFacing = value
                OnDimensionChanged("Facing")
                OnPropertyChanged("Facing")
            End If
        End Set
    End Property

    Public Overridable Property ShortSide As Double Implements IAdvancedDrawingParametric.ShortSide
        Get
            Return dShortSide
        End Get
        Set(value As Double)
            If dShortSide <> value Then
                dShortSide = value
                OnDimensionChanged("ShortSide")
                OnPropertyChanged("ShortSide")
            End If
        End Set
    End Property

    Public Overridable Property HeadLength As Double Implements IAdvancedDrawingParametric.HeadLength
        Get
            Return dHeadLength
        End Get
        Set(value As Double)
            If dHeadLength <> value Then
                dHeadLength = value
                OnDimensionChanged("HeadLength")
                OnPropertyChanged("HeadLength")
            End If
        End Set
    End Property

    Public Overridable Property HorizontalDistance As Double
        Get
            Return dHorizontalDistance
        End Get
        Set(value As Double)
            If dHorizontalDistance <> value Then
                dHorizontalDistance = value
                OnDimensionChanged("HorizontalDistance")
                OnPropertyChanged("HorizontalDistance")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only GeneralOrientations.Horizontal reads the horizontal face dimension. Every other
    ''' orientation, including NotSpecified, reads VerticalFaceDimension.
    ''' </summary>
    Public Overridable Property FaceDimension As Double
        Get
            Select Case GeneralOrientation
                Case GeneralOrientations.Horizontal
                    Return HorizontalFaceDimension
                Case Else
                    Return VerticalFaceDimension
            End Select
        End Get
        Set(value As Double)
            ' The value is written through the orientation-specific property, which raises its own
            ' notifications. For example, with orientation Horizontal, setting 2.5 raises
            ' HorizontalFaceDimension first and then FaceDimension.
            If FaceDimension <> value Then
                Select Case GeneralOrientation
                    Case GeneralOrientations.Horizontal
                        HorizontalFaceDimension = value
                    Case Else
                        VerticalFaceDimension = value
                End Select
            End If
            ' These two calls sit outside the If. Unlike the other setters, FaceDimension
            ' notifications are therefore raised even when the assigned value equals the current
            ' one.
            OnDimensionChanged("FaceDimension")
            OnPropertyChanged("FaceDimension")
        End Set
    End Property

    Public Overridable Property VerticalFaceDimension As Double
        Get
            Return dVerticalFaceDimension
        End Get
        Set(value As Double)
            If dVerticalFaceDimension <> value Then
                dVerticalFaceDimension = value
                OnDimensionChanged("VerticalFaceDimension")
                OnPropertyChanged("VerticalFaceDimension")
            End If
        End Set
    End Property

    Public Overridable Property HorizontalFaceDimension As Double
        Get
            Return dHorizontalFaceDimension
        End Get
        Set(value As Double)
            If dHorizontalFaceDimension <> value Then
                dHorizontalFaceDimension = value
                OnDimensionChanged("HorizontalFaceDimension")
                OnPropertyChanged("HorizontalFaceDimension")
            End If
        End Set
    End Property

    Public Overridable Property InsideFaceDimension As Double
        Get
            Return dInsideFaceDimension
        End Get
        Set(value As Double)
            ' The comparison reads through the overridable InsideFaceDimension getter rather than
            ' the field, so an override of the getter decides whether a change is detected.
            If InsideFaceDimension <> value Then
                dInsideFaceDimension = value
                OnDimensionChanged("InsideFaceDimension")
                OnPropertyChanged("InsideFaceDimension")
            End If
        End Set
    End Property

    Public Overridable Property FaceLocation As Double
        Get
            ' The face location is the Y of the left-bottom point found among all vertices, so it
            ' is recomputed from the current geometry on each read.
            Return SharedLibrary.DrawingHelpers.GetLeftBottomPoint(GetAllVerticies()).Y
        End Get
        Set(value As Double)
            ' Shifts StartY by the gap between the requested value and the current bottom Y. For
            ' example, StartY 5 with a bottom Y of 3 and a requested value of 10 gives StartY 12.
            ' When the vertices follow StartY, the bottom then lands at 10. The StartY setter
            ' raises its own notifications before FaceLocation's.
            StartY = StartY + value - SharedLibrary.DrawingHelpers.GetLeftBottomPoint(GetAllVerticies()).Y
            OnPropertyChanged("FaceLocation")
        End Set
    End Property

    Public Property ID As Guid
        Get
            Return oID
        End Get
        Set(value As Guid)
            ' Unlike the geometric setters, there is no equality check here, so every assignment
            ' raises PropertyChanged, even with the same Guid.
            oID = value
            OnPropertyChanged("ID")
        End Set
    End Property

    Public Property FaceLocationReferencePoint As PointD
        Get
            Return oFaceLocationReferencePoint
        End Get
        Set(value As PointD)
            oFaceLocationReferencePoint = value
            OnPropertyChanged("FaceLocationReferencePoint")
        End Set
    End Property

    ''' <summary>
    ''' The flag setters from here down store the value without checking for a change and raise only
    ''' PropertyChanged, never OnDimensionChanged.
    ''' </summary>
    Public Property AutoCalculateShape As Boolean
        Get
            Return bAutoCalculateShape
        End Get
        Set(value As Boolean)
            bAutoCalculateShape = value
            OnPropertyChanged("AutoCalculateShape")
        End Set
    End Property

    Public Property HoldSize As Boolean
        Get
            Return bHoldSize
        End Get
        Set(value As Boolean)
            bHoldSize = value
            OnPropertyChanged("HoldSize")
        End Set
    End Property

    Public Property HoldLocation As Boolean
        Get
            Return bHoldLocation
        End Get
        Set(value As Boolean)
            bHoldLocation = value
            OnPropertyChanged("HoldLocation")
        End Set
    End Property

    Public Property DrawParametric As Boolean
        Get
            Return bDrawParametric
        End Get
        Set(value As Boolean)
            ' This setter raises no notification at all, so bound views are not told when
            ' DrawParametric changes.
            bDrawParametric = value
        End Set
    End Property

    Public Property ParentParametric As AContainerParametric
        Get
            Return oParentParametric
        End Get
        Set(value As AContainerParametric)
            ' Every assignment raises PropertyChanged, even when the same parent is assigned
            ' again. Dispose later clears the backing reference directly, without notifying
            ' anyone.
            oParentParametric = value
            OnPropertyChanged("ParentParametric")
        End Set
    End Property

    Public Property ParentADP As AAdvacnedDrawingParametric
        Get
            Return oParentADP
        End Get
        Set(value As AAdvacnedDrawingParametric)
            ' This is a reference comparison, so PropertyChanged is raised only when a different
            ' object, or Nothing, is assigned.
            If oParentADP IsNot value Then
                oParentADP = value
                OnPropertyChanged("ParentADP")
            End If
        End Set
    End Property

    Public Property AssignedOffsetSettings As OffsetSettings
        Get
            Return oAssignedOffsetSettings
        End Get
        Set(value As OffsetSettings)
            oAssignedOffsetSettings = value
            OnPropertyChanged("AssignedOffsetSettings")
        End Set
    End Property

    Public Property FillStyle As ZALDETIA.Controls.RenderControl.Primes.PrimeFill
        Get
            Return oFillStyle
        End Get
        Set(value As ZALDETIA.Controls.RenderControl.Primes.PrimeFill)
            oFillStyle = value
            OnPropertyChanged("FillStyle")
        End Set
    End Property

    Public Property CloseShape As Boolean
        Get
            Return bCloseShape
        End Get
        Set(value As Boolean)
            bCloseShape = value
            OnPropertyChanged("CloseShape")
        End Set
    End Property

    Public Property AutoGenerateComponenets As Boolean
        Get
            Return bAutoGenerateComponents
        End Get
        Set(value As Boolean)
            bAutoGenerateComponents = value
            OnPropertyChanged("AutoGenerateComponenets")
        End Set
    End Property

    Public Property AssignedWindow As WeltaRia.AWindow
        Get
            Return oAssignedWindow
        End Get
        Set(value As WeltaRia.AWindow)
            ' The reference guard keeps re-assigning the same window from re-running
            ' OnAssignedWindowChanged. That hook runs before PropertyChanged subscribers are
            ' notified.
            If oAssignedWindow IsNot value Then
                oAssignedWindow = value
                OnAssignedWindowChanged()
                OnPropertyChanged("AssignedWindow")
            End If
        End Set
    End Property

    Public ReadOnly Property AssignedWindowID As Guid
        Get
            ' With no window attached, including after Dispose has cleared it, the stored
            ' oAssignedWindowID is returned. Otherwise the live window's own ID is returned and
            ' the stored field is ignored.
            If IsNothing(oAssignedWindow) Then
                Return oAssignedWindowID
            Else
                Return oAssignedWindow.ID
            End If
        End Get
    End Property

#End Region

End Class
