Public Class RegistrationTests

    Private ReadOnly main As Form1 = Local.UseServers()
    Private ReadOnly mail As String = Guid.NewGuid().ToString("N") & "@example.jp"
    Private ReadOnly tel As String = (Date.Now.Ticks Mod 10000000000L).ToString("D10")
    Private ReadOnly userData As String = Path.Combine(AppConfig.GetInstance().Data_Save_Folder_Path, "Userdata.dat")

    Public Sub New()
        main.TextBox1.Text = "山田太郎"
        main.TextBox2.Text = "100-0001"
        main.TextBox3.Text = "東京都千代田区"
        main.TextBox4.Text = tel
        main.TextBox5.Text = mail
        main.TextBox6.Text = "secret"
        main.TextBox9.Text = ""
        main.CheckBox_QUAVITO.Checked = False
        main.Seikyuuhouhou = ""
    End Sub

    Private Function Uploaded() As String()
        Return Directory.GetFiles(Path.Combine(Local.Home, "UserData"), mail & "-*.yuudata")
    End Function

    <Fact>
    Public Sub Registration_uploads_the_encrypted_user_data_over_ftp_and_lists_the_read_folder()
        Dim readFolder As String = Local.NewFolder()
        Local.NewFile(readFolder, "a.dcm", 1)
        Local.NewFile(readFolder, "b.dcm", 1)
        Local.Settings.ReadkDirType = "folder"
        Local.Settings.ReadFolder = readFolder
        main.Show()

        Assert.Equal({"登録完了しました。"}, Local.Answer(AddressOf main.Button1.PerformClick))

        Dim line As String = New Crypto().DecryptString(File.ReadAllText(userData), main.pass)
        Assert.StartsWith(mail & "-山田太郎-100-0001-東京都千代田区-" & tel & "-.", line)
        Assert.EndsWith("-secret-" & File.ReadAllText("/etc/machine-id").Trim() & "--", line)
        Assert.True(Directory.Exists(Path.Combine(Local.Home, tel)))
        Assert.Equal(File.ReadAllBytes(userData), File.ReadAllBytes(Uploaded().Single()))
        Assert.True(Local.Settings.TOUROKUZUMI)
        Assert.Equal({"a.dcm", "b.dcm"}, main.IDList.Items.Cast(Of String)().OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub Registration_asks_for_a_missing_name_or_mail_and_uploads_nothing()
        main.TextBox1.Text = ""
        Assert.Equal({"お名前を入力してください。"}, Local.Answer(AddressOf DialogLauncher.ShowMainDialog))

        main.TextBox1.Text = "山田太郎"
        main.TextBox5.Text = ""
        main.Seikyuuhouhou = "クリック"
        Assert.Equal({"クリックの場合はメールアドレスを入力してください。"}, Local.Answer(AddressOf DialogLauncher.ShowMainDialog))

        Assert.Empty(Uploaded())
        Assert.False(Local.Settings.TOUROKUZUMI)
    End Sub

    <Fact>
    Public Sub Registration_shows_the_error_message_when_the_ftp_server_is_down()
        main.Server_Adress = "ftp://127.0.0.1:" & Local.ClosedPort

        Assert.Equal({main.Ellor_Message_Tuusinn & "\byt"}, Local.Answer(AddressOf DialogLauncher.ShowMainDialog))
        Assert.False(Local.Settings.TOUROKUZUMI)
    End Sub

    <Fact>
    Public Sub Quavito_user_is_registered_over_sftp()
        main.CheckBox_QUAVITO.Checked = True

        Assert.Equal({"登録完了しました。"}, Local.Answer(AddressOf DialogLauncher.ShowMainDialog))
        Assert.Equal(File.ReadAllBytes(userData), File.ReadAllBytes(Uploaded().Single()))
        Assert.True(Local.Settings.TOUROKUZUMI)
    End Sub

    <Fact>
    Public Sub Quavito_registration_shows_the_sftp_error_when_the_server_is_down()
        main.CheckBox_QUAVITO.Checked = True
        Local.StopSftp()

        Dim message As String = Local.Answer(AddressOf DialogLauncher.ShowMainDialog).Single()
        Assert.Contains("Renci.SshNet", message)
        Assert.Empty(Uploaded())
        Assert.False(Local.Settings.TOUROKUZUMI)
    End Sub

    <Fact>
    Public Sub Reading_a_patient_record_empties_the_id_list()
        main.IDList.Items.Add("a.dcm")

        Dim record As New PatientRecord With {.DICOMFILE_FULLPATH = Path.Combine(Local.NewFolder(), "missing.dcm")}
        record.LoadDicomFile()

        Assert.Empty(main.IDList.Items)
    End Sub

    <Fact>
    Public Sub Reading_a_patient_record_takes_the_character_set_and_the_instance_uid()
        Dim uid As String = "1.2.392.200036.91162"
        Dim record As New PatientRecord With {.DICOMFILE_FULLPATH = Dicom(&H80005, "CS", "ISO_IR 100", &H80018, "UI", uid, &H80020, "DA", "20261215", &H80030, "TM", "101530")}

        ' The examination date is joined with hidden strings that Date.Parse does not take, so the load ends there.
        Assert.IsType(Of FormatException)(Xunit.Record.Exception(AddressOf record.LoadDicomFile))
        Assert.Equal("ISO_IR 100", record.CharacterSet.TrimEnd(ChrW(0)))
        Assert.Equal(uid, record.SOP_Instance_UID.TrimEnd(ChrW(0)))

        ' No character set, and the file's last byte is the first byte of the tag that is looked for.
        record.DICOMFILE_FULLPATH = Dicom(&H80018, "UI", uid, &H80020, "DA", "20261215", &H80030, "TM", "101530")
        Assert.IsType(Of FormatException)(Xunit.Record.Exception(AddressOf record.LoadDicomFile))
        Assert.Equal(uid, record.SOP_Instance_UID.TrimEnd(ChrW(0)))
    End Sub

    ' An explicit VR little endian file: preamble, DICM, the transfer syntax, the given elements
    ' (tag, VR, value, ...) and pixel data whose last byte is 8.
    Private Function Dicom(ByVal ParamArray elements As Object()) As String
        Dim data As New List(Of Byte)(New Byte(127) {})
        data.AddRange(Text.Encoding.ASCII.GetBytes("DICM"))
        elements = New Object() {&H20010, "UI", "1.2.840.10008.1.2.1" & ChrW(0)}.Concat(elements).ToArray()
        For e As Integer = 0 To elements.Length - 1 Step 3
            data.AddRange(BitConverter.GetBytes(CUShort(elements(e) >> 16)))
            data.AddRange(BitConverter.GetBytes(CUShort(elements(e) And &HFFFF)))
            data.AddRange(Text.Encoding.ASCII.GetBytes(elements(e + 1)))
            data.AddRange(BitConverter.GetBytes(CUShort(elements(e + 2).Length)))
            data.AddRange(Text.Encoding.ASCII.GetBytes(elements(e + 2)))
        Next
        data.AddRange(New Byte(10000) {})
        data(data.Count - 1) = 8
        Dim file As String = Path.Combine(Local.NewFolder(), "image.dcm")
        IO.File.WriteAllBytes(file, data.ToArray())
        Return file
    End Function

End Class
