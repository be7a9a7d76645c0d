' Stand-in for the quoting program's window set (part 112, not yet built): the window set the
' data access makes when the PK has no class for one.
Namespace Global.WeltaRia

    Public Class Windowset
        Inherits AWindowset

        Public Sub New()
        End Sub

        ''' <summary>A window set that looks its values up through that data access.</summary>
        Public Sub New(ByVal DataAccess As WeltaRia.Data.IDataAccess)
            Me.DataAccess = DataAccess
        End Sub

    End Class

End Namespace
