' Loads a comma-separated postal code file, read as Shift-JIS, into seven parallel arrays and then
' looks up one code at a time. LoadCSVFile fills the arrays from the path given to the
' constructor. It must run before PostalCode is set, or a lookup finds no row. Setting PostalCode
' scans the arrays and copies the matching row's six text fields into private fields, which the
' read-only properties return.
Imports Microsoft.VisualBasic.FileIO
Imports System.Text

Public Class Yubin
    'コピー先郵便番号保存用
    Dim code As String

    '郵便番号保存用配列
    Dim pcode(130000) As String
    ''' <summary>
    ''' All seven arrays share one index, so file row i lands at index i in each. Bounds 0 to 130000
    ''' hold 130001 rows; LoadCSVFile enlarges them for a longer file.
    ''' </summary>
    Dim kana1(130000) As String
    Dim kana2(130000) As String
    Dim kana3(130000) As String
    Dim addr1(130000) As String
    Dim addr2(130000) As String
    Dim addr3(130000) As String

    'コピー先アドレス保存用
    Dim paddrkana1 As String
    Dim paddrkana2 As String
    Dim paddrkana3 As String
    Dim paddress1 As String
    Dim paddress2 As String
    Dim paddress3 As String

    Dim csvfile As String
    'コンストラクタ
    Public Sub New(ByVal csvfilePath As String)
        csvfile = csvfilePath
        InitializeComponent()
    End Sub

    Public Property PostalCode() As String
        Get
            Return code
        End Get
        Set(ByVal Value As String)
            ' アドレス被コピー
            code = Value

            ' Compared as exact strings, so the value must be written exactly as in the file's
            ' first column. The first matching row wins on duplicates; if nothing matches, no
            ' address is given.
            paddrkana1 = Nothing
            paddrkana2 = Nothing
            paddrkana3 = Nothing
            paddress1 = Nothing
            paddress2 = Nothing
            paddress3 = Nothing
            ' The scan covers the whole array, including slots past the loaded rows, so each
            ' lookup costs time in proportion to the array size rather than the row count.
            For i = 0 To UBound(pcode)
                ' 郵便番号一致したら読込
                If code = pcode(i) Then
                    paddrkana1 = kana1(i)
                    paddrkana2 = kana2(i)
                    paddrkana3 = kana3(i)
                    paddress1 = addr1(i)
                    paddress2 = addr2(i)
                    paddress3 = addr3(i)
                    Exit Property
                End If
            Next
        End Set
    End Property

    Public ReadOnly Property addrkana1() As String
        Get
            Return paddrkana1
        End Get
    End Property

    Public ReadOnly Property addrkana2() As String
        Get
            Return paddrkana2
        End Get
    End Property

    Public ReadOnly Property addrkana3() As String
        Get
            Return paddrkana3
        End Get
    End Property

    Public ReadOnly Property address1() As String
        Get
            Return paddress1
        End Get
    End Property

    Public ReadOnly Property address2() As String
        Get
            Return paddress2
        End Get
    End Property

    Public ReadOnly Property address3() As String
        Get
            Return paddress3
        End Get
    End Property

    '<summary>
    '郵便番号逆問い合わせCSVファイル読込関数
    '</summary>
    '<remarks></remarks>
    Public Function LoadCSVFile() As Boolean
        Dim tfp As FileIO.TextFieldParser
        'テキストファイルを読み込む

        'ファイルを読み込みモードで開く
        tfp = New FileIO.TextFieldParser(csvfile, _
            System.Text.Encoding.GetEncoding("shift-jis"))
        Try
            tfp.TextFieldType = FileIO.FieldType.Delimited
            With tfp
                'フィールドが,で区切られている　ここのみ修正必要
                .SetDelimiters(",")

                Dim count As Integer

                count = 0

                Dim str() As String
                While Not tfp.EndOfData
                    'カンマで区切って読み込む
                    str = tfp.ReadFields
                    ' A row with fewer than seven fields is skipped without using an index, and
                    ' any fields past the seventh are ignored.
                    If str.Length < 7 Then
                        Continue While
                    End If
                    ' All seven arrays grow together to keep the shared index aligned; when count
                    ' reaches 130001, the new upper bound is 260002.
                    If count > UBound(pcode) Then
                        ReDim Preserve pcode(count * 2), kana1(count * 2), kana2(count * 2), kana3(count * 2), addr1(count * 2), addr2(count * 2), addr3(count * 2)
                    End If
                    '各データを配列に格納
                    pcode(count) = str(0)
                    kana1(count) = str(1)
                    kana2(count) = str(2)
                    kana3(count) = str(3)
                    addr1(count) = str(4)
                    addr2(count) = str(5)
                    addr3(count) = str(6)
                    count = count + 1
                End While
            End With
        Finally
            tfp.Close()
        End Try
        Return True
    End Function
End Class
