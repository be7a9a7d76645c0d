' Updates promised dates for a purchase order and produces no file. FileName returns an empty
' string, DataExists always reports True, and CreateFile ends after a permission check whatever
' its result. Initialize must run first so that the PO number is set.
Imports ZALDETIA.SchedulerNET
Public Class NonEDI
    Implements IPuchaseOrderIntegrationFile

    Private pDataAccess As BaseDataAccess
    Private sDir As String
    Private sPONumber As String

    Public Sub CreateFile(FileName As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.CreateFile
        ' The date update runs before the BrateZo_CanUse check, so it happens for every user;
        ' nothing follows the check whether it passes or fails.
        ChangePromisedDates(sPONumber)

        If (CommonFunctions.securitySettings.ContainsKey("BrateZo_CanUse")) Then
            Dim canUse As Boolean
            Boolean.TryParse(CommonFunctions.securitySettings("BrateZo_CanUse").ToLower, canUse)

            If (canUse = False) Then
                Return
            End If
        End If
    End Sub

    Public Function DataExists() As Boolean Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.DataExists
        Return True

    End Function

    Public Function FileName() As String Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.FileName
        Return String.Empty
    End Function


    Public Sub Initialize(ByVal dataAccess As ZALDETIA.SchedulerNET.BaseDataAccess, ByVal PONumber As String, ByVal sDirectory As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.Initialize
        pDataAccess = dataAccess
        sPONumber = PONumber
        sDir = sDirectory
        CommonFunctions.GetUserSettings(pDataAccess.User.UserName)
    End Sub

    Public Sub New()
        loadConfig()
    End Sub

End Class
