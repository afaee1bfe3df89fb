''' <summary>
''' Main window that loads the server address, user ID, password and billing option from application
''' settings into public fields, which the FTP classes read through the form's default instance;
''' Button1 opens the user information dialog.
''' </summary>
Public Class Form1

    Public pass As String
    Public Seikyuuhouhou As String = My.Settings.Seikyuuhouhou
    Public USER_Name As String
    Public USER_Tel_No As String
    Public MailAdress As String
    Public Server_Adress As String = My.Settings.Server_Adress
    Public Server_userID As String = My.Settings.Server_userID
    Public Server_UserPassword As String = My.Settings.Server_UserPassword
    Public Ellor_Message_Tuusinn As String = "サーバーとの通信に失敗しました。"
    Public SISETUMEI As String

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    Public Sub Set_IDList_Zero()
        IDList.Items.Clear()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        DialogLauncher.ShowMainDialog()
    End Sub

End Class
