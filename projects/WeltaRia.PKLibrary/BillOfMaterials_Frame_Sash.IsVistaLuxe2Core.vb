' Returns True only for a window in the "VistaLuxe Collection" series that is neither a
' complementary product nor a VistaLuxe wood core.
Imports WeltaRia.VSAPKLibrary

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "VistCast Luxe Frame And sash Core"
    Private Function IsVistaLuxe2Core(ByVal oWindow As AWindow) As Boolean
        ' AndAlso short-circuits, so a window from any other series returns False without calling
        ' either shared check.
        If (oWindow.SeriesName = "VistaLuxe Collection" AndAlso _
           Not (CSSharedFunctions.CC_IsComplementaryProducts(oWindow)) AndAlso _
           Not (CSSharedFunctions.CC_IsVistaLuxeWoodCore(oWindow))) Then
            Return True
        End If
        Return False
    End Function

#End Region

End Class
