' Holds a bow windowset's overall and per-unit dimensions as Doubles, loads them from an
' AWindowset and writes them back with ApplyPropertiesToWindowset. Each property setter stores its
' value and then calls RecalculateProperties with a StandardBowProperties tag naming what changed.
' That call rederives the dependent unit widths, the projection, the overall frame width and the
' opening heights, then logs a report. The calculation loops run to NumberWide, so each unit array
' must hold at least NumberWide entries. Angles are in degrees and are converted to radians inside
' the trigonometry helpers.
Imports TormeVex

Public Class BowCalculationProperties

    ''' <summary>
    ''' Set from the source windowset's GrowSize in the constructor; otherwise it is only passed
    ''' through CalculationOptions and is not read by the recalculation.
    ''' </summary>
    Private oCalculationOptions As BowCalculationOptions

    ''' <summary>
    ''' Unit count that bounds the projection loops and divides overall widths into even unit
    ''' shares; changing it does not resize the unit arrays.
    ''' </summary>
    Private iNumberWide As Integer
    Private dAngleOfDeflection As Double
    Private dProjection As Double
    Private dOverallOpeningWidth As Double
    Private dOverallOpeningHeight As Double
    Private dOverallFrameWidth As Double
    Private dOverallFrameHeight As Double

    ''' <summary>
    ''' One slot per window, in the order of the windowset's Windows list. The getters return these
    ''' arrays themselves, so editing an element in place does not trigger RecalculateProperties.
    ''' </summary>
    Private dUnitOpeningWidth() As Double
    Private dUnitOpeningHeight() As Double
    Private dUnitFrameWidth() As Double
    Private dUnitFrameHeight() As Double

    ''' <summary>
    ''' Leaves the unit arrays as Nothing, so they must be assigned before any setter runs
    ''' RecalculateProperties, which reads them.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(SourceWindowset As AWindowset)
        Me.New()

        Dim tmpStruct As BowCalculationOptions = New BowCalculationOptions

        ' The flag is inverted: a windowset with GrowSize True gets KeepGrowUnchecked.
        If SourceWindowset.GrowSize Then
            tmpStruct.KeepGrowStatus = KeepGrowOptions.KeepGrowUnchecked
        Else
            tmpStruct.KeepGrowStatus = KeepGrowOptions.KeepGrowChecked
        End If

        oCalculationOptions = tmpStruct

        Me.iNumberWide = SourceWindowset.NumberWide

        Me.dAngleOfDeflection = SourceWindowset.Dimensions.GetDimensionValue("Angle Of Deflection")
        Me.dProjection = SourceWindowset.Dimensions.GetDimensionValue("Projection")

        Me.dOverallFrameWidth = SourceWindowset.Dimensions.GetDimensionValue("Overall Frame Width")
        Me.dOverallFrameHeight = SourceWindowset.Dimensions.GetDimensionValue("Overall Frame Height")
        Me.dOverallOpeningWidth = SourceWindowset.Dimensions.GetDimensionValue("Overall Opening Width")
        Me.dOverallOpeningHeight = SourceWindowset.Dimensions.GetDimensionValue("Overall Opening Height")

        ' ReDim takes the upper bound, so each array gets exactly Windows.Count slots; an empty
        ' Windows list gives zero-length arrays.
        ReDim Me.dUnitFrameWidth(SourceWindowset.Windows.Count - 1)
        ReDim Me.dUnitFrameHeight(SourceWindowset.Windows.Count - 1)
        ReDim Me.dUnitOpeningWidth(SourceWindowset.Windows.Count - 1)
        ReDim Me.dUnitOpeningHeight(SourceWindowset.Windows.Count - 1)

        ' Each value is stored at the position IndexOf returns for that window, keeping the arrays
        ' aligned with the list order.
        For Each tmpWindow As Window In SourceWindowset.Windows
            Me.dUnitFrameWidth(SourceWindowset.Windows.IndexOf(tmpWindow)) = tmpWindow.Dimensions.GetDimensionValue("Frame Width")
            Me.dUnitFrameHeight(SourceWindowset.Windows.IndexOf(tmpWindow)) = tmpWindow.Dimensions.GetDimensionValue("Frame Height")
            Me.dUnitOpeningWidth(SourceWindowset.Windows.IndexOf(tmpWindow)) = tmpWindow.Dimensions.GetDimensionValue("Opening Width")
            Me.dUnitOpeningHeight(SourceWindowset.Windows.IndexOf(tmpWindow)) = tmpWindow.Dimensions.GetDimensionValue("Opening Height")
        Next

    End Sub

    ''' <summary>
    ''' Copies every stored value back by name, narrowing each Double to Single with CSng. The
    ''' windowset must have no more windows than the unit arrays have slots.
    ''' </summary>
    Public Sub ApplyPropertiesToWindowset(SourceWindowset As AWindowset)
        SourceWindowset.Dimensions.SetDimensionValue("Overall Frame Width", CSng(Me.dOverallFrameWidth))
        SourceWindowset.Dimensions.SetDimensionValue("Overall Frame Height", CSng(Me.dOverallFrameHeight))
        SourceWindowset.Dimensions.SetDimensionValue("Overall Opening Width", CSng(Me.dOverallOpeningWidth))
        SourceWindowset.Dimensions.SetDimensionValue("Overall Opening Height", CSng(Me.dOverallOpeningHeight))

        SourceWindowset.Dimensions.SetDimensionValue("Angle Of Deflection", CSng(Me.dAngleOfDeflection))
        SourceWindowset.Dimensions.SetDimensionValue("Projection", CSng(Me.dProjection))

        For Each tmpWindow As Window In SourceWindowset.Windows
            tmpWindow.Dimensions.SetDimensionValue("Frame Width", CSng(Me.dUnitFrameWidth(SourceWindowset.Windows.IndexOf(tmpWindow))))
            tmpWindow.Dimensions.SetDimensionValue("Frame Height", CSng(Me.dUnitFrameHeight(SourceWindowset.Windows.IndexOf(tmpWindow))))
            tmpWindow.Dimensions.SetDimensionValue("Opening Width", CSng(Me.dUnitOpeningWidth(SourceWindowset.Windows.IndexOf(tmpWindow))))
            tmpWindow.Dimensions.SetDimensionValue("Opening Height", CSng(Me.dUnitOpeningHeight(SourceWindowset.Windows.IndexOf(tmpWindow))))
        Next
    End Sub

    ''' <summary>
    ''' Rederives the dependent values from the property named by ModifiedProperty. It may call
    ''' itself once, and every call, nested or not, ends in the shared tail that sums frame widths,
    ''' copies heights and logs. As a result, one setter can write two log entries.
    ''' </summary>
    Private Sub RecalculateProperties(ModifiedProperty As StandardBowProperties)
        Select Case ModifiedProperty
            Case StandardBowProperties.OverallOpeningWidth
                ' Splits the overall opening width evenly over NumberWide units, for example 120
                ' over 3 units gives 40 each.
                For i As Integer = 0 To UBound(Me.dUnitOpeningWidth)
                    Me.dUnitOpeningWidth(i) = Me.dOverallOpeningWidth / Me.NumberWide
                Next
                ' The nested pass runs the opening-width branch below. Back here, ModifiedProperty
                ' matches neither branch, so only the shared tail repeats.
                RecalculateProperties(StandardBowProperties.UnitOpeningWidth)
            ' The frame width is split evenly, and the nested pass derives unit openings and the
            ' projection from those frame shares. The overall opening width is then rebuilt as the
            ' sum of the new openings.
            Case StandardBowProperties.AngleOfDeflection, StandardBowProperties.OverallFrameWidth
                For i As Integer = 0 To UBound(Me.dUnitFrameWidth)
                    Me.dUnitFrameWidth(i) = Me.dOverallFrameWidth / Me.NumberWide
                Next
                RecalculateProperties(StandardBowProperties.UnitFrameWidth)

                Me.dOverallOpeningWidth = 0
                For Each tmpOpeningWidth As Double In dUnitOpeningWidth
                    Me.dOverallOpeningWidth += tmpOpeningWidth
                Next
            Case Else

        End Select

        ' AngleOfDeflection reaches this branch as well, so after the frame-width pass above, the
        ' frame widths are derived again from the openings just computed.
        If ModifiedProperty = StandardBowProperties.UnitOpeningWidth OrElse ModifiedProperty = StandardBowProperties.AngleOfDeflection Then
            Me.dProjection = 0

            ' The centre position is NumberWide / 2 + 0.5. For 3 units that is 2, so units 1 and 3
            ' each get one angle step of deflection, and unit 2 gets none.
            For i As Integer = 0 To (iNumberWide - 1)
                Dim dTemp As Double = 0
                If (i + 1) < (Me.NumberWide / 2) + 0.5 Then
                    ' The unit's deflection is the angle times its step distance from the centre.
                    ' Its projection is tan(deflection) times its opening width, with the Double
                    ' arguments narrowed to Single.
                    dTemp = Me.GetProjectionFromOpeningWidth(Me.dAngleOfDeflection * Math.Abs(CommonLibrary.GeneralMath.Round(Me.NumberWide / 2 + 0.5) - (i + 1)), Me.dUnitOpeningWidth(i))
                ElseIf (i + 1) > (Me.NumberWide / 2) + 0.5 Then
                    dTemp = Me.GetProjectionFromOpeningWidth(Me.dAngleOfDeflection * Math.Abs(CommonLibrary.GeneralMath.Round(Me.NumberWide / 2 + 0.5, direction:=GeneralMath.RoundDirection.RoundUp) - (i + 1)), Me.dUnitOpeningWidth(i))
                ElseIf (i + 1) = (Me.NumberWide / 2) + 0.5 Then
                    dTemp = 0
                End If
                ' The frame width comes from SolvePythagorian, given the opening width and the
                ' projection, with 2 * Double.Epsilon in the third slot.
                Me.dUnitFrameWidth(i) = SharedLibrary.MathHelpers.SolvePythagorian(Me.dUnitOpeningWidth(i), dTemp, 2 * Double.Epsilon)
                ' Only positions below NumberWide / 2 add to the total. For 3 units, i = 0 and 1
                ' qualify; the centre unit adds 0, so the projection equals unit 1's value.
                If i < (Me.NumberWide / 2) Then
                    Me.dProjection += dTemp
                End If
            Next
        ElseIf ModifiedProperty = StandardBowProperties.UnitFrameWidth Then

            ' This is the inverse pass. Each unit's projection is sin(deflection) times its frame
            ' width, using the same centre and step rules as the opening-width branch.
            Me.dProjection = 0
            For i As Integer = 0 To (iNumberWide - 1)
                Dim dTemp As Double = 0
                If (i + 1) < (Me.NumberWide / 2) + 0.5 Then
                    dTemp = Me.GetProjectionFromFrameWidth(Me.dAngleOfDeflection * Math.Abs(CommonLibrary.GeneralMath.Round(Me.NumberWide / 2 + 0.5) - (i + 1)), Me.dUnitFrameWidth(i))
                ElseIf (i + 1) > (Me.NumberWide / 2) + 0.5 Then
                    dTemp = Me.GetProjectionFromFrameWidth(Me.dAngleOfDeflection * Math.Abs(CommonLibrary.GeneralMath.Round(Me.NumberWide / 2 + 0.5, direction:=GeneralMath.RoundDirection.RoundUp) - (i + 1)), Me.dUnitFrameWidth(i))
                ElseIf (i + 1) = (Me.NumberWide / 2) + 0.5 Then
                    dTemp = 0
                End If
                ' The same helper is used with the epsilon moved to the first slot and the frame
                ' width in the third, giving the opening width from the frame width and the
                ' projection.
                Me.dUnitOpeningWidth(i) = SharedLibrary.MathHelpers.SolvePythagorian(2 * Double.Epsilon, dTemp, Me.dUnitFrameWidth(i))
                ' This limit matches the one in the opening-width branch, so only the units
                ' before the centre are summed.
                If i < (Me.NumberWide / 2) Then
                    Me.dProjection += dTemp
                End If
            Next
        End If
        ' Runs for every tag; for example, unit frame widths of 40, 42 and 40 give an overall
        ' frame width of 122.
        Me.dOverallFrameWidth = 0
        For Each tmpFrameWidth As Double In dUnitFrameWidth
            Me.dOverallFrameWidth += tmpFrameWidth
        Next

        ' Opening heights are overwritten with the frame heights, so a value set through
        ' UnitOpeningHeight is replaced here. The frame height array must be at least as long as
        ' the opening height array.
        For i As Integer = 0 To UBound(Me.dUnitOpeningHeight)
            Me.dUnitOpeningHeight(i) = Me.dUnitFrameHeight(i)
        Next
        ' Takes the first unit's height, so at least one unit is required.
        Me.dOverallOpeningHeight = Me.dUnitOpeningHeight(0)

        StatusLogging.WriteSimpleLogMessage("Bow Properties Updated.  Updated by """ & ModifiedProperty.ToString() & """", SharedLibrary.StatusReportingHelpers.GenerateDetailedBowPropertiesReport(Me))
    End Sub

    ''' <summary>
    ''' Each helper converts degrees to radians and scales the given length by one trigonometric
    ''' ratio, returning Single.
    ''' </summary>
    Private Function GetProjectionFromOpeningWidth(ByVal AngleOfDeflection As Single, ByVal OpeningWidth As Single) As Single
        GetProjectionFromOpeningWidth = CSng(Math.Tan(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * OpeningWidth)
    End Function

    Private Function GetProjectionFromFrameWidth(ByVal AngleOfDeflection As Single, ByVal FrameWidth As Single) As Single
        GetProjectionFromFrameWidth = CSng(Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * FrameWidth)
    End Function

    Private Function GetOpeningWidthFromProjection(ByVal AngleOfDeflection As Single, ByVal Projection As Single) As Single
        GetOpeningWidthFromProjection = CSng(Math.Tan(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * Projection)
    End Function

    Private Function GetOpeningWidthFromFrameWidth(ByVal AngleOfDeflection As Single, ByVal FrameWidth As Single) As Single
        GetOpeningWidthFromFrameWidth = CSng(Math.Cos(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * FrameWidth)
    End Function

    Private Function GetFrameWidthFromOpeningWidth(ByVal AngleOfDeflection As Single, ByVal OpeningWidth As Single) As Single
        GetFrameWidthFromOpeningWidth = CSng(Math.Tan(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * OpeningWidth)
    End Function

    Private Function GetFrameWidthFromProjection(ByVal AngleOfDeflection As Single, ByVal Projection As Single) As Single
        GetFrameWidthFromProjection = CSng(Math.Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(AngleOfDeflection)) * Projection)
    End Function

    Public Property CalculationOptions() As BowCalculationOptions
        Get
            Return Me.oCalculationOptions
        End Get
        Set(ByVal Value As BowCalculationOptions)
            Me.oCalculationOptions = Value
        End Set
    End Property

    ''' <summary>
    ''' No Select case or branch handles NumberWide, so setting it only reruns the shared tail, and
    ''' existing unit widths are not re-split.
    ''' </summary>
    Public Property NumberWide() As Integer
        Get
            Return Me.iNumberWide
        End Get
        Set(ByVal Value As Integer)
            Me.iNumberWide = Value
            Me.RecalculateProperties(StandardBowProperties.NumberWide)
        End Set
    End Property

    Public Property AngleOfDeflection() As Double
        Get
            Return Me.dAngleOfDeflection
        End Get
        Set(ByVal Value As Double)
            Me.dAngleOfDeflection = Value
            Me.RecalculateProperties(StandardBowProperties.AngleOfDeflection)
        End Set
    End Property

    ''' <summary>
    ''' Like NumberWide, Projection matches neither branch, so the stored value is overwritten only
    ''' by a later opening-width or frame-width pass.
    ''' </summary>
    Public Property Projection() As Double
        Get
            Return Me.dProjection
        End Get
        Set(ByVal Value As Double)
            Me.dProjection = Value
            Me.RecalculateProperties(StandardBowProperties.Projection)
        End Set
    End Property

    Public Property OverallOpeningWidth() As Double
        Get
            Return Me.dOverallOpeningWidth
        End Get
        Set(ByVal Value As Double)
            Me.dOverallOpeningWidth = Value
            Me.RecalculateProperties(StandardBowProperties.OverallOpeningWidth)
        End Set
    End Property

    Public Property OverallOpeningHeight() As Double
        Get
            Return Me.dOverallOpeningHeight
        End Get
        Set(ByVal Value As Double)
            Me.dOverallOpeningHeight = Value
            Me.RecalculateProperties(StandardBowProperties.OverallOpeningHeight)
        End Set
    End Property

    Public Property OverallFrameWidth() As Double
        Get
            Return Me.dOverallFrameWidth
        End Get
        Set(ByVal Value As Double)
            Me.dOverallFrameWidth = Value
            Me.RecalculateProperties(StandardBowProperties.OverallFrameWidth)
        End Set
    End Property

    Public Property OverallFrameHeight() As Double
        Get
            Return Me.dOverallFrameHeight
        End Get
        Set(ByVal Value As Double)
            Me.dOverallFrameHeight = Value
            Me.RecalculateProperties(StandardBowProperties.OverallFrameHeight)
        End Set
    End Property

    ''' <summary>
    ''' The assigned array is kept as the caller's own array instance, and the new openings drive
    ''' the projection and frame widths.
    ''' </summary>
    Public Property UnitOpeningWidth() As Double()
        Get
            Return Me.dUnitOpeningWidth
        End Get
        Set(ByVal Value() As Double)
            Me.dUnitOpeningWidth = Value
            Me.RecalculateProperties(StandardBowProperties.UnitOpeningWidth)
        End Set
    End Property

    Public Property UnitOpeningHeight() As Double()
        Get
            Return Me.dUnitOpeningHeight
        End Get
        Set(ByVal Value() As Double)
            Me.dUnitOpeningHeight = Value
            Me.RecalculateProperties(StandardBowProperties.UnitOpeningHeight)
        End Set
    End Property

    ''' <summary>
    ''' New unit frame widths drive the opening widths and the projection through the frame-width
    ''' branch.
    ''' </summary>
    Public Property UnitFrameWidth() As Double()
        Get
            Return Me.dUnitFrameWidth
        End Get
        Set(ByVal Value() As Double)
            Me.dUnitFrameWidth = Value
            Me.RecalculateProperties(StandardBowProperties.UnitFrameWidth)
        End Set
    End Property

    Public Property UnitFrameHeight() As Double()
        Get
            Return Me.dUnitFrameHeight
        End Get
        Set(ByVal Value() As Double)
            Me.dUnitFrameHeight = Value
            Me.RecalculateProperties(StandardBowProperties.UnitFrameHeight)
        End Set
    End Property
End Class
