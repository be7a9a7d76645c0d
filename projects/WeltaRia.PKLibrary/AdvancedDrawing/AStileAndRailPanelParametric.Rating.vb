' What WeltaRia.PKLibrary.Derived's grille rating script sets on a stile and rail panel and no given file holds.
Partial Public MustInherit Class AStileAndRailPanelParametric

    ''' <summary>The rail's position, as its Rail_Y_Axis dimension gives it (nothing else reads it).</summary>
    Public Property Position As Single

End Class
