' Appends one piece of text to a running string, putting the delimiter between pieces but never
' before the first.
Option Strict Off
Option Explicit On

Imports ZALDETIA.BeldeRioClassLibrary.BeldeRioMethods
Imports ZALDETIA.LookupLibrary.HelperClass
Imports ZALDETIA.Accelerator.Settings
Imports ZALDETIA.pk20Object
Imports ZALDETIA.LookupLibrary.Lookup
Imports ZALDETIA.BeldeRioClassLibrary.Constants


''' -----------------------------------------------------------------------------
''' Class:	BillOfMaterials_Frame_Sash
''' 
''' -----------------------------------------------------------------------------
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' The caller's variable changes in place through ByRef, for example "A" with "," and "B" gives
    ''' "A,B".
    ''' </summary>
    Private Sub AddToString(ByRef OriginalString As String, ByVal Delimiter As String, ByVal StringToAdd As String)
        ' Nothing counts as empty here, so no leading delimiter is added; an empty StringToAdd
        ' still adds a trailing delimiter.
        If OriginalString <> "" Then
            'Add the delimiter
            OriginalString = OriginalString & Delimiter
        End If
        'Now we can add the string
        OriginalString = OriginalString & StringToAdd
    End Sub
End Class
