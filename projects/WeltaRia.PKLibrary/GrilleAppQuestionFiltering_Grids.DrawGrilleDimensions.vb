' Fills in any glass shape left Unknown from the window's type, then runs the grille BOM
' calculation in dimension-drawing mode if the window has a grille pattern.
Imports ZALDETIA.DataLayer
Imports ZALDETIA.DataLayerCore
Imports ZALDETIA.Interface
Imports WeltaRia
Imports WeltaRia.Interface
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Runtime.InteropServices

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary


#Region " Draw Grille Dimensions "

    Public Sub DrawGrilleDimensions(ByVal oWindow As Window)
        Dim oGlass As Glass
        For Each oGlass In oWindow.glass
            ' Only Unknown shapes are replaced, so glass with an explicit shape keeps it.
            If oGlass.GlassShape = WindowTypes.Unknown Then oGlass.GlassShape = oWindow.WindowType
        Next

        ' Any exception from CalcGrilleBom is caught here and ends the call quietly, and the shape
        ' defaults set above remain in place.
        Try
            If Not oWindow.Grillepattern Is Nothing Then
                'Draw Grille Pattern Drawing
                CalcGrilleBom(oWindow, GrilleAppQuestionFiltering_Grids.GrilleBOMTypes.RunGrilleDimensionDrawing)
            End If
        Catch

        End Try

    End Sub

#End Region

End Class
