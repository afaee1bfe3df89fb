Imports System.Reflection
Imports Renci.SshNet

' The local servers that .ci/servers starts, and a user who answers the program's modal windows.
Friend Module Local

    Public Const Home As String = "/home/appuploads"
    Public Const ClosedPort As Integer = 2199
    Public Const ResultKey As String = "qšɥ"

    Public ReadOnly Settings As Global.App.Uploads.My.AppSettings = Global.App.Uploads.My.AppSettings.Default

    ' Points the settings, the main window and AppConfig at the local servers and a fresh data folder.
    Public Function UseServers() As Form1
        Settings.Server_Adress = "ftp://127.0.0.1:2121"
        Settings.Server_userID = "appuploads"
        Settings.Server_UserPassword = "appuploads-pass"
        Settings.ip = "127.0.0.1"
        Settings.port = "2222"
        Settings.SpecialUser = ""
        Settings.TOUROKUZUMI = False
        Dim main As Form1 = Global.App.Uploads.My.MyProject.Forms.Form1
        main.Server_Adress = Settings.Server_Adress
        main.Server_userID = Settings.Server_userID
        main.Server_UserPassword = Settings.Server_UserPassword
        Dim config As AppConfig = AppConfig.GetInstance()
        config.Data_Save_Folder_Path = NewFolder()
        config.Log_OutputDir_Path = Path.Combine(config.Data_Save_Folder_Path, "Log")
        config.UserType = ""
        config.sftpClient = Nothing
        Return main
    End Function

    Public Sub StopSftp()
        AppConfig.GetInstance().sftpClient = New SftpClient("127.0.0.1", ClosedPort, "appuploads", "appuploads-pass")
    End Sub

    Public Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    End Function

    Public Function NewFile(ByVal folder As String, ByVal name As String, ByVal size As Integer) As String
        Dim file As String = Path.Combine(folder, name)
        Dim data(size - 1) As Byte
        Call New Random().NextBytes(data)
        IO.File.WriteAllBytes(file, data)
        Return file
    End Function

    ' Runs code that opens modal windows: clicks OK on the registration dialog and closes each
    ' message box, returning the messages in the order shown.
    Public Function Answer(ByVal action As Action) As List(Of String)
        Dim messages As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                        If Not f.Visible OrElse Not answered.Add(f) Then Continue For
                        Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        If text IsNot Nothing Then
                            messages.Add(CStr(text.GetValue(f)))
                            f.BeginInvoke(New Action(AddressOf f.Close))
                        ElseIf TypeOf f Is UserInfoForm Then
                            f.BeginInvoke(New Action(AddressOf CType(f, UserInfoForm).OK_Button.PerformClick))
                        Else
                            answered.Remove(f)
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return messages
    End Function

End Module
