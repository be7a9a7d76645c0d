''' <summary>
''' Pairs two drawing parametrics, a primary and a paired one, under a manager that acts as their
''' parent. The property setters keep each held child's ParentADP pointing at this manager and clear
''' it on the child being replaced. When recalculating with the Top method, a copy of the paired
''' shape is narrowed to fit between the primary's top corners and moved just inside them. The copy
''' is then carved against the primary, and the result is copied back into the paired child before
''' that child recalculates. Serialization, loading and child enumeration each cover both children
''' and the pairing method, as well as the base data.
''' </summary>
Public MustInherit Class AADPPairManager
    Inherits AEUEFParametric

#Region "Members"
    Private oPrimaryADP As AAdvacnedDrawingParametric = Nothing
    Private oPairedADP As AAdvacnedDrawingParametric = Nothing

    ''' <summary>
    ''' Defaults to NotSpecified, for which recalculation matches no case and changes neither child.
    ''' </summary>
    Private oPairingMethod As ADPPairingMethods = ADPPairingMethods.NotSpecified
#End Region

#Region "Properties"
    Public Property PrimaryADP() As AAdvacnedDrawingParametric
        Get
            Return oPrimaryADP
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            ' Compares by reference, so assigning the same instance raises no notification and
            ' leaves its parent link alone; the old child is detached before the new one is
            ' attached, so a replaced child no longer points back here.
            If Not (oPrimaryADP Is value) Then
                If oPrimaryADP IsNot Nothing Then oPrimaryADP.ParentADP = Nothing
                oPrimaryADP = value
                If oPrimaryADP IsNot Nothing Then oPrimaryADP.ParentADP = Me
                OnPropertyChanged("PrimaryADP")
            End If
        End Set
    End Property

    Public Property PairedADP() As AAdvacnedDrawingParametric
        Get
            Return oPairedADP
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            ' Same detach-then-attach order as PrimaryADP, so the paired child's ParentADP is this
            ' manager for as long as it is held.
            If Not (oPairedADP Is value) Then
                If oPairedADP IsNot Nothing Then oPairedADP.ParentADP = Nothing
                oPairedADP = value
                If oPairedADP IsNot Nothing Then oPairedADP.ParentADP = Me
                OnPropertyChanged("PairedADP")
            End If
        End Set
    End Property

    Public Property PairingMethod() As ADPPairingMethods
        Get
            Return oPairingMethod
        End Get
        Set(ByVal value As ADPPairingMethods)
            If oPairingMethod <> value Then
                oPairingMethod = value
                OnPropertyChanged("PairingMethod")
            End If
        End Set
    End Property

#End Region

#Region "Public Overloads Property"
    Public Overrides ReadOnly Property ADPManagerType() As ADPManagerTypes
        Get
            Return ADPManagerTypes.PairManager
        End Get
    End Property

#End Region

#Region "Shared"

#End Region

#Region "Interface"

#End Region

#Region "Public"


#End Region

#Region "Friend"

#End Region

#Region "Protected Overrides"

#End Region

#Region "Private"

#End Region

#Region "Protected MustOverrides"
    ''' <summary>
    ''' Use shared values to draw the ADP.
    ''' </summary>
    ''' <param name="RecalculationSource">The ADP where "Recalculate" was called first starting all other recalculations</param>
    ''' <param name="LastRecalculationSource">The immediate ADP which requested recalculation from this ADP</param>
    ''' <param name="RecalculationDirection">The ambient direction of the recalculation process</param>
    ''' <remarks></remarks>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        ' Nothing happens unless both children are set; the primary's vertices bound the space the
        ' paired shape must fit inside.
        If PrimaryADP IsNot Nothing And PairedADP IsNot Nothing Then
            Dim RestrictionPoints() As PointD = PrimaryADP.GetAllVerticies()

            Select Case PairingMethod
                Case ADPPairingMethods.Top
                    ' Works on a throwaway copy, so the paired child's geometry is replaced once,
                    ' by the final result.
                    Dim CarveComponent As New GeneralShapeParametric
                    CarveComponent.CopyFromExisting(PairedADP)

                    Dim LeftPoint As PointD = SharedLibrary.DrawingHelpers.GetLeftTopPoint(RestrictionPoints)
                    Dim RightPoint As PointD = SharedLibrary.DrawingHelpers.GetRightTopPoint(RestrictionPoints)

                    ' Keeps a 0.1 margin inside both top corners. Example: corners (0,10) and
                    ' (20,8) give X 0.1 and MaxWidth 19.8, and, since 10 is not below 8, Y 7.9,
                    ' the smaller corner Y less 0.1.
                    Dim PositionPointX As Double = LeftPoint.X + 0.1
                    Dim MaxWidth As Double = (RightPoint.X - 0.1) - PositionPointX
                    Dim PositionPointY As Double = PrimaryADP.StartY + PrimaryADP.Height - 0.1
                    If LeftPoint.Y < RightPoint.Y Then
                        PositionPointY = LeftPoint.Y - 0.1
                    Else
                        PositionPointY = RightPoint.Y - 0.1
                    End If

                    ' Only shrinks; a copy already narrower than the space keeps its width, and
                    ' Recalculate rebuilds it at the new width before it is moved.
                    If CarveComponent.Width > MaxWidth Then
                        CarveComponent.Width = MaxWidth
                        CarveComponent.Recalculate()
                    End If
                    CarveComponent.Translate(New PointD(CarveComponent.StartX, CarveComponent.StartY), New PointD(PositionPointX, PositionPointY))

                    ' If carving yields nothing, or an object with no components, the positioned
                    ' but uncarved copy is used instead.
                    Dim CarvedObject As AAdvacnedDrawingParametric = CarveComponent.GetCarvedObject(PrimaryADP)
                    If CarvedObject IsNot Nothing AndAlso CarvedObject.Components.Count > 0 Then
                        PairedADP.SimpleCopyFromExisting(CarvedObject)
                    Else
                        PairedADP.SimpleCopyFromExisting(CarveComponent)
                    End If
                    ' Passes this manager as the immediate source and FromParent as the direction.
                    PairedADP.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                Case ADPPairingMethods.Bottom, ADPPairingMethods.Left, ADPPairingMethods.Right
            End Select

        End If
    End Sub

#End Region

#Region "Custom Serialization"
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        ' Each child is written as a raw nested element only when present; the pairing method is
        ' always written, as its integer in a Value attribute, which the loader reads back through
        ' FoundStandardValue.
        If PrimaryADP IsNot Nothing Then
            Writer.WriteStartElement("PrimaryADP")
            Writer.WriteRaw(PrimaryADP.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        If PairedADP IsNot Nothing Then
            Writer.WriteStartElement("PairedADP")
            Writer.WriteRaw(PairedADP.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        Writer.WriteStartElement("PairingMethod")
        Writer.WriteAttributeString("Value", CInt(PairingMethod).ToString)
        Writer.WriteEndElement()
    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim Result As String = ""

        ' Called once per XML node; names this class writes are handled here, every other name
        ' goes to the base loader, and only the base loader's returned text reaches Result.
        Select Case SourceNode.Name
            Case "PrimaryADP"
                ' Assigning through the property attaches the loaded child to this manager.
                PrimaryADP = AAdvacnedDrawingParametric.GetADPFromSerialization(SourceNode.FirstChild, CheckPKUpdate)
                PrimaryADP.ParentADP = Me
            Case "PairedADP"
                PairedADP = AAdvacnedDrawingParametric.GetADPFromSerialization(SourceNode.FirstChild, CheckPKUpdate)
                PairedADP.ParentADP = Me
            Case "PairingMethod"
                PairingMethod = CInt(FoundStandardValue)
            Case Else
                Result &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return Result
    End Function
#End Region

#Region "ADP Child Management"
    Public Overrides Function GetChildADPs(SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        ' Order is base children first, then the primary and, when recursive, its descendants,
        ' then the paired child and its descendants.
        Dim Result As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))
        If Me.PrimaryADP IsNot Nothing Then
            Result.Add(Me.PrimaryADP)
            If SearchRecursively Then Result.AddRange(Me.PrimaryADP.GetChildADPs(SearchRecursively))
        End If
        If Me.PairedADP IsNot Nothing Then
            Result.Add(Me.PairedADP)
            If SearchRecursively Then Result.AddRange(Me.PairedADP.GetChildADPs(SearchRecursively))
        End If
        Return Result.ToArray
    End Function
#End Region

End Class

Public Class GenericADPPairManager
    Inherits AADPPairManager

End Class

''' <summary>
''' Sample pair manager that sets both children from its own bounds before running the base Top
''' pairing.
''' </summary>
Public Class TestADPPairManager
    Inherits AADPPairManager

    ''' <summary>
    ''' Fixed setup: a general shape as primary, a casement with its own child ADPs as paired, and
    ''' the Top method.
    ''' </summary>
    Public Sub New()
        PrimaryADP = New GeneralShapeParametric
        PairedADP = New CasementParametric
        PairedADP.CreateChildADPs()
        PairingMethod = ADPPairingMethods.Top
    End Sub

    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        ' The primary becomes a downward-facing right triangle at the manager's start, full width
        ' and half height, recalculated first so its vertices are current when the base method
        ' reads them.
        PrimaryADP.Shape = ExtendedShapes.RightTriangle
        PrimaryADP.StartX = StartX
        PrimaryADP.StartY = StartY
        PrimaryADP.Width = Width
        PrimaryADP.Height = Height / 2
        PrimaryADP.Facing = FacingTypes.Down
        PrimaryADP.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)

        ' The paired child starts as a rectangle 5 units wide and full height at the manager's
        ' start; the base call then narrows it if needed, moves it to the triangle's top corners
        ' and carves it.
        PairedADP.Shape = ExtendedShapes.Rectangle
        PairedADP.StartX = StartX
        PairedADP.StartY = StartY
        PairedADP.Width = 5.0#
        PairedADP.Height = Height

        ' Notification and optional window sync run only after the base call has reshaped the
        ' paired child.
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        If SyncingEnabled = True Then
            OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If
    End Sub

    ''' <summary>
    ''' Returns the primary's layers followed by the paired child's, handing oALLayers to both calls
    ''' by reference.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Dim Result As New ArrayList()

        Result.AddRange(PrimaryADP.DrawMeLayers(oALLayers))
        Result.AddRange(PairedADP.DrawMeLayers(oALLayers))

        Return Result
    End Function
End Class
