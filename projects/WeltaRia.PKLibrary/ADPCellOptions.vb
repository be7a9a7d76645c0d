' Holds the fill option of a cell as a small value type and converts it to and from XML.
' GetSerialization writes an ADPCellOptions element with one FillOption child carrying the enum's
' integer value. LoadSerialization reads that value back into the instance it is called on, and
' GetFromSerialization does the same for a new instance.
Imports System.Text
Imports System.Xml

Public Structure ADPCellOptions
    Public FillOption As ADPCellFillOptions


    Public Sub New(ByVal NewFillOption As ADPCellFillOptions)
        FillOption = NewFillOption
    End Sub

    ''' <summary>
    ''' The writer is flushed and closed before the builder is read, so the returned string holds
    ''' the complete element.
    ''' </summary>
    Public Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String
        Dim sbTemp As New StringBuilder
        Dim xwTemp As XmlWriter = XmlWriter.Create(sbTemp, TormeVex.XmlSettingHelper.GetSettings)
        Dim GenericADP As New GeneralShapeParametric

        'Create baseline definition and file identification tags ----------------------------------------
        xwTemp.WriteStartElement("ADPCellOptions")

        xwTemp.WriteStartElement("FillOption")
        xwTemp.WriteAttributeString("Value", CInt(FillOption).ToString)
        xwTemp.WriteEndElement()

        xwTemp.WriteEndElement()
        '------------------------------------------------------------------------------------------------

        xwTemp.Flush()
        xwTemp.Close()

        Return sbTemp.ToString

    End Function

    ''' <summary>
    ''' Because this is a structure, the result lands only in the variable it is called on, so
    ''' calling it on a copy loses the result. A node with any other name changes nothing.
    ''' </summary>
    Public Function LoadSerialization(ByVal ADPNode As Xml.XmlNode, ByVal CheckPKUpdate As Boolean) As String
        Dim strError As String = ""

        If ADPNode.Name = "ADPCellOptions" Then
            For Each ChildNode As Xml.XmlNode In ADPNode.ChildNodes
                Dim FoundVal As String = ""
                If Not IsNothing(ChildNode.Attributes("Value")) Then
                    FoundVal = ChildNode.Attributes("Value").Value
                End If
                Select Case ChildNode.Name
                    Case "FillOption"
                        'Here we are doing a simplified deserailization that bypasses the PK update process
                        FillOption = CType(FoundVal, ADPCellFillOptions)

                End Select
            Next
        End If
        Return strError

    End Function
    
    ''' <summary>
    ''' For a node with another name, Nothing yields a default structure, not a null reference.
    ''' </summary>
    Public Shared Function GetFromSerialization(ByVal DrawingDetailNode As XmlNode, ByVal CheckPKUpdate As Boolean, ByVal ParamArray ConstructorOptions() As Object) As ADPCellOptions
        If DrawingDetailNode.Name = "ADPCellOptions" Then
            Dim oReturnItem As New ADPCellOptions
            oReturnItem.LoadSerialization(DrawingDetailNode, CheckPKUpdate)
            Return oReturnItem
        Else
            'it wasn't the right node, send back a dummy item
            Return Nothing
        End If

    End Function
End Structure
