Imports Renci.SshNet.Common

Public Class TransferTests

    Private ReadOnly config As AppConfig = AppConfig.GetInstance()
    Private ReadOnly folder As String = Local.NewFolder()
    Private ReadOnly name As String = Guid.NewGuid().ToString("N")

    Public Sub New()
        Local.UseServers()
    End Sub

    <Fact>
    Public Sub UploadFileWithRetry_puts_the_file_in_the_server_root()
        Dim file As String = Local.NewFile(folder, name & ".dat", 200)

        Dim result As Hashtable = New SftpTransfer().UploadFileWithRetry(file)

        Assert.Equal(config.RCD_OK, result(Local.ResultKey))
        Assert.Equal(IO.File.ReadAllBytes(file), IO.File.ReadAllBytes(Path.Combine(Local.Home, name & ".dat")))
    End Sub

    <Fact>
    Public Sub UploadFileWithRetry_fails_for_a_too_small_file_a_refused_write_and_when_the_server_is_down()
        Dim small As Hashtable = New SftpTransfer().UploadFileWithRetry(Local.NewFile(folder, name & ".dat", 99))
        Assert.Equal(config.RCD_NG, small(Local.ResultKey))
        Assert.Equal("ファイル転送時にエラーが発生しました(ファイルサイズ異常)😫", small(config.FILE_KEY))

        ' The server keeps an older copy that the login may not overwrite.
        Local.NewFile(Local.Home, name & "-old.dat", 200)
        Dim refused As Hashtable = New SftpTransfer().UploadFileWithRetry(Local.NewFile(folder, name & "-old.dat", 300))
        Assert.Equal(config.RCD_NG, refused(Local.ResultKey))

        Local.StopSftp()
        Dim down As Hashtable = New SftpTransfer().UploadFileWithRetry(Local.NewFile(folder, name & "-down.dat", 200))
        Assert.Equal(config.RCD_NG, down(Local.ResultKey))
        Assert.False(config.Sftp_isactiv)
    End Sub

    <Fact>
    Public Sub UploadFileWithTimestampName_uploads_under_the_date_and_person()
        Dim file As String = Local.NewFile(folder, "report.pdf", 10)

        Assert.True(New SftpTransfer().UploadFileWithTimestampName(file, "20261215", name))

        Dim uploaded As String = Directory.GetFiles(Local.Home, "20261215^" & name & "^*").Single()
        Assert.Equal(IO.File.ReadAllBytes(file), IO.File.ReadAllBytes(uploaded))
    End Sub

    <Fact>
    Public Sub Sftp_uploads_and_reads_give_up_when_the_server_is_down()
        Local.Settings.USER_Tel_No = name
        Local.StopSftp()
        Dim sftp As New SftpTransfer()

        Assert.False(sftp.UploadFileWithTimestampName(Local.NewFile(folder, "report.pdf", 10), "20261215", name))
        Assert.Throws(Of SshConnectionException)(Function() sftp.ReadMatchingFileText())
        Assert.Throws(Of SshConnectionException)(Function() sftp.ReadMatchingFileTextLogged())
        Assert.Throws(Of SshConnectionException)(Function() sftp.DownloadPdfFiles("secret"))
    End Sub

    <Fact>
    Public Sub DownloadPdfFiles_lists_the_users_folder()
        Local.Settings.USER_Tel_No = name
        Local.NewFile(Directory.CreateDirectory(Path.Combine(Local.Home, name)).FullName, "result.txt", 10)

        Dim files As List(Of String) = New SftpTransfer().DownloadPdfFiles("secret")

        Assert.Contains(Local.Home & "/" & name & "/result.txt", files)
    End Sub

    <Fact>
    Public Sub RunUpload_puts_the_same_bytes_on_the_ftp_server()
        Dim uploader As New FileUploader With {
            .UpLordFileName = Local.NewFile(folder, name & ".dat", 3000),
            .UpLordURI = "ftp://127.0.0.1:2121/" & name & ".dat"}

        Dim result As Hashtable = uploader.RunUpload()

        Assert.Equal(config.RCD_OK, result("RESULT_CD"))
        Assert.Equal(File.ReadAllBytes(uploader.UpLordFileName), File.ReadAllBytes(Path.Combine(Local.Home, name & ".dat")))

        ' An archive holding CR LF bytes, which a text-mode transfer would change.
        File.WriteAllBytes(uploader.UpLordFileName, {80, 75, 13, 10, 3, 4, 13, 10})
        uploader.File_Syurui = "*.zip"
        Assert.Equal(config.RCD_OK, uploader.RunUpload()("RESULT_CD"))
        Assert.Equal(File.ReadAllBytes(uploader.UpLordFileName), File.ReadAllBytes(Path.Combine(Local.Home, name & ".dat")))
    End Sub

    <Fact>
    Public Sub RunUpload_logs_the_error_when_the_ftp_server_is_down()
        Dim uploader As New FileUploader With {
            .UpLordFileName = Local.NewFile(folder, name & ".dat", 10),
            .UpLordURI = "ftp://127.0.0.1:" & Local.ClosedPort & "/" & name & ".dat"}

        Dim result As Hashtable = Nothing
        Assert.Equal({"ログ出力を行ってください:"}, Local.Answer(Sub() result = uploader.RunUpload()))
        Assert.Equal(config.RCD_NG, result("RESULT_CD"))

        Dim log As String = File.ReadAllText(Path.Combine(config.Log_OutputDir_Path, Format(Now, "yyyyMMdd") & "_Error_Log.txt"))
        Assert.Contains("メソッド名称:RunUpload;例外:System.Net.WebException", log)
    End Sub

    <Fact>
    Public Sub RunUpload_hands_a_zip_to_sftp_for_a_sys_user()
        config.UserType = "SYS"
        Dim uploader As New FileUploader With {.UpLordFileName = Local.NewFile(folder, name & ".zip", 200)}

        uploader.RunUpload()

        Assert.Equal(File.ReadAllBytes(uploader.UpLordFileName), File.ReadAllBytes(Path.Combine(Local.Home, name & ".zip")))
    End Sub

    <Fact>
    Public Sub DownloadFile_fetches_the_same_bytes()
        Dim remote As String = Local.NewFile(Local.Home, name & ".dat", 3000)
        Dim downloader As New FileDownloader With {
            .DownloadFileUri = "ftp://127.0.0.1:2121/" & name & ".dat",
            .DownloadFilePath = Path.Combine(folder, name & ".dat")}

        downloader.DownloadFile()

        Assert.Equal(File.ReadAllBytes(remote), File.ReadAllBytes(downloader.DownloadFilePath))

        downloader.DownloadFilePath = Path.Combine(folder, "missing", name & ".dat")
        Assert.Throws(Of DirectoryNotFoundException)(AddressOf downloader.DownloadFile)
    End Sub

End Class
