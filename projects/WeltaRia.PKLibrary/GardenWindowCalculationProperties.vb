' Holds the dimensions of a garden windowset as a flat set of numbers so they can be edited
' together and written back. The constructor reads the overall sizes from the windowset's named
' dimensions and reads per-unit frame sizes from each window by its location.
' ApplyPropertiesToWindowset writes the sizes back under the same names, walking Windows in the
' same order so the center and transom arrays line up. The setters for number wide, overall width,
' overall height, flanker width and slope call RecalculateProperties, which rederives the
' dependent widths and heights from the slope angle and the mull sizes; the remaining setters
' store only their own value.
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary
Public Class GardenWindowCalculationProperties

#Region "Member Variables"

    Private iNumberWide As Integer

    ''' <summary>
    ''' Counts every window not covered by NumberWide, all of which are taken as transom units.
    ''' </summary>
    Private iNumberWideTransom As Integer

    Private dOverallFrameWidth As Double

    Private dOverallFrameHeight As Double

    Private dOverallFlankerWidth As Double

    Private dGardenWindowSlope As Double

    Private dFlankerUnitsFrameWidth As Double

    Private dFlankerUnitsFrameHeight As Double

    Private dFlankerShortSideHeight As Double

    ''' <summary>
    ''' One width per center unit, sized NumberWide - 2 by the constructor and indexed in the order
    ''' the center windows appear in Windows.
    ''' </summary>
    Private dCenterUnitsFrameWidth() As Double

    Private dCenterUnitsFrameHeight As Double

    Private dTransomCenterUnitFrameHeight As Double

    ''' <summary>
    ''' One width per transom unit, indexed in the order the transom windows appear in Windows.
    ''' </summary>
    Private dTransomCenterUnitFrameWidth() As Double

    ''' <summary>
    ''' Windowset that RecalculateProperties and GetHorizontalMullHeight read for mull and width
    ''' sizes.
    ''' </summary>
    Private gwWindowset As AWindowset

    ''' <summary>
    ''' Location filters passed to the shared width and mull helpers; the center list holds three
    ''' locations and the top list holds only Transom.
    ''' </summary>
    Private listTopLocations As List(Of StandardWindowLocations) = New List(Of StandardWindowLocations)

    Private listCenterLocations As List(Of StandardWindowLocations) = New List(Of StandardWindowLocations)

#End Region

#Region "Construction / Deconstruction"

    Public Sub New()

    End Sub

    Public Sub New(ByVal SourceWindowset As AWindowset)
        Me.new()
        Me.gwWindowset = SourceWindowset

        ' A new instance starts with empty lists, so each list is filled once here before
        ' RecalculateProperties hands it to the helpers.
        If listCenterLocations.Count = 0 Then
            listCenterLocations.Add(StandardWindowLocations.CenterItem)
            listCenterLocations.Add(StandardWindowLocations.Center1)
            listCenterLocations.Add(StandardWindowLocations.Center2)
        End If
        If listTopLocations.Count = 0 Then
            listTopLocations.Add(StandardWindowLocations.Transom)
        End If

        Dim koptions As New GardenWindowCalculationOptions

        If SourceWindowset.GrowSize Then
            koptions.KeepGrowStatus = KeepGrowOptions.KeepGrowHeight
        Else
            koptions.KeepGrowStatus = KeepGrowOptions.KeepNoGrow
        End If

        ' With 5 windows and NumberWide 4, this gives one transom.
        iNumberWide = SourceWindowset.NumberWide
        iNumberWideTransom = SourceWindowset.Windows.Count - iNumberWide


        dGardenWindowSlope = SourceWindowset.Dimensions.GetDimensionValue("Garden Window Slope")

        dOverallFlankerWidth = SourceWindowset.Dimensions.GetDimensionValue("Garden Window Flanker Width")
        dOverallFrameWidth = SourceWindowset.Dimensions.GetDimensionValue("Overall Frame Width")
        dOverallFrameHeight = SourceWindowset.Dimensions.GetDimensionValue("Overall Frame Height")

        ' NumberWide includes the two flankers, so 5 wide gives indices 0 to 2 (three center
        ' units), and NumberWide 2 gives an empty array.
        ReDim dCenterUnitsFrameWidth(iNumberWide - 3)
        ReDim dTransomCenterUnitFrameWidth(iNumberWideTransom - 1)

        Dim dummycounter As Integer = 0
        Dim dummycounter2 As Integer = 0
        ' Only the LeftItem window supplies flanker sizes, and ApplyPropertiesToWindowset writes
        ' the same values to both flankers.
        For Each kwindow As Window In SourceWindowset.Windows
            Select Case kwindow.WindowLocation
                Case StandardWindowLocations.LeftItem
                    dFlankerUnitsFrameWidth = kwindow.Dimensions.GetDimensionValue("Frame Width")
                    dFlankerUnitsFrameHeight = kwindow.Dimensions.GetDimensionValue("Frame Height")
                    dFlankerShortSideHeight = kwindow.Dimensions.GetDimensionValue("Frame Short Side")
                Case StandardWindowLocations.CenterItem, StandardWindowLocations.Center1, StandardWindowLocations.Center2
                    ' Precondition: there are at most NumberWide - 2 center windows and at most
                    ' iNumberWideTransom transoms, or the index runs past the array. Height is a
                    ' single shared value, so the last center window read sets it.
                    dCenterUnitsFrameWidth(dummycounter) = kwindow.Dimensions.GetDimensionValue("Frame Width")
                    dCenterUnitsFrameHeight = kwindow.Dimensions.GetDimensionValue("Frame Height")
                    dummycounter += 1
                Case StandardWindowLocations.Transom
                    dTransomCenterUnitFrameWidth(dummycounter2) = kwindow.Dimensions.GetDimensionValue("Frame Width")
                    dTransomCenterUnitFrameHeight = kwindow.Dimensions.GetDimensionValue("Frame Height")
                    dummycounter2 += 1
            End Select
        Next


    End Sub

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Writes every value as Single. Center and transom widths are handed out by position, so
    ''' Windows must be in the same order as when this object was built.
    ''' </summary>
    Public Sub ApplyPropertiesToWindowset(ByVal SourceWindowset As AWindowset)
        SourceWindowset.Dimensions.SetDimensionValue("Overall Frame Width", CType(dOverallFrameWidth, Single))
        SourceWindowset.Dimensions.SetDimensionValue("Overall Frame Height", CType(dOverallFrameHeight, Single))
        SourceWindowset.Dimensions.SetDimensionValue("Garden Window Slope", CType(dGardenWindowSlope, Single))
        SourceWindowset.Dimensions.SetDimensionValue("Garden Window Flanker Width", CType(dOverallFlankerWidth, Single))

        Dim dummycounter As Integer = 0
        Dim dummycounter2 As Integer = 0

        For Each kwindow As Window In SourceWindowset.Windows
            Select Case kwindow.WindowLocation
                Case StandardWindowLocations.LeftItem, StandardWindowLocations.RightItem
                    ' Flanker frame width is taken from the overall flanker width, not from
                    ' FlankerUnitsFrameWidth.
                    kwindow.Dimensions.SetDimensionValue("Frame Width", CType(dOverallFlankerWidth, Single))
                    kwindow.Dimensions.SetDimensionValue("Frame Height", CType(dFlankerUnitsFrameHeight, Single))
                    kwindow.Dimensions.SetDimensionValue("Frame Short Side", CType(dFlankerShortSideHeight, Single))
                Case StandardWindowLocations.CenterItem, StandardWindowLocations.Center1, StandardWindowLocations.Center2
                    kwindow.Dimensions.SetDimensionValue("Frame Width", CType(dCenterUnitsFrameWidth(dummycounter), Single))
                    kwindow.Dimensions.SetDimensionValue("Frame Height", CType(dCenterUnitsFrameHeight, Single))
                    dummycounter += 1
                Case StandardWindowLocations.Transom
                    kwindow.Dimensions.SetDimensionValue("Frame Width", CType(dTransomCenterUnitFrameWidth(dummycounter2), Single))
                    kwindow.Dimensions.SetDimensionValue("Frame Height", CType(dTransomCenterUnitFrameHeight, Single))
                    dummycounter2 += 1
            End Select
        Next


    End Sub

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Rederives the dependent sizes after ModifiedProperty has changed. Each case first adjusts
    ''' the values tied to the edited one. The common block after the Select then recomputes the
    ''' transom height and the short side from the flanker width, flanker height and slope, so
    ''' values with no case of their own, such as NumberWide and GardenWindowSlope, still get that
    ''' part.
    ''' </summary>
    Private Sub RecalculateProperties(ByVal ModifiedProperty As StandardGardenWindowProperties)
        ' Both are taken once on entry, so they reflect the slope and flanker sizes as they stand
        ' before the case changes them.
        Dim CosTheta As Double = GetCosineOfGardenSlope()
        Dim TanTheta As Double = GetTangentOfGardenSlope()
        Select Case ModifiedProperty
            Case StandardGardenWindowProperties.OverallFrameWidth
                ' New method for determining mull width using locations.
                Dim dblTemp2 As Double = dOverallFrameWidth
                Dim dblTemp3 As Double = dOverallFrameWidth
                Dim dblCMullWidth As Double = SharedLibrary.BayBowGWHelpers.GetMullWidthByLocation(gwWindowset, listCenterLocations)
                Dim dblTMullWidth As Double = SharedLibrary.BayBowGWHelpers.GetMullWidthByLocation(gwWindowset, listTopLocations)

                dblTemp2 -= dblCMullWidth
                dblTemp3 -= dblTMullWidth

                ' Example: overall width 100, center mull width 2 and three center units give 98 /
                ' 3 ≈ 32.67 each. An empty array leaves the loop unrun.
                For x As Integer = 0 To UBound(dCenterUnitsFrameWidth)
                    dCenterUnitsFrameWidth(x) = dblTemp2 / (UBound(dCenterUnitsFrameWidth) + 1)
                Next

                For x As Integer = 0 To UBound(dTransomCenterUnitFrameWidth)
                    dTransomCenterUnitFrameWidth(x) = dblTemp3 / (UBound(dTransomCenterUnitFrameWidth) + 1)
                Next

            Case StandardGardenWindowProperties.CenterUnitWidth

                ' Overall width becomes the width reported by GetWidthByLocation for the transom
                ' locations, and the center units split that width less the center mulls.
                Dim dblTemp3 As Double = SharedLibrary.BayBowGWHelpers.GetMullWidthByLocation(gwWindowset, listCenterLocations)
                Dim dblTotalWidthTop As Double = SharedLibrary.BayBowGWHelpers.GetWidthByLocation(gwWindowset, listTopLocations)

                For x As Integer = 0 To UBound(dCenterUnitsFrameWidth)
                    dCenterUnitsFrameWidth(x) = (dblTotalWidthTop - dblTemp3) / (UBound(dCenterUnitsFrameWidth) + 1)
                Next

                dOverallFrameWidth = dblTotalWidthTop
            Case StandardGardenWindowProperties.TransomWidth
                ' Overall width is taken from the width reported by GetWidthByLocation for the
                ' center locations.
                Dim dblBottomWidth As Double = SharedLibrary.BayBowGWHelpers.GetWidthByLocation(gwWindowset, listCenterLocations)
                Dim dblMullTopWidth As Double = SharedLibrary.BayBowGWHelpers.GetMullWidthByLocation(gwWindowset, listTopLocations)

                For x As Integer = 0 To UBound(dTransomCenterUnitFrameWidth)
                    dTransomCenterUnitFrameWidth(x) += (dblBottomWidth - dblMullTopWidth) / (UBound(dTransomCenterUnitFrameWidth) + 1)
                Next
                dOverallFrameWidth = dblBottomWidth
            Case StandardGardenWindowProperties.OverallFrameHeight
                ' Flankers take the full overall height. The short side is then that height less
                ' the rise across the flanker, width × tan; for example, 40 − 10 × 1 = 30.
                dFlankerUnitsFrameHeight = dOverallFrameHeight
                If CosTheta > 0 And dFlankerUnitsFrameWidth > 0 Then
                    ' Transom height is the sloped length over the flanker, width / cos; for
                    ' example, 10 / 0.7071 ≈ 14.14 at 45 degrees.
                    dTransomCenterUnitFrameHeight = dFlankerUnitsFrameWidth / CosTheta
                End If
                If TanTheta > 0 And dFlankerUnitsFrameWidth > 0 And dFlankerUnitsFrameHeight > 0 Then
                    dFlankerShortSideHeight = dFlankerUnitsFrameHeight - (dFlankerUnitsFrameWidth * TanTheta)
                    dCenterUnitsFrameHeight = dFlankerShortSideHeight
                End If
            Case StandardGardenWindowProperties.FlankerHeight
                dOverallFrameHeight = dFlankerUnitsFrameHeight
                If CosTheta > 0 And dFlankerUnitsFrameWidth > 0 Then
                    dTransomCenterUnitFrameHeight = dFlankerUnitsFrameWidth / CosTheta
                End If
                If TanTheta > 0 And dFlankerUnitsFrameWidth > 0 And dFlankerUnitsFrameHeight > 0 Then
                    dFlankerShortSideHeight = dFlankerUnitsFrameHeight - (dFlankerUnitsFrameWidth * TanTheta)
                    dCenterUnitsFrameHeight = dFlankerShortSideHeight
                End If

            Case StandardGardenWindowProperties.FlankerWidth
                dOverallFlankerWidth = dFlankerUnitsFrameWidth
                If CosTheta > 0 And dFlankerUnitsFrameWidth > 0 Then
                    dTransomCenterUnitFrameHeight = dFlankerUnitsFrameWidth / CosTheta
                End If

                If TanTheta > 0 And dFlankerShortSideHeight > 0 And dFlankerUnitsFrameWidth > 0 Then
                    ' This reverses the short-side rule: height = width × tan + short side. So
                    ' width 10, tan 1 and short side 30 give 40, which also becomes the overall
                    ' height.
                    dFlankerUnitsFrameHeight = (dFlankerUnitsFrameWidth * TanTheta) + dFlankerShortSideHeight
                    dOverallFrameHeight = dFlankerUnitsFrameHeight
                End If
            Case StandardGardenWindowProperties.SideExtrusionsHeight
                ' Flanker frame width is reset to the overall flanker width before the heights are
                ' rederived.
                dFlankerUnitsFrameWidth = dOverallFlankerWidth
                If CosTheta > 0 And dFlankerUnitsFrameWidth > 0 Then
                    dTransomCenterUnitFrameHeight = dFlankerUnitsFrameWidth / CosTheta
                End If
                If TanTheta > 0 And dFlankerShortSideHeight > 0 And dFlankerUnitsFrameWidth > 0 Then
                    dFlankerUnitsFrameHeight = (dFlankerUnitsFrameWidth * TanTheta) + dFlankerShortSideHeight
                    dOverallFrameHeight = dFlankerUnitsFrameHeight
                End If
            Case StandardGardenWindowProperties.CenterUnitHeight
                ' Center units and flankers share the short side, so editing one sets the other.
                dFlankerShortSideHeight = (dCenterUnitsFrameHeight)
                If CosTheta > 0 And dFlankerUnitsFrameWidth > 0 Then
                    dTransomCenterUnitFrameHeight = dFlankerUnitsFrameWidth / CosTheta
                End If

                If TanTheta > 0 And dFlankerShortSideHeight > 0 And dFlankerUnitsFrameWidth > 0 Then
                    dFlankerUnitsFrameHeight = (dFlankerUnitsFrameWidth * TanTheta) + dFlankerShortSideHeight
                    dOverallFrameHeight = dFlankerUnitsFrameHeight
                End If
            Case StandardGardenWindowProperties.CenterUnitsShortSideHeight
                dCenterUnitsFrameHeight = (dFlankerShortSideHeight)
                If CosTheta > 0 And dFlankerUnitsFrameWidth > 0 Then
                    dTransomCenterUnitFrameHeight = dFlankerUnitsFrameWidth / CosTheta
                End If

                If TanTheta > 0 And dFlankerShortSideHeight > 0 And dFlankerUnitsFrameWidth > 0 Then
                    dFlankerUnitsFrameHeight = (dFlankerUnitsFrameWidth * TanTheta) + dFlankerShortSideHeight
                    dOverallFrameHeight = dFlankerUnitsFrameHeight
                End If
        End Select

        ' This runs on every call and resets the transom height before the mull is subtracted
        ' below, so repeated calls subtract the mull only once.
        If CosTheta > 0 And dFlankerUnitsFrameWidth > 0 Then
            dTransomCenterUnitFrameHeight = dFlankerUnitsFrameWidth / CosTheta
        End If

        ' Because this runs after the cases, the short side always ends consistent with the
        ' flanker height. After a case that derived the height from the short side, it returns the
        ' same short side.
        If TanTheta > 0 And dFlankerUnitsFrameHeight > 0 And dFlankerUnitsFrameWidth > 0 Then
            dFlankerShortSideHeight = dFlankerUnitsFrameHeight - (TanTheta * dFlankerUnitsFrameWidth)
            dCenterUnitsFrameHeight = dFlankerShortSideHeight
        End If

        If CosTheta > 0 And dFlankerUnitsFrameWidth > 0 And dTransomCenterUnitFrameHeight > 0 Then
            ' Transom height is reduced by the bottom mull height of the transom windows.
            dTransomCenterUnitFrameHeight = dTransomCenterUnitFrameHeight - Me.GetHorizontalMullHeight


        End If


    End Sub

    ''' <summary>
    ''' Uses the stored slope in degrees when it is set. Otherwise it derives the angle from the
    ''' flanker rise over its width; for example, height 40, short side 30 and width 10 give atan(1)
    ''' = 45 degrees and cos ≈ 0.7071. It returns 0 when neither source is available, and callers
    ''' then skip every slope-based step.
    ''' </summary>
    Private Function GetCosineOfGardenSlope() As Double
        If dGardenWindowSlope > 0 And dFlankerUnitsFrameWidth > 0 Then
            Return Math.Cos(SharedLibrary.MathHelpers.ConvertDegreesToRadians(dGardenWindowSlope))
        ElseIf dFlankerUnitsFrameHeight > 0 And dFlankerShortSideHeight > 0 And dFlankerUnitsFrameWidth > 0 Then
            Return Math.Cos(Math.Atan((dFlankerUnitsFrameHeight - dFlankerShortSideHeight) / dFlankerUnitsFrameWidth))
        End If
        Return 0.0
    End Function

    ''' <summary>
    ''' Uses the same two sources as the cosine. In the derived branch, tan(atan(r)) gives back the
    ''' ratio r itself, which is 1 in the cosine example.
    ''' </summary>
    Private Function GetTangentOfGardenSlope() As Double
        If dGardenWindowSlope > 0 And dFlankerUnitsFrameWidth > 0 Then
            Return Math.Tan(SharedLibrary.MathHelpers.ConvertDegreesToRadians(dGardenWindowSlope))
        ElseIf dFlankerUnitsFrameHeight > 0 And dFlankerShortSideHeight > 0 And dFlankerUnitsFrameWidth > 0 Then
            Return Math.Tan(Math.Atan((dFlankerUnitsFrameHeight - dFlankerShortSideHeight) / dFlankerUnitsFrameWidth))
        End If
        Return 0.0
    End Function


    ''' <summary>
    ''' Returns the first positive BottomMull height among the transom windows. If none is positive,
    ''' it returns the last height read, or 0 when no transom has a bottom mull.
    ''' </summary>
    Private Function GetHorizontalMullHeight() As Double
        'this now works with only one bottom mull. 
        Dim temp As New Single
        temp = 0.0
        For Each KAWindow As AWindow In gwWindowset.Windows
            Select Case KAWindow.WindowLocation
                Case StandardWindowLocations.Transom
                    If Not KAWindow.BottomMull Is Nothing Then
                        temp = KAWindow.BottomMull.Height
                        If temp > 0 Then
                            Return temp
                        End If
                    End If
            End Select
        Next
        Return temp
    End Function

#End Region
#Region "Public Properties"

    ''' <summary>
    ''' Derived from NumberWide each time it is read. The NumberWide setter does not resize the
    ''' width arrays.
    ''' </summary>
    Public ReadOnly Property CenterUnitCount() As Integer
        Get
            Return NumberWide - 2
        End Get
    End Property

    ''' <summary>
    ''' Fixed at construction and not updated when NumberWide changes.
    ''' </summary>
    Public ReadOnly Property TransomUnitCount() As Integer
        Get
            Return iNumberWideTransom
        End Get
    End Property

    Public Property NumberWide() As Integer
        Get
            Return iNumberWide
        End Get
        Set(ByVal Value As Integer)
            iNumberWide = Value
            RecalculateProperties(StandardGardenWindowProperties.NumberWide)
        End Set
    End Property


    Public Property OverallFrameWidth() As Double
        Get
            Return dOverallFrameWidth
        End Get
        Set(ByVal Value As Double)
            dOverallFrameWidth = Value
            RecalculateProperties(StandardGardenWindowProperties.OverallFrameWidth)
        End Set
    End Property

    Public Property OverallFrameHeight() As Double
        Get
            Return dOverallFrameHeight
        End Get
        Set(ByVal Value As Double)

            dOverallFrameHeight = Value
            RecalculateProperties(StandardGardenWindowProperties.OverallFrameHeight)
        End Set
    End Property

    Public Property FlankerUnitsFrameWidth() As Double
        Get
            Return dFlankerUnitsFrameWidth
        End Get
        Set(ByVal Value As Double)
            dFlankerUnitsFrameWidth = Value
            RecalculateProperties(StandardGardenWindowProperties.FlankerWidth)
        End Set
    End Property

    ''' <summary>
    ''' Stores this value only; the other heights keep their current values until a recalculating
    ''' setter runs.
    ''' </summary>
    Public Property FlankerUnitsFrameHeight() As Double
        Get
            Return dFlankerUnitsFrameHeight
        End Get
        Set(ByVal Value As Double)
            dFlankerUnitsFrameHeight = Value
        End Set
    End Property


    Public Property FlankerUnitsFrameShortSide() As Double
        Get
            Return dFlankerShortSideHeight
        End Get
        Set(ByVal Value As Double)
            dFlankerShortSideHeight = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the stored array itself, so changing its elements changes this object's widths
    ''' without any recalculation.
    ''' </summary>
    Public Property CenterUnitFrameWidth() As Double()
        Get
            Return dCenterUnitsFrameWidth
        End Get
        Set(ByVal Value() As Double)
            dCenterUnitsFrameWidth = Value
        End Set
    End Property

    Public Property CenterUnitFrameHeight() As Double
        Get
            Return dCenterUnitsFrameHeight
        End Get
        Set(ByVal Value As Double)
            dCenterUnitsFrameHeight = Value
        End Set
    End Property

    Public Property TransomCenterUnitFrameWidth() As Double()
        Get
            Return dTransomCenterUnitFrameWidth
        End Get
        Set(ByVal Value() As Double)
            dTransomCenterUnitFrameWidth = Value
        End Set
    End Property


    Public Property TransomCenterUnitFrameHeight() As Double
        Get
            Return dTransomCenterUnitFrameHeight
        End Get
        Set(ByVal Value As Double)
            dTransomCenterUnitFrameHeight = Value
        End Set
    End Property


    ''' <summary>
    ''' GardenWindowSlope has no case in RecalculateProperties, so only the common block after the
    ''' Select applies the new angle.
    ''' </summary>
    Public Property GardenWindowSlope() As Double
        Get
            Return dGardenWindowSlope
        End Get
        Set(ByVal Value As Double)
            dGardenWindowSlope = Value
            RecalculateProperties(StandardGardenWindowProperties.GardenWindowSlope)
        End Set
    End Property

    ''' <summary>
    ''' Replacing the windowset changes which windows the mull helpers read, but leaves the stored
    ''' sizes as they are.
    ''' </summary>
    Public Property GardenWindowSet() As AWindowset
        Get
            Return gwWindowset
        End Get
        Set(ByVal value As AWindowset)
            gwWindowset = value
        End Set
    End Property

#End Region
End Class
