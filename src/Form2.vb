Imports System.IO

Public Class Form2

    'オリジナルファイル名のクリックで、列 2 のパスのファイルを開く
    Private Sub DataGridView1_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        ' RowIndex is -1 for the header row, so header clicks are ignored; only column 0, the file
        ' name, acts as a link.
        If e.RowIndex >= 0 And e.ColumnIndex = 0 Then
            Dim orgpath As String = CStr(DataGridView1(2, e.RowIndex).Value)
            ' A missing file gets its own message, while an existing file that Process.Start fails
            ' on falls to the Catch.
            If File.Exists(orgpath) Then
                Try
                    Process.Start(orgpath)
                Catch ex As Exception
                    MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
                End Try
            Else
                MsgBox("指定されたファイルが存在しません。", MsgBoxStyle.Information, "ファイルを開く")
            End If
        End If
    End Sub

End Class
