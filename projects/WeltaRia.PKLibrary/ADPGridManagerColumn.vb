' Holds the sizing settings of one grid column: a numeric value, a sizing method, a stored lock, a
' transient lock and a sizing-applied flag. Each setter raises PropertyChanged only when the new
' value differs from the stored one. IsLocked merges both locks into one answer. GetSerialization
' writes the state as an XML element with one child per property carrying a Value attribute, and
' LoadSerialization reads that shape back. GetFromSerialization wraps LoadSerialization to build a
' fresh instance.
Option Strict On
Option Explicit On
Option Compare Binary

Imports System.ComponentModel
Imports System.Globalization
Imports System.Text
Imports System.Xml


Public Class ADPGridManagerColumn
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Raised only through OnPropertyChanged, with the name of the property that changed.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler _
        Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private dValue As Double = 0
    Public Property Value() As Double

        Get

            Return Me.dValue


        End Get
        Set(ByVal value As Double)

            ' An assignment of the current value returns without raising PropertyChanged, so
            ' listeners see only real changes; the other setters follow the same pattern.
            If Me.dValue <> value Then

                Me.dValue = value
                Me.OnPropertyChanged("Value")

            End If

        End Set

    End Property

    Private oSizingMethod As ADPGridManagerColumnSizingMethods = ADPGridManagerColumnSizingMethods.Percentage
    Public Property SizingMethod() As ADPGridManagerColumnSizingMethods

        Get

            Return Me.oSizingMethod


        End Get
        Set(ByVal value As ADPGridManagerColumnSizingMethods)

            If Me.oSizingMethod <> value Then

                Me.oSizingMethod = value
                Me.OnPropertyChanged("SizingMethod")

            End If

        End Set

    End Property

    Private bLocked As Boolean = False
    Public Property Locked() As Boolean

        Get

            Return Me.bLocked


        End Get
        Set(ByVal value As Boolean)

            If Me.bLocked <> value Then

                Me.bLocked = value
                Me.OnPropertyChanged("Locked")

            End If

        End Set

    End Property

    ''' <summary>
    ''' Starts as True, unlike the two lock flags, which start as False.
    ''' </summary>
    Private bSizingApplied As Boolean = True
    Public Property SizingApplied() As Boolean

        Get

            Return Me.bSizingApplied


        End Get
        Set(ByVal value As Boolean)

            If Me.bSizingApplied <> value Then

                Me.bSizingApplied = value
                Me.OnPropertyChanged("SizingApplied")

            End If

        End Set

    End Property

    'This is just a not stored temporary locked state
    'used to make sure proportion changes are made
    'correctly on resizing of the grid
    Private bTempLocked As Boolean = False
    Public Property TempLocked() As Boolean

        Get

            Return Me.bTempLocked


        End Get
        Set(ByVal value As Boolean)

            If Me.bTempLocked <> value Then

                Me.bTempLocked = value
                Me.OnPropertyChanged("TempLocked")

            End If

        End Set

    End Property

    ''' <summary>
    ''' Returns True when either the stored Locked flag or the transient TempLocked flag is set, so
    ''' callers need not check both.
    ''' </summary>
    Public Function IsLocked() As Boolean

        If Me.Locked = True Or Me.TempLocked = True Then

            Return True

        Else

            Return False

        End If

    End Function

    'Don't override Equals or CompareTo, as they are called all kinds of times at random
#Region " Compare Operators "

    Protected Overridable Sub OnPropertyChanged(ByVal PropertyName As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))

    End Sub

    ''' <summary>
    ''' Compares only SizingMethod, Value and Locked, so columns differing only in SizingApplied or
    ''' TempLocked compare equal. Value is compared exactly as a Double. Both operands must be
    ''' non-Nothing, since each property is read directly.
    ''' </summary>
    Public Shared Operator =(ByVal ItemOne As ADPGridManagerColumn, _
                           ByVal ItemTwo As ADPGridManagerColumn) _
        As [Boolean]

        If ItemOne.SizingMethod = ItemTwo.SizingMethod And _
            ItemOne.Value = ItemTwo.Value And _
            ItemOne.Locked = ItemTwo.Locked Then

            Return True

        Else

            Return False

        End If

    End Operator

    ''' <summary>
    ''' The exact negation of the = operator over the same three properties.
    ''' </summary>
    Public Shared Operator <>(ByVal ItemOne As ADPGridManagerColumn, _
                              ByVal ItemTwo As ADPGridManagerColumn) _
        As [Boolean]

        If ItemOne.SizingMethod <> ItemTwo.SizingMethod Or _
            ItemOne.Value <> ItemTwo.Value Or _
            ItemOne.Locked <> ItemTwo.Locked Then

            Return True

        Else

            Return False

        End If

    End Operator

#End Region

#Region "Serialization"

    Public Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String

        Dim oStringBuilder As StringBuilder = New StringBuilder
        ' The writer fills oStringBuilder, which becomes the returned XML text.
        Dim oWriter As XmlWriter = XmlWriter.Create(oStringBuilder, TormeVex.XmlSettingHelper.GetSettings)
        Dim oTempDet = New GeneralShapeParametric

        oWriter.WriteStartElement("ADPGridManagerColumn")


        'General Properties

        oWriter.WriteStartElement("Value")
        ' Invariant culture keeps '.' as the decimal separator whatever the thread culture,
        ' matching the invariant parse in LoadSerialization.
        oWriter.WriteAttributeString("Value", Me.Value.ToString(CultureInfo.InvariantCulture))
        oWriter.WriteEndElement()

        oWriter.WriteStartElement("SizingMethod")
        ' The enum is stored as its integer, for example 0 for the first member, and converted
        ' back with CType on load.
        oWriter.WriteAttributeString("Value", CInt(Me.SizingMethod).ToString)
        oWriter.WriteEndElement()

        oWriter.WriteStartElement("Locked")
        ' Boolean.ToString gives "True" or "False", which Boolean.Parse accepts when loading.
        oWriter.WriteAttributeString("Value", Me.Locked.ToString)
        oWriter.WriteEndElement()

        oWriter.WriteStartElement("SizingApplied")
        oWriter.WriteAttributeString("Value", Me.SizingApplied.ToString)
        oWriter.WriteEndElement()

        oWriter.WriteStartElement("TempLocked")
        oWriter.WriteAttributeString("Value", Me.TempLocked.ToString)
        oWriter.WriteEndElement()

        'end ADPGridManagerColumn
        oWriter.WriteEndElement()

        ' Flushing and closing push all buffered output into the builder before it is read.
        oWriter.Flush()
        oWriter.Close()

        Return oStringBuilder.ToString


    End Function

    ''' <summary>
    ''' Updates only properties whose child element is present with a Value attribute; the rest keep
    ''' their current values and unknown element names are ignored. A bad number or boolean throws,
    ''' leaving properties parsed before it already changed.
    ''' </summary>
    Public Function LoadSerialization(ByVal ADPNode As XmlNode, _
                                      ByVal CheckPKUpdate As Boolean) As String

        LoadSerialization = ""

        ' A node with any other name leaves the column unchanged.
        If ADPNode.Name = "ADPGridManagerColumn" Then 'for safety sake

            For Each PropertyNode As XmlNode In ADPNode.ChildNodes

                Dim PropertyNodeValue As String = ""
                'If there is no Value attribute this datum needs to be ignored
                If IsNothing(PropertyNode.Attributes("Value")) Then Continue For
                PropertyNodeValue = PropertyNode.Attributes("Value").Value
                Dim PropertyNodeName As String = PropertyNode.Name

                ' now we can run through the different cases
                Select Case PropertyNodeName
                    Case "Value" : Me.Value = Double.Parse(PropertyNodeValue, CultureInfo.InvariantCulture)
                    ' CType does not check that the integer matches a defined enum member, so any
                    ' number is stored as given.
                    Case "SizingMethod" : Me.SizingMethod = CType(CInt(PropertyNodeValue), ADPGridManagerColumnSizingMethods)
                    Case "Locked" : Me.Locked = Boolean.Parse(PropertyNodeValue)
                    Case "SizingApplied" : Me.SizingApplied = Boolean.Parse(PropertyNodeValue)
                    Case "TempLocked" : Me.TempLocked = Boolean.Parse(PropertyNodeValue)

                End Select

            Next

        End If

    End Function

    ''' <summary>
    ''' Returns Nothing when the node is not an ADPGridManagerColumn element. Otherwise the new
    ''' instance starts from the field defaults (Value 0, Percentage, unlocked, SizingApplied True),
    ''' and any property absent from the XML keeps its default.
    ''' </summary>
    Public Shared Function GetFromSerialization(ByVal DrawingDetailNode As XmlNode, _
                                                ByVal CheckPKUpdate As Boolean, _
                                                ByVal ParamArray ConstructorOptions() As Object) _
            As ADPGridManagerColumn

        If DrawingDetailNode.Name = "ADPGridManagerColumn" Then

            Dim oADPGridManagerColumn As New ADPGridManagerColumn

            oADPGridManagerColumn.LoadSerialization(DrawingDetailNode, CheckPKUpdate)

            Return oADPGridManagerColumn

        Else

            Return Nothing

        End If

    End Function

#End Region


End Class
