' Describes how a measurement is sized, using an abstract base and three concrete kinds that
' differ only in the SizingMethod they report. GetMeasurementInfo maps an enum value to one of
' these kinds. GetSerialization writes a MeasurementInfo element that records the runtime assembly
' and class, and subclasses add their own content through AppendCustomSerialization.
' GetFromSerialization reverses this: it loads the recorded type by reflection, creates an
' instance, then lets LoadSerialization restore the user flag and pass every other child node to
' LoadCustomSerialization.
Option Explicit On
Option Strict On
Option Compare Binary

Imports TormeVex

Public MustInherit Class AMeasurementInfo
    Implements IMeasurementInfo

    Private m_SizingMethodSetByUser As Boolean
    ''' <summary>
    ''' Any value other than Standard, Fixed or Proportional, such as NotSpecified, leaves MI as
    ''' Nothing. The function then returns Nothing and the flag is never assigned.
    ''' </summary>
    Public Shared Function GetMeasurementInfo(ByVal SizingMethod As MeasurementSizingMethods, ByVal SizingMethodSetByUser As Boolean) As AMeasurementInfo
        Dim MI As IMeasurementInfo = Nothing
        Select Case SizingMethod
            Case MeasurementSizingMethods.Standard
                MI = New StandardMeasurementInfo
            Case MeasurementSizingMethods.Fixed
                MI = New FixedMeasurementInfo
            Case MeasurementSizingMethods.Proportional
                MI = New ProportionalMeasurementInfo
        End Select
        If MI IsNot Nothing Then MI.SizingMethodSetByUser = SizingMethodSetByUser
        Return CType(MI, AMeasurementInfo)
    End Function

    Public Sub New()
    End Sub


    ''' <summary>
    ''' The base reports NotSpecified; each concrete class overrides this so an instance reports the
    ''' method the factory chose for it.
    ''' </summary>
    Public Overridable ReadOnly Property SizingMethod() As MeasurementSizingMethods Implements IMeasurementInfo.SizingMethod
        Get
            Return MeasurementSizingMethods.NotSpecified
        End Get
    End Property

    Public Property SizingMethodSetByUser() As Boolean Implements IMeasurementInfo.SizingMethodSetByUser
        Get
            Return m_SizingMethodSetByUser
        End Get
        Set(ByVal Value As Boolean)
            m_SizingMethodSetByUser = Value
        End Set
    End Property

    ''' <summary>
    ''' The writer is closed before the builder is read, so all buffered output reaches the returned
    ''' string.
    ''' </summary>
    Public Shadows Function GetSerialization(ForStandard As Boolean, ForHashCode As Boolean) As String Implements IMeasurementInfo.GetSerialization
        Dim sb As New System.Text.StringBuilder
        Dim thisSerWriter As System.Xml.XmlWriter
        thisSerWriter = System.Xml.XmlWriter.Create(sb, XmlSettingHelper.GetSettings)
        With thisSerWriter
            .WriteStartElement("MeasurementInfo")
            Dim thisType As Type
            thisType = Me.GetType()
            .WriteAttributeString("AssemblyName", thisType.Assembly.FullName)
            .WriteAttributeString("ClassName", thisType.FullName)
            ' A False flag is not written. On load the field then keeps its default of False, so
            ' both states still round-trip.
            If m_SizingMethodSetByUser Then XmlUtilities.WriteNodeValueAttr(thisSerWriter, "SizingMethodSetByUser", m_SizingMethodSetByUser.ToString, False)
            ' Called while the MeasurementInfo element is still open and after the base attributes
            ' are written, so anything an override writes lands inside that element.
            AppendCustomSerialization(thisSerWriter, ForStandard, ForHashCode)
            .WriteEndElement()
            .Flush()
            .Close()
        End With
        Return sb.ToString
    End Function
    Public Overridable Sub AppendCustomSerialization(Writer As System.Xml.XmlWriter, ForStandard As Boolean, ForHashCode As Boolean)

    End Sub

    ''' <summary>
    ''' Returns an empty string without changes when the node is not a MeasurementInfo element. Each
    ''' child's Value attribute, or an empty string when it is missing, goes to the matching
    ''' handler.
    ''' </summary>
    Public Shadows Function LoadSerialization(ByVal ADPNode As System.Xml.XmlNode, CheckPKUpdate As Boolean) As String
        Dim DeserializeMessage As String = ""
        If ADPNode.Name = "MeasurementInfo" Then
            For Each FoundNode As System.Xml.XmlNode In ADPNode.ChildNodes
                Dim FoundStandardValue As String = ""
                If Not IsNothing(FoundNode.Attributes("Value")) Then FoundStandardValue = FoundNode.Attributes("Value").Value
                Select Case FoundNode.Name
                    Case "SizingMethodSetByUser"
                        ' Boolean.Parse throws if the stored Value is missing or is not a Boolean
                        ' string.
                        m_SizingMethodSetByUser = Boolean.Parse(FoundStandardValue)
                    Case Else
                        ' Messages from the hook are joined in child-node order.
                        DeserializeMessage &= LoadCustomSerialization(FoundNode, FoundStandardValue, CheckPKUpdate)
                End Select
            Next
        End If
        Return DeserializeMessage
    End Function

    Public Overridable Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, CheckPKUpdate As Boolean) As String
        Return ""
    End Function
    ''' <summary>
    ''' Returns Nothing when the node name differs, either type attribute is missing, or the named
    ''' type is absent, not derived from AMeasurementInfo, or abstract. ConstructorOptions are
    ''' passed as constructor arguments, so an empty list selects the parameterless constructor.
    ''' </summary>
    Public Shared Function GetFromSerialization(ByVal DrawingDetailNode As System.Xml.XmlNode, CheckPKUpdate As Boolean, ParamArray ConstructorOptions() As Object) As AMeasurementInfo
        If DrawingDetailNode.Name = "MeasurementInfo" Then
            Dim DetailInstance As AMeasurementInfo = Nothing
            If Not DrawingDetailNode.Attributes("AssemblyName") Is Nothing And Not DrawingDetailNode.Attributes("ClassName") Is Nothing Then
                ' Assembly.Load throws rather than returning Nothing when the assembly cannot be
                ' resolved.
                Dim myAssembly As Reflection.Assembly = Reflection.Assembly.Load(DrawingDetailNode.Attributes("AssemblyName").Value)
                If Not myAssembly Is Nothing Then
                    Dim DetailType As Type = myAssembly.GetType(DrawingDetailNode.Attributes("ClassName").Value, False, False)
                    If DetailType IsNot Nothing AndAlso GetType(AMeasurementInfo).IsAssignableFrom(DetailType) AndAlso Not DetailType.IsAbstract Then
                        DetailInstance = CType(Activator.CreateInstance(DetailType, Reflection.BindingFlags.CreateInstance, Nothing, ConstructorOptions, Nothing, Nothing), AMeasurementInfo)
                    End If
                End If
            End If
            If Not IsNothing(DetailInstance) Then
                ' The message returned by LoadSerialization is discarded here.
                Call DetailInstance.LoadSerialization(DrawingDetailNode, CheckPKUpdate)
                Return DetailInstance
            End If
        End If
        Return Nothing
    End Function

End Class

''' <summary>
''' Adds nothing beyond reporting Standard. Fixed and Proportional below follow the same pattern for
''' their own enum values.
''' </summary>
Public Class StandardMeasurementInfo
    Inherits AMeasurementInfo

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property SizingMethod() As MeasurementSizingMethods
        Get
            Return MeasurementSizingMethods.Standard
        End Get
    End Property

End Class

Public Class FixedMeasurementInfo
    Inherits AMeasurementInfo

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property SizingMethod() As MeasurementSizingMethods
        Get
            Return MeasurementSizingMethods.Fixed
        End Get
    End Property

End Class

Public Class ProportionalMeasurementInfo
    Inherits AMeasurementInfo

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property SizingMethod() As MeasurementSizingMethods
        Get
            Return MeasurementSizingMethods.Proportional
        End Get
    End Property

End Class
