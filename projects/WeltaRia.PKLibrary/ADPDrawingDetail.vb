''' <summary>
''' Enables an object to have drawing components defined via multiple ADPs arranged as Detail Levels.
''' </summary>
Public MustInherit Class AADPDrawingDetail : Implements IADPDrawingDetail, System.ComponentModel.INotifyPropertyChanged

#Region "Base Implementations"

#Region "Data"
    ''' <summary>
    ''' Raised through OnPropertyChanged by the DrawingSettings setter here and by the ADP and
    ''' Offsets setters of the derived classes. Each passes its own property name as text.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Starts as a new ADPDrawingSettings, so a freshly built detail already writes a
    ''' DrawingSettings element. LoadSerialization loads into the object held here instead of
    ''' replacing it.
    ''' </summary>
    Private oDrawingSettings As New ADPDrawingSettings
    Public Property DrawingSettings() As ADPDrawingSettings Implements IADPDrawingDetail.DrawingSettings
        Get
            Return oDrawingSettings
        End Get
        Set(ByVal value As ADPDrawingSettings)
            ' Compares references: assigning the same instance raises nothing, while any other
            ' instance, even one with equal contents, replaces the field and raises the event.
            If oDrawingSettings IsNot value Then
                oDrawingSettings = value
                OnPropertyChanged("DrawingSettings")
            End If
        End Set
    End Property
#End Region

#Region "Functions"

    ''' <summary>
    ''' Function which draws and returns this drawing detail against the given ADP.
    ''' </summary>
    Public Overridable Function GenerateComponents(ByVal TargetADP As AAdvacnedDrawingParametric) As IComponent() Implements IADPDrawingDetail.GenerateComponents
        ' The base yields no components. None of the derived classes in this file overrides it, so
        ' they return this empty array too.
        Return New IComponent() {}
    End Function

    ''' <summary>
    ''' Returns an array of LayerContainers/IPrimes that will be rendered by the ADP.
    ''' </summary>
    Public Overridable Function DrawMe(ByVal TargetADP As AAdvacnedDrawingParametric) As System.Collections.ArrayList Implements IADPDrawingDetail.DrawMe
        ' Each derived DrawMe copies this empty list through MyBase.DrawMe and then extends it, so
        ' their output holds only what they add.
        Return New ArrayList
    End Function

    ''' <summary>
    ''' Registers any owned references with the given settings.
    ''' </summary>
    Public Overridable Sub RegisterReferences(ByVal Settings As ADPRegisterReferencesSettings) Implements IADPDrawingDetail.RegisterReferences

    End Sub

    ''' <summary>
    ''' Fires the Properties Changed Event.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Returns the Serialization XML string for this Drawing Detail object.
    ''' </summary>
    Public Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String Implements IADPDrawingDetail.GetSerialization
        ' The XmlWriter writes into this builder, so its text is complete only after the Flush and
        ' Close at the end of the method.
        Dim SerializationOutput As New System.Text.StringBuilder
        Dim Writer As Xml.XmlWriter = Xml.XmlWriter.Create(SerializationOutput, CommonLibrary.XmlSettingHelper.GetSettings)
        Dim TemplateADP As New GeneralShapeParametric

        ' LoadSerialization and GetFromSerialization both test for this root name, and a node with
        ' any other name loads nothing.
        Writer.WriteStartElement("ADPDrawingDetail")

        'Write Assembly/Class Info
        Dim CurrentType As Type = Me.GetType
        ' GetFromSerialization uses the full assembly and type names to reload the assembly and
        ' create the same concrete subclass. Renaming or moving a subclass therefore stops earlier
        ' output from loading.
        Writer.WriteAttributeString("AssemblyName", CurrentType.Assembly.FullName)
        Writer.WriteAttributeString("ClassName", CurrentType.FullName)

        'Write Drawing Settings
        If DrawingSettings IsNot Nothing Then
            Writer.WriteStartElement("DrawingSettings")
            ' WriteRaw inserts the settings' own XML unchanged as this element's only content.
            ' That is why LoadSerialization reads it back from ChildNode.FirstChild.
            Writer.WriteRaw(DrawingSettings.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        ' Subclass elements are written inside the root after DrawingSettings. Each element an
        ' override writes needs a matching case in its LoadCustomSerialization, or it falls
        ' through to the base hook and is ignored.
        AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        Writer.WriteEndElement()
        Writer.Flush()
        Writer.Close()

        Return SerializationOutput.ToString
    End Function

    ''' <summary>
    ''' Writes any custom storage data for this Drawing Detail object.
    ''' </summary>
    Public Overridable Sub AppendCustomSerialization(ByVal Writer As Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)

    End Sub

    ''' <summary>
    ''' Loads this Drawing Detail object from the given XML data.
    ''' </summary>
    Public Function LoadSerialization(ByVal ADPNode As Xml.XmlNode, ByVal CheckPKUpdate As Boolean) As String
        Dim ErrorString As String = ""

        If ADPNode.Name = "ADPDrawingDetail" Then
            For Each ChildNode As Xml.XmlNode In ADPNode.ChildNodes
                Dim FoundStandardValue As String = ""
                ' A Value attribute, as subclasses write for enum settings, is read once here and
                ' handed to the hook. Children without one pass an empty string.
                If Not IsNothing(ChildNode.Attributes("Value")) Then FoundStandardValue = ChildNode.Attributes("Value").Value

                Select Case ChildNode.Name
                    Case "DrawingSettings"
                        ' Loads into the existing settings object rather than assigning a new one,
                        ' so no DrawingSettings change event is raised.
                        oDrawingSettings.LoadSerialization(ChildNode.FirstChild, CheckPKUpdate)
                    Case Else
                        ' Every other child goes to the overridable hook, and the error texts of
                        ' all children are joined in document order.
                        ErrorString += LoadCustomSerialization(ChildNode, FoundStandardValue, CheckPKUpdate)
                End Select
            Next
        End If

        Return ErrorString
    End Function

    ''' <summary>
    ''' Adds any custom storage data from the corresponding XML that was generated from AppendCustomSerialization().
    ''' </summary>
    Public Overridable Function LoadCustomSerialization(ByVal SourceNode As Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Return ""
    End Function

    ''' <summary>
    ''' Returns a Drawing Detail object from the given XML data.
    ''' </summary>
    Public Shared Function GetFromSerialization(ByVal DrawingDetailNode As Xml.XmlNode, ByVal CheckPKUpdate As Boolean, ByVal ParamArray ConstructorOptions() As Object) As AADPDrawingDetail
        ' Returns Nothing when the root name is wrong, either naming attribute is missing, the
        ' type is not found, or the type does not derive from AADPDrawingDetail.
        If DrawingDetailNode.Name = "ADPDrawingDetail" Then
            Dim newADP As AADPDrawingDetail = Nothing
            If DrawingDetailNode.Attributes("AssemblyName") IsNot Nothing And DrawingDetailNode.Attributes("ClassName") IsNot Nothing Then
                Dim ADPAssembly As Reflection.Assembly = Reflection.Assembly.Load(DrawingDetailNode.Attributes("AssemblyName").Value)
                If ADPAssembly IsNot Nothing Then
                    ' ignoreCase and throwOnError are both False, so the class name must match
                    ' exactly, and a miss yields Nothing instead of an exception.
                    Dim DetailType As Type = ADPAssembly.GetType(DrawingDetailNode.Attributes("ClassName").Value, False, False)
                    If DetailType IsNot Nothing AndAlso GetType(AADPDrawingDetail).IsAssignableFrom(DetailType) Then
                        ' ConstructorOptions choose the constructor by their number and types.
                        ' Passing none selects a parameterless constructor, which every concrete
                        ' class in this file has.
                        newADP = CType(System.Activator.CreateInstance(DetailType, Reflection.BindingFlags.CreateInstance, Nothing, ConstructorOptions, Nothing, Nothing), AADPDrawingDetail)
                    End If
                End If
            End If

            If Not IsNothing(newADP) Then
                ' The new object is filled from the same node. The error text that
                ' LoadSerialization returns is not passed on to the caller.
                newADP.LoadSerialization(DrawingDetailNode, CheckPKUpdate)
                Return newADP
            End If
        End If

        Return Nothing
    End Function


#End Region

#End Region
End Class

''' <summary>
''' A detail level drawn from a separate ADP that it holds, serialized inside an ADP element.
''' </summary>
Public Class ADPDrawingDetail : Inherits AADPDrawingDetail

#Region "Constructors"

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal NewADP As AAdvacnedDrawingParametric)
        Me.New()

        ' Assigned through the property, so the ADP change event fires here unless NewADP is
        ' Nothing.
        Me.ADP = NewADP
    End Sub

#End Region

#Region "Base Implementations"

#Region "Properties"
    Private oADP As AAdvacnedDrawingParametric = Nothing
    ''' <summary>
    ''' Gets or sets the ADP used to draw this detail.
    ''' </summary>
    Public Property ADP() As AAdvacnedDrawingParametric
        Get
            Return oADP
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            If oADP IsNot value Then
                oADP = value
                OnPropertyChanged("ADP")
            End If
        End Set
    End Property
#End Region

#Region "Functions"

    Public Overrides Function DrawMe(ByVal TargetADP As AAdvacnedDrawingParametric) As System.Collections.ArrayList
        Dim newDrawingPrimes As New ArrayList(MyBase.DrawMe(TargetADP))

        If ADP IsNot Nothing Then
            ' Draws the held ADP, not TargetADP; the target is only forwarded to the base call.
            newDrawingPrimes.AddRange(ADP.DrawMeLayers(Nothing))
        End If

        Return newDrawingPrimes
    End Function

    Public Overrides Sub AppendCustomSerialization(ByVal Writer As Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        If ADP IsNot Nothing Then
            Writer.WriteStartElement("ADP")
            ' The held ADP's XML becomes this element's only content, which
            ' LoadCustomSerialization unwraps with SourceNode.FirstChild.
            Writer.WriteRaw(ADP.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim ErrorString As String = ""
        Select Case SourceNode.Name
            Case "ADP"
                ' Replaces the held ADP through the setter, so the change event fires whenever the
                ' loaded result is a different instance.
                ADP = AAdvacnedDrawingParametric.GetADPFromSerialization(SourceNode.FirstChild, CheckPKUpdate)
            Case Else
                ErrorString += MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return ErrorString
    End Function

#End Region

#End Region
End Class

''' <summary>
''' A detail level drawn as an offset copy of whichever ADP it is asked to draw, with the offsets
''' kept in Offsets.
''' </summary>
Public Class OffsettedDrawingDetail : Inherits AADPDrawingDetail

#Region "Constructors"

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal NewOffset As OffsetSettings)
        Me.New()

        Me.Offsets = NewOffset
    End Sub

#End Region

#Region "Base Implementations"

#Region "Properties"
    Private oOffsets As New OffsetSettings
    Public Property Offsets() As OffsetSettings
        Get
            Return oOffsets
        End Get
        Set(ByVal value As OffsetSettings)
            ' Uses the <> operator that OffsetSettings provides, so assigning a value it reports
            ' as equal raises no event.
            If oOffsets <> value Then
                oOffsets = value
                OnPropertyChanged("Offsets")
            End If
        End Set
    End Property
#End Region

#Region "Functions"
    Public Overrides Function DrawMe(ByVal TargetADP As AAdvacnedDrawingParametric) As System.Collections.ArrayList
        Dim newDrawingPrimes As New ArrayList(MyBase.DrawMe(TargetADP))
        Dim newADP As New GeneralShapeParametric

        ' TargetADP builds the offset shape, and its geometry is copied into a fresh
        ' GeneralShapeParametric. This detail's DrawingSettings can then be applied to that copy
        ' before drawing.
        newADP.SimpleCopyFromExisting(TargetADP.GenerateOffsetShape(Offsets))
        If newADP IsNot Nothing Then
            ' Layer appearance comes from this detail's settings, not from the target's.
            newADP.DrawingSettings.CopyFromExisting(DrawingSettings)
            newDrawingPrimes.AddRange(newADP.DrawMeLayers(Nothing))
        End If
        Return newDrawingPrimes
    End Function

    Public Overrides Sub AppendCustomSerialization(ByVal Writer As Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        If Offsets IsNot Nothing Then
            Writer.WriteStartElement("Offsets")
            Writer.WriteRaw(Offsets.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim ErrorString As String = ""

        Select Case SourceNode.Name
            Case "Offsets"
                ' A fresh OffsetSettings is assigned before loading, so earlier values do not mix
                ' with the stored ones. It is then filled from the wrapped element's first child.
                Offsets = New OffsetSettings
                ErrorString += Offsets.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)
            Case Else
                ErrorString += MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return ErrorString

    End Function

#End Region

#End Region

End Class

''' <summary>
''' A detail level that adds no geometry, only the word Locked over the target ADP.
''' </summary>
Public Class LockedDrawingDetail : Inherits AADPDrawingDetail

#Region "Constructors"

#End Region

#Region "Base Implementations"

#Region "Functions"

    Public Overrides Function DrawMe(ByVal TargetADP As AAdvacnedDrawingParametric) As System.Collections.ArrayList

        Dim newDrawingPrimes As New ArrayList(MyBase.DrawMe(TargetADP))
        Dim LockedTextLayer As New Controls.RenderControl.Primes.LayerContainer("Locked Detail")
        ' Anchored at the target's StartX and StartY converted to Single, in white Arial at size
        ' 10. TargetADP must not be Nothing.
        LockedTextLayer.AddPrime(New Controls.RenderControl.Primes.DrawText(CSng(TargetADP.StartX), CSng(TargetADP.StartY), 10, System.Drawing.Color.White, "Locked", "Arial", 0, 0))
        newDrawingPrimes.Add(LockedTextLayer)
        Return newDrawingPrimes

    End Function

#End Region
#End Region

End Class
