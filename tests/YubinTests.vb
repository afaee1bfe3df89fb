Imports System.Text

Public Class YubinTests

    <Fact>
    Public Sub PostalCode_gives_the_address_of_a_known_code_and_none_for_an_unknown_one()
        Dim csv As String = Path.Combine(Local.NewFolder(), "KEN_ALL.CSV")
        File.WriteAllLines(csv, {
            "1000001,ﾄｳｷｮｳﾄ,ﾁﾖﾀﾞｸ,ﾁﾖﾀﾞ,東京都,千代田区,千代田",
            "0600000,ﾎｯｶｲﾄﾞｳ,ｻｯﾎﾟﾛｼﾁｭｳｵｳｸ,ｲｶﾆｹｲｻｲｶﾞﾅｲﾊﾞｱｲ,北海道,札幌市中央区,以下に掲載がない場合"},
            Encoding.GetEncoding("shift-jis"))
        Dim yubin As New Yubin(csv)
        Assert.True(yubin.LoadCSVFile())

        yubin.PostalCode = "1000001"
        Assert.Equal({"ﾄｳｷｮｳﾄ", "ﾁﾖﾀﾞｸ", "ﾁﾖﾀﾞ", "東京都", "千代田区", "千代田"},
                     {yubin.addrkana1, yubin.addrkana2, yubin.addrkana3, yubin.address1, yubin.address2, yubin.address3})

        yubin.PostalCode = "0600000"
        Assert.Equal({"北海道", "札幌市中央区", "以下に掲載がない場合"}, {yubin.address1, yubin.address2, yubin.address3})

        yubin.PostalCode = "9999999"
        Assert.Equal(New String(5) {}, {yubin.addrkana1, yubin.addrkana2, yubin.addrkana3, yubin.address1, yubin.address2, yubin.address3})
    End Sub

    <Fact>
    Public Sub LoadCSVFile_passes_over_a_short_row_and_keeps_rows_past_130001()
        Dim csv As String = Path.Combine(Local.NewFolder(), "KEN_ALL.CSV")
        Dim rows As List(Of String) = Enumerable.Range(1000000, 130002).Select(Function(code) code & ",ﾄｳｷｮｳﾄ,ﾁﾖﾀﾞｸ,ﾁﾖﾀﾞ,東京都,千代田区," & code).ToList()
        rows.Insert(1, "0600000,ﾎｯｶｲﾄﾞｳ")
        File.WriteAllLines(csv, rows, Encoding.GetEncoding("shift-jis"))
        Dim yubin As New Yubin(csv)
        Assert.True(yubin.LoadCSVFile())

        yubin.PostalCode = "1130001"
        Assert.Equal("1130001", yubin.address3)
    End Sub

End Class
