Imports System.Data
Imports System.IO

''' <summary>
''' 結果データ（Data_Save_Folder_Path のファイルに保存するテーブル）
''' </summary>
Public Class DataAccess

    Private Const NameColumn As String = "Name"
    Private ReadOnly filePath As String = Path.Combine(AppConfig.GetInstance().Data_Save_Folder_Path, "Result.xml")

    ' 結果を登録する
    Public Sub InsertResult(ByVal name As String)
        Dim table As DataTable = Load()
        Dim row As DataRow = table.NewRow()
        row(NameColumn) = name
        row("撪干柧敃") = Now
        table.Rows.Add(row)
        table.WriteXml(filePath, XmlWriteMode.WriteSchema)
    End Sub

    ' 結果を取得する
    Public Function SelectResult(ByVal name As String) As DataTable
        Dim table As DataTable = Load()
        Dim result As DataTable = table.Clone()
        For Each row As DataRow In table.Rows
            If CStr(row(NameColumn)) = name Then
                result.ImportRow(row)
            End If
        Next
        Return result
    End Function

    ' 出力済みにする
    Public Sub UpdateResult(ByVal name As String)
        Dim table As DataTable = Load()
        For Each row As DataRow In table.Rows
            If CStr(row(NameColumn)) = name Then
                row("逃仠") = Now
            End If
        Next
        table.WriteXml(filePath, XmlWriteMode.WriteSchema)
    End Sub

    Private Function Load() As DataTable
        Dim table As New DataTable("Result")
        If File.Exists(filePath) Then
            table.ReadXml(filePath)
        Else
            table.Columns.Add(NameColumn, GetType(String))
            table.Columns.Add("撪干柧敃", GetType(DateTime))
            table.Columns.Add("KŅ", GetType(String))
            table.Columns.Add("逃仠", GetType(DateTime))
        End If
        Return table
    End Function

End Class
