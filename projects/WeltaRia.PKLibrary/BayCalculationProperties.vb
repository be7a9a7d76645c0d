' Holds a bay window's dimensions as Doubles and keeps them consistent with each other. The
' windowset constructor reads the values from an AWindowset, and ApplyPropertiesToWindowset writes
' them back. Windows at LeftSide or RightSide map to the flanker fields, and every other location
' maps to the center fields. Most property setters store the value and then call
' RecalculateProperties with the StandardBayProperties member that changed. That method rederives
' the dependent widths from the angle, the proportions and CenterUnitCount, following the KeepGrow
' option. It then resets the opening heights and logs the update.
Option Explicit On
Option Strict On
Imports WeltaRia
Imports TormeVex

Public Class BayCalculationProperties

#Region "Interface"
    ''' <summary>
    ''' Leaves CalculationOptions as Nothing. RecalculateProperties reads
    ''' CalculationOptions.KeepGrowStatus when a flanker or center frame width changes, so assign
    ''' options before setting those widths.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Fills the private fields directly instead of going through the property setters. Loading
    ''' therefore triggers no recalculation and writes no log entry.
    ''' </summary>
    Public Sub New(ByVal SourceWindowset As WeltaRia.AWindowset)
        Me.New()

        Dim NewOptions As BayCalculationOptions

        'Create a new calculation options.
        NewOptions = New BayCalculationOptions()

        'Get the keep grow property
        If SourceWindowset.GrowSize Then
            ' GrowSize True selects KeepGrow, which lets the overall widths follow unit changes.
            ' Otherwise KeepOpenings holds the overall frame width fixed, and the other units
            ' absorb the difference.
            NewOptions.KeepGrowStatus = KeepGrowOptions.KeepGrow
        Else
            NewOptions.KeepGrowStatus = KeepGrowOptions.KeepOpenings
        End If

        oCalculationOptions = NewOptions

        'Get number wide
        iNumberWide = SourceWindowset.NumberWide

        'Grab all values from the dimensions in the windowset.
        dAngleOfDeflection = SourceWindowset.Dimensions.GetDimensionValue("Angle Of Deflection")
        dProjection = SourceWindowset.Dimensions.GetDimensionValue("Projection")

        dOverallFrameWidth = SourceWindowset.Dimensions.GetDimensionValue("Overall Frame Width")
        dOverallFrameHeight = SourceWindowset.Dimensions.GetDimensionValue("Overall Frame Height")

        ' Each window overwrites the shared flanker or center fields. With several center windows,
        ' the last one enumerated supplies the center values, and the same applies between the
        ' left and right flankers.
        For Each CurrentWindow As WeltaRia.Window In SourceWindowset.Windows
            Select Case CurrentWindow.WindowLocation
                Case WeltaRia.StandardWindowLocations.LeftSide, WeltaRia.StandardWindowLocations.RightSide
                    dFlankerUnitsFrameWidth = CurrentWindow.Dimensions.GetDimensionValue("Frame Width")
                    dFlankerUnitsFrameHeight = CurrentWindow.Dimensions.GetDimensionValue("Frame Height")
                    dFlankerUnitsOpeningWidth = CurrentWindow.Dimensions.GetDimensionValue("Opening Width")
                    dFlankerUnitsOpeningHeight = CurrentWindow.Dimensions.GetDimensionValue("Opening Height")
                Case Else
                    dCenterUnitsFrameWidth = CurrentWindow.Dimensions.GetDimensionValue("Frame Width")
                    dCenterUnitsFrameHeight = CurrentWindow.Dimensions.GetDimensionValue("Frame Height")
                    dCenterUnitsOpeningWidth = CurrentWindow.Dimensions.GetDimensionValue("Opening Width")
                    dCenterUnitsOpeningHeight = CurrentWindow.Dimensions.GetDimensionValue("Opening Height")
            End Select
        Next

        dOverallOpeningWidth = SourceWindowset.Dimensions.GetDimensionValue("Overall Opening Width")
        dOverallOpeningHeight = SourceWindowset.Dimensions.GetDimensionValue("Overall Opening Height")
    End Sub

    ''' <summary>
    ''' Writes values back narrowed to Single. Both flankers receive the same values, and so do
    ''' all center units.
    ''' </summary>
    Public Sub ApplyPropertiesToWindowset(ByVal SourceWindowset As WeltaRia.AWindowset)
        ' CSng narrows each Double to about seven significant digits. A value read back after
        ' applying may therefore differ slightly from the Double held here.
        SourceWindowset.Dimensions.SetDimensionValue("Overall Frame Width", CSng(dOverallFrameWidth))
        SourceWindowset.Dimensions.SetDimensionValue("Overall Frame Height", CSng(dOverallFrameHeight))

        SourceWindowset.Dimensions.SetDimensionValue("Angle Of Deflection", CSng(dAngleOfDeflection))
        SourceWindowset.Dimensions.SetDimensionValue("Projection", CSng(dProjection))

        SourceWindowset.Dimensions.SetDimensionValue("Overall Opening Width", CSng(dOverallOpeningWidth))
        SourceWindowset.Dimensions.SetDimensionValue("Overall Opening Height", CSng(dOverallOpeningHeight))

        For Each CurrentWindow As WeltaRia.Window In SourceWindowset.Windows
            Select Case CurrentWindow.WindowLocation
                Case WeltaRia.StandardWindowLocations.LeftSide, WeltaRia.StandardWindowLocations.RightSide
                    CurrentWindow.Dimensions.SetDimensionValue("Frame Width", CSng(dFlankerUnitsFrameWidth))
                    CurrentWindow.Dimensions.SetDimensionValue("Frame Height", CSng(dFlankerUnitsFrameHeight))
                    CurrentWindow.Dimensions.SetDimensionValue("Opening Width", CSng(dFlankerUnitsOpeningWidth))
                    CurrentWindow.Dimensions.SetDimensionValue("Opening Height", CSng(dFlankerUnitsOpeningHeight))
                Case Else

                    CurrentWindow.Dimensions.SetDimensionValue("Frame Width", CSng(dCenterUnitsFrameWidth))
                    CurrentWindow.Dimensions.SetDimensionValue("Frame Height", CSng(dCenterUnitsFrameHeight))
                    CurrentWindow.Dimensions.SetDimensionValue("Opening Width", CSng(dCenterUnitsOpeningWidth))
                    CurrentWindow.Dimensions.SetDimensionValue("Opening Height", CSng(dCenterUnitsOpeningHeight))

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Dispatches on which property changed. Members with no case here, such as the height
    ''' properties and the unit opening widths, change no width. The height reset and the log call
    ''' after the Select run for every member.
    ''' </summary>
    Private Sub RecalculateProperties(ByVal ModifiedProperty As StandardBayProperties)
        Select Case ModifiedProperty
            Case StandardBayProperties.None
                'This isn't a value to fire an update on.  The value is here for other methods that tie in with the calculation properties.

            Case StandardBayProperties.NumberWide
                'This isn't a value to fire an update on.  The number wide is hooked in with setn to generate breakout windowsets.

            Case StandardBayProperties.Projection

            Case StandardBayProperties.OverallOpeningWidth
                ' Example: overall opening 120 with proportion 0.25 gives each flanker an opening
                ' of 30. The center and frame values are left as they were.
                dFlankerUnitsOpeningWidth = dOverallOpeningWidth * dFlankerOpeningProportion

            Case StandardBayProperties.AngleOfDeflection, StandardBayProperties.OverallFrameWidth

                ' Example: overall frame 120, proportion 0.25 and NumberWide 3 give flankers of 30
                ' and one center unit of (120 - 60) / 1 = 60. An angle of 30 degrees then gives a
                ' projection of sin(30°) × 30 = 15.
                dFlankerUnitsFrameWidth = dOverallFrameWidth * dFlankerFrameProportion
                dProjection = GetProjectionFromFrameWidth(CSng(Me.AngleOfDeflection), CSng(dFlankerUnitsFrameWidth))
                ' The flanker opening width comes from the new projection and the flanker frame
                ' width through SolvePythagorian.
                dFlankerUnitsOpeningWidth = SharedLibrary.MathHelpers.SolvePythagorian(0, Me.dProjection, dFlankerUnitsFrameWidth)

                ' CenterUnitCount is 0 when NumberWide is 2. Double division by zero then yields
                ' Infinity or NaN rather than throwing.
                dCenterUnitsFrameWidth = ((dOverallFrameWidth - (dFlankerUnitsFrameWidth * 2)) / CenterUnitCount)
                dCenterUnitsOpeningWidth = dCenterUnitsFrameWidth
                ' The overall opening is rebuilt from the unit openings, so it stays the sum of
                ' two flankers plus every center unit.
                dOverallOpeningWidth = (dFlankerUnitsOpeningWidth * 2) + (dCenterUnitsOpeningWidth * CenterUnitCount)

            Case StandardBayProperties.FlankerUnitsFrameWidth
                ' Example: frame 30 at 60 degrees gives an opening of cos(60°) × 30 = 15 and a
                ' projection of sin(60°) × 30 ≈ 25.98.
                dFlankerUnitsOpeningWidth = GetOpeningWidthFromFrameWidth(CSng(dAngleOfDeflection), CSng(dFlankerUnitsFrameWidth))
                dProjection = GetProjectionFromFrameWidth(CSng(Me.AngleOfDeflection), CSng(dFlankerUnitsFrameWidth))

                ' If KeepGrowStatus is neither option, only the flanker opening and the projection
                ' change.
                Select Case CalculationOptions.KeepGrowStatus
                    Case KeepGrowOptions.KeepGrow
                        dOverallFrameWidth = (dFlankerUnitsFrameWidth * 2) + (dCenterUnitsFrameWidth * CenterUnitCount)
                        dOverallOpeningWidth = (dFlankerUnitsOpeningWidth * 2) + (dCenterUnitsOpeningWidth * CenterUnitCount)

                    Case KeepGrowOptions.KeepOpenings
                        ' Example: overall frame 120, flankers 30 and one center unit give a
                        ' center width of 60, so the overall frame stays 120.
                        dCenterUnitsFrameWidth = ((dOverallFrameWidth - (dFlankerUnitsFrameWidth * 2)) / CenterUnitCount)
                        dCenterUnitsOpeningWidth = dCenterUnitsFrameWidth
                End Select

            ' Center openings always equal center frames, whichever KeepGrow option applies.
            Case StandardBayProperties.CenterUnitFrameWidth
                'Width is set to same value for center units.

                dCenterUnitsOpeningWidth = dCenterUnitsFrameWidth

                Select Case CalculationOptions.KeepGrowStatus
                    Case KeepGrowOptions.KeepGrow
                        dOverallFrameWidth = (dFlankerUnitsFrameWidth * 2) + (dCenterUnitsFrameWidth * CenterUnitCount)
                        dOverallOpeningWidth = (dFlankerUnitsOpeningWidth * 2) + (dCenterUnitsOpeningWidth * CenterUnitCount)
                    Case KeepGrowOptions.KeepOpenings
                        ' Example: overall frame 120 with one center unit of 60 leaves (120 - 60)
                        ' / 2 = 30 for each flanker.
                        dFlankerUnitsFrameWidth = ((dOverallFrameWidth - (dCenterUnitsFrameWidth * CenterUnitCount)) / 2)
                        dFlankerUnitsOpeningWidth = GetOpeningWidthFromFrameWidth(CSng(dAngleOfDeflection), CSng(dFlankerUnitsFrameWidth))
                End Select

                ' Recomputed after both branches because KeepOpenings may have just changed the
                ' flanker frame width.
                dProjection = GetProjectionFromFrameWidth(CSng(Me.AngleOfDeflection), CSng(dFlankerUnitsFrameWidth))
        End Select

        'Set all heights to equal the frame height
        dFlankerUnitsOpeningHeight = dFlankerUnitsFrameHeight
        ' Runs after every case. A value given to an opening-height setter is therefore replaced
        ' at once. The center opening height is taken from the flanker frame height.
        dCenterUnitsOpeningHeight = dFlankerUnitsFrameHeight
        dOverallOpeningHeight = dOverallFrameHeight

        'Writes status information.
        StatusLogging.WriteSimpleLogMessage("Bay Properties Updated.  Updated by """ & ModifiedProperty.ToString & """", SharedLibrary.StatusReportingHelpers.GenerateDetailedBayPropertiesReport(Me))
    End Sub

    ''' <summary>
    ''' Each helper takes the angle in degrees, converts it to radians and multiplies the tangent,
    ''' sine or cosine by the given length. The result is narrowed to Single.
    ''' </summary>
    Private Function GetProjectionFromOpeningWidth(ByVal AngleOfDeflection As Single, ByVal OpeningWidth As Single) As Single
        Return CSng(System.Math.Tan(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * OpeningWidth)
    End Function

    Private Function GetProjectionFromFrameWidth(ByVal AngleOfDeflection As Single, ByVal FrameWidth As Single) As Single
        ' Example: 30 degrees and a frame width of 40 give sin(30°) × 40 = 20.
        Return CSng(System.Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * FrameWidth)
    End Function
    Private Function GetOpeningWidthFromProjection(ByVal AngleOfDeflection As Single, ByVal Projection As Single) As Single
        Return CSng(System.Math.Tan(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * Projection)
    End Function

    Private Function GetOpeningWidthFromFrameWidth(ByVal AngleOfDeflection As Single, ByVal FrameWidth As Single) As Single
        ' Example: 60 degrees and a frame width of 40 give cos(60°) × 40 = 20.
        Return CSng(System.Math.Cos(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * FrameWidth)
    End Function

    Private Function GetFrameWidthFromOpeningWidth(ByVal AngleOfDeflection As Single, ByVal OpeningWidth As Single) As Single
        Return CSng(System.Math.Tan(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * OpeningWidth)
    End Function

    Private Function GetFrameWidthFromProjection(ByVal AngleOfDeflection As Single, ByVal Projection As Single) As Single
        Return CSng(System.Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * Projection)
    End Function

    ''' <summary>
    ''' Two units are counted as flankers. NumberWide 5 gives 3 center units, and a NumberWide below
    ''' 2 gives a negative count.
    ''' </summary>
    Public ReadOnly Property CenterUnitCount() As Integer
        Get
            Return NumberWide - 2
        End Get
    End Property

    ''' <summary>
    ''' Setting options triggers no recalculation; the new KeepGrowStatus takes effect on the next
    ''' frame-width change.
    ''' </summary>
    Public Property CalculationOptions() As BayCalculationOptions
        Get
            Return oCalculationOptions
        End Get
        Set(ByVal Value As BayCalculationOptions)
            oCalculationOptions = Value
        End Set
    End Property

    Public Property NumberWide() As Integer
        Get
            Return Me.iNumberWide
        End Get
        Set(ByVal Value As Integer)
            iNumberWide = Value
            ' The NumberWide case derives no widths. Center widths stay sized for the old count
            ' until another width property is set.
            RecalculateProperties(StandardBayProperties.NumberWide)
        End Set
    End Property

    ''' <summary>
    ''' The value is in degrees. Setting it redistributes all widths from the current overall frame
    ''' width, just as setting OverallFrameWidth does.
    ''' </summary>
    Public Property AngleOfDeflection() As Double
        Get
            Return Me.dAngleOfDeflection
        End Get
        Set(ByVal Value As Double)
            dAngleOfDeflection = Value
            RecalculateProperties(StandardBayProperties.AngleOfDeflection)
        End Set
    End Property

    Public Property Projection() As Double
        Get
            Return dProjection
        End Get
        Set(ByVal Value As Double)
            dProjection = Value
            RecalculateProperties(StandardBayProperties.Projection)
        End Set
    End Property

#Region "Standard Bay Overall Properties"

    Public Property OverallOpeningWidth() As Double
        Get
            Return Me.dOverallOpeningWidth
        End Get
        Set(ByVal Value As Double)
            dOverallOpeningWidth = Value
            RecalculateProperties(StandardBayProperties.OverallOpeningWidth)
        End Set
    End Property

    Public Property OverallOpeningHeight() As Double
        Get
            Return Me.dOverallOpeningHeight
        End Get
        Set(ByVal Value As Double)
            dOverallOpeningHeight = Value
            ' The recalculation copies the overall frame height over the value just stored.
            RecalculateProperties(StandardBayProperties.OverallOpeningHeight)
        End Set
    End Property

    Public Property OverallFrameWidth() As Double
        Get
            Return dOverallFrameWidth
        End Get
        Set(ByVal Value As Double)
            dOverallFrameWidth = Value
            RecalculateProperties(StandardBayProperties.OverallFrameWidth)
        End Set
    End Property

    Public Property OverallFrameHeight() As Double
        Get
            Return dOverallFrameHeight
        End Get
        Set(ByVal Value As Double)
            dOverallFrameHeight = Value
            RecalculateProperties(StandardBayProperties.OverallFrameHeight)
        End Set
    End Property

    Public Property FlankerUnitsOpeningWidth() As Double
        Get
            Return dFlankerUnitsOpeningWidth
        End Get
        Set(ByVal Value As Double)
            dFlankerUnitsOpeningWidth = Value
            ' This member has no width case, so only the height reset and logging follow.
            RecalculateProperties(StandardBayProperties.FlankerUnitsOpeningWidth)
        End Set
    End Property

    Public Property FlankerUnitsOpeningHeight() As Double
        Get
            Return dFlankerUnitsOpeningHeight
        End Get
        Set(ByVal Value As Double)
            dFlankerUnitsOpeningHeight = Value
            RecalculateProperties(StandardBayProperties.CenterUnitOpeningHeight)
        End Set
    End Property

    Public Property FlankerUnitsFrameWidth() As Double
        Get
            Return dFlankerUnitsFrameWidth
        End Get
        Set(ByVal Value As Double)
            dFlankerUnitsFrameWidth = Value
            RecalculateProperties(StandardBayProperties.FlankerUnitsFrameWidth)
        End Set
    End Property

    Public Property FlankerUnitsFrameHeight() As Double
        Get
            Return dFlankerUnitsFrameHeight
        End Get
        Set(ByVal Value As Double)
            dFlankerUnitsFrameHeight = Value
            ' Flanker frame height feeds the flanker and center opening heights in the common tail
            ' of RecalculateProperties.
            RecalculateProperties(StandardBayProperties.FlankerUnitsFrameHeight)
        End Set
    End Property

    Public Property CenterUnitOpeningWidth() As Double
        Get
            Return dCenterUnitsOpeningWidth
        End Get
        Set(ByVal Value As Double)
            dCenterUnitsOpeningWidth = Value
            ' No width case handles this member. The next center frame-width change overwrites it
            ' with the center frame width.
            RecalculateProperties(StandardBayProperties.CenterUnitOpeningWidth)
        End Set
    End Property

    Public Property CenterUnitOpeningHeight() As Double
        Get
            Return dCenterUnitsOpeningHeight
        End Get
        Set(ByVal Value As Double)
            dCenterUnitsOpeningHeight = Value
            RecalculateProperties(StandardBayProperties.CenterUnitOpeningHeight)
        End Set
    End Property

    Public Property CenterUnitFrameWidth() As Double
        Get
            Return dCenterUnitsFrameWidth
        End Get
        Set(ByVal Value As Double)
            dCenterUnitsFrameWidth = Value
            RecalculateProperties(StandardBayProperties.CenterUnitFrameWidth)
        End Set
    End Property

    Public Property CenterUnitFrameHeight() As Double
        Get
            Return dCenterUnitsFrameHeight
        End Get
        Set(ByVal Value As Double)
            dCenterUnitsFrameHeight = Value
            RecalculateProperties(StandardBayProperties.CenterUnitFrameHeight)
        End Set
    End Property

    ''' <summary>
    ''' Setting a proportion recalculates nothing. It is read on the next OverallOpeningWidth,
    ''' OverallFrameWidth or AngleOfDeflection change. The default of 0.25 gives each flanker a
    ''' quarter, so two flankers take half.
    ''' </summary>
    Public Property FlankerOpeningProportion() As Double
        Get
            Return dFlankerOpeningProportion
        End Get
        Set(ByVal Value As Double)
            dFlankerOpeningProportion = Value
        End Set
    End Property

    Public Property FlankerFrameProportion() As Double
        Get
            Return dFlankerFrameProportion
        End Get
        Set(ByVal Value As Double)
            dFlankerFrameProportion = Value
        End Set
    End Property

#End Region
#End Region

#Region "Private Variables"
    ''' <summary>
    ''' Nothing until the windowset constructor runs or CalculationOptions is assigned.
    ''' </summary>
    Private oCalculationOptions As BayCalculationOptions
    Private iNumberWide As Integer
    Private dAngleOfDeflection As Double
    Private dProjection As Double

    'Bay Overall Window Properties
    Private dOverallOpeningWidth As Double
    Private dOverallOpeningHeight As Double
    Private dOverallFrameWidth As Double
    Private dOverallFrameHeight As Double

    'Flanker Window Properties
    Private dFlankerUnitsOpeningWidth As Double
    Private dFlankerUnitsOpeningHeight As Double
    Private dFlankerUnitsFrameWidth As Double
    Private dFlankerUnitsFrameHeight As Double

    'Center Window Properties
    Private dCenterUnitsOpeningWidth As Double
    Private dCenterUnitsOpeningHeight As Double
    Private dCenterUnitsFrameWidth As Double
    Private dCenterUnitsFrameHeight As Double

    'Bay Calculation Percentages
    Private dFlankerOpeningProportion As Double = 0.25
    Private dFlankerFrameProportion As Double = 0.25

#End Region
End Class
