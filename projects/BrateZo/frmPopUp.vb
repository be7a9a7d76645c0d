''' <summary>
''' The plug-ins' prompt, which no given file holds: Yes sends the order to the vendor, No sends nothing,
''' Cancel stops. Each button closes the dialog with its answer.
''' </summary>
Public Class frmPopUp
End Class
