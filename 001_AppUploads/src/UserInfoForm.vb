Imports System.Net
Imports System.Text
Imports System.IO
Imports System.Management
Public Class UserInfoForm
    Dim E2c As New Crypto
    Dim Upp_Down As New SftpTransfer
    Dim config As AppConfig = AppConfig.GetInstance()
    Dim kensaku_base As CompletionHandler = New CompletionHandler()

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Dim time As String = Now.ToString("yyyyMMddTHHmmss") 'TTの部分に注意
        Dim mb_key As String
        Dim mcWMIClass As New ManagementObject("Win32_BaseBoard.Tag=""Base Board""")
        mb_key = mcWMIClass.Properties("SerialNumber").Value
        mcWMIClass.Dispose()

        My.Forms.Form1.pass = "brilemex"
        My.Settings.USER_Name = My.Forms.Form1.TextBox1.Text
        My.Settings.USER_yuubin_No = My.Forms.Form1.TextBox2.Text
        My.Settings.USER_Adress = My.Forms.Form1.TextBox3.Text
        My.Settings.USER_Tel_No = Replace(My.Forms.Form1.TextBox4.Text, ",", "")
        My.Settings.Mail_address = Replace(My.Forms.Form1.TextBox5.Text, "-", "")
        My.Settings.USER_FAX_No = Replace(My.Forms.Form1.TextBox9.Text, ",", "")
        My.Settings.USER_Password = Replace(My.Forms.Form1.TextBox6.Text, "－", "")
        My.Settings.Seikyuuhouhou = My.Forms.Form1.Seikyuuhouhou
        My.Settings.Save()

        My.Forms.Form1.USER_Name = My.Forms.Form1.TextBox1.Text
        My.Forms.Form1.USER_Tel_No = Replace(My.Forms.Form1.TextBox4.Text, ",", "")

        My.Forms.Form1.MailAdress = My.Forms.Form1.TextBox5.Text

        If My.Settings.USER_Name = Nothing Then
            MessageBox.Show("お名前を入力してください。")
            Exit Sub
        End If
        If My.Settings.USER_Tel_No = Nothing Then
            MessageBox.Show("電話番号を入力してください。")
            Exit Sub
        End If

        If My.Settings.USER_Adress = Nothing Then
            MessageBox.Show("住所を入力してください。")
            Exit Sub
        End If
        If My.Settings.USER_Password = Nothing Then
            MessageBox.Show("パスワードを入力してください。")
            Exit Sub
        End If
        If My.Forms.Form1.Seikyuuhouhou = "クリック" And My.Forms.Form1.TextBox5.Text = Nothing Then
            MessageBox.Show("クリックの場合はメールアドレスを入力してください。")
            Exit Sub
        End If

        Dim Mail_address As String = My.Forms.Form1.TextBox5.Text
        Dim name As String = My.Forms.Form1.TextBox1.Text
        Dim yuubin_No As String = My.Forms.Form1.TextBox2.Text
        Dim Adress As String = My.Forms.Form1.TextBox3.Text
        Dim Tel_No As String = Replace(My.Forms.Form1.TextBox4.Text, ",", "")
        Dim FAX_No As String = Replace(My.Forms.Form1.TextBox9.Text, ",", "")
        Dim Password As String = Replace(My.Forms.Form1.TextBox6.Text, ",", "")

        If My.Forms.Form1.CheckBox_QUAVITO.Checked = True Then
            My.Settings.SpecialUser = "QUAVITO"
        End If
        Dim bumpu As String = Mail_address + "-" + name + "-" + yuubin_No + "-" + Adress + "-" + Tel_No + "-" + FAX_No + "." + time + "-" + Password + "-" + mb_key + "-" + My.Forms.Form1.Seikyuuhouhou + "-" 'データの中に保持する顧客情報

        bumpu = E2c.Auto_E2008v2(bumpu, My.Forms.Form1.pass)

        Dim utf8Encoding As New System.Text.UTF8Encoding(True, True)
        Dim writer As StreamWriter = New StreamWriter(config.Data_Save_Folder_Path & "\Userdata.dat", False, utf8Encoding)

        writer.Write(bumpu)

        writer.Close()
        If My.Settings.SpecialUser = Nothing Then
            Try
                Dim Host_Request As FtpWebRequest =
                        WebRequest.Create(New Uri(My.Forms.Form1.Server_Adress & "/" + Tel_No + "/"))
                Host_Request.Credentials = New NetworkCredential(My.Forms.Form1.Server_userID, My.Forms.Form1.Server_UserPassword) 'ユーザーID, パスワード設定
                Host_Request.Method = WebRequestMethods.Ftp.MakeDirectory
                Host_Request.KeepAlive = True
                Host_Request.UseBinary = False
                Host_Request.UsePassive = True

                Dim listResponse As FtpWebResponse = DirectCast(Host_Request.GetResponse(), FtpWebResponse)
                Console.WriteLine("リストの返信ステータスコード:{0}, {1}",
                         listResponse.StatusCode,
                         listResponse.StatusDescription)
                listResponse.Close()
            Catch ex As Exception

            End Try
            Try
                Dim DL_Request As FtpWebRequest =
                        WebRequest.Create(New Uri(My.Forms.Form1.Server_Adress & "/" + Tel_No + "/"))
                DL_Request.Credentials = New NetworkCredential(My.Forms.Form1.Server_userID, My.Forms.Form1.Server_UserPassword) 'ユーザーID, パスワード設定
                DL_Request.Method = WebRequestMethods.Ftp.MakeDirectory
                DL_Request.KeepAlive = True
                DL_Request.UseBinary = False
                DL_Request.UsePassive = True

                Dim listResponse As FtpWebResponse = DirectCast(DL_Request.GetResponse(), FtpWebResponse)
                Console.WriteLine("リストの返信ステータスコード:{0}, {1}",
                         listResponse.StatusCode,
                         listResponse.StatusDescription)
                listResponse.Close()
            Catch ex As Exception

            End Try
            'ftpserver

            Try
                Dim ftpServerPath As String = "UserData/" + Mail_address + "-" + Date.Now.ToString("yyyyMMddHHmmss") + ".yuudata"
                Dim userDataPath As String = config.Data_Save_Folder_Path & "\Userdata.dat"
                Dim request As FtpWebRequest = DirectCast(WebRequest.Create(New Uri(My.Forms.Form1.Server_Adress & "/" & ftpServerPath)), FtpWebRequest)
                request.Credentials = New NetworkCredential(My.Forms.Form1.Server_userID, My.Forms.Form1.Server_UserPassword) 'ユーザーID, パスワード設定
                request.Method = WebRequestMethods.Ftp.UploadFile
                request.KeepAlive = False
                request.UseBinary = False
                request.UsePassive = True

                '送信
                Dim requestStream As Stream = request.GetRequestStream()
                '送信元
                Dim fileStream As FileStream = New FileStream(userDataPath, FileMode.Open, FileAccess.Read)
                Dim buffer As Byte() = New Byte(1023) {}
                Dim len As Integer

                Do

                    len = fileStream.Read(buffer, 0, buffer.Length)

                    If len = 0 Then
                        Exit Do
                    End If

                    'コピー処理
                    requestStream.Write(buffer, 0, len)
                Loop
                fileStream.Close()
                requestStream.Close()

                'レスポンスの処理

                Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
                Console.WriteLine("リストの返信ステータスコード:{0}, {1}",
                     response.StatusCode,
                     response.StatusDescription)
                response.Close()
            Catch ex As Exception
                MessageBox.Show(My.Forms.Form1.Ellor_Message_Tuusinn & "\byt")
                Exit Sub
            End Try

        Else
            If My.Settings.SpecialUser = "QUAVITO" Then
                Dim kekka As New Hashtable
                Try
                    Dim ftpServerPath As String = "UserData/" + Mail_address + "-" + Date.Now.ToString("yyyyMMddHHmmss") + ".yuudata"
                    Dim userDataPath As String = config.Data_Save_Folder_Path & "\Userdata.dat"

                    kekka = Upp_Down.UploadFileAs(userDataPath, ftpServerPath)

                Catch ex As Exception

                End Try
                If kekka("qšɥ") = config.RCD_NG Then
                    MessageBox.Show(CType(kekka(config.MSG_KEY), String))
                    Exit Sub
                End If
            End If

        End If

        MessageBox.Show("登録完了しました。")
        My.Settings.TOUROKUZUMI = True
        My.Settings.Save()
        kensaku_base.kensaku_bubiki()

        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
