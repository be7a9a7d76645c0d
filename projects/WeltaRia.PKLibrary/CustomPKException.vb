' Exception type whose constructors pass the message and inner exception straight to Exception, so
' callers can catch this library's errors by type.
Option Explicit On
Option Strict On
Public Class CustomPKException
    Inherits Exception

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal SourceMessage As String)
        MyBase.New(SourceMessage)
    End Sub

    Public Sub New(ByVal SourceMessage As String, ByVal SourceInnerException As Exception)
        MyBase.New(SourceMessage, SourceInnerException)
    End Sub
End Class
