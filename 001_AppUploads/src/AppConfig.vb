Imports System.IO
Imports Renci.SshNet

''' <summary>
''' プログラム全体で共有する設定値
''' </summary>
Public Class AppConfig

    Private Shared instance As AppConfig

    Public Data_Save_Folder_Path As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "AppUploads")
    Public Log_OutputDir_Path As String = Path.Combine(Data_Save_Folder_Path, "Log")
    Public RCD_OK As String = "OK"
    Public RCD_NG As String = "NG"
    Public FILE_KEY As String = "KEY_FIELD_STR"
    Public EXTENTION_KEY As String = "KEY_VALUE"
    Public MSG_KEY As String = "MESSAGE_STR"
    Public PdfDirName As String = "Pdf"
    Public NoboriPdfDirPath As String = My.Settings.NoboriPdfOutputPath
    Public NoboriPdfAutoOutput As Boolean = My.Settings.NoboriPdfAutoOutput
    Public UserType As String = ""
    Public Upload_result As String = ""
    Public Sftp_isactiv As Boolean = False

    Private client As SftpClient

    Private Sub New()
        Directory.CreateDirectory(Data_Save_Folder_Path)
    End Sub

    Public Shared Function GetInstance() As AppConfig
        If instance Is Nothing Then
            instance = New AppConfig()
        End If
        Return instance
    End Function

    Public Property sftpClient As SftpClient
        Get
            If client Is Nothing Then
                client = New SftpClient(My.Settings.ip, CInt(My.Settings.port), My.Settings.Server_userID, My.Settings.Server_UserPassword)
            End If
            Return client
        End Get
        Set(ByVal value As SftpClient)
            client = value
        End Set
    End Property

End Class
