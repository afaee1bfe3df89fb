' Moves files between this machine and a server over FTP and records errors in a daily log file.
' For users whose UserType is "SYS", FileUploader.RunUpload passes files with an accepted
' extension to SftpTransfer; for other users it pushes the file with FtpWebRequest, rereads the
' remote size and repeats until it equals the local length. It reports through a Hashtable keyed
' RESULT_CD, MESSAGE_STR, KEY_FIELD_STR and KEY_VALUE. FileDownloader.DownloadFile waits until two
' remote size readings agree, then streams the file to disk. Both classes take credentials from
' Form1, so the path and URI properties must be set before either method is called.
Imports System.Net
Imports System.IO

Public Class FileUploader

#Region "メンバー変数"
    ''' <summary>
    ''' Local path of the file to send; RunUpload both measures and reads this path.
    ''' </summary>
    Private cUpLordFileName As String
    ''' <summary>
    ''' FTP target URI; it is used for the upload and again for the size check.
    ''' </summary>
    Private cUpLordURI As String
    ''' <summary>
    ''' When True, every request sets KeepAlive to False, so the control connection closes after
    ''' that request instead of being reused.
    ''' </summary>
    Private cLast_Hantei As Boolean
    Private cFile_Syurui As String

    ''' <summary>
    ''' Shared configuration that supplies UserType, the result codes and Upload_result.
    ''' </summary>
    Private St As AppConfig
    Private Sf As SftpTransfer

#End Region

#Region "アップロード"

    Public Sub New() 'コンストラクタ

        St = AppConfig.GetInstance()   'インスタンスの生成
        Sf = New SftpTransfer

    End Sub

    Public Property UpLordFileName() As String
        Get
            Return cUpLordFileName
        End Get
        Set(ByVal value As String)
            cUpLordFileName = value
        End Set
    End Property

    Public Property UpLordURI() As String
        Get
            Return cUpLordURI
        End Get
        Set(ByVal value As String)
            cUpLordURI = value
        End Set
    End Property

    Public Property Last_Hantei() As Boolean
        Get
            Return cLast_Hantei
        End Get
        Set(ByVal value As Boolean)
            cLast_Hantei = value
        End Set
    End Property

    Public Property File_Syurui() As String
        Get
            Return cFile_Syurui
        End Get
        Set(ByVal value As String)
            cFile_Syurui = value
        End Set
    End Property


    ''' <summary>
    ''' Returns a Hashtable boxed as Object; RESULT_CD holds St.RCD_OK unless the retry cap is hit
    ''' or an exception is caught, and then it holds St.RCD_NG.
    ''' </summary>
    Public Function RunUpload() As Object

        Dim ログ As New Logger

        Dim ハッシ返す As New Hashtable

        ハッシ返す("RESULT_CD") = St.RCD_OK
        ハッシ返す("MESSAGE_STR") = ""
        ハッシ返す("KEY_FIELD_STR") = ""
        ハッシ返す("KEY_VALUE") = ""

        ' SYS users never reach the FTP path below; a file whose extension is not accepted returns
        ' the default OK table without anything being sent.
        If St.UserType = "SYS" Then

            Dim ハッシ結果 As New Hashtable
            ' The extension comparison is exact, so its case must match.
            If Path.GetExtension(UpLordFileName) = ".zip" Or Path.GetExtension(UpLordFileName) = "<EXTENSION>" Then

                ハッシ結果 = CType(Sf.UploadFileWithRetry(UpLordFileName), Hashtable)
                ハッシ返す = ハッシ結果
                ' The SFTP message is kept in St.Upload_result, and that table becomes the return
                ' value.
                St.Upload_result = CStr(ハッシ結果("MESSAGE_STR"))
                Return ハッシ結果

            End If

            Return ハッシ返す

        End If


        '(1)ファイルの存在チェック(実際にはファイル名でアクセスしてる)
        Dim Fi As New FileInfo(UpLordFileName)
        ' This runs before the Try, so a missing file throws to the caller instead of being
        ' logged; the Integer also bounds the sizes that can be compared.
        Dim int_Local_File_Bytes As Integer = Fi.Length
        System.Console.WriteLine(UpLordFileName)
        System.Console.WriteLine("ローカルファイルのバイト数　＝　" & int_Local_File_Bytes)

        Dim No_Ftp_File As Boolean = False
        Dim int_Ftp_File_Bytes As Integer
        ' Attempt counter; it is raised at the top of each pass, so the first attempt is 1.
        Dim i As Byte = 0
        Try
            Do Until No_Ftp_File = True
                i = i + 1

                ' This URI is built once per pass and reused for the size query after the upload.
                Dim uriDir As New Uri(UpLordURI)
                Dim ftpReqDir As FtpWebRequest = CType(FtpWebRequest.Create(UpLordURI), FtpWebRequest)
                ftpReqDir.Credentials = New NetworkCredential(Form1.Server_userID, Form1.Server_UserPassword)
                ftpReqDir.Method = WebRequestMethods.Ftp.UploadFile
                If Last_Hantei = True Then
                    ftpReqDir.KeepAlive = False
                    System.Console.WriteLine("最終コネクト")
                Else
                    ftpReqDir.KeepAlive = True
                End If
                ftpReqDir.UseBinary = True
                ftpReqDir.UsePassive = True
                ftpReqDir.Timeout = 60 * 60 * 1000 'タイムアウト(1時間)

                'FTP通信でファイルアップロード
                Using stm As Stream = ftpReqDir.GetRequestStream(), fs As New FileStream(UpLordFileName, FileMode.Open, FileAccess.Read)
                    ' The buffer is sized from the file length, so the file is normally copied in
                    ' one read; the loop stops when Read returns 0 at end of file.
                    Dim buffer(fs.Length) As Byte
                    Do
                        Dim readSize As Integer = fs.Read(buffer, 0, buffer.Length)
                        If readSize = 0 Then
                            Exit Do
                        End If
                        stm.Write(buffer, 0, readSize)
                    Loop
                End Using

                ' The response is fetched only after the request stream is disposed, which
                ' completes the transfer on the server.
                Dim ftpRes As FtpWebResponse = CType(ftpReqDir.GetResponse(), FtpWebResponse)
                Console.WriteLine("ステータスコード:{0}, ステータスメッセージ:{1}", ftpRes.StatusCode, ftpRes.StatusDescription)
                ftpRes.Close()

                '再度ファイルのサイズを調べ正常にアップロードされたか確認
                Dim ftpReq As FtpWebRequest = CType(FtpWebRequest.Create(uriDir), FtpWebRequest)
                ftpReq.Credentials = New NetworkCredential(Form1.Server_userID, Form1.Server_UserPassword)
                ftpReq.Method = WebRequestMethods.Ftp.GetFileSize
                If Last_Hantei = True Then
                    ftpReq.KeepAlive = False
                    System.Console.WriteLine("最終コネクト")
                Else
                    ftpReq.KeepAlive = True
                End If
                ftpReq.UseBinary = True
                ftpReq.UsePassive = True
                Dim ftpRes2 As FtpWebResponse = CType(ftpReq.GetResponse(), FtpWebResponse)
                int_Ftp_File_Bytes = ftpRes2.ContentLength '' lLengthは取得したファイルのサイズが格納されている
                ftpRes2.Close()

                ' Matching byte counts are the only success test; a match ends the loop.
                If int_Local_File_Bytes = int_Ftp_File_Bytes Then
                    No_Ftp_File = True
                End If

                ' Example: after attempts 1 to 5 miss, attempt 6 makes i = 6 > 5, so six uploads
                ' happen before NG is returned; any attempt that matches leaves before this check.
                If i > 5 And No_Ftp_File = False Then
                    ハッシ返す("RESULT_CD") = St.RCD_NG
                    ハッシ返す("MESSAGE_STR") = ""
                    ハッシ返す("KEY_FIELD_STR") = ""
                    ハッシ返す("KEY_VALUE") = ""
                    Return ハッシ返す
                End If

            Loop

            ' Reached only after a matching size; this fixed text replaces any earlier
            ' Upload_result.
            St.Upload_result = "リトライ"

        Catch ex As Exception

            ハッシ返す("RESULT_CD") = St.RCD_NG
            ログ.WriteLog("処理ID:" & Me.GetType().ToString() + ";メソッド名称:" & System.Reflection.MethodBase.GetCurrentMethod().Name & ";例外:" & ex.ToString())
            ' The caught error is logged and shown, not rethrown, so the caller sees only
            ' RESULT_CD = NG.
            MessageBox.Show("ログ出力を行ってください:")

        End Try

        Return ハッシ返す

    End Function

#End Region


End Class
''' <summary>
''' エラーログクラス
''' </summary>
Public Class Logger
    '基本的にログファイル名は「年月日_ログレベル」(拡張子txt)とする

    Private st As AppConfig
    Public Sub New()
        'インスタンスの生成
        st = AppConfig.GetInstance()
    End Sub
    ''' <summary>
    ''' Log lines go to Log_OutputDir_Path\yyyyMMdd_Error_Log.txt, so each calendar day gets its own
    ''' file and same-day calls share it.
    ''' </summary>
    Public Function WriteLog(ByVal LogText As String) As Object

        ''◆ログディレクトリのチェック
        '存在しない場合は作成する
        Dim bExist As Boolean = System.IO.Directory.Exists(st.Log_OutputDir_Path)

        If bExist = False Then

            ' The folder is created before the writer opens the file, because the StreamWriter
            ' does not create missing folders.
            Directory.CreateDirectory(st.Log_OutputDir_Path)

        End If

        ''◆ログファイルパスの作成
        Dim LogFilePath As String = st.Log_OutputDir_Path & "\" & Format(Now(), "yyyyMMdd") & "_Error_Log.txt"

        ''◆ログファイルへ書込み
        Dim sw As New System.IO.StreamWriter(LogFilePath, True, System.Text.Encoding.Default)
        ' The writer was opened in append mode, so earlier entries stay; each line starts with a
        ' timestamp to the second.
        sw.WriteLine(Format(Now(), "yyyy-MM-dd HH:mm:ss") & " " & LogText) ''ログファイルへ書込み
        sw.Close()
        ' True is returned unconditionally; a failure during writing appears as an exception
        ' instead.
        Return True
    End Function
End Class

Public Class DialogLauncher
    Public Shared Sub ShowMainDialog()


        ' The dialog opens modally through the form's default instance, so this call blocks until
        ' the user closes it.
        UserInfoForm.ShowDialog()

    End Sub
End Class
Public Class FileDownloader
    ''' <summary>
    ''' These public fields back the DownloadFileUri and DownloadFilePath properties; writing either
    ''' the field or the property changes the same value.
    ''' </summary>
    Public cDownloadFileUri As String
    Public cDownloadFilePath As String
    Private cLast_Hantei As Boolean
    Private cFile_Syurui As String

    ''' <summary>
    ''' Windows Sleep blocks the calling thread for the given number of milliseconds; DownloadFile
    ''' uses it to space its size polls.
    ''' </summary>
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    Public Property DownloadFileUri() As String
        Get
            Return cDownloadFileUri
        End Get
        Set(ByVal value As String)
            cDownloadFileUri = value
        End Set
    End Property

    Public Property DownloadFilePath() As String
        Get
            Return cDownloadFilePath
        End Get
        Set(ByVal value As String)
            cDownloadFilePath = value
        End Set
    End Property

    Public Property Last_Hantei() As Boolean
        Get
            Return cLast_Hantei
        End Get
        Set(ByVal value As Boolean)
            cLast_Hantei = value
        End Set
    End Property

    Public Property File_Syurui() As String
        Get
            Return cFile_Syurui
        End Get
        Set(ByVal value As String)
            cFile_Syurui = value
        End Set
    End Property
    ''' <summary>
    ''' ファイルをダウンロードする
    ''' </summary>
    Public Sub DownloadFile()
        ' The remote size is read twice per pass; two equal readings are taken to mean the remote
        ' file has stopped changing.
        Dim int_before_file_bytes, int_after_file_bytes As Integer
        Dim blDouble As Boolean = False
        Dim DWNLD_KAIsu As Byte = 0
        ' The loop runs at most 11 passes (counter 1 to 11), and the download still goes ahead if
        ' the sizes never agree.
        Do Until blDouble = True Or DWNLD_KAIsu > 10
            DWNLD_KAIsu = DWNLD_KAIsu + 1
            Dim uriFile As New Uri(DownloadFileUri)
            Dim ftpReq As FtpWebRequest = CType(FtpWebRequest.Create(uriFile), FtpWebRequest)
            ftpReq.Credentials = New NetworkCredential(Form1.Server_userID, Form1.Server_UserPassword)
            ftpReq.Method = WebRequestMethods.Ftp.GetFileSize


            If Last_Hantei = True Then
                ftpReq.KeepAlive = False
                System.Console.WriteLine("最終コネクト")
            Else
                ftpReq.KeepAlive = True
            End If
            ftpReq.UseBinary = True
            ftpReq.UsePassive = True
            Dim ftpRes As FtpWebResponse = CType(ftpReq.GetResponse(), FtpWebResponse)
            int_before_file_bytes = ftpRes.ContentLength '' lLengthは取得したファイルのサイズが格納されている
            ftpRes.Close()
            System.Console.WriteLine("DL開始前ファイル " & int_before_file_bytes)

            Sleep(100)


            ' From the second pass on, 2000 ms more is added between the first reading and the
            ' next, giving a growing file time to show a change.
            If DWNLD_KAIsu > 1 Then
                Sleep(2000)

            End If

            Dim uriFile2 As New Uri(DownloadFileUri)
            Dim ftpReq2 As FtpWebRequest = CType(FtpWebRequest.Create(uriFile2), FtpWebRequest)
            ftpReq2.Credentials = New NetworkCredential(Form1.Server_userID, Form1.Server_UserPassword)
            ftpReq2.Method = WebRequestMethods.Ftp.GetFileSize


            If Last_Hantei = True Then

                ftpReq2.KeepAlive = False
                System.Console.WriteLine("最終コネクト")
            Else
                ftpReq2.KeepAlive = True
            End If
            ftpReq2.UseBinary = True
            ftpReq2.UsePassive = True
            Dim ftpRes2 As FtpWebResponse = CType(ftpReq2.GetResponse(), FtpWebResponse)
            int_after_file_bytes = ftpRes2.ContentLength '' lLengthは取得したファイルのサイズが格納されている
            ftpRes2.Close()
            System.Console.WriteLine("DL終了後ファイル " & int_after_file_bytes)

            Sleep(100)


            ' Example: readings of 4096 and then 4096 end the wait, while 4096 and then 8192 start
            ' another pass.
            If int_before_file_bytes = int_after_file_bytes Then

                blDouble = True

                Exit Do
            End If

        Loop

        ' The Catch only rethrows, so any connection or write error reaches the caller and skips
        ' the closing size query.
        Try
            'ftp接続
            Dim uriFile3 As New Uri(DownloadFileUri)  '' ダウンロードファイルのパス


            Dim ftpReq3 As FtpWebRequest = CType(FtpWebRequest.Create(uriFile3), FtpWebRequest)
            ftpReq3.Credentials = New NetworkCredential(Form1.Server_userID, Form1.Server_UserPassword)
            ftpReq3.Method = WebRequestMethods.Ftp.DownloadFile
            If Last_Hantei = True Then
                ftpReq3.KeepAlive = False
                System.Console.WriteLine("最終コネクト")
            Else
                ftpReq3.KeepAlive = True
            End If
            ftpReq3.UseBinary = True
            ftpReq3.UsePassive = True
            ftpReq3.Timeout = 60 * 60 * 1000 'ダウンロード用★　タイムアウト(1時間)

            'ftpに接続→ファイルダウンロード
            Using ftpRes3 As FtpWebResponse = CType(ftpReq3.GetResponse(), FtpWebResponse), stmDown As System.IO.Stream = ftpRes3.GetResponseStream(), fsDown As New FileStream(DownloadFilePath, FileMode.Create, FileAccess.Write)

                Dim buffer2(fsDown.Length) As Byte
                Do
                    Dim readSize As Integer = stmDown.Read(buffer2, 0, buffer2.Length)
                    If readSize = 0 Then
                        Exit Do
                    End If
                    fsDown.Write(buffer2, 0, readSize)
                Loop
            End Using
        Catch ex As Exception
            '接続時にエラー
            Throw
        End Try


        'FTPダウンロード後にFTP接続を終了させる
        Dim uriDirF As New Uri(DownloadFileUri)
        ' This extra request is sent with the current Last_Hantei setting, so a final call can
        ' close the kept-alive connection; its status is only printed.
        Dim ftpReqDirF As FtpWebRequest = CType(FtpWebRequest.Create(uriDirF), FtpWebRequest)
        ftpReqDirF.Credentials = New NetworkCredential(Form1.Server_userID, Form1.Server_UserPassword)
        ftpReqDirF.Method = WebRequestMethods.Ftp.GetFileSize
        If Last_Hantei = True Then
            ftpReqDirF.KeepAlive = False
            System.Console.WriteLine("最終コネクト")
        Else
            ftpReqDirF.KeepAlive = True
        End If
        ftpReqDirF.Timeout = 60 * 60 * 1000 'ダウンロード用★　タイムアウト(1時間)
        Dim ftpResF As FtpWebResponse = CType(ftpReqDirF.GetResponse(), FtpWebResponse)
        Console.WriteLine("ステータスコード:{0}, ステータスメッセージ:{1}", ftpResF.StatusCode, ftpResF.StatusDescription)
        ftpResF.Close()

    End Sub

End Class
