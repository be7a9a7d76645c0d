' Describes how one grid row is sized. It holds a value, a SizingMethod for reading that value
' (Percentage by default), a permanent and a temporary lock, and a SizingApplied flag. Every
' setter raises PropertyChanged only when the value really changes, including changes made while
' loading XML. IsLocked combines the two locks, the equality operators compare a subset of the
' fields, and GetSerialization and LoadSerialization round-trip all five fields through an
' ADPGridManagerRow element.
Imports System.Text
Imports System.Xml

Public Class ADPGridManagerRow
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private dValue As Double = 0
    Property Value() As Double
        Get
            Return dValue
        End Get
        Set(ByVal value As Double)
            If dValue <> value Then
                dValue = value
                OnPropertyChanged("Value")
            End If
        End Set
    End Property
    Private oSizingMethod As ADPGridManagerRowSizingMethods = ADPGridManagerRowSizingMethods.Percentage
    Property SizingMethod() As ADPGridManagerRowSizingMethods
        Get
            Return oSizingMethod
        End Get
        Set(ByVal value As ADPGridManagerRowSizingMethods)
            If oSizingMethod <> value Then
                oSizingMethod = value
                OnPropertyChanged("SizingMethod")
            End If
        End Set
    End Property
    Private bLocked As Boolean = False
    Property Locked() As Boolean
        Get
            Return bLocked
        End Get
        Set(ByVal value As Boolean)
            If bLocked <> value Then
                bLocked = value
                OnPropertyChanged("Locked")
            End If
        End Set
    End Property
    Private bSizingApplied As Boolean = True
    Property SizingApplied() As Boolean
        Get
            Return bSizingApplied
        End Get
        Set(ByVal value As Boolean)
            If bSizingApplied <> value Then
                bSizingApplied = value
                OnPropertyChanged("SizingApplied")
            End If
        End Set
    End Property
    Private bTempLocked As Boolean = False
    Property TempLocked() As Boolean
        Get
            Return bTempLocked
        End Get
        Set(ByVal value As Boolean)
            If bTempLocked <> value Then
                bTempLocked = value
                OnPropertyChanged("TempLocked")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Either flag is enough, so clearing Locked does not unlock a row while TempLocked is still
    ''' set.
    ''' </summary>
    Public Function IsLocked() As Boolean
        If Locked Or TempLocked Then
            Return True
        Else
            Return False
        End If
    End Function
    Protected Overridable Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
    ''' <summary>
    ''' Compares only SizingMethod, Value and Locked, so rows that differ only in SizingApplied or
    ''' TempLocked count as equal. Both operands must be non-null because their members are read
    ''' directly, so test for Nothing with Is rather than =.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal ItemOne As ADPGridManagerRow, ByVal ItemTwo As ADPGridManagerRow) As Boolean
        If ItemOne.SizingMethod = ItemTwo.SizingMethod And _
            ItemOne.Value = ItemTwo.Value And _
            ItemOne.Locked = ItemTwo.Locked Then
            Return True
        Else
            Return False
        End If
    End Operator
    ''' <summary>
    ''' The exact negation of = over the same three fields.
    ''' </summary>
    Public Overloads Shared Operator <>(ByVal ItemOne As ADPGridManagerRow, ByVal ItemTwo As ADPGridManagerRow) As Boolean
        If ItemOne.SizingMethod <> ItemTwo.SizingMethod Or _
            ItemOne.Value <> ItemTwo.Value Or _
            ItemOne.Locked <> ItemTwo.Locked Then
            Return True
        Else
            Return False
        End If
    End Operator

    ''' <summary>
    ''' Value uses the invariant culture, and the Booleans are written as True or False, the forms
    ''' that Double.Parse and Boolean.Parse read back in LoadSerialization. The writer is closed
    ''' before the builder is read.
    ''' </summary>
    Public Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String
        Dim sbTemp As New StringBuilder
        Dim xwTemp As XmlWriter = XmlWriter.Create(sbTemp, TormeVex.XmlSettingHelper.GetSettings)
        Dim GenericADP As New GeneralShapeParametric

        'Create baseline definition and file identification tags ----------------------------------------
        xwTemp.WriteStartElement("ADPGridManagerRow")

        xwTemp.WriteStartElement("Value")
        xwTemp.WriteAttributeString("Value", Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        xwTemp.WriteEndElement()

        xwTemp.WriteStartElement("SizingMethod")
        xwTemp.WriteAttributeString("Value", CInt(SizingMethod).ToString)
        xwTemp.WriteEndElement()

        xwTemp.WriteStartElement("Locked")
        xwTemp.WriteAttributeString("Value", Locked.ToString)
        xwTemp.WriteEndElement()

        xwTemp.WriteStartElement("SizingApplied")
        xwTemp.WriteAttributeString("Value", SizingApplied.ToString)
        xwTemp.WriteEndElement()

        xwTemp.WriteStartElement("TempLocked")
        xwTemp.WriteAttributeString("Value", TempLocked.ToString)
        xwTemp.WriteEndElement()

        xwTemp.WriteEndElement()
        '------------------------------------------------------------------------------------------------

        xwTemp.Flush()
        xwTemp.Close()

        Return sbTemp.ToString

    End Function

    ''' <summary>
    ''' Child elements may come in any order, and unknown names are skipped. Each one needs a Value
    ''' attribute: without it FoundVal stays empty, and the parse or conversion for that field
    ''' throws.
    ''' </summary>
    Public Function LoadSerialization(ByVal ADPNode As Xml.XmlNode, ByVal CheckPKUpdate As Boolean) As String
        Dim strError As String = ""

        If ADPNode.Name = "ADPGridManagerRow" Then
            For Each ChildNode As Xml.XmlNode In ADPNode.ChildNodes
                Dim FoundVal As String = ""
                If Not IsNothing(ChildNode.Attributes("Value")) Then
                    FoundVal = ChildNode.Attributes("Value").Value
                End If
                Select Case ChildNode.Name
                    Case "Value"
                        'Here we are doing a simplified deserailization that bypasses the PK update process
                        Value = Double.Parse(FoundVal, System.Globalization.CultureInfo.InvariantCulture)

                    Case "SizingMethod"
                        'Here we are doing a simplified deserailization that bypasses the PK update process
                        SizingMethod = CInt(FoundVal)

                    Case "Locked"
                        'Here we are doing a simplified deserailization that bypasses the PK update process
                        Locked = Boolean.Parse(FoundVal)

                    Case "SizingApplied"
                        'Here we are doing a simplified deserailization that bypasses the PK update process
                        SizingApplied = Boolean.Parse(FoundVal)

                    Case "TempLocked"
                        'Here we are doing a simplified deserailization that bypasses the PK update process
                        TempLocked = Boolean.Parse(FoundVal)

                End Select
            Next
        End If
        Return strError

    End Function
    
    ''' <summary>
    ''' Returns Nothing for a node with any other name. Otherwise it returns a new row loaded from
    ''' the node, keeping the class defaults for any field the node leaves out.
    ''' </summary>
    Public Shared Function GetFromSerialization(ByVal DrawingDetailNode As XmlNode, ByVal CheckPKUpdate As Boolean, ByVal ParamArray ConstructorOptions() As Object) As ADPGridManagerRow
        If DrawingDetailNode.Name = "ADPGridManagerRow" Then
            Dim oReturnItem As New ADPGridManagerRow
            oReturnItem.LoadSerialization(DrawingDetailNode, CheckPKUpdate)
            Return oReturnItem
        Else
            'it wasn't the right node, send back a dummy item
            Return Nothing
        End If

    End Function
End Class
