' What the hardware and accessories filters call and no project holds, written from their callers.
Partial Public Class WindowQuestionFiltering_Hardware_Accessories

    ''' <summary>The node a filter's test trace is written under.</summary>
    Private Const NODE_OUTPUT As String = "Output"

    ''' <summary>A filter's test trace line: its kind and message, to the debug output under its node.</summary>
    Private Sub TestCode(ByVal Node As String, ByVal Kind As String, ByVal Message As String)
        System.Diagnostics.Debug.WriteLine(Kind & ": " & Message, Node)
    End Sub

End Class
