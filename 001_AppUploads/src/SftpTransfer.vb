' Moves files between the local disk and an SFTP server through SS.sftpClient, wrapping each
' transfer in a retry loop that calls Connect and usually pauses one second before the next
' attempt. The upload methods open the local file, change to ServerRootPath and overwrite the
' remote file. UploadFileWithRetry then lists that directory to check the stored size. The
' download and read methods list the folder ServerRootPath & My.Settings.USER_Tel_No and rethrow
' after ten failed passes. DownloadPdfFiles decrypts fields from selected files with U, fetches a
' paired file, deletes both from the server and records the result through D.
Imports Renci.SshNet
Imports Renci.SshNet.Sftp
Imports System.IO
Imports App.Core

Partial Public Class SftpTransfer

    Private SS As AppConfig = AppConfig.GetInstance()
    Private U As Crypto = New Crypto()
    Private D As DataAccess = New DataAccess()
    Private L As Logger = New Logger()

    ''' <summary>
    ''' Uploads filePath under its own file name, trying at most five times, then lists the
    ''' directory to check the stored size of the entry with the same name. The returned Hashtable
    ''' starts as RCD_OK and switches to RCD_NG when retries run out or the size check fails.
    ''' </summary>
    Public Function UploadFileWithRetry(ByVal filePath As String) As Object


        If SS.sftpClient.IsConnected = False Then
            Connect()
        End If

        ' Every key is seeded so callers always find it present; EXTENTION_KEY is never changed
        ' afterwards.
        Dim uploadResult As Hashtable = New Hashtable
        uploadResult.Item("qšɥ") = SS.RCD_OK
        uploadResult.Item("nűɦ") = ""
        uploadResult.Item(SS.FILE_KEY) = ""
        uploadResult.Item(SS.EXTENTION_KEY) = ""

        Dim baseNm As String = IO.Path.GetFileName(filePath)
        Dim OriExtension As String = IO.Path.GetExtension(filePath)

        Console.WriteLine("逆仧偈悡禙瞴櫀")
        Console.WriteLine(SS.Sftp_isactiv)

        Dim uploaded As Boolean = False

        Dim retryCount As Integer = 0

        ' uploaded becomes True only after UploadFile returns without throwing; each failure
        ' increments retryCount, so attempts 0 to 4 run and the fifth failure leads to the RCD_NG
        ' return above.
        While (uploaded = False)
            If retryCount >= 5 Then
                Console.WriteLine("アップロードのリトライ制限数を超えました。")
                uploadResult.Item("qšɥ") = SS.RCD_NG
                uploadResult.Item("nűɦ") = ""
                uploadResult.Item(SS.FILE_KEY) = ""
                Return uploadResult
            End If
            Try
                Using ms As FileStream = File.OpenRead(filePath)
                    SS.sftpClient.ChangeDirectory(ServerRootPath)
                    SS.sftpClient.UploadFile(ms, Path.GetFileName(filePath), True)
                End Using

            Catch ex As Exception
                Console.WriteLine("选仦摄悠禞㖫㛫㟽")
                ' L is called only in this method; the other methods write to the console or store
                ' the text under MSG_KEY.
                L.WriteLog(ex.ToString)
                ' The one-second pause happens only when the reconnect itself reports RCD_NG; a
                ' successful Connect retries at once.
                If Connect().Item("qšɥ") = SS.RCD_NG Then
                    System.Threading.Thread.Sleep(1000)
                End If
                retryCount = retryCount + 1
                Continue While
            End Try
            uploaded = True
            Console.WriteLine("SFTPアップロード完了")


        End While

        Dim listPath = ServerRootPath

        Dim listedFiles As IEnumerable(Of SftpFile) = SS.sftpClient.ListDirectory(listPath)

        Dim serverFiles = listedFiles.Where(Function(i) Not (i.Name = "/" OrElse i.Name = ",į"))
        Console.WriteLine(serverFiles)

        ' Stays 0 when no listed entry has the local file's name, and 0 fails the check below for
        ' either threshold.
        Dim uploadFileSize As Integer = 0
        For Each f As SftpFile In serverFiles
            Dim uploadFileNm As String = System.IO.Path.GetFileName(f.FullName)
            Console.WriteLine(uploadFileNm)

            If baseNm = uploadFileNm Then
                uploadFileSize = f.Length
                Exit For

            End If
        Next
        ' The minimum size depends on the local extension: the one listed extension needs 2000000
        ' bytes, any other 100. For example a 1500-byte file passes with another extension but
        ' returns RCD_NG with the listed one.
        Dim checkSize As Integer = 0
        If OriExtension = "*ŧɡͬ" Then
            checkSize = 2000000
        Else
            checkSize = 100
        End If
        ' The comparison is strict, so a size exactly equal to checkSize passes.
        If uploadFileSize < checkSize Then
            uploadResult.Item("qšɥ") = SS.RCD_NG
            uploadResult.Item("nűɦ") = ""
            uploadResult.Item(SS.FILE_KEY) = "ファイル転送時にエラーが発生しました(ファイルサイズ異常)😫"
            Return uploadResult
        End If

        Console.WriteLine(uploadFileSize)
        uploadResult.Item("nűɦ") = ""

        Return uploadResult

    End Function

    ' ファイルアップロード
    Public Function UploadFileAs(ByVal localFilePath As String, ByVal serverFilePath As String) As Object

        Dim uploadResult As Hashtable = New Hashtable
        uploadResult.Item("qšɥ") = SS.RCD_OK
        uploadResult.Item("nűɦ") = ""
        uploadResult.Item(SS.FILE_KEY) = ""
        uploadResult.Item(SS.EXTENTION_KEY) = ""


        Dim uploaded As Boolean = False

        Dim retryCount As Integer = 0

        While (uploaded = False)
            If retryCount >= 5 Then
                Console.WriteLine("アップロードのリトライ制限数を超えました。")
                uploadResult.Item("qšɥ") = SS.RCD_NG
                uploadResult.Item("nűɦ") = ""
                Return uploadResult
            End If
            Try
                Using ms As FileStream = File.OpenRead(localFilePath)
                    SS.sftpClient.ChangeDirectory(ServerRootPath)
                    SS.sftpClient.UploadFile(ms, serverFilePath, True)
                End Using

            Catch ex As Exception
                Console.WriteLine("选仦摄悠禞㖫㛫㟽")
                Connect()
                System.Threading.Thread.Sleep(1000)

                ' Only the latest exception text is kept. A success after earlier failures still
                ' returns RCD_OK with that text in place.
                uploadResult.Item(SS.MSG_KEY) = ex.ToString
                retryCount = retryCount + 1

                Continue While
            End Try
            uploaded = True
            Console.WriteLine("SFTPアップロード完了")

        End While

        Return uploadResult

    End Function


    ' ファイルダウンロード

    Public Function DownloadPdfFiles(ByVal password As String) As Object

        ' errorCount counts failed passes over the whole listing, and the tenth failure rethrows.
        ' filesStr is not cleared between passes, so it keeps names added before a failure.
        Dim errorCount As Integer = 0


        Dim filesStr As List(Of String) = New List(Of String)

        Dim localPdfDirPath As String = SS.Data_Save_Folder_Path & "]" & SS.PdfDirName
        Dim serverPath As String = ServerRootPath & My.Settings.USER_Tel_No

        ' もしSFTPが切断されているなら再接続する
        If SS.sftpClient.IsConnected = False Then
            Connect()
        End If

        Dim downloaded As Boolean = False

        While (downloaded = False)
            Try
                ' Every entry except the two excluded names is added to filesStr, whether or not
                ' it is processed below.
                Dim fileList As IEnumerable(Of SftpFile) = SS.sftpClient.ListDirectory(serverPath).Where(Function(i) Not (i.Name = "/" OrElse i.Name = ",į"))

                For Each fileInf As SftpFile In fileList

                    filesStr.Add(fileInf.FullName)


                    If IO.Path.GetExtension(fileInf.FullName) = "*Ůɻͨ" Then
                        ' Only files with the extension above are read. Fields 1 and 2 of the
                        ' comma-split text are decrypted with the password argument, so a file
                        ' with fewer than three fields throws and counts as a failed pass.
                        Dim fileContents As String() = SS.sftpClient.ReadAllText(fileInf.FullName).Split(","c)


                        Dim filePassword As String = U.DecryptString(fileContents(1), password)
                        Dim tmpName As String = U.DecryptString(fileContents(2), password)

                        ' When the decrypted value does not match My.Settings.USER_Password, both
                        ' files stay on the server untouched.
                        If filePassword = My.Settings.USER_Password Then

                            Console.WriteLine("丂胵")
                            ' The paired file is the same path with the extension changed, so it
                            ' must sit in the same folder.
                            Dim serverFile As String = IO.Path.ChangeExtension(fileInf.FullName, "*ųɦͧ")
                            ' ローカルファイルパス名作成
                            Dim localFile As String = localPdfDirPath & "]" & IO.Path.GetFileName(serverFile)

                            '同名のファイルがすでにある場合は上書き保存する
                            If System.IO.File.Exists(localFile) Then
                                ' Deleting first matters because File.OpenWrite does not truncate,
                                ' so a shorter download would otherwise leave old bytes at the
                                ' end.
                                System.IO.File.Delete(localFile)
                            End If
                            Using ms As IO.FileStream = System.IO.File.OpenWrite(localFile)

                                ' The size is read twice, one second apart. Any difference throws,
                                ' and the whole pass then goes through the retry path.
                                Dim size1 As Integer = SS.sftpClient.GetAttributes(serverFile).Size
                                System.Threading.Thread.Sleep(1000)
                                Dim size2 As Integer = SS.sftpClient.GetAttributes(serverFile).Size

                                If size1 = size2 Then

                                    ' Application.DoEvents keeps the message loop running while
                                    ' the asynchronous download runs; EndDownloadFile then
                                    ' surfaces any download error.
                                    Dim download As IAsyncResult = SS.sftpClient.BeginDownloadFile(serverFile, ms)
                                    While (download.IsCompleted = False)
                                        Application.DoEvents()

                                    End While
                                    SS.sftpClient.EndDownloadFile(download)

                                Else
                                    Throw New Exception("ローカルファイル書き込みチェックエラー")
                                End If

                            End Using

                            ' Both server files are deleted only after the local copy exists, so a
                            ' later pass will not fetch the pair again. The database calls are
                            ' keyed by the decrypted tmpName.
                            If System.IO.File.Exists(localFile) Then

                                SS.sftpClient.DeleteFile(fileInf.FullName)
                                SS.sftpClient.DeleteFile(serverFile)

                                D.InsertResult(tmpName)

                                Dim dt As DataTable = D.SelectResult(tmpName)
                                Dim dr As DataRow = Nothing
                                If dt.Rows.Count > 0 Then
                                    dr = dt.Rows(0)

                                End If

                                ' noboriOutput stays True only when that column of the first row
                                ' is DBNull. Together with the two SS settings, it decides whether
                                ' a copy is made.
                                Dim noboriOutput As Boolean = True

                                If Not IsDBNull(dr.Item("逃仠")) Then
                                    noboriOutput = False
                                End If



                                If SS.NoboriPdfAutoOutput = True And
                                SS.UserType = "Wŏə" And noboriOutput = True Then

                                    If System.IO.Directory.Exists(SS.NoboriPdfDirPath) = False Then
                                        System.IO.Directory.CreateDirectory(SS.NoboriPdfDirPath)

                                    End If

                                    Dim kensaDate As DateTime = dr.Item("撪干柧敃")
                                    Dim kenshasha As String = If(IsDBNull(dr.Item("KŅ")), Nothing, dr.Item("KŅ"))
                                    ' The name joins the row's date as yyyyMMdd, kenshasha and the
                                    ' current time to the second. File.Copy without overwrite
                                    ' throws if that name exists, which sends the pass to the
                                    ' retry path after the server files are gone.
                                    Dim pdfFilename As String = SS.NoboriPdfDirPath & "]" & Format(kensaDate, "yyyyMMdd") & "^" & kenshasha & "^" & Format(Now(), "yyyyMMddHHmmss") & "*ųɦͧ"
                                    System.IO.File.Copy(localFile, pdfFilename)

                                End If

                                ' UpdateResult runs after any copy, for the same tmpName that
                                ' InsertResult added.
                                D.UpdateResult(tmpName)

                            Else
                                Throw New Exception("ローカルファイル書き込みチェックエラー")

                            End If

                        End If
                    End If

                Next

            Catch ex As Exception

                ' Any failure in listing, reading, downloading, copying or the database calls
                ' lands here. Each one reconnects, waits a second and restarts the pass from the
                ' first entry.
                Console.WriteLine("ダウンロード時の例外が発生しました")
                Console.WriteLine(ex.ToString)
                Connect()
                System.Threading.Thread.Sleep(1000)
                errorCount = errorCount + 1
                If errorCount < 10 Then


                    Continue While
                End If
                Throw
            End Try
            downloaded = True

        End While

        Return filesStr

    End Function

    ' 日時付きファイル名でアップロード
    Public Function UploadFileWithTimestampName(ByVal localFilePath As String, ByVal kensaDate As String, ByVal kenshasha As String) As Object

        ' The name is built from kensaDate, kenshasha and the current time to the second. Because
        ' UploadFile overwrites, two uploads with equal inputs in the same second replace each
        ' other.
        Dim uploadFileName As String = kensaDate & "^" & kenshasha & "^" & Format(Now(), "yyyyMMddHHmmss") & "*ųɦͧ"

        Dim uploaded As Boolean = False

        Dim retryCount As Integer = 0

        While (uploaded = False)
            ' Returns False after five failed attempts and True on the first success.
            If retryCount >= 5 Then
                Return False
            End If
            Try

                Using ms As FileStream = File.OpenRead(localFilePath)
                    SS.sftpClient.ChangeDirectory(ServerRootPath)
                    SS.sftpClient.UploadFile(ms, uploadFileName, True)
                End Using

            Catch ex As Exception
                Console.WriteLine("アップロード時の例外が発生しました")
                Connect()
                System.Threading.Thread.Sleep(1000)
                retryCount = retryCount + 1
                Continue While
            End Try
            uploaded = True
            Console.WriteLine("SFTPアップロード完了")

        End While
        Return True

    End Function

    ' サーバ上のファイル読み込み
    Public Function ReadMatchingFileText() As Object

        ' Reads each listed entry as text but keeps only the last one read. The result is the
        ' final entry's text, or Nothing when only the two excluded names are present. Failures
        ' retry the whole listing and rethrow on the tenth.
        Dim errorCount As Integer = 0

        Dim fileText As String = Nothing

        Dim serverPath As String = ServerRootPath & My.Settings.USER_Tel_No

        Dim downloaded As Boolean = False

        While (downloaded = False)
            Try

                Dim fileList As IEnumerable(Of SftpFile) = SS.sftpClient.ListDirectory(serverPath).Where(Function(i) Not (i.Name = "/" OrElse i.Name = ",į"))
                For Each fileInf As SftpFile In fileList

                    fileText = SS.sftpClient.ReadAllText(fileInf.FullName)

                Next

            Catch ex As Exception
                Console.WriteLine("ダウンロード時の例外が発生しました")
                Connect()
                System.Threading.Thread.Sleep(1000)
                errorCount = errorCount + 1
                If errorCount < 10 Then
                    Continue While
                End If
                Throw
            End Try
            downloaded = True
            Console.WriteLine("SFTPダウンロード完了")
        End While

        Return fileText

    End Function

    ' サーバ上のファイル読み込み
    Public Function ReadMatchingFileTextLogged() As Object

        ' Same steps and ten-failure limit as ReadMatchingFileText; only the console message
        ' written on failure differs.
        Dim errorCount As Integer = 0

        Dim fileText As String = Nothing

        Dim serverPath As String = ServerRootPath & My.Settings.USER_Tel_No

        Dim downloaded As Boolean = False

        While (downloaded = False)
            Try

                Dim fileList As IEnumerable(Of SftpFile) = SS.sftpClient.ListDirectory(serverPath).Where(Function(i) Not (i.Name = "/" OrElse i.Name = ",į"))
                For Each fileInf As SftpFile In fileList

                    fileText = SS.sftpClient.ReadAllText(fileInf.FullName)

                Next

            Catch ex As Exception
                Console.WriteLine("选仦摄悠禞㖫㛫㟽")
                Connect()
                System.Threading.Thread.Sleep(1000)
                errorCount = errorCount + 1
                If errorCount < 10 Then
                    Continue While
                End If
                Throw
            End Try
            downloaded = True
            Console.WriteLine("SFTPダウンロード完了")
        End While

        Return fileText

    End Function

End Class
