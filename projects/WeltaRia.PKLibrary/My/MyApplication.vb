' Declares the application class in the My namespace, whose public constructor does nothing.
Namespace My

    Partial Friend Class MyApplication

        Public Sub New()
        End Sub

    End Class

End Namespace
