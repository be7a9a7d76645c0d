''' <summary>
''' Implements an Entry Door System Window Group as an <see cref="aWindowGroupADPGroupManager">aWindowGroupADPGroupManager</see>.
''' </summary>
''' <remarks></remarks>
Public Class EdsWindowGroupAdp

    Inherits WindowGroupADPGroupManager

#Region "Constructor"

    Public Sub New()

        MyBase.New()

        'Defaults
        SizingMethod = ADPGroupSizingMethods.GrowSize
        ' Sizing is not managed here, although GrowSize is set as the method.
        ManageSizing = False
        SyncingEnabled = True
        AutoCalculateShape = True
        Shape = ExtendedShapes.Rectangle

    End Sub

#End Region

#Region "Clone And Compare and Serialize"

    ''' <summary>
    ''' This returns an empty string for both standard and hash-code use, so every instance
    ''' serializes the same.
    ''' </summary>
    Public Overrides Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String

        Return String.Empty

    End Function

#End Region

End Class
