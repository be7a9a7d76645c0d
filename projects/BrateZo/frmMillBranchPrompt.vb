' Dialog that fills a combo box with mill branches from a stored procedure when it loads; the OK
' and Cancel buttons each just close it.
Imports CommonLibrary.DataConnections
Imports System.Windows.Forms

Public Class frmMillBranchPrompt

    Private Sub frmMillBranchPrompt_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        GetMillBranches()
    End Sub


    Public Sub GetMillBranches()
        Dim cmd As New SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable()

        ' The Using block closes the connection even if the procedure or Fill throws. The combo is
        ' bound to the filled DataTable, one item per returned row.
        Using cn As New SqlClient.SqlConnection(getMilenixConnectionString)
            cn.Open()
            cmd.CommandText = "[FENMERO].[POEDI_Get-MillBranches]"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = 300
            cmd.Connection = cn
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            cboMillBranches.DataSource = dt
            cn.Close()
        End Using
    End Sub

    ''' <summary>
    ''' OK and Cancel run the same Close, so this code records no difference between them.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
