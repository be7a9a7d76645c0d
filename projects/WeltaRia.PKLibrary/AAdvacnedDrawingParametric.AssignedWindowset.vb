' Keeps a drawing parametric tied to one assigned window, windowset, window group or mull, and
' moves size, position, shape and facing values between them. GenerateFromWindow and
' GenerateFromWindowset pull values in from a source object, while UpdateWindow, UpdateWindowset
' and UpdateWindowDimensions push this object's values back out. ResetPropertyBindings fills three
' name-keyed maps with the assigned item's dimensions and other values. SyncToAssigned later walks
' those maps and writes each entry that needs a sync through the dimension, question or
' other-value path. Bindings therefore have to be rebuilt after the assignment changes and before
' syncing, or the sync writes into the previous item's Dimension objects.
Imports System.ComponentModel
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits WeltaRia.ASerializableADP
    Implements IAdvancedDrawingParametric

#Region "Fields"

#Region "Assigning"

#End Region

#Region "Property to Binding Dictionaries"

#End Region

#End Region

#Region "Properties"

#Region "Assigning"

    ''' <summary>
    ''' Changes are detected by reference with Is, so assigning the same instance again runs neither
    ''' OnAssignedWindowsetChanged nor the notification. On a real change the hook runs first, so
    ''' PropertyChanged listeners see whatever the hook has already updated.
    ''' </summary>
    Public Property AssignedWindowset As AWindowset Implements IAdvancedDrawingParametric.AssignedWindowset
        Get
            Return oAssignedWindowset
        End Get
        Set(value As AWindowset)
            If Not oAssignedWindowset Is value Then
                oAssignedWindowset = value
                OnAssignedWindowsetChanged()
                OnPropertyChanged("AssignedWindowset")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Prefers the live windowset's ID and falls back to the stored oAssignedWindowsetID only while
    ''' no windowset object is assigned, so an ID kept without its object still reads back. Once a
    ''' windowset is set, the stored field is ignored even if it differs.
    ''' </summary>
    Public ReadOnly Property AssignedWindowsetID As Guid
        Get
            If IsNothing(oAssignedWindowset) = True Then
                Return oAssignedWindowsetID
            Else
                Return oAssignedWindowset.ID
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the same reference check and hook-then-notify order as AssignedWindowset, calling
    ''' OnAssignedWindowGroupChanged on a real change.
    ''' </summary>
    Public Property AssignedWindowGroup As AWindowGroup
        Get
            Return oAssignedWindowGroup
        End Get
        Set(value As AWindowGroup)
            If Not oAssignedWindowGroup Is value Then
                oAssignedWindowGroup = value
                OnAssignedWindowGroupChanged()
                OnPropertyChanged("AssignedWindowGroup")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same reference check and hook-then-notify order as AssignedWindowset, calling
    ''' OnAssignedMullChanged on a real change.
    ''' </summary>
    Public Property AssignedMull As Mull
        Get
            Return oAssignedMull
        End Get
        Set(value As Mull)
            If Not oAssignedMull Is value Then
                oAssignedMull = value
                OnAssignedMullChanged()
                OnPropertyChanged("AssignedMull")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Follows the AssignedWindowsetID rule: it reads the mull's MullID when a mull is assigned and
    ''' the stored oAssignedMullID otherwise.
    ''' </summary>
    Public ReadOnly Property AssignedMullID As Guid
        Get
            If IsNothing(oAssignedMull) = True Then
                Return oAssignedMullID
            Else
                Return oAssignedMull.MullID
            End If
        End Get
    End Property

    ''' <summary>
    ''' Checks in a fixed priority (window, then windowset, then window group, then mull) and
    ''' reports only the first non-null one, so with both a window and a windowset assigned the
    ''' result is Window. ResetPropertyBindings and the Shape branch of SyncToAssignedDimension both
    ''' switch on this value, so the order decides which item gets bound.
    ''' </summary>
    Public ReadOnly Property AssignedType As ADPAssignedItemTypes
        Get
            If Not AssignedWindow Is Nothing Then Return ADPAssignedItemTypes.Window
            If Not AssignedWindowset Is Nothing Then Return ADPAssignedItemTypes.Windowset
            If Not AssignedWindowGroup Is Nothing Then Return ADPAssignedItemTypes.WindowGroup
            If Not AssignedMull Is Nothing Then Return ADPAssignedItemTypes.Mull

            Return ADPAssignedItemTypes.NotSpecified
        End Get
    End Property

#End Region

    Public Property AddReportingLayers As Boolean
        Get
            Return bAddReportingLayers
        End Get
        Set(value As Boolean)
            bAddReportingLayers = value
            OnPropertyChanged("AddReportingLayers")
        End Set
    End Property

    Public Property DimensionReportingSettings As StandardDimensionReportingLocations
        Get
            Return oDimensionReportingSettings
        End Get
        Set(value As StandardDimensionReportingLocations)
            oDimensionReportingSettings = value
            OnPropertyChanged("DimensionReportingSettings")
        End Set
    End Property

    Public Overridable ReadOnly Property IsContainerParametric As Object
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property ContainerType As ContainerParametricTypes
        Get
            Return ContainerParametricTypes.NotSpecified
        End Get
    End Property

    ''' <summary>
    ''' The setter replaces the list reference and notifies every time, with no equality check.
    ''' </summary>
    Public Overridable Property Components As List(Of IComponent) Implements IAdvancedDrawingParametric.Components
        Get
            Return oComponents
        End Get
        Set(value As List(Of IComponent))
            oComponents = value
            OnPropertyChanged("Components")
        End Set
    End Property

    Public Overridable Property Shape As ExtendedShapes Implements IAdvancedDrawingParametric.Shape
        Get
            Return oShape
        End Get
        Set(value As ExtendedShapes)
            ' Only a different enum value is stored and announced; setting the current shape again
            ' does nothing.
            If value <> oShape Then
                oShape = value
                OnPropertyChanged("Shape")
            End If
        End Set
    End Property

    Public Overridable ReadOnly Property Type As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.NotSpecified
        End Get
    End Property

    Public Overridable ReadOnly Property SubUnitType As SubUnitTypes
        Get
            Return SubUnitTypes.NotSpecified
        End Get
    End Property

    Public Property ShapeLookupList As TwoDimensionalShapeMetadataLists
        Get
            Return oShapeLookupList
        End Get
        Set(value As TwoDimensionalShapeMetadataLists)
            oShapeLookupList = value
            OnPropertyChanged("ShapeLookupList")
        End Set
    End Property

    Public Property CalculationSpecifications As ACalculationSpecification
        Get
            Return oCalculationSpecifications
        End Get
        Set(value As ACalculationSpecification)
            oCalculationSpecifications = value
            OnPropertyChanged("CalculationSpecifications")
        End Set
    End Property

    Public Property DrawChildrenParametrics As Boolean
        Get
            Return bDrawChildrenParametrics
        End Get
        Set(value As Boolean)
            bDrawChildrenParametrics = value
            OnPropertyChanged("DrawChildrenParametrics")
        End Set
    End Property

    Public Overridable Property GeneralOrientation As GeneralOrientations
        Get
            Return oGeneralOrientation
        End Get
        Set(value As GeneralOrientations)
            ' Compares through the overridable getter rather than the field, so a subclass that
            ' overrides the getter decides whether a set counts as a change.
            If GeneralOrientation <> value Then
                oGeneralOrientation = value
                OnPropertyChanged("GeneralOrientation")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Has no backing field of its own: it reads and writes DrawingSettings.LayerDrawOrder, so
    ''' DrawingSettings must be set before use. The setter notifies even when the value is
    ''' unchanged.
    ''' </summary>
    Public Overridable Property DrawOrder As Integer
        Get
            Return DrawingSettings.LayerDrawOrder
        End Get
        Set(value As Integer)
            DrawingSettings.LayerDrawOrder = value
            OnPropertyChanged("DrawOrder")
        End Set
    End Property

    Public ReadOnly Property Adorners As Dictionary(Of String, AADPAdorner)
        Get
            Return oAdorners
        End Get
    End Property

    Public ReadOnly Property DrawingDetails As Dictionary(Of String, AADPDrawingDetail)
        Get
            Return oDrawingDetails
        End Get
    End Property

    Public Overridable ReadOnly Property ParentType As ParentADPTypes
        Get
            Return ParentADPTypes.Generic
        End Get
    End Property

    Public ReadOnly Property DrawingSettings As ADPDrawingSettings
        Get
            Return oDrawingSettings
        End Get
    End Property

    Public Property SyncingEnabled As Boolean
        Get
            Return bSyncingEnabled
        End Get
        Set(value As Boolean)
            If bSyncingEnabled <> value Then
                bSyncingEnabled = value
                OnPropertyChanged("SyncingEnabled")
            End If
        End Set
    End Property

    Public Property SubUnitCreationAttributes As ADPSubUnitCreationAttributes
        Get
            Return oSubUnitCreationAttributes
        End Get
        Set(value As ADPSubUnitCreationAttributes)
            ' Reference check like the assignment setters, but there is no change hook, only the
            ' notification.
            If Not oSubUnitCreationAttributes Is value Then
                oSubUnitCreationAttributes = value
                OnPropertyChanged("SubUnitCreationAttributes")
            End If
        End Set
    End Property

    Public Property RecalculationMethod As RecalculationMethods
        Get
            Return oRecalculationMethod
        End Get
        Set(value As RecalculationMethods)
            If oRecalculationMethod <> value Then
                oRecalculationMethod = value
                OnPropertyChanged("RecalculationMethod")
            End If
        End Set
    End Property

    Public Overridable ReadOnly Property ADPManagerType As ADPManagerTypes
        Get
            Return ADPManagerTypes.NotSpecified
        End Get
    End Property

    Public ReadOnly Property IsADPManager As Boolean
        Get
            ' Any manager type other than NotSpecified counts as a manager. The base
            ' ADPManagerType always returns NotSpecified, so only an override can make this True.
            If ADPManagerType = ADPManagerTypes.NotSpecified Then Return False Else Return True
        End Get
    End Property

    ''' <summary>
    ''' Maps a property name of this parametric to the assigned item's Dimension object. It is
    ''' filled by ResetPropertyBindings and read by SyncToAssigned and SyncToAssignedDimension,
    ''' which switch on these same key strings.
    ''' </summary>
    Public ReadOnly Property PropertyToDimension As Dictionary(Of String, Dimension)
        Get
            Return oPropertyToDimension
        End Get
    End Property

    Public ReadOnly Property PropertyToQuestion As Dictionary(Of String, Question)
        Get
            Return oPropertyToQuestion
        End Get
    End Property

    ''' <summary>
    ''' Holds non-dimension bindings, each added either with the assigned item's value at binding
    ''' time or with Nothing. SyncToAssigned hands each key and value to the other-value sync path.
    ''' </summary>
    Public ReadOnly Property PropertyToOther As Dictionary(Of String, Object)
        Get
            Return oPropertyToOther
        End Get
    End Property

    Private ReadOnly Property MeasurementsInfo As Dictionary(Of ExtendedMeasurementTypes, IMeasurementInfo)
        Get
            Return oMeasurementsInfo
        End Get
    End Property

#End Region

#Region "Methods - Sub Routines"

#Region "Property Changers"

    ''' <summary>
    ''' Attempts to retrieve the same values from the window that this ADP is based on.
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <remarks></remarks>
    Public Overridable Sub GenerateFromWindow(ByVal SourceWindow As AWindow)
        ' Position and size are copied unconditionally, before any dimension is read, so they
        ' change even if the source has none of the frame dimensions below.
        StartX = SourceWindow.StartX
        StartY = SourceWindow.StartY
        Width = SourceWindow.Width
        Height = SourceWindow.Height

#Region "Shape-Dependent"

        ' Each of the three frame values is taken only when the dimension exists, is either
        ' visible or required, and holds a value above zero; otherwise the current value stays.
        ' For example, a visible FrameRadius dimension with value 0 leaves Radius as it was, while
        ' a hidden but required one with value 12 sets Radius to 12.
        Dim oFrameShortSideDimension As Dimension = SourceWindow.Dimensions.FindByType(MeasurementTypes.FrameShortSide)
        If IsNothing(oFrameShortSideDimension) = False Then
            If oFrameShortSideDimension.Visible = True Or oFrameShortSideDimension.CommonLogicValue = CommonLogicValues.Required Then
                If oFrameShortSideDimension.Value > 0 Then
                    ShortSide = oFrameShortSideDimension.Value
                End If
            End If
        End If

        Dim oHeadLengthDimension As Dimension = SourceWindow.Dimensions.FindByType(MeasurementTypes.HeadLength)
        If IsNothing(oHeadLengthDimension) = False Then
            If oHeadLengthDimension.Visible = True Or oHeadLengthDimension.CommonLogicValue = CommonLogicValues.Required Then
                If oHeadLengthDimension.Value > 0 Then
                    HeadLength = oHeadLengthDimension.Value
                End If
            End If
        End If

        Dim oFrameRadiusDimension As Dimension = SourceWindow.Dimensions.FindByType(MeasurementTypes.FrameRadius)
        If IsNothing(oFrameRadiusDimension) = False Then
            If oFrameRadiusDimension.Visible = True Or oFrameRadiusDimension.CommonLogicValue = CommonLogicValues.Required Then
                If oFrameRadiusDimension.Value > 0 Then
                    Radius = oFrameRadiusDimension.Value
                End If
            End If
        End If

#End Region

#Region "Non-Parameter Bound"

        ' GenerateComponentsFromShape is called last, after Shape and Facing already hold the
        ' source's values; for a window the shape is read from WindowType.
        Shape = SourceWindow.WindowType
        Facing = SourceWindow.Facing
        GenerateComponentsFromShape()

#End Region

    End Sub

    ''' <summary>
    ''' Attempts to retrieve the same values from the window that this ADP is based on.
    ''' </summary>
    ''' <param name="SourceWindowset"></param>
    ''' <remarks></remarks>
    Public Overridable Sub GenerateFromWindowset(ByVal SourceWindowset As AWindowset)
        ' Mirrors GenerateFromWindow for a windowset, with the same exists, visible-or-required
        ' and above-zero filters on the three frame dimensions, but it reads the shape from the
        ' windowset's Shape property.
        StartX = SourceWindowset.StartX
        StartY = SourceWindowset.StartY
        Width = SourceWindowset.Width
        Height = SourceWindowset.Height

#Region "Shape-Dependent"

        Dim oFrameShortSideDimension As Dimension = SourceWindowset.Dimensions.FindByType(MeasurementTypes.FrameShortSide)
        If IsNothing(oFrameShortSideDimension) = False Then
            If oFrameShortSideDimension.Visible = True Or oFrameShortSideDimension.CommonLogicValue = CommonLogicValues.Required Then
                If oFrameShortSideDimension.Value > 0 Then
                    ShortSide = oFrameShortSideDimension.Value
                End If
            End If
        End If

        Dim oHeadLengthDimension As Dimension = SourceWindowset.Dimensions.FindByType(MeasurementTypes.HeadLength)
        If IsNothing(oHeadLengthDimension) = False Then
            If oHeadLengthDimension.Visible = True Or oHeadLengthDimension.CommonLogicValue = CommonLogicValues.Required Then
                If oHeadLengthDimension.Value > 0 Then
                    HeadLength = oHeadLengthDimension.Value
                End If
            End If
        End If

        Dim oFrameRadiusDimension As Dimension = SourceWindowset.Dimensions.FindByType(MeasurementTypes.FrameRadius)
        If IsNothing(oFrameRadiusDimension) = False Then
            If oFrameRadiusDimension.Visible = True Or oFrameRadiusDimension.CommonLogicValue = CommonLogicValues.Required Then
                If oFrameRadiusDimension.Value > 0 Then
                    Radius = oFrameRadiusDimension.Value
                End If
            End If
        End If

#End Region

#Region "Non-Parameter Bound"

        Shape = SourceWindowset.Shape
        Facing = SourceWindowset.Facing
        GenerateComponentsFromShape()

#End Region

    End Sub

    ''' <summary>
    ''' Updates the dimensions, shape, and facing of the selected window object based on the value of this parametric.
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <remarks></remarks>
    Public Overridable Sub UpdateWindow(ByVal SourceWindow As AWindow)
        ' Unlike the Generate methods, every value is passed back without the visible, required or
        ' above-zero checks, so zero values of ShortSide, HeadLength and Radius are handed over as
        ' well.
        SourceWindow.StartX = StartX
        SourceWindow.StartY = StartY
        SourceWindow.Width = Width
        SourceWindow.Height = Height

#Region "Shape-Dependent"

        ' Dimensions are written by name here, while GenerateFromWindow reads them by
        ' MeasurementTypes. The names must match the window's dimensions for values to make the
        ' round trip.
        SourceWindow.SetDimensionValue("Frame Short Side", ShortSide)
        SourceWindow.SetDimensionValue("Frame Head Length", HeadLength)
        SourceWindow.SetDimensionValue("Frame Radius", Radius)

#End Region

#Region "Non-Parameter Bound"

        SourceWindow.WindowType = Shape
        SourceWindow.Facing = Facing

#End Region
    End Sub

    ''' <summary>
    ''' Updates the dimensions, shape, and facing of the selected Windowset object based on the values of this parametric.
    ''' </summary>
    ''' <param name="SourceWindowset"></param>
    ''' <remarks></remarks>
    Public Overridable Sub UpdateWindowset(ByVal SourceWindowset As AWindowset)
        SourceWindowset.StartX = StartX
        SourceWindowset.StartY = StartY
        SourceWindowset.Width = Width
        SourceWindowset.Height = Height

#Region "Shape-Dependent"

        ' The windowset variant addresses the dimensions under their Overall Frame names, which
        ' differ from the names UpdateWindow uses for a window.
        SourceWindowset.SetDimensionValue("Overall Frame Short Side", ShortSide)
        SourceWindowset.SetDimensionValue("Overall Frame Head Length", HeadLength)
        SourceWindowset.SetDimensionValue("Overall Frame Radius", Radius)

#End Region

#Region "Non-Parameter Bound"

        SourceWindowset.Shape = Shape
        SourceWindowset.Facing = Facing

#End Region

    End Sub

    ''' <summary>
    ''' Writes the same values as UpdateWindow, with two differences. Facing and WindowType are set
    ''' before Width and Height. The frame values go through the window's Dimensions collection
    ''' instead of the window's own SetDimensionValue.
    ''' </summary>
    Public Sub UpdateWindowDimensions(ByVal SourceWindow As AWindow)
        'Having to do the assignment within the window's diminsions section comes with the added risk of missing the desired MeasurementType if its not added to the window.
        SourceWindow.StartX = StartX
        SourceWindow.StartY = StartY
        SourceWindow.Facing = Facing
        SourceWindow.WindowType = Shape

        SourceWindow.Width = Width
        SourceWindow.Height = Height

        If IsNothing("Frame Short Side") = False Then
            SourceWindow.Dimensions.SetDimensionValue("Frame Short Side", ShortSide)
        End If
        If IsNothing("Frame Head Length") = False Then
            SourceWindow.Dimensions.SetDimensionValue("Frame Head Length", HeadLength)
        End If
        If IsNothing("Frame Radius") = False Then
            SourceWindow.Dimensions.SetDimensionValue("Frame Radius", Radius)
        End If

    End Sub

    ''' <summary>
    ''' Stores NewID and returns True only while no window object is assigned. With a window present
    ''' the call changes nothing and returns False, so a bare ID never replaces a live window's
    ''' identity.
    ''' </summary>
    Public Function SetAssignedWindowID(ByVal NewID As Guid) As Boolean
        If IsNothing(oAssignedWindow) = True Then 'Only assign the ID if the asigned window is not available
            oAssignedWindowID = NewID
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Property Bindings"

    ''' <remarks>Do not call within a sub class, implicitly called on AssignedWindow setter.</remarks>
    Protected Overridable Sub ResetPropertyBindings()

        ' The three maps are cleared before the cancel hook runs, so a cancelled reset leaves no
        ' bindings at all rather than the previous item's. It also means no Add below can meet a
        ' key that is already present.
        PropertyToDimension.Clear()
        PropertyToQuestion.Clear()
        PropertyToOther.Clear()
        Dim oDimension As Dimension = Nothing

        ' OnResettingPropertyBindings receives the flag; when it comes back True the rebuild stops
        ' with the maps left empty.
        Dim bCancelBinding As Boolean
        OnResettingPropertyBindings(bCancelBinding)
        If bCancelBinding = True Then Exit Sub

        ' With NotSpecified no case matches and the maps stay empty, so a later SyncToAssigned
        ' writes nothing through them.
        Select Case AssignedType
            Case ADPAssignedItemTypes.Window

                ' Standard dimensions are looked up by MeasurementTypes and the Hold and Lock ones
                ' by name. Each is bound only when found, so a window lacking, say, MajorRadius
                ' simply gets no MajorRadius key.
                oDimension = AssignedWindow.Dimensions.FindByType(MeasurementTypes.Width)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Width", oDimension)

                oDimension = AssignedWindow.Dimensions.FindByType(MeasurementTypes.Height)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Height", oDimension)

                oDimension = AssignedWindow.Dimensions.FindByType(MeasurementTypes.FrameShortSide)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("ShortSide", oDimension)

                oDimension = AssignedWindow.Dimensions.FindByType(MeasurementTypes.HeadLength)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("HeadLength", oDimension)

                oDimension = AssignedWindow.Dimensions.FindByType(MeasurementTypes.FrameRadius)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Radius", oDimension)

                oDimension = AssignedWindow.Dimensions.FindByType(MeasurementTypes.MinorRadius)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("MinorRadius", oDimension)

                oDimension = AssignedWindow.Dimensions.FindByType(MeasurementTypes.MajorRadius)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("MajorRadius", oDimension)

                oDimension = AssignedWindow.Dimensions.Item("Hold Width")
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Hold Width", oDimension)

                oDimension = AssignedWindow.Dimensions.Item("Hold Height")
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Hold Height", oDimension)

                oDimension = AssignedWindow.Dimensions.Item("Lock Width")
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Lock Width", oDimension)

                oDimension = AssignedWindow.Dimensions.Item("Lock Height")
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Lock Height", oDimension)

                ' These entries hold the window's current values rather than a Dimension, and they
                ' feed the other-value loop in SyncToAssigned.
                PropertyToOther.Add("StartX", AssignedWindow.StartX)

                PropertyToOther.Add("StartY", AssignedWindow.StartY)

                PropertyToOther.Add("Shape", AssignedWindow.Shape)

                PropertyToOther.Add("Facing", AssignedWindow.Facing)

                ' Reads SubUnitCreationAttributes.SubUnitName, so SubUnitCreationAttributes must
                ' be set before a window-bound reset or this line throws.
                PropertyToOther.Add("SubUnitName", SubUnitCreationAttributes.SubUnitName)

                PropertyToOther.Add("AssignedOffsets", Nothing)

            Case ADPAssignedItemTypes.Windowset

                ' Binds the same dimension keys as the window case; its other-value entries leave
                ' out SubUnitName.
                oDimension = AssignedWindowset.Dimensions.FindByType(MeasurementTypes.Width)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Width", oDimension)

                oDimension = AssignedWindowset.Dimensions.FindByType(MeasurementTypes.Height)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Height", oDimension)

                oDimension = AssignedWindowset.Dimensions.FindByType(MeasurementTypes.FrameShortSide)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("ShortSide", oDimension)

                oDimension = AssignedWindowset.Dimensions.FindByType(MeasurementTypes.HeadLength)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("HeadLength", oDimension)

                oDimension = AssignedWindowset.Dimensions.FindByType(MeasurementTypes.FrameRadius)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Radius", oDimension)

                oDimension = AssignedWindowset.Dimensions.FindByType(MeasurementTypes.MinorRadius)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("MinorRadius", oDimension)

                oDimension = AssignedWindowset.Dimensions.FindByType(MeasurementTypes.MajorRadius)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("MajorRadius", oDimension)

                oDimension = AssignedWindowset.Dimensions.Item("Hold Width")
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Hold Width", oDimension)

                oDimension = AssignedWindowset.Dimensions.Item("Hold Height")
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Hold Height", oDimension)

                oDimension = AssignedWindowset.Dimensions.Item("Lock Width")
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Lock Width", oDimension)

                oDimension = AssignedWindowset.Dimensions.Item("Lock Height")
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Lock Height", oDimension)

                PropertyToOther.Add("StartX", AssignedWindowset.StartX)

                PropertyToOther.Add("StartY", AssignedWindowset.StartY)

                PropertyToOther.Add("Shape", AssignedWindowset.Shape)

                PropertyToOther.Add("Facing", AssignedWindowset.Facing)

                PropertyToOther.Add("AssignedOffsets", Nothing)

            Case ADPAssignedItemTypes.WindowGroup

                oDimension = AssignedWindowGroup.Dimensions.FindByType(MeasurementTypes.Width)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Width", oDimension)

                oDimension = AssignedWindowGroup.Dimensions.FindByType(MeasurementTypes.Height)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Height", oDimension)

                oDimension = AssignedWindowGroup.Dimensions.FindByType(MeasurementTypes.FrameShortSide)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("ShortSide", oDimension)

                oDimension = AssignedWindowGroup.Dimensions.FindByType(MeasurementTypes.HeadLength)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("HeadLength", oDimension)

                oDimension = AssignedWindowGroup.Dimensions.FindByType(MeasurementTypes.FrameRadius)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Radius", oDimension)

                oDimension = AssignedWindowGroup.Dimensions.FindByType(MeasurementTypes.MinorRadius)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("MinorRadius", oDimension)

                oDimension = AssignedWindowGroup.Dimensions.FindByType(MeasurementTypes.MajorRadius)
                If oDimension Is Nothing = False Then PropertyToDimension.Add("MajorRadius", oDimension)

                ' For a window group the shape is a dimension named Configuration Shape, bound
                ' under the key Shape. SyncToAssignedDimension sets it by matching an answer's
                ' BackendName.
                oDimension = AssignedWindowGroup.Dimensions.Item("Configuration Shape")
                If oDimension Is Nothing = False Then PropertyToDimension.Add("Shape", oDimension)

                PropertyToOther.Add("AssignedOffsets", Nothing)

            Case ADPAssignedItemTypes.Mull

                ' A mull gets no dimension bindings: its position and size go into the other map
                ' and the Hold entries carry Nothing. The dimension loop in SyncToAssigned
                ' therefore has nothing to write for a mull.
                PropertyToOther.Add("StartX", AssignedMull.StartX)

                PropertyToOther.Add("StartY", AssignedMull.StartY)

                PropertyToOther.Add("Width", AssignedMull.Width)

                PropertyToOther.Add("Height", AssignedMull.Height)

                PropertyToOther.Add("Hold Width", Nothing)

                PropertyToOther.Add("Hold Height", Nothing)

                PropertyToOther.Add("AssignedOffsets", Nothing)

        End Select

    End Sub

    ''' <summary>
    ''' Updates the assigned item's dimensions according the the current properties set on this object.
    ''' </summary>
    ''' <remarks>This usually represents a one way update.</remarks>
    Public Sub SyncToAssigned() Implements IAdvancedDrawingParametric.SyncToAssigned

        ' Dimensional
        For Each kvp As KeyValuePair(Of String, Dimension) In PropertyToDimension
            ' Each binding is written only when IsSyncRequiredForDimension approves it. The maps
            ' are enumerated directly, so the sync methods must not add or remove bindings during
            ' these loops, or the Dictionary enumerator throws.
            If IsSyncRequiredForDimension(kvp.Key, kvp.Value) = True Then
                SyncToAssignedDimension(kvp.Key, kvp.Value)
            End If
        Next

        ' Questional
        For Each kvp As KeyValuePair(Of String, Question) In PropertyToQuestion
            If IsSyncRequiredForQuestion(kvp.Key, kvp.Value) = True Then
                SyncToAssignedQuestion(kvp.Key, kvp.Value)
            End If
        Next

        ' Other
        For Each kvp As KeyValuePair(Of String, Object) In PropertyToOther
            If IsSyncRequiredForOther(kvp.Key, kvp.Value) = True Then
                SyncToAssignedOther(kvp.Key, kvp.Value)
            End If
        Next

        ' Runs after the bound syncs and apart from the maps, only for an assigned window whose
        ' SubUnitType is Transom. Each of the three dimensions is set only if the window has it.
        If IsNothing(AssignedWindow) = False AndAlso AssignedWindow.SubUnitType = SubUnitTypes.Transom Then
            Dim myDimension As Dimension = Nothing

            myDimension = AssignedWindow.Dimensions.FindByType(MeasurementTypes.TransomShortSide)
            If IsNothing(myDimension) = False Then
                myDimension.Value = ShortSide
            End If

            ' TrimStart takes the horizontal middle of the parametric; with StartX 10 and Width 40
            ' it becomes 10 + 20 = 30.
            myDimension = AssignedWindow.Dimensions.FindByType(MeasurementTypes.TrimStart)
            If IsNothing(myDimension) = False Then
                myDimension.Value = StartX + (Width / 2)
            End If

            ' MainFrameStartY is Radius minus Height: Radius 50 and Height 30 give 20, and a
            ' Height larger than the Radius gives a negative value.
            myDimension = AssignedWindow.Dimensions.FindByType(MeasurementTypes.MainFrameStartY)
            If IsNothing(myDimension) = False Then
                myDimension.Value = Radius - Height
            End If

        End If

    End Sub

    ''' <summary>
    ''' Called from SyncToAssigned for each approved dimension binding, and a subclass hook can
    ''' cancel a single write. The keys switched on here must match those added in
    ''' ResetPropertyBindings exactly; an unmatched key falls through every case and nothing is
    ''' written.
    ''' </summary>
    Protected Overridable Sub SyncToAssignedDimension(ByVal PropertyName As String, ByVal TargetDimension As Dimension)

        Dim bCancelSync As Boolean
        OnSyncingToAssignedDimension(PropertyName, TargetDimension, bCancelSync)
        If bCancelSync = True Then Exit Sub

        Select Case PropertyName
            Case "Width"
                TargetDimension.Value = Width

            Case "Height"
                TargetDimension.Value = Height

            Case "ShortSide"
                TargetDimension.Value = ShortSide

            Case "HeadLength"
                TargetDimension.Value = HeadLength

            Case "Radius"
                TargetDimension.Value = Radius

            Case "MinorRadius"
                TargetDimension.Value = MinorRadius

            Case "MajorRadius"
                TargetDimension.Value = MajorRadius

            ' The hold dimension is answer-based, so the current sizing method picks an answer by
            ' name: Standard gives No, Fixed gives Yes - Fixed, and Proportional gives Yes -
            ' Proportional. Nothing changes when no width measurement info is available, when the
            ' method is some other value, or when the answer lookup returns Nothing.
            Case "Hold Width"
                If IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Width) = True Then
                    Select Case GetMeasurementInfo(ExtendedMeasurementTypes.Width).SizingMethod
                        Case MeasurementSizingMethods.Standard

                            Dim oAnswer As Answer = TargetDimension.Answers("No")
                            If IsNothing(oAnswer) = False Then
                                TargetDimension.CurrentAnswer = oAnswer
                            End If

                        Case MeasurementSizingMethods.Fixed

                            Dim oAnswer As Answer = TargetDimension.Answers("Yes - Fixed")
                            If IsNothing(oAnswer) = False Then
                                TargetDimension.CurrentAnswer = oAnswer
                            End If

                        Case MeasurementSizingMethods.Proportional

                            Dim oAnswer As Answer = TargetDimension.Answers("Yes - Proportional")
                            If IsNothing(oAnswer) = False Then
                                TargetDimension.CurrentAnswer = oAnswer
                            End If

                    End Select
                End If

            ' Same answer mapping as Hold Width, driven by the height measurement info instead.
            Case "Hold Height"
                If IsMeasurementInfoAvailable(ExtendedMeasurementTypes.Height) = True Then
                    Select Case GetMeasurementInfo(ExtendedMeasurementTypes.Height).SizingMethod
                        Case MeasurementSizingMethods.Standard

                            Dim oAnswer As Answer = TargetDimension.Answers("No")
                            If IsNothing(oAnswer) = False Then
                                TargetDimension.CurrentAnswer = oAnswer
                            End If

                        Case MeasurementSizingMethods.Fixed

                            Dim oAnswer = TargetDimension.Answers("Yes - Fixed")
                            If IsNothing(oAnswer) = False Then
                                TargetDimension.CurrentAnswer = oAnswer
                            End If

                        Case MeasurementSizingMethods.Proportional

                            Dim oAnswer As Answer = TargetDimension.Answers("Yes - Proportional")
                            If IsNothing(oAnswer) = False Then
                                TargetDimension.CurrentAnswer = oAnswer
                            End If

                    End Select
                End If

            ' Lock bindings are accepted by name, but nothing is written to them here.
            Case "Lock Width"

            Case "Lock Height"

            ' Only a window-group assignment is handled. The first answer whose BackendName equals
            ' the enum name of Shape becomes current, and with no match the current answer stays
            ' as it was.
            Case "Shape"
                Select Case AssignedType
                    Case ADPAssignedItemTypes.WindowGroup
                        For Each oAnswer As Answer In TargetDimension.Answers
                            If oAnswer.BackendName = Shape.ToString Then
                                TargetDimension.CurrentAnswer = oAnswer
                                Exit For
                            End If
                        Next
                End Select

        End Select
    End Sub

    ''' <summary>
    ''' Mirrors SyncToAssignedDimension for question bindings: the hook can cancel, and the base
    ''' switch handles no property names, so the base class itself writes no question value.
    ''' </summary>
    Protected Overridable Sub SyncToAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As Question)

        Dim bCancelSync As Boolean
        OnSyncingToAssignedQuestion(PropertyName, TargetQuestion, bCancelSync)
        If bCancelSync = True Then Exit Sub

        Select Case PropertyName

        End Select

    End Sub

#End Region

#End Region

End Class
