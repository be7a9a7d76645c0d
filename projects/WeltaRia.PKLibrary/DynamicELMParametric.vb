' Models a dynamic ELM built from two ELMParametric parts, a start and an end, separated by a
' spreader distance, and derives its length and bounding box from those parts. Rotate, Translate
' and both flips apply the same move to both parts and to the inherited reference lines, then
' recompute the bounding box from the parts. For drawing, GenerateTranslatedObject makes a copy in
' which the start part is turned by pi about its centre and the end part is stacked above it with
' the spreader gap. DrawMeLayers renders that copy's two parts plus an "Extensions" layer of lines
' joining extender points that share a key.
Imports WeltaRia.Helpers
Imports ZALDETIA.SharedLibrary

'************************************************************************
'*
'* File: DynamicELMParametric.vb
'*
'* Notes: Dynamic ELM Data Structures
'*
'************************************************************************
Public Class DynamicELMParametric
    Inherits AELMParametric

#Region "Private Variables"
    'ELM Data
    Private oStartELM As New ELMParametric
    ''' <summary>
    ''' Dispose disposes whichever part instances these fields hold at that moment, and
    ''' CopyFromExisting copies into them, so they are expected to be non-Nothing until disposal.
    ''' </summary>
    Private oEndELM As New ELMParametric

    ''' <summary>
    ''' Gap between the two parts, added straight into Length; while unset, the -1 default lowers
    ''' Length by one.
    ''' </summary>
    Private dSpreaderDistance As Double = -1

    ''' <summary>
    ''' When True, DrawMeLayers draws this object as it stands instead of building a translated
    ''' copy; GenerateTranslatedObject sets it on the copy it returns.
    ''' </summary>
    Private bTranslated As Boolean = False

    ''' <summary>
    ''' Chooses whether Length sums each part's VirtualLengthReferenceLine length or its plain
    ''' Length.
    ''' </summary>
    Private bCalculateFromVirtualLength As Boolean = True

#End Region
#Region "Public Functions"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The base is disposed first, then each part; each field is cleared after disposal so a second
    ''' Dispose call skips it.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()

        If Not oStartELM Is Nothing Then
            oStartELM.Dispose()
            oStartELM = Nothing
        End If
        If Not oEndELM Is Nothing Then
            oEndELM.Dispose()
            oEndELM = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Chaining to Me.New first guarantees both part instances exist, because CopyFromExisting
    ''' copies into the existing parts rather than replacing them.
    ''' </summary>
    Public Sub New(ByVal SourceELMParametric As DynamicELMParametric)

        Me.New

        CopyFromExisting(SourceELMParametric)

    End Sub

#End Region
#Region "Properties"

    ''' <summary>
    ''' The setter stores the given reference itself, so the caller's ELMParametric becomes the one
    ''' this object moves and disposes.
    ''' </summary>
    Public Property StartELM() As ELMParametric
        Get
            Return oStartELM
        End Get
        Set(ByVal Value As ELMParametric)
            oStartELM = Value
            OnPropertyChanged("StartELM")
        End Set
    End Property

    Public Property EndELM() As ELMParametric
        Get
            Return oEndELM
        End Get
        Set(ByVal Value As ELMParametric)
            oEndELM = Value
            OnPropertyChanged("EndELM")
        End Set
    End Property

    Public Property SpreaderDistance() As Double
        Get
            Return dSpreaderDistance
        End Get
        Set(ByVal Value As Double)
            dSpreaderDistance = Value
            OnPropertyChanged("SpreaderDistance")
        End Set
    End Property

    ''' <summary>
    ''' Length is the spreader gap plus both part lengths, e.g. a spread of 5 with virtual lengths
    ''' 10 and 12 gives 27; the setter inverts this, so setting 30 with those parts gives a spread
    ''' of 8.
    ''' </summary>
    Public Overrides Property Length() As Double
        Get
            If CalculateFromVirtualLength Then
                Return SpreaderDistance + StartELM.VirtualLengthReferenceLine.Length + EndELM.VirtualLengthReferenceLine.Length
            Else
                Return SpreaderDistance + StartELM.Length + EndELM.Length
            End If

        End Get
        Set(ByVal Value As Double)
            If CalculateFromVirtualLength Then
                SpreaderDistance = Value - StartELM.VirtualLengthReferenceLine.Length - EndELM.VirtualLengthReferenceLine.Length
            Else
                SpreaderDistance = Value - StartELM.Length - EndELM.Length
            End If

            ' The value is also stored in the base, although the getter above always recomputes it
            ' from the parts.
            MyBase.Length = Value
        End Set
    End Property

    Public Property Translated() As Boolean
        Get
            Return bTranslated
        End Get
        Set(ByVal Value As Boolean)
            bTranslated = Value
            OnPropertyChanged("Translated")
        End Set
    End Property

    Public Property CalculateFromVirtualLength() As Boolean
        Get
            Return bCalculateFromVirtualLength
        End Get
        Set(ByVal Value As Boolean)
            bCalculateFromVirtualLength = Value
            OnPropertyChanged("CalculateFromVirtualLength")
        End Set
    End Property

    ''' <summary>
    ''' Works on a copy so this object's geometry is never moved; the copy is flagged Translated so
    ''' drawing can use it directly.
    ''' </summary>
    Public Function GenerateTranslatedObject() As DynamicELMParametric

        Dim noNewObject As New DynamicELMParametric
        ' Both search points start at Single.MaxValue so the first extender point found replaces
        ' them; with no extender points they stay there.
        Dim ptStart As New PointD(Single.MaxValue, Single.MaxValue)
        Dim ptEnd As New PointD(Single.MaxValue, Single.MaxValue)

        ' The copy is taken before any transform, so the rotation pivot below, read from Me's
        ' StartELM, is the start part's centre before moving.
        noNewObject.CopyFromExisting(Me)


        'We will translate the dynamic ELM to the 0,(Start ELM Height) plane and rotate the start

        'First Rotate the Start ELM to Face Down

        noNewObject.StartELM.Rotate(New PointD(StartELM.StartX + (StartELM.Width / 2), StartELM.StartY + (StartELM.Height / 2)), Math.PI)

        'Translate the Start ELM to the 0,0 Plane
        noNewObject.StartELM.Translate(New PointD(noNewObject.StartELM.StartX, noNewObject.StartELM.StartY), New PointD(0, 0))

        'Translate the End ELM to the 0, (Start ELM Height) Plane
        noNewObject.EndELM.Translate(New PointD(noNewObject.EndELM.StartX, noNewObject.EndELM.StartY), New PointD(noNewObject.StartELM.StartX, noNewObject.StartELM.StartY + noNewObject.StartELM.Height + Me.SpreaderDistance))

        'Now that we have finished rotating and translating the e-ELMs we can translate the entire object
        'to be equal to the start point. The translate routine will handle the translation of the start ELM to be 
        'equal to the start point and the end ELM to be relocated to the same amount, preserving the current distance

        'Search for the minimum x and y coordinates for all connection points
        For Each StartExtenderPoint As KeyValuePair(Of String, PointD) In noNewObject.StartELM.ExtenderPoints
            ' Only X is compared and the test is strict, so among points with equal X the first
            ' one enumerated wins and its own Y is kept.
            If StartExtenderPoint.Value.X < ptStart.X Then

                'This is the new minimum point
                ptStart = New PointD(StartExtenderPoint.Value.X, StartExtenderPoint.Value.Y)

            End If
        Next
        'Now Search for the End
        For Each EndExtenderPoint As KeyValuePair(Of String, PointD) In noNewObject.EndELM.ExtenderPoints
            ' After this search the end part is shifted only in X, so its leftmost extender point
            ' lines up with the start's, e.g. ptStart (2,0) and ptEnd (5,40) move the end part by
            ' -3 in X.
            If EndExtenderPoint.Value.X < ptEnd.X Then

                'This is the new minimum point
                ptEnd = New PointD(EndExtenderPoint.Value.X, EndExtenderPoint.Value.Y)

            End If
        Next

        'Translate all of the ELM to the appropriate translation

        noNewObject.EndELM.Translate(ptEnd, New PointD(ptStart.X, ptEnd.Y))

        'Flag the object as having been translated
        noNewObject.Translated = True

        Return noNewObject

    End Function

    ''' <summary>
    ''' Angles that MathHelpers judges to be zero are ignored, which also leaves RotationAngle and
    ''' the bounding box untouched.
    ''' </summary>
    Public Overrides Sub Rotate(ByVal PivotPoint As PointD, ByVal Radians As Double)

        ' Do NOT rotate if radians is effectively zero
        If MathHelpers.AngleIsZero(Radians, True) = True Then
            Return
        End If

        'Rotate both ELMs
        StartELM.Rotate(PivotPoint, Radians)
        EndELM.Rotate(PivotPoint, Radians)

        'Add rotation angle
        RotationAngle += Radians

        ' The inherited reference lines turn about the same pivot so length and thickness stay in
        ' step with the parts.
        LengthReferenceLine.Rotate(PivotPoint, Radians)
        ThicknessReferenceLine.Rotate(PivotPoint, Radians)
        VirtualLengthReferenceLine.Rotate(PivotPoint, Radians)
        ' The bounding box is recomputed last because it reads the parts' new positions.
        RecalcuatePropertiesFromComponents()
    End Sub

#End Region
    Public Overrides Sub Translate(ByVal ReferencePoint As PointD, ByVal DestinationPoint As PointD)
        ' A move onto the same point returns early and skips the recalculation as well.
        If SharedLibrary.MathHelpers.PointsAreEqual(ReferencePoint, DestinationPoint) Then Return
        StartELM.Translate(ReferencePoint, DestinationPoint)
        EndELM.Translate(ReferencePoint, DestinationPoint)
        LengthReferenceLine.Translate(ReferencePoint, DestinationPoint)
        ThicknessReferenceLine.Translate(ReferencePoint, DestinationPoint)
        VirtualLengthReferenceLine.Translate(ReferencePoint, DestinationPoint)
        RecalcuatePropertiesFromComponents()
    End Sub

    ''' <summary>
    ''' There is no early exit, so each flip always moves every part and line and recalculates.
    ''' </summary>
    Public Overrides Sub FlipVertically(ByVal ReferencePoint As PointD)
        StartELM.FlipVertically(ReferencePoint)
        EndELM.FlipVertically(ReferencePoint)
        LengthReferenceLine.FlipVertically(ReferencePoint)
        ThicknessReferenceLine.FlipVertically(ReferencePoint)
        VirtualLengthReferenceLine.FlipVertically(ReferencePoint)
        RecalcuatePropertiesFromComponents()
    End Sub

    Public Overrides Sub FlipHorizontally(ByVal ReferencePoint As PointD)
        StartELM.FlipHorizontally(ReferencePoint)
        EndELM.FlipHorizontally(ReferencePoint)
        LengthReferenceLine.FlipHorizontally(ReferencePoint)
        ThicknessReferenceLine.FlipHorizontally(ReferencePoint)
        VirtualLengthReferenceLine.FlipHorizontally(ReferencePoint)
        RecalcuatePropertiesFromComponents()
    End Sub

    ''' <summary>
    ''' Each get builds a new list, start components followed by end components, so adding to or
    ''' removing from the returned list does not change the parts.
    ''' </summary>
    Public Overrides Property Components() As System.Collections.Generic.List(Of IComponent)
        Get
            Dim oList As New List(Of IComponent)
            oList.AddRange(StartELM.Components)
            oList.AddRange(EndELM.Components)
            Return oList
        End Get
        Set(ByVal Value As System.Collections.Generic.List(Of IComponent))
            Throw New Exception("Cannot Set Components Explicitly for Dynamic ELMs")
        End Set
    End Property

    ''' <summary>
    ''' The angle lives on the end part, so Rotate's increment and any set here write to
    ''' EndELM.RotationAngle.
    ''' </summary>
    Public Overrides Property RotationAngle() As Double
        Get
            Return EndELM.RotationAngle
        End Get
        Set(ByVal Value As Double)
            EndELM.RotationAngle = Value
            OnPropertyChanged("RotationAngle")
        End Set
    End Property

    Public Overrides ReadOnly Property ELMType() As ELMParametricTypes
        Get
            Return ELMParametricTypes.Dynamic
        End Get
    End Property

    ''' <summary>
    ''' The function name serves as the result; the parts are checked only when the base check
    ''' passes, and either part failing makes it False.
    ''' </summary>
    Public Overrides Function ValidForDrawing() As Boolean

        ValidForDrawing = MyBase.ValidForDrawing()

        If ValidForDrawing Then

            If Not StartELM.ValidForDrawing Then ValidForDrawing = False
            If Not EndELM.ValidForDrawing Then ValidForDrawing = False

        End If

    End Function


    ''' <summary>
    ''' Returns an empty list when invalid; otherwise the start part's primes, then the end part's,
    ''' then one "Extensions" container.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList

        Dim arPrimeList As New System.Collections.ArrayList
        Dim oDyanamicELMTranslated As DynamicELMParametric
        Dim oExtender As ZALDETIA.Controls.RenderControl.Primes.LayerContainer

        If ValidForDrawing() Then


            'Determine if the current ELM is translataed. If it is simply use the current object to display
            If Translated Then

                ' An already translated object is drawn in place, with no copy made.
                oDyanamicELMTranslated = Me

            Else

                oDyanamicELMTranslated = GenerateTranslatedObject()

            End If


            'Ensure that the config that we actually output, is configured correctly and has all appropriate connection points
            If oDyanamicELMTranslated.ValidForDrawing Then

                'Draw both sub-ELMs
                Dim arComponentList As System.Collections.ArrayList = oDyanamicELMTranslated.StartELM.DrawMeLayers(oALLayers)

                Call arPrimeList.AddRange(arComponentList)

                arComponentList = oDyanamicELMTranslated.EndELM.DrawMeLayers(oALLayers)

                Call arPrimeList.AddRange(arComponentList)

                ' The container is added after the loop even when no extender keys match, so it
                ' can be empty.
                oExtender = New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Extensions")

                For Each StartExtenderPoint As KeyValuePair(Of String, PointD) In oDyanamicELMTranslated.StartELM.ExtenderPoints

                    ' An extender line is drawn only for a start key that the end part also holds;
                    ' keys found on one side only get no line.
                    If EndELM.ExtenderPoints.ContainsKey(StartExtenderPoint.Key) Then

                        Dim oFirstPoint As PointD = StartExtenderPoint.Value
                        Dim oSecondPoint As PointD = oDyanamicELMTranslated.EndELM.ExtenderPoints(StartExtenderPoint.Key)

                        'Add the extender lines
                        Dim oLineComponent As New LineComponent(oFirstPoint, oSecondPoint, False)

                        ' Each line's primes go into the shared Extensions container rather than
                        ' straight into the result list.
                        Dim oPrimes() As Controls.RenderControl.Primes.ADrawItems = oLineComponent.GenerateGeneralPrimeList

                        For Each oPrime As Object In oPrimes
                            Call oExtender.AddPrime(oPrime)
                        Next

                    End If

                Next

                Call arPrimeList.Add(oExtender)


            End If

        End If

        Return arPrimeList

    End Function

    ''' <summary>
    ''' Start connector points come first, then end ones; as a List it keeps duplicate keys.
    ''' </summary>
    Public Overrides Function GetAllConnectionPoints() As System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of String, PointD))
        Dim oList As New List(Of KeyValuePair(Of String, PointD))

        For Each oKVP As KeyValuePair(Of String, PointD) In StartELM.ConnectorPoints
            oList.Add(oKVP)
        Next

        For Each oKVP As KeyValuePair(Of String, PointD) In EndELM.ConnectorPoints
            oList.Add(oKVP)
        Next

        Return oList
    End Function

    ''' <summary>
    ''' Returns a new list holding every connection point from GetAllConnectionPoints, with no
    ''' filtering applied here.
    ''' </summary>
    Public Overrides Function GetAllUnusedConnectionPoints() As System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of String, PointD))
        Dim oList As New List(Of KeyValuePair(Of String, PointD))

        oList.AddRange(GetAllConnectionPoints())

        Return oList
    End Function

    ''' <summary>
    ''' The base values are overwritten with the union of the two part boxes, e.g. start at (0,0)
    ''' size 10x20 and end at (2,25) size 8x20 give StartX 0, StartY 0, Width 10, Height 45.
    ''' </summary>
    Public Overrides Sub RecalcuatePropertiesFromComponents()

        MyBase.RecalcuatePropertiesFromComponents()

        'The Dynamic ELM Bounding Box is smaller than the bounding boxes of the internal ELMs. To calculate for Each
        'Top Left and Bottom Right. First determine the Top Left
        If StartELM.StartX < EndELM.StartX Then
            StartX = StartELM.StartX
        Else
            StartX = EndELM.StartX
        End If

        If StartELM.StartY < EndELM.StartY Then
            StartY = StartELM.StartY
        Else
            StartY = EndELM.StartY
        End If

        'Now the bottom right
        If StartELM.StartX + StartELM.Width > EndELM.StartX + EndELM.Width Then
            Width = StartELM.StartX + StartELM.Width - StartX
        Else
            Width = EndELM.StartX + EndELM.Width - StartX
        End If

        If StartELM.StartY + StartELM.Height > EndELM.StartY + EndELM.Height Then
            Height = StartELM.StartY + StartELM.Height - StartY
        Else
            Height = EndELM.StartY + EndELM.Height - StartY
        End If

    End Sub

    ''' <summary>
    ''' Part data is copied into this object's existing parts, so calling this after Dispose has
    ''' cleared them raises a NullReferenceException.
    ''' </summary>
    Public Sub CopyFromExisting(ByVal SourceObject As DynamicELMParametric)

        MyBase.CopyFromExisting(SourceObject)

        StartELM.CopyFromExisting(SourceObject.StartELM)
        EndELM.CopyFromExisting(SourceObject.EndELM)
        SpreaderDistance = SourceObject.SpreaderDistance
        Translated = SourceObject.Translated
        CalculateFromVirtualLength = SourceObject.CalculateFromVirtualLength

    End Sub


End Class
