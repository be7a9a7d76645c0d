''' <summary>
''' Operation adorners draw symbols over an adorned ADP to show how it opens. AOperationAdorner
''' places every one on the "Operation" layer at draw order 1000 and reports a general operation
''' kind that the subclasses override. SwingingOperationAdorner draws two open lines meeting at the
''' middle of one side edge. SlidingOperationAdorner draws a closed arrow outline centred on the
''' adorned ADP, by default a third of its size. Each Recalculate clears Components and rebuilds
''' them from the adorned ADP's current geometry and the direction property, so a direction change
''' shows only after the next Recalculate. Directions are written as integer Value attributes and
''' read back in LoadCustomSerialization.
''' </summary>
Public MustInherit Class AOperationAdorner : Inherits AADPAdorner

#Region "Shared"
    ''' <summary>
    ''' Subclasses override GeneralOperationType to return Swinging or Sliding, which lets code
    ''' holding the base type tell the two kinds apart without casting.
    ''' </summary>
    Public Enum GeneralOperationTypes
        NotSpecified = 0
        Swinging
        Sliding
    End Enum
#End Region

#Region "Constructors"

    Public Sub New(ByVal NewAdorningADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAdorningADP)

        ' Every operation adorner is given the same layer name and draw order here, before any
        ' subclass constructor runs.
        DrawingSettings.LayerName = "Operation"
        DrawingSettings.LayerDrawOrder = 1000
    End Sub

#End Region

#Region "Base Overrides"

#Region "Data"

#End Region

#Region "Properties"

    Public Overridable ReadOnly Property GeneralOperationType() As GeneralOperationTypes
        Get
            Return GeneralOperationTypes.NotSpecified
        End Get
    End Property

#End Region

#Region "Events"


#End Region

#Region "Functions"

    Public Overrides Sub Dispose()
        MyBase.Dispose()

    End Sub

#End Region

#End Region

End Class

Public Class SwingingOperationAdorner : Inherits AOperationAdorner

#Region "Shared"

    Public Enum SwingingDirections
        NotSpecified = 0
        Left
        Right
    End Enum

#End Region

#Region "Constructors"

    Public Sub New(ByVal NewAdorningADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAdorningADP)

        ' The two swing lines form an open V, so the outline is not joined back to its start.
        CloseShape = False
    End Sub

    Public Sub New(ByVal NewAdorningADP As AAdvacnedDrawingParametric, ByVal NewSwingingDirection As SwingingDirections)
        Me.New(NewAdorningADP)

        Me.SwingingDirection = NewSwingingDirection
    End Sub

#End Region

#Region "Base Overrides"

#Region "Data"

#End Region

#Region "Properties"

    Private oSwingingDirection As SwingingDirections = SwingingDirections.NotSpecified
    Public Property SwingingDirection() As SwingingDirections
        Get
            Return oSwingingDirection
        End Get
        Set(ByVal value As SwingingDirections)
            ' Unlike the drawing detail setters, this raises PropertyChanged on every assignment,
            ' even when the value is unchanged.
            oSwingingDirection = value
            OnPropertyChanged("SwingingDirection")
        End Set
    End Property

    Public Overrides ReadOnly Property GeneralOperationType() As AOperationAdorner.GeneralOperationTypes
        Get
            Return GeneralOperationTypes.Swinging
        End Get
    End Property

#End Region

#Region "Events"


#End Region

#Region "Functions"

    Public Overrides Sub Dispose()
        MyBase.Dispose()

    End Sub

    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        ' Clearing first makes each recalculation replace the lines rather than add to them.
        ' NotSpecified leaves Components empty.
        Components.Clear()

        Select Case SwingingDirection
            Case SwingingDirections.Left
                ' Left puts the apex at the middle of the left edge. For an ADP at (0,0) sized 100
                ' by 60, the first line runs from the right-bottom vertex to (0,30) and the second
                ' from (0,30) to the right-top vertex.
                Components.Add(New LineComponent(SharedLibrary.DrawingHelpers.GetRightBottomPoint(AdorningADP.GetAllVerticies), New PointD(AdorningADP.StartX, AdorningADP.StartY + (AdorningADP.Height / 2)), False))
                Components.Add(New LineComponent(New PointD(AdorningADP.StartX, AdorningADP.StartY + (AdorningADP.Height / 2)), SharedLibrary.DrawingHelpers.GetRightTopPoint(AdorningADP.GetAllVerticies), False))
            Case SwingingDirections.Right
                ' Right mirrors Left: the apex sits at (StartX+Width, StartY+Height/2), joined to
                ' the left-bottom and left-top vertices.
                Components.Add(New LineComponent(SharedLibrary.DrawingHelpers.GetLeftBottomPoint(AdorningADP.GetAllVerticies), New PointD(AdorningADP.StartX + AdorningADP.Width, AdorningADP.StartY + (AdorningADP.Height / 2)), False))
                Components.Add(New LineComponent(New PointD(AdorningADP.StartX + AdorningADP.Width, AdorningADP.StartY + (AdorningADP.Height / 2)), SharedLibrary.DrawingHelpers.GetLeftTopPoint(AdorningADP.GetAllVerticies), False))
        End Select

    End Sub

    Protected Overrides Function GetClonedInstance() As AAdvacnedDrawingParametric
        Return New SwingingOperationAdorner(AdorningADP)
    End Function

    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        Writer.WriteStartElement("SwingingDirection")
        Writer.WriteAttributeString("Value", CType(SwingingDirection, Integer).ToString)
        Writer.WriteEndElement()

    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim ErrorString As String = ""

        Select Case SourceNode.Name
            Case "SwingingDirection"
                ' CInt converts the Value text to the enum, so "2" gives Right. An empty or
                ' non-numeric Value throws InvalidCastException.
                SwingingDirection = CInt(FoundStandardValue)
            Case Else
                ErrorString += MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return ErrorString
    End Function

#End Region

#End Region

End Class

Public Class SlidingOperationAdorner : Inherits AOperationAdorner

#Region "Shared"

    ''' <summary>
    ''' Only Left, Right, Up and Down have drawing cases in Recalculate, and any other member yields
    ''' no components. Written integers follow declaration order: Up is 3 and Down is 4.
    ''' </summary>
    Public Enum SlidingDirections
        NotSpecified = 0
        Left
        Right
        Up
        Down
        nodirection
        None
        toleft
        toright
    End Enum

#End Region

#Region "Constructors"

    Public Sub New(ByVal NewAdorningADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAdorningADP)

        ' The arrow outline is filled with right-diagonal hatching.
        FillStyle = Controls.RenderControl.Primes.PrimeFill.RightDiagonal
    End Sub

    Public Sub New(ByVal NewAdorningADP As AAdvacnedDrawingParametric, ByVal NewSlidingDirection As SlidingDirections)
        Me.New(NewAdorningADP)

        Me.SlidingDirection = NewSlidingDirection
    End Sub

#End Region

#Region "Base Overrides"

#Region "Data"

#End Region

#Region "Properties"

    Private oSlidingDirection As SlidingDirections = SlidingDirections.NotSpecified
    Public Property SlidingDirection() As SlidingDirections
        Get
            Return oSlidingDirection
        End Get
        Set(ByVal value As SlidingDirections)
            oSlidingDirection = value
            OnPropertyChanged("SlidingDirection")
        End Set
    End Property

    Public Overrides ReadOnly Property GeneralOperationType() As AOperationAdorner.GeneralOperationTypes
        Get
            Return GeneralOperationTypes.Sliding
        End Get
    End Property

#End Region

#Region "Events"


#End Region

#Region "Functions"

    Public Overrides Sub Dispose()
        MyBase.Dispose()

    End Sub

    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        Components.Clear()

        ' A size of zero or less defaults to a third of the adorned ADP, so a 90 by 60 ADP gives a
        ' 30 by 20 arrow. Once set, the size is kept on later calls even if the ADP is resized.
        If Width <= 0 Then Width = AdorningADP.Width / 3.0
        If Height <= 0 Then Height = AdorningADP.Height / 3.0
        ' Centres the arrow box on the ADP. For an ADP at (0,0) sized 90 by 60 with a 30 by 20
        ' arrow, StartX is 0+45-15=30 and StartY is 0+30-10=20.
        StartX = AdorningADP.StartX + (AdorningADP.Width / 2) - (Width / 2)
        StartY = AdorningADP.StartY + (AdorningADP.Height / 2) - (Height / 2)


        Select Case SlidingDirection
            Case SlidingDirections.Left
                ' Each later segment starts at the end of the previous component, chaining the
                ' seven lines into one outline whose last point returns to the first. For the 30
                ' by 20 box at (30,20) the Left path is (30,30), (45,40), (45,35), (60,35),
                ' (60,25), (45,25), (45,20), (30,30).
                Components.Add(New LineComponent(New PointD(StartX, StartY + (Height / 2)), New PointD(StartX + (Width / 2), StartY + Height), ComponentLocations.LeftHead, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width / 2), StartY + (Height * 0.75)), ComponentLocations.RightSide, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + Width, StartY + (Height * 0.75)), ComponentLocations.Head, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + Width, StartY + (Height * 0.25)), ComponentLocations.RightSide, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width / 2), StartY + (Height * 0.25)), ComponentLocations.Sill, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width / 2), StartY), ComponentLocations.RightSide, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX, StartY + (Height / 2)), ComponentLocations.LeftSill, False))
            Case SlidingDirections.Right
                ' Right starts the shaft on the left edge between a quarter and three quarters of
                ' the height and puts the tip at (StartX+Width, StartY+Height/2).
                Components.Add(New LineComponent(New PointD(StartX, StartY + (Height * 0.25)), New PointD(StartX, StartY + (Height * 0.75)), ComponentLocations.LeftSide, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width / 2), StartY + (Height * 0.75)), ComponentLocations.Head, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width / 2), StartY + Height), ComponentLocations.LeftSide, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + Width, StartY + (Height / 2)), ComponentLocations.RightHead, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width / 2), StartY), ComponentLocations.RightSill, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width / 2), StartY + (Height * 0.25)), ComponentLocations.LeftSide, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX, StartY + (Height * 0.25)), ComponentLocations.Sill, False))

            Case SlidingDirections.Up
                ' Up runs the shaft from StartY to half height between a quarter and three
                ' quarters of the width. The head widens to the full width, with its tip at
                ' (StartX+Width/2, StartY+Height).
                Components.Add(New LineComponent(New PointD(StartX + (Width * 0.25), StartY), New PointD(StartX + (Width * 0.25), StartY + (Height / 2)), ComponentLocations.LeftSide, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX, StartY + (Height / 2)), ComponentLocations.Sill, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width / 2), StartY + Height), ComponentLocations.LeftHead, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + Width, StartY + (Height / 2)), ComponentLocations.RightHead, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width * 0.75), StartY + (Height / 2)), ComponentLocations.Sill, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width * 0.75), StartY), ComponentLocations.RightSide, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width * 0.25), StartY), ComponentLocations.Sill, False))
            Case SlidingDirections.Down
                ' Down puts the tip at (StartX+Width/2, StartY) with the head spanning the full
                ' width at half height. The shaft, between a quarter and three quarters of the
                ' width, reaches StartY+Height.
                Components.Add(New LineComponent(New PointD(StartX + (Width / 2), StartY), New PointD(StartX, StartY + (Height / 2)), ComponentLocations.LeftSill, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width * 0.25), StartY + (Height / 2)), ComponentLocations.Head, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width * 0.25), StartY + Height), ComponentLocations.LeftSide, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width * 0.75), StartY + Height), ComponentLocations.Head, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width * 0.75), StartY + (Height / 2)), ComponentLocations.RightSide, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + Width, StartY + (Height / 2)), ComponentLocations.Head, False))
                Components.Add(New LineComponent(Components(Components.Count - 1), New PointD(StartX + (Width / 2), StartY), ComponentLocations.RightSill, False))
        End Select

    End Sub

    Protected Overrides Function GetClonedInstance() As AAdvacnedDrawingParametric
        Return New SlidingOperationAdorner(AdorningADP)
    End Function

    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        Writer.WriteStartElement("SlidingDirection")
        ' Stored as an integer, so Up is written as "3" and Down as "4".
        Writer.WriteAttributeString("Value", CType(SlidingDirection, Integer).ToString)
        Writer.WriteEndElement()

    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim ErrorString As String = ""

        Select Case SourceNode.Name
            Case "SlidingDirection"
                ' Same conversion as the swinging adorner: an empty or non-numeric Value throws
                ' InvalidCastException.
                SlidingDirection = CInt(FoundStandardValue)
            Case Else
                ErrorString += MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return ErrorString
    End Function

#End Region

#End Region

End Class
