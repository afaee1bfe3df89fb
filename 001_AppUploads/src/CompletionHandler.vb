Imports System.IO

''' <summary>
''' 共通処理
''' </summary>
Public Class CompletionHandler

    ' 読込先（ドライブまたは読込フォルダ）のファイルをIDリストに表示する
    Public Sub kensaku_bubiki()
        Dim folder As String = If(My.Settings.ReadkDirType = "drive", My.Settings.Drive, My.Settings.ReadFolder)
        Form1.Set_IDList_Zero()
        If Directory.Exists(folder) Then
            For Each file As String In Directory.GetFiles(folder)
                Form1.IDList.Items.Add(Path.GetFileName(file))
            Next
        End If
    End Sub

    ' 日付文字列(yyyyMMdd)を表示用の文字列にする
    Public Function JIKAN_KEIKA_PH3(ByVal text As String, ByVal mode As Integer) As Object
        Return Date.ParseExact(text.Trim(ChrW(0), " "c), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture).ToString("yyyy/MM/dd")
    End Function

End Class
