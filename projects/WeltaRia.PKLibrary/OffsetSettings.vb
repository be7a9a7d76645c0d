' Holds four edge offsets (left, right, top and bottom) as doubles and converts them between
' several forms: a comma-separated string through ToString and Parse, an XML element through
' GetSerialization and LoadSerialization, and a CompSettings object with single-precision fields.
' The public setters pass each value through MathHelpers.FixAproximationError and then raise
' PropertyChanged. Parse, the copy, inverse and arithmetic paths all assign through these setters.
' The four-argument constructor and LoadSerialization write the backing fields directly, so they
' skip both the helper and the event. Equality compares the four values exactly.
Imports System.ComponentModel
Imports WeltaRia.PKLibrary.SharedLibrary
''' <summary>
''' Contains all of the settings used by the offset segment tool.
''' </summary>
Public Class OffsetSettings
  Implements INotifyPropertyChanged

    ''' <summary>
    ''' Backing fields for the four properties. ToString, Equals and GetSerialization read these
    ''' fields directly instead of going through the getters.
    ''' </summary>
    Private dLeftSideOffset As Double
    Private dRightSideOffset As Double
    Private dTopOffset As Double
    Private dBottomOffset As Double
#Region "Shared Methods"
    ''' <summary>
    ''' A new all-zero instance is built on every access, so changing the returned object does not
    ''' affect later callers.
    ''' </summary>
    Public Shared ReadOnly Property EmptyOffsetSettings() As OffsetSettings
        Get
            Return New OffsetSettings(0, 0, 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' Parses the Offset Settings from a String to an OffsetSettings object
    ''' </summary>
    ''' <param name="SourceString">String containing the ToString Version of the Offset Settings </param>
    ''' <remarks>Format is "{LeftOffset},{RightOffset},{TopOffset},{BottomOffset}"</remarks>
    Public Shared Function Parse(SourceString As String) As OffsetSettings
        ' RemoveEmptyEntries drops blank pieces, so "1,,2,3,4" still yields four parts and parses
        ' as 1,2,3,4, while "1,2,3" yields three parts and makes Parse return Nothing.
        Dim StringParts() As String = _
            SourceString.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)

        If StringParts.Length <> 4 Then Return Nothing

        ' Values are assigned through the property setters, so each parsed number goes through
        ' FixAproximationError before it is stored.
        Dim OSet As New OffsetSettings

        ' Order is fixed: "1.5,2,0,-3" gives Left 1.5, Right 2, Top 0, Bottom -3. Double.Parse
        ' here uses the invariant culture, matching ToString, and throws on text that is not a
        ' number.
        For I As Integer = 0 To StringParts.GetUpperBound(0)
            Select Case I
                Case 0 : OSet.LeftSideOffset = Double.Parse(StringParts(I), System.Globalization.CultureInfo.InvariantCulture)
                Case 1 : OSet.RightSideOffset = Double.Parse(StringParts(I), System.Globalization.CultureInfo.InvariantCulture)
                Case 2 : OSet.TopOffset = Double.Parse(StringParts(I), System.Globalization.CultureInfo.InvariantCulture)
                Case 3 : OSet.BottomOffset = Double.Parse(StringParts(I), System.Globalization.CultureInfo.InvariantCulture)
            End Select
        Next

        Return OSet
    End Function

#End Region

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Assigns the fields directly, so these values skip FixAproximationError and raise no
    ''' PropertyChanged.
    ''' </summary>
    Public Sub New(NewLeftSideOffset As Double, NewRightSideOffset As Double, NewTopOffset As Double, NewBottomOffset As Double)
        dLeftSideOffset = NewLeftSideOffset
        dRightSideOffset = NewRightSideOffset
        dTopOffset = NewTopOffset
        dBottomOffset = NewBottomOffset
    End Sub

    Public Property LeftSideOffset() As Double
        Get
            Return dLeftSideOffset
        End Get
        Set(value As Double)
            ' The incoming value is stored only after FixAproximationError, and the change is
            ' announced afterwards, so a listener reading the property sees the adjusted value;
            ' the other three setters follow the same order.
            dLeftSideOffset = MathHelpers.FixAproximationError(value)
            OnPropertyChanged("LeftSideOffset")
        End Set
    End Property

    Public Property RightSideOffset() As Double
        Get
            Return dRightSideOffset
        End Get
        Set(value As Double)
            dRightSideOffset = MathHelpers.FixAproximationError(value)
            OnPropertyChanged("RightSideOffset")
        End Set
    End Property

    Public Property TopOffset() As Double
        Get
            Return dTopOffset
        End Get
        Set(value As Double)
            dTopOffset = MathHelpers.FixAproximationError(value)
            OnPropertyChanged("TopOffset")
        End Set
    End Property

    Public Property BottomOffset() As Double
        Get
            Return dBottomOffset
        End Get
        Set(value As Double)
            dBottomOffset = MathHelpers.FixAproximationError(value)
            OnPropertyChanged("BottomOffset")
        End Set
    End Property

  Public Function Equals(settings As OffsetSettings) As Boolean
    ' settings must not be Nothing, since its properties are read. And, not AndAlso, is used here,
    ' so all four comparisons always run. The result matches the = operator, which compares exact
    ' Double values.
    Return settings.BottomOffset = dBottomOffset And _
                    settings.TopOffset = dTopOffset And _
                    settings.LeftSideOffset = dLeftSideOffset And _
                    settings.RightSideOffset = dRightSideOffset
  End Function

    Public Function GenerateInverseOffsetSettings() As OffsetSettings
        ' Each offset is negated through the setters, so (1.5, 2, 0, -3) gives (-1.5, -2, 0, 3),
        ' and adding the result to the original with + gives zeros.
        Dim NewSettings As New OffsetSettings
        With NewSettings
            .LeftSideOffset = -LeftSideOffset
            .RightSideOffset = -RightSideOffset
            .TopOffset = -TopOffset
            .BottomOffset = -BottomOffset
        End With

        Return NewSettings
    End Function

    ''' <summary>
    ''' Top maps to HeadT and Bottom maps to SillT. CSng narrows each Double to Single, so digits
    ''' beyond Single precision are lost.
    ''' </summary>
    Public Function GenerateCompSegSettings() As CompSettings
        Dim NewCompSettings As New CompSettings

        With NewCompSettings
            .LeftSideT = CSng(LeftSideOffset)
            .RightSideT = CSng(RightSideOffset)
            .HeadT = CSng(TopOffset)
            .SillT = CSng(BottomOffset)
        End With

        Return NewCompSettings
    End Function

    ''' <summary>
    ''' Copies through this object's setters, so each value passes FixAproximationError again and
    ''' four PropertyChanged events fire on this instance in the order left, right, top, bottom.
    ''' SourceSettings must not be Nothing.
    ''' </summary>
    Public Sub CopyFromExisting(SourceSettings As OffsetSettings)
        LeftSideOffset = SourceSettings.LeftSideOffset
        RightSideOffset = SourceSettings.RightSideOffset
        TopOffset = SourceSettings.TopOffset
        BottomOffset = SourceSettings.BottomOffset
    End Sub

    ''' <summary>
    ''' The clone starts at zero and takes its values through CopyFromExisting. It starts with no
    ''' PropertyChanged handlers attached.
    ''' </summary>
    Public Function Clone() As OffsetSettings
        Dim NewSettings As New OffsetSettings
        NewSettings.CopyFromExisting(Me)
        Return NewSettings
    End Function

    ''' <summary>
    ''' Adds component by component, so (1, 2, 3, 4) + (0.5, 0.5, 0.5, 0.5) gives (1.5, 2.5, 3.5,
    ''' 4.5), with each sum passing through its setter. Neither operand may be Nothing.
    ''' </summary>
    Public Shared Operator +(Item1 As OffsetSettings, Item2 As OffsetSettings) As OffsetSettings
        Dim SumOSetting As New OffsetSettings

        SumOSetting.TopOffset = Item1.TopOffset + Item2.TopOffset
        SumOSetting.BottomOffset = Item1.BottomOffset + Item2.BottomOffset
        SumOSetting.LeftSideOffset = Item1.LeftSideOffset + Item2.LeftSideOffset
        SumOSetting.RightSideOffset = Item1.RightSideOffset + Item2.RightSideOffset

        Return SumOSetting
    End Operator

    ''' <summary>
    ''' Subtracts Item2 from Item1 component by component, so (1, 2, 3, 4) - (1, 1, 1, 1) gives (0,
    ''' 1, 2, 3).
    ''' </summary>
    Public Shared Operator -(Item1 As OffsetSettings, Item2 As OffsetSettings) As OffsetSettings
        Dim DifferenceOSetting As New OffsetSettings

        DifferenceOSetting.TopOffset = Item1.TopOffset - Item2.TopOffset
        DifferenceOSetting.BottomOffset = Item1.BottomOffset - Item2.BottomOffset
        DifferenceOSetting.LeftSideOffset = Item1.LeftSideOffset - Item2.LeftSideOffset
        DifferenceOSetting.RightSideOffset = Item1.RightSideOffset - Item2.RightSideOffset

        Return DifferenceOSetting
    End Operator

    ''' <summary>
    ''' Returns at the first differing offset. Both operands are dereferenced, so neither may be
    ''' Nothing. Doubles are compared exactly, so values that differ only in the last bit are
    ''' unequal.
    ''' </summary>
    Public Shared Operator =(Item1 As OffsetSettings, Item2 As OffsetSettings) As Boolean
        If Item1.TopOffset <> Item2.TopOffset Then Return False
        If Item1.BottomOffset <> Item2.BottomOffset Then Return False
        If Item1.LeftSideOffset <> Item2.LeftSideOffset Then Return False
        If Item1.RightSideOffset <> Item2.RightSideOffset Then Return False

        Return True
    End Operator

    Public Shared Operator <>(Item1 As OffsetSettings, Item2 As OffsetSettings) As Boolean
        ' Defined as the negation of =, so the two operators cannot disagree.
        If Item1 = Item2 Then Return False Else Return True
    End Operator

    ''' <summary>
    ''' Invariant-culture formatting, read back by Parse. The XML form uses the invariant culture
    ''' as well.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Writes the backing fields in left, right, top, bottom order, the same order Parse reads
        ' them. A new instance gives "0,0,0,0".
        Return dLeftSideOffset.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & dRightSideOffset.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & dTopOffset.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & dBottomOffset.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Each setter passes its property name as a literal string, so renaming a property means
    ''' changing the matching string too.
    ''' </summary>
    Protected Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#Region "ADP Serialization"

    Public Function GetSerialization(ForStandard As Boolean, ForHashCode As Boolean) As String
        Dim ADPBuilder As New System.Text.StringBuilder

        Dim xmlWriter As System.Xml.XmlWriter = _
            System.Xml.XmlWriter.Create(ADPBuilder, TormeVex.XmlSettingHelper.GetSettings)

        'Main element
        xmlWriter.WriteStartElement("OffsetSetting")

        ' Each offset becomes an empty child element that carries its number in a Value attribute,
        ' for example <LeftSideOffset Value="1.5" />. LoadSerialization finds these elements by
        ' name.
        xmlWriter.WriteStartElement("LeftSideOffset", Nothing)
        xmlWriter.WriteAttributeString("Value", dLeftSideOffset.ToString(System.Globalization.CultureInfo.InvariantCulture))
        xmlWriter.WriteEndElement()

        xmlWriter.WriteStartElement("RightSideOffset", Nothing)
        xmlWriter.WriteAttributeString("Value", dRightSideOffset.ToString(System.Globalization.CultureInfo.InvariantCulture))
        xmlWriter.WriteEndElement()

        xmlWriter.WriteStartElement("TopOffset", Nothing)
        xmlWriter.WriteAttributeString("Value", dTopOffset.ToString(System.Globalization.CultureInfo.InvariantCulture))
        xmlWriter.WriteEndElement()

        xmlWriter.WriteStartElement("BottomOffset", Nothing)
        xmlWriter.WriteAttributeString("Value", dBottomOffset.ToString(System.Globalization.CultureInfo.InvariantCulture))
        xmlWriter.WriteEndElement()

        'Close my main element
        xmlWriter.WriteEndElement()

        ' Flush and Close must come before ADPBuilder.ToString, or buffered output may be missing
        ' from the returned string.
        xmlWriter.Flush()
        xmlWriter.Close()

        Return ADPBuilder.ToString
    End Function

    Public Function LoadSerialization(ADPSerialization As String, ByVal CheckPKUpdate As Boolean) As String
        Dim xmlDoc As New System.Xml.XmlDocument
        ' LoadXml throws on text that is not well-formed XML. The root element is then passed to
        ' the node overload.
        xmlDoc.LoadXml(ADPSerialization)

        Return LoadSerialization(xmlDoc.DocumentElement, CheckPKUpdate)
    End Function

    Public Function LoadSerialization(ADPNode As System.Xml.XmlNode, ByVal CheckPKUpdate As Boolean) As String
        Dim ErrorString As String = ""

        ' A node with any other name leaves all four offsets unchanged and returns an empty
        ' string.
        If ADPNode.Name <> "OffsetSetting" Then Return ""

        For Each xmlChildNode As System.Xml.XmlNode In ADPNode.ChildNodes
            Dim ValueToParse As String = ""

            ' A child without a Value attribute keeps an empty ValueToParse, and the Length checks
            ' below then leave that offset at its current value.
            If Not IsNothing(xmlChildNode.Attributes("Value")) Then
                ValueToParse = xmlChildNode.Attributes("Value").Value
            End If

            ' Children are matched by name in any order, and unknown names are skipped. If a name
            ' repeats, its last value wins. Values go straight into the fields, with no
            ' FixAproximationError and no PropertyChanged. Double.Parse throws on a Value that is
            ' not a number.
            Select Case xmlChildNode.Name
                Case "LeftSideOffset"
                    If (ValueToParse.Length > 0) Then dLeftSideOffset = Double.Parse(ValueToParse, System.Globalization.CultureInfo.InvariantCulture)
                Case "RightSideOffset"
                    If (ValueToParse.Length > 0) Then dRightSideOffset = Double.Parse(ValueToParse, System.Globalization.CultureInfo.InvariantCulture)
                Case "TopOffset"
                    If (ValueToParse.Length > 0) Then dTopOffset = Double.Parse(ValueToParse, System.Globalization.CultureInfo.InvariantCulture)
                Case "BottomOffset"
                    If (ValueToParse.Length > 0) Then dBottomOffset = Double.Parse(ValueToParse, System.Globalization.CultureInfo.InvariantCulture)
            End Select
        Next

        ' ErrorString is never reassigned in this method, so this returns an empty string.
        Return ErrorString
    End Function

#End Region

End Class
