' Members WindowDrawing calls that no project declares.

Partial Public Class ParametricParameterList

    ''' <summary>Sets the parameter of that name, adding it first when the list lacks it.</summary>
    Public Sub AddOrSetValue(ByVal ParameterName As String, ByVal Value As String)
        If Contains(ParameterName) Then SetValue(ParameterName, Value) Else Add(ParameterName, Value)
    End Sub

    Public Sub AddOrSetValue(ByVal ParameterName As String, ByVal Value As Single)
        If Contains(ParameterName) Then SetValue(ParameterName, Value) Else Add(ParameterName, Value)
    End Sub

End Class

Partial Public MustInherit Class AAdvacnedDrawingParametric

    ''' <summary>Joins each line to the next when the next goes on from its end in the same direction.</summary>
    Public Sub CombineComponents()
        Dim i As Integer = 0
        While i < Components.Count - 1
            Dim first As LineComponent = TryCast(Components(i), LineComponent)
            Dim second As LineComponent = TryCast(Components(i + 1), LineComponent)
            If first IsNot Nothing AndAlso second IsNot Nothing AndAlso
               Math.Abs(first.EndPoint.X - second.StartPoint.X) < 0.0001 AndAlso Math.Abs(first.EndPoint.Y - second.StartPoint.Y) < 0.0001 AndAlso
               Math.Abs((first.EndPoint.X - first.StartPoint.X) * (second.EndPoint.Y - second.StartPoint.Y) -
                        (first.EndPoint.Y - first.StartPoint.Y) * (second.EndPoint.X - second.StartPoint.X)) < 0.0001 Then
                first.EndPoint = second.EndPoint
                Components.RemoveAt(i + 1)
            Else
                i += 1
            End If
        End While
    End Sub

End Class

''' <summary>The grille bars of a unit's pattern by the glass they lie over.</summary>
Public Class GrilleBOMLogic

    ''' <summary>The pattern's bars whose middle lies over the glass go to GlassGrilles, the others to OtherGrilles.</summary>
    Public Shared Sub GetGrillesPerGlass(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByVal GlassGrilles As GrilleBarList, ByVal OtherGrilles As GrilleBarList)
        If SourceWindow.Grillepattern Is Nothing Then Exit Sub
        For Each bar As GrilleBar In SourceWindow.Grillepattern.GrilleBars
            Dim x As Single = (bar.DrawStartX + bar.DrawEndX) / 2
            Dim y As Single = (bar.DrawStartY + bar.DrawEndY) / 2
            If x >= SourceGlass.StartX AndAlso x <= SourceGlass.StartX + SourceGlass.Width AndAlso
               y >= SourceGlass.StartY AndAlso y <= SourceGlass.StartY + SourceGlass.Height Then
                GlassGrilles.Add(bar)
            Else
                OtherGrilles.Add(bar)
            End If
        Next
    End Sub

End Class
