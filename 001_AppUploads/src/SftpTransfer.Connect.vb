Imports Renci.SshNet

Partial Public Class SftpTransfer

    Private rootPath As String

    ' サーバ上の作業フォルダ（ログインユーザーのホーム）
    Private ReadOnly Property ServerRootPath As String
        Get
            If rootPath Is Nothing Then
                Connect()
            End If
            Return rootPath
        End Get
    End Property

    ' SFTP接続（接続済みなら再接続）
    Private Function Connect() As Hashtable
        Dim result As New Hashtable
        Try
            If SS.sftpClient.IsConnected Then
                SS.sftpClient.Disconnect()
            End If
            SS.sftpClient.Connect()
            rootPath = SS.sftpClient.WorkingDirectory & "/"
            result.Item("qšɥ") = SS.RCD_OK
        Catch ex As Exception
            result.Item("qšɥ") = SS.RCD_NG
        End Try
        SS.Sftp_isactiv = SS.sftpClient.IsConnected
        Return result
    End Function

End Class
