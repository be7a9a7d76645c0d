' Renders a garage door through an offset shape rather than through its own grid cells, and turns
' off automatic shape calculation for the door and for every cell after each grid resize.
Option Strict Off

Public MustInherit Class AGarageDoorParametric
    Inherits AADPGridManager

    Private m_ImageOffsetSettings As OffsetSettings
    Public Property ImageOffsetSettings() As OffsetSettings
        Get
            ' Creates default settings on first read, so the getter never returns Nothing, even
            ' after Nothing is assigned.
            If m_ImageOffsetSettings Is Nothing Then m_ImageOffsetSettings = New OffsetSettings
            Return m_ImageOffsetSettings
        End Get
        Set(ByVal value As OffsetSettings)
            m_ImageOffsetSettings = value
        End Set
    End Property

    Public Sub New()
        ' The door's outline is not auto-calculated; its drawing comes from the offset shape in
        ' DrawMeLayers.
        AutoCalculateShape = False
    End Sub

    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList

        Dim oALADPLayers As New System.Collections.ArrayList
        ' The layers come only from the shape built from ImageOffsetSettings, so cell contents do
        ' not appear in this output.
        Dim oParent As AAdvacnedDrawingParametric = GenerateOffsetShape(ImageOffsetSettings)
        ' The generated shape gets this object's drawing settings, so it draws with the door's
        ' layer options.
        oParent.DrawingSettings = DrawingSettings
        oALADPLayers.AddRange(oParent.DrawMeLayers(Nothing))
        Return oALADPLayers

    End Function

    Protected Overrides Sub OnRowCountChanged()

        MyBase.OnRowCountChanged()

        ' This runs after the base resize, so newly created cells are covered as well; the column
        ' handler below makes the same pass.
        For x As Integer = 0 To Cells.GetUpperBound(0)
            For y As Integer = 0 To Cells.GetUpperBound(1)
                Cells(x, y).AutoCalculateShape = False
            Next
        Next

    End Sub

    Protected Overrides Sub OnColumnCountChanged()

        MyBase.OnColumnCountChanged()

        For x As Integer = 0 To Cells.GetUpperBound(0)
            For y As Integer = 0 To Cells.GetUpperBound(1)
                Cells(x, y).AutoCalculateShape = False
            Next
        Next

    End Sub

End Class
