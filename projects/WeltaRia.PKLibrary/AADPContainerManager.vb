''' <summary>
''' Wraps a single nested parametric child and keeps its shape tied to this one through offset
''' settings during recalculation, serialization and child enumeration. A recalculation coming up
''' from the child first rebuilds this shape from the child's shape using inverted offset settings.
''' After the base recalculation, the child's shape is regenerated from this one using the child's
''' own offsets. The child is then recalculated downward with this object passed as the last source.
''' </summary>
Public MustInherit Class AADPContainerManager
    Inherits AEUEFParametric

    Private oChildADP As AAdvacnedDrawingParametric = Nothing


    Public Property ChildADP As AAdvacnedDrawingParametric
        Get
            Return oChildADP
        End Get
        Set(value As AAdvacnedDrawingParametric)
            ' Reference comparison, so assigning the same child again raises no change
            ' notification.
            If oChildADP IsNot value Then
                oChildADP = value
                OnPropertyChanged("ChildADP")
            End If
        End Set
    End Property

    Protected Overrides Sub EUEFManagerRecalculate(RecalculationSource As AAdvacnedDrawingParametric, LastRecalculationSource As AAdvacnedDrawingParametric, RecalculationDirection As RecalculationDirections)
        If RecalculationDirection = RecalculationDirections.FromChild Then
            SimpleCopyFromExisting(ChildADP.GenerateOffsetShape(ChildADP.AssignedOffsetSettings.GenerateInverseOffsetSettings))
        End If

        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        If ChildADP IsNot Nothing Then
            ' Runs after the base recalculation so the child is built from the freshly
            ' recalculated shape.
            ChildADP.SimpleCopyFromExisting(GenerateOffsetShape(ChildADP.AssignedOffsetSettings))
            ChildADP.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
        End If
    End Sub

    Public Overrides Sub AppendCustomSerialization(Writer As System.Xml.XmlWriter, ForStandard As Boolean, ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        If ChildADP IsNot Nothing Then
            Writer.WriteStartElement("ChildADP")
            ' The child's serialization is written raw inside the ChildADP element, so loading
            ' reads it back from that element's first child node.
            Writer.WriteRaw(ChildADP.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides Function LoadCustomSerialization(SourceNode As System.Xml.XmlNode, FoundStandardValue As String, CheckPKUpdate As Boolean) As String
        LoadCustomSerialization = ""

        Select Case SourceNode.Name
            Case "ChildADP"
                ChildADP = AAdvacnedDrawingParametric.GetADPFromSerialization(SourceNode.FirstChild, CheckPKUpdate)
                ' Sets the back-link from the loaded child to this container.
                ChildADP.ParentADP = Me

            Case Else
                LoadCustomSerialization &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select
    End Function

    Public Overrides Function GetChildADPs(SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        ' Base children come first, then the direct child, then the child's own descendants when
        ' searching recursively.
        Dim ChildADPs As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))
        If ChildADP IsNot Nothing Then
            ChildADPs.Add(ChildADP)

            If SearchRecursively Then
                ChildADPs.AddRange(ChildADP.GetChildADPs(SearchRecursively))
            End If
        End If

        Return ChildADPs.ToArray
    End Function
End Class
