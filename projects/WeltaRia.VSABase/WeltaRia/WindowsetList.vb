' Stand-in for the quoting program's list of a group's windowsets (not rebuilt).
Namespace Global.WeltaRia

    Public Class WindowsetList
        Inherits List(Of AWindowset)

        ''' <summary>The windowsets themselves, as a window group's code reads them.</summary>
        Public ReadOnly Property Windowsets As WindowsetList
            Get
                Return Me
            End Get
        End Property

    End Class

End Namespace
