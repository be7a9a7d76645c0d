''' <summary>
'''      Standard Glass Parametric Class. 
''' </summary>
Public Class StandardGlassParametric
    Inherits GeneralShapeParametric


#Region "Constructors"

    ''' <summary>
    ''' Default empty Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' SourceWindow Based Constructor
    ''' </summary>
    Public Sub New(ByVal SourceWindow As AWindow)
        MyBase.New(SourceWindow)
    End Sub

#End Region


#Region "Private Properties"

#End Region


#Region "Public Properties"

    ''' <summary>
    ''' Daylight opening inside the glass. While it is set, InsideComponent returns it instead of
    ''' the glass itself.
    ''' </summary>
    Private oDLOComponent As GeneralShapeParametric
    ''' <summary>
    ''' DLO Rectangle Parametric 
    ''' </summary>
    Public Property DaylightOpeningComponent() As GeneralShapeParametric
        Get
            Return oDLOComponent
        End Get
        Set(ByVal Value As GeneralShapeParametric)
            ' Any non-null opening assigned here is made a closed, filled shape before the change
            ' is announced. Nothing is stored as is.
            oDLOComponent = Value
            If Not IsNothing(oDLOComponent) Then
                oDLOComponent.CloseShape = True
                oDLOComponent.FillStyle = ZALDETIA.Controls.RenderControl.Primes.PrimeFill.Fill
            End If
            OnPropertyChanged("DaylightOpeningComponent")
        End Set
    End Property


#End Region


#Region "Methods & Functions"

    ''' <summary>
    ''' Zero width or height still counts as drawable; only negative sizes are rejected.
    ''' </summary>
    Public Overrides Function ValidForDrawing() As Boolean
        If Me.Width < 0 Then
            Return (False)
        ElseIf Me.Height < 0 Then
            Return (False)
        Else
            Return (True)
        End If
    End Function

    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        ' The glass layers come first, then the opening's layers are appended. The opening is
        ' drawn with Nothing rather than with oALLayers.
        Dim oArrayList As ArrayList = MyBase.DrawMeLayers(oALLayers)
        If Not IsNothing(oDLOComponent) Then
            If oDLOComponent.ValidForDrawing() Then oArrayList.AddRange(oDLOComponent.DrawMeLayers(Nothing))
        End If
        Return (oArrayList)
    End Function


#End Region


#Region "Interface Method & Functions"

    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return (AdvancedDrawingParametricTypes.StandardGlass)
        End Get
    End Property

    Public Overrides Property InsideComponent() As GeneralShapeParametric
        Get
            If Not IsNothing(oDLOComponent) Then
                Return (oDLOComponent)
            Else
                Return (Me)
            End If
        End Get
        Set(ByVal Value As GeneralShapeParametric)
            ' The opening is replaced only when one already exists. Otherwise Value's
            ' properties are copied onto this glass.
            If Not IsNothing(oDLOComponent) Then
                ' Assigns the field directly, so the closing and filling done by
                ' DaylightOpeningComponent are skipped and no property change is raised.
                oDLOComponent = Value
            Else
                MyBase.CopyFromExisting(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only Rectangle and Custom shapes are accepted, and both are written out as a rectangle from
    ''' the glass bounds. The existing primes and segments on gl are cleared first. The daylight
    ''' opening must be set, since its bounds are read unguarded.
    ''' </summary>
    Public Sub UpdateGlassObject(ByVal gl As Glass)
        If Me.Shape <> ExtendedShapes.Rectangle And Me.Shape <> ExtendedShapes.Custom Then Throw New NotImplementedException("StandardGlassParametric.UpdateGlassObject has not been implemented for glass of shape " & Me.Shape.ToString)
        gl.GlassShape = WindowTypes.Rectangle
        gl.oPC.ClearPrimes()
        gl.GlassSegments.Clear()
        gl.DOSegments.Clear()
        gl.DrawOrNot = False
        gl.StartX = Me.StartX
        gl.StartY = Me.StartY
        gl.Width = Me.Width
        gl.Height = Me.Height
        Dim sx As Single = gl.StartX
        Dim sy As Single = gl.StartY
        Dim ex As Single = gl.StartX + gl.Width
        Dim ey As Single = gl.StartY + gl.Height
        ' The four edges form a closed loop. For StartX 10, StartY 20, Width 100 and Height 50, it
        ' runs (10,20)→(10,70)→(110,70)→(110,20)→(10,20). Coordinates are narrowed to Single.
        gl.GlassSegments.AddLineSegment(sx, sy, sx, ey)
        gl.GlassSegments.AddLineSegment(sx, ey, ex, ey)
        gl.GlassSegments.AddLineSegment(ex, ey, ex, sy)
        gl.GlassSegments.AddLineSegment(ex, sy, sx, sy)
        gl.DOStartX = Me.DaylightOpeningComponent.StartX
        gl.DOStartY = Me.DaylightOpeningComponent.StartY
        gl.DOWidth = Me.DaylightOpeningComponent.Width
        gl.DOHeight = Me.DaylightOpeningComponent.Height
        Dim doSX As Single = gl.DOStartX
        Dim doSY As Single = gl.DOStartY
        Dim doEX As Single = gl.DOStartX + gl.DOWidth
        Dim doEY As Single = gl.DOStartY + gl.DOHeight
        ' The opening's outline is traced in the same corner order as the glass edges.
        gl.DOSegments.AddLineSegment(doSX, doSY, doSX, doEY)
        gl.DOSegments.AddLineSegment(doSX, doEY, doEX, doEY)
        gl.DOSegments.AddLineSegment(doEX, doEY, doEX, doSY)
        gl.DOSegments.AddLineSegment(doEX, doSY, doSX, doSY)
    End Sub

    Public Overloads Sub CopyFromExisting(ByVal SourceObject As StandardGlassParametric)
        ' Calling through the base type means the call cannot bind back to this overload.
        CType(Me, AAdvacnedDrawingParametric).CopyFromExisting(SourceObject)
        ' The opening is shared with the source, not cloned. The setter re-applies closing and
        ' fill to that shared object.
        Me.DaylightOpeningComponent = SourceObject.DaylightOpeningComponent
    End Sub

    ''' <summary>
    ''' Builds the copy through the StandardGlassParametric overload of CopyFromExisting, so the
    ''' daylight opening is carried over.
    ''' </summary>
    Public Function Clone() As StandardGlassParametric
        Dim oGSP As New StandardGlassParametric
        oGSP.CopyFromExisting(Me)
        Return (oGSP)
    End Function

#End Region


End Class
