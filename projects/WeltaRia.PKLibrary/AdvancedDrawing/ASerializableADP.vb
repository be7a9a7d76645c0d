Imports System.Xml

Namespace Global.WeltaRia

    ''' <summary>
    ''' The base of the advanced drawing objects that are saved as XML with their window (ADPs and
    ''' their components). A serialization string is loaded as the XML document it is.
    ''' </summary>
    Public MustInherit Class ASerializableADP
        Implements IDisposable

        Public MustOverride Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String

        Public MustOverride Function LoadSerialization(ByVal ADPNode As XmlNode, ByVal CheckPKUpdate As Boolean) As String

        ''' <summary>Loads the object from its serialization; "" when it loaded, else what failed.</summary>
        Public Overridable Function LoadSerialization(ByVal ADPSerialization As String, ByVal CheckPKUpdate As Boolean) As String
            Dim docXML As New XmlDocument()
            docXML.LoadXml(ADPSerialization)
            Return LoadSerialization(docXML.DocumentElement, CheckPKUpdate)
        End Function

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
