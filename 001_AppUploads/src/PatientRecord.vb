' Loads a DICOM file from DICOMFILE_FULLPATH and copies patient and study values into this
' object's public fields. LoadDicomFile reads the whole file into memory, clears the fields,
' rejects files that are too small or lack the "DICM" marker, then looks up each wanted element by
' scanning the raw bytes for its four-byte tag. For each tag it picks where the one-byte length
' and the value start from the two bytes after the tag, copies the value and decodes it with a
' Japanese code page. The scan start k is shared from one search to the next and is not always
' reset, so the order of the searches decides which occurrence each one finds. Form1 is updated
' along the way, and the CompletionHandler builds the birth date text, so DICOMFILE_FULLPATH must
' be set before the call and DICOM_HANTEI checked after it.
Imports System.IO
Imports System.Text

Public Class PatientRecord

    ''' <summary>
    ''' Only used to build Birth_day_str from the raw birth date text through JIKAN_KEIKA_PH3.
    ''' </summary>
    Private ut As CompletionHandler
    ''' <summary>
    ''' Fixed to en-US so that date parsing in LoadDicomFile gives the same result whatever the
    ''' machine's regional settings are.
    ''' </summary>
    Public _culture As System.Globalization.CultureInfo
    ''' <summary>
    ''' Passed to Date.Parse for the examination date and time, so values with no zone are read as
    ''' local time.
    ''' </summary>
    Public _dateStyles As Object

    Public Sub New()
        ut = New CompletionHandler
        _culture = New System.Globalization.CultureInfo("en-US")
        _dateStyles = System.Globalization.DateTimeStyles.AssumeLocal
    End Sub

    Private cDICOMFILE_FULLPATH As String = ""
    ''' <summary>
    ''' Path of the file read by LoadDicomFile; it must be set before that call because the file is
    ''' read only from here.
    ''' </summary>
    Public Property DICOMFILE_FULLPATH() As String
        Get
            Return cDICOMFILE_FULLPATH
        End Get
        Set(ByVal value As String)
            cDICOMFILE_FULLPATH = value
        End Set
    End Property

    ''' <summary>
    ''' Result flag of LoadDicomFile: the Integer 1 is stored as the String "1" when the file can't
    ''' be read, is too small or has no marker, and it is cleared to Nothing once the marker check
    ''' passes.
    ''' </summary>
    Public DICOM_HANTEI As String = ""
    Public CharacterSet As String = ""
    Public GAZOU_TYPE As String = ""
    Public SOP_Instance_UID As String = ""
    Public Manufacture As String = ""
    Public KENSA_BUI As String = ""
    Public ID As String = ""
    Public NAME As String = ""
    Public YOMIGANA As String = ""
    Public SEX As String = ""
    Public Birth_day As Date
    Public Birth_day_str As String
    Public AGE As String = ""
    Public KENSA_NITIZI As Date
    Public KENSA_NITIZI_STR As String
    Public SISETUMEI As String

    ''' <summary>
    ''' Fills the fields from the file in a fixed order of tag searches; the only early returns are
    ''' the rejection cases, and several parse steps below let their exceptions reach the caller.
    ''' </summary>
    Public Sub LoadDicomFile()
        ' Called before any check of the file, so it runs even when the load is rejected.
        Form1.Set_IDList_Zero()

        ' The fields listed here are cleared first, so a rejected load leaves them empty instead
        ' of holding the previous file's values.
        DICOM_HANTEI = Nothing
        CharacterSet = Nothing
        SOP_Instance_UID = Nothing
        Manufacture = Nothing
        KENSA_BUI = Nothing
        ID = Nothing
        NAME = Nothing
        YOMIGANA = Nothing
        SEX = Nothing
        Birth_day = Nothing
        Birth_day_str = Nothing
        AGE = Nothing
        KENSA_NITIZI = Nothing
        KENSA_NITIZI_STR = Nothing
        SISETUMEI = Nothing
        Dim ret As String
        Dim ret2 As String
        Dim ret_CharSet As String
        Dim bs As Byte()
        Dim k As Integer
        Dim pos As Integer
        Dim i As Integer
        Dim bs2 As Byte()
        Dim b0 As Byte

        Dim Readstart As Byte
        Dim Sstart As Integer
        Dim FLAG_Found As Boolean
        Dim idns() As Byte
        Dim lengthHex As String
        Dim lastIndex As Integer
        Dim idne() As Byte
        Dim Readstart2 As Byte
        Dim bs3() As Byte
        Dim idn2s() As Byte
        Dim Readstart3 As Byte
        Dim bs4() As Byte
        Dim bs5() As Byte
        Dim ElementLength As Integer
        Dim ElementSize As Integer
        Dim bs6() As Byte
        Dim idn3s() As Byte
        Dim bs14() As Byte
        Dim Readstart4 As Byte
        Dim Readstart5 As Byte
        Dim bs15() As Byte
        Dim ret_NAME As String
        Dim ret_ID As String
        Dim ret_SEX As String
        Dim ret_ID2 As String
        Dim idSize As Byte
        Dim bs30_1() As Byte
        Dim Readstart6 As Byte
        Dim Readstart7 As Byte
        Dim Readstart8 As Byte
        Dim ret_AGE As String
        Dim b5 As Byte
        Dim b6 As Byte

        Dim Readstart9 As Byte
        Dim Readstart10 As Byte
        Dim birthDateText As String

        Dim b7 As Byte
        Dim b8 As Byte
        Dim nameLength As Integer
        Dim markPos As Integer
        Dim b9 As Byte
        Dim b10 As Byte
        Dim b11 As Byte
        Dim ao As Integer
        Dim ap As Integer



        ' A read failure doesn't throw to the caller; it only sets the flag and returns.
        Try
            bs = File.ReadAllBytes(cDICOMFILE_FULLPATH) 'ファイルを開く
            k = 0
        Catch ex2 As Exception
            DICOM_HANTEI = 1
            Return
        End Try

        ' Files under 10000 bytes are rejected before any offset is read, which also keeps the
        ' 128–131 marker read below in range.
        If bs.Length < 10000 Then
            DICOM_HANTEI = 1
            Return
        End If

        ' Five bytes are allocated but only four are copied from offsets 128 to 131, so the last
        ' one stays zero and doesn't affect the Contains check.
        bs2 = New Byte(4) {}
        i = 0
        While i <= 3
            bs2(i) = bs(128 + i)
            i += 1
        End While

        ' Code page 50220 is ISO-2022-JP; the marker bytes are plain ASCII, so they decode as they
        ' are.
        DICOM_HANTEI = Encoding.GetEncoding(50220).GetString(bs2)

        If DICOM_HANTEI.Contains("DICM") Then
            DICOM_HANTEI = Nothing
        Else
            DICOM_HANTEI = 1
            Return
        End If

        ' Four-byte tag pattern searched for in the file; its value goes to CharacterSet.
        idns = New Byte(3) {&H8, &H0, &H5, &H0}

        ' Array.IndexOf finds the next byte equal to the pattern's first byte from k, then the
        ' other three bytes are compared one by one; on a mismatch the search resumes one byte
        ' past that candidate.
        While True
            pos = Array.IndexOf(bs, idns(0), k)

            ' Also rejects a candidate too close to the end of the file to hold all four pattern
            ' bytes, so the compare loop never reads past the array.
            If (pos < 0) Or ((pos + idns.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While

            End If

            FLAG_Found = True
            Sstart = idns.Length - 1

            i = 1
            While i <= Sstart
                If bs(pos + i) <> idns(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then
                Exit While

            End If

            k = pos + 1

        End While

        ' When the two bytes after the tag equal the expected code, the length byte is at pos+6;
        ' otherwise it is taken from pos+4. In both cases the value starts at pos+8.
        If ((bs((pos + 4)) = &H43) And (bs((pos + 5)) = &H53)) Then
            Readstart = 6
            Readstart2 = 8
        Else
            Readstart = 4
            Readstart2 = 8

        End If

        ' Only one byte of the length is read, so the length is 0–255: a byte 0x0A gives the text
        ' "0A", and Val("&H00A") gives 10.
        lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart))})

        ' New Byte(n) has n+1 elements, so for length 10 the array holds 11 bytes and the last one
        ' is left zero after the copy.
        idne = New Byte(Val("&H0" & lengthHex)) {}

        lastIndex = Val("&H0" & lengthHex) - 1
        i = 0
        While i <= lastIndex
            idne(i) = bs(pos + Readstart2 + i)
            i += 1
        End While


        ret_CharSet = Encoding.GetEncoding(50220).GetString(idne)

        ' Removes "!" and Chr(&HB), then cuts at the first Chr(1); Chr(1) is appended first so
        ' InStr always finds one, e.g. "AB" gives InStr=3 and Mid(…,1,2)="AB" with nothing cut.
        ret_CharSet = ret_CharSet.Replace("!", "")
        ret_CharSet = ret_CharSet.Replace(Chr(&HB), "")
        ret_CharSet = Mid(ret_CharSet, 1, InStr(ret_CharSet & Chr(&H1), Chr(&H1)) - 1)
        CharacterSet = ret_CharSet

        ' Each search that starts from 0 finds the first occurrence of its tag in the file.
        k = 0

        idn2s = New Byte(3) {&H2, &H0, &H10, &H0}

        While True
            pos = Array.IndexOf(bs, idn2s(0), k)

            If (pos < 0) Or ((pos + idn2s.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While

            End If

            FLAG_Found = True
            Sstart = idn2s.Length - 1


            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn2s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then


                Exit While


            End If

            k = pos + 1

            ' b0 becomes 1 as soon as any candidate is rejected and is never reset, which shifts
            ' the reads after the loop down by one byte.
            b0 = 1

        End While
        Console.Write((pos))

        lengthHex = BitConverter.ToString(New Byte(0) {bs(pos + Readstart8 - b0)})

        bs3 = New Byte(Val("&H0" & lengthHex)) {}

        lastIndex = Val("&H0" & lengthHex) - 1
        For aas As Integer = 0 To lastIndex

            bs3(aas) = bs(pos + 9 + aas - b0)
        Next

        Encoding.GetEncoding(50220).GetString(bs3)

        k = 0

        idn3s = New Byte(3) {&H8, &H0, &H18, &H0}

        While True

            pos = Array.IndexOf(bs, idn3s(0), k)


            If (pos < 0) Or ((pos + idn3s.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While

            End If

            FLAG_Found = True
            Sstart = idn3s.Length - 1

            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn3s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then


                Exit While


            End If

            k = pos + 1

        End While

        If ((bs((pos + 4)) = &H55) And (bs((pos + 5)) = &H49)) Then  'UI
            Readstart3 = 6
            Readstart4 = 8
        Else 'AE（他の機器もある）
            Readstart3 = 4
            Readstart4 = 8


        End If

        ' Same one-byte length rule as above; the value is copied from pos+Readstart4.
        lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart3))})

        bs4 = New Byte((Val("&H0" & lengthHex))) {}

        lastIndex = (Val("&H0" & lengthHex)) - 1

        For a0 As Integer = 0 To lastIndex
            bs4(a0) = bs((pos + Readstart4 + a0))
        Next

        SOP_Instance_UID = Encoding.GetEncoding(50220).GetString(bs4)


        ' The value is trimmed, "!" is removed, and it is cut at the first Chr(1) using the same
        ' append trick as the character set.
        SOP_Instance_UID = SOP_Instance_UID.Trim()

        SOP_Instance_UID = SOP_Instance_UID.Replace("!", "")
        SOP_Instance_UID = Mid(SOP_Instance_UID, 1, InStr(SOP_Instance_UID & Chr(&H1), Chr(&H1)) - 1)


        k = 0

        Dim idn4s As Byte() = New Byte(3) {&H8, &H0, &H20, &H0}

        While True

            pos = Array.IndexOf(bs, idn4s(0), k)


            If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While

            End If

            FLAG_Found = True
            Sstart = idn4s.Length - 1


            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn4s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then


                Exit While


            End If

            k = pos + 1

        End While
        ' Same layout choice for the date element: length at pos+6 when the two bytes match,
        ' otherwise at pos+4, with the value at pos+8.
        If ((bs((pos + 4)) = &H44) And (bs((pos + 5)) = &H41)) Then
            Readstart5 = 6
            Readstart6 = 8
        Else
            Readstart5 = 4
            Readstart6 = 8

        End If

        Console.Write((pos))

        lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart5))})

        bs5 = New Byte((Val("&H0" & lengthHex))) {}

        lastIndex = (Val("&H0" & lengthHex)) - 1


        For a0 As Integer = 0 To lastIndex
            bs5(a0) = bs(pos + Readstart6 + a0)

        Next

        ' The raw date text is kept in ret and only combined with the time once the next element
        ' has been read.
        ret = Encoding.GetEncoding(50220).GetString(bs5)

        k = 0

        idne = New Byte(3) {&H8, &H0, &H30, &H0}

        While True
            pos = Array.IndexOf(bs, idne(0), k)

            If (pos < 0) Or ((pos + idne.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While
            End If

            FLAG_Found = True
            Sstart = idne.Length - 1

            i = 1
            While i <= Sstart
                If bs(pos + i) <> idne(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then
                Exit While
            End If

            k = pos + 1

        End While

        ' The time element uses the same two layouts as the others.
        If ((bs((pos + 4)) = &H54) And (bs((pos + 5)) = &H4D)) Then
            Readstart9 = 6
            Readstart10 = 8
        Else
            Readstart9 = 4
            Readstart10 = 8

        End If

        Console.Write((pos))

        ' The size expression is evaluated twice, once for the array and once for the last index;
        ' both read the same length byte.
        bs6 = New Byte(Val("&H0" & BitConverter.ToString(New Byte(0) {bs((pos + Readstart9))}))) {}

        lastIndex = Val("&H0" & BitConverter.ToString(New Byte(0) {bs((pos + Readstart9))})) - 1

        For i2 As Integer = 0 To lastIndex

            bs6(i2) = bs((pos + Readstart10 + i2))
        Next

        ret2 = Encoding.GetEncoding(50220).GetString(bs6)
        ' Chr(1) is removed before slicing by fixed positions so the characters land in the right
        ' places.
        ret = ret.Replace(ChrW(1), "")
        ret2 = ret2.Replace(ChrW(1), "")

        ' The time needs at least six characters and the date at least eight; a shorter value
        ' makes Substring throw, and nothing here catches it.
        Dim ret_KENSA_NITIZI = ret2.Substring(0, 2) + ";" + ret2.Substring(2, 2) + ";" + ret2.Substring(4, 2)

        ' Builds text of the form yyyy.MM.dd!HH;mm;ss, e.g. time "093012" becomes "09;30;12", and
        ' this string is also stored as KENSA_NITIZI_STR.
        Dim ret_KENSA_NITIZI2 = ret.Substring(0, 4) + "." + ret.Substring(4, 2) + "." + ret.Substring(6, 2) + "!" + ret_KENSA_NITIZI
        KENSA_NITIZI_STR = ret_KENSA_NITIZI2
        ' Parsed with the en-US culture and _dateStyles; a parse failure goes to the caller, and
        ' the fields after this point stay cleared.
        KENSA_NITIZI = Date.Parse(ret_KENSA_NITIZI2, _culture, _dateStyles)

        ' k is not reset here, so this scan starts where the previous one left k: 0 if its first
        ' candidate matched, otherwise one past its last rejected candidate.
        idn4s = New Byte(3) {&H8, &H0, &H70, &H0}

        While True
            pos = Array.IndexOf(bs, idn4s(0), k)

            If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While
            End If

            FLAG_Found = True
            Sstart = idn4s.Length - 1

            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn4s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then


                Exit While


            End If

            k = pos + 1

            ' b6 is set to 1 only when a candidate is rejected in this loop, and it moves the
            ' ElementLength read from pos+7 to pos+6.
            b6 = 1
        End While

        ElementLength = bs(pos + 7 - b6)

        ' Readstart8 is set from the first byte after this tag (7 when it equals &H4C, otherwise
        ' 5) and is reused by the next two reads, which look up other tags.
        b5 = bs((pos + 4))
        If b5 = &H4C Then
            Readstart8 = 7
        Else
            Readstart8 = 5
        End If

        lengthHex = BitConverter.ToString(New Byte(0) {ElementLength})

        ElementSize = Val("&H0" & lengthHex)

        ' Resets the scan so the following tag is looked up from the start of the file.
        k = 0

        idn4s = New Byte(3) {&H8, &H0, &H60, &H0}

        While True
            pos = Array.IndexOf(bs, idn4s(0), k)


            If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While

            End If

            FLAG_Found = True
            Sstart = idn4s.Length - 1

            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn4s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then


                Exit While


            End If

            k = pos + 1

            ' b7 is 1 once any candidate was rejected in this loop, and it moves both the length
            ' and value offsets below back by one.
            b7 = 1
        End While

        Console.Write((pos))


        ' With Readstart8=7 and b7=1 the length byte is at pos+6 and the value at pos+8; with b7=0
        ' they are at pos+7 and pos+9.
        bs6 = New Byte(Val("&H0" & BitConverter.ToString(New Byte(0) {bs((pos + Readstart8 - b7))}))) {}

        lastIndex = Val("&H0" & BitConverter.ToString(New Byte(0) {bs((pos + Readstart8 - b7))})) - 1

        For i2 As Integer = 0 To lastIndex
            bs6(i2) = bs(pos + 9 + i2 - b7)
        Next

        GAZOU_TYPE = Encoding.GetEncoding(50220).GetString(bs6)

        k = 0

        ' Scans for the same tag as the earlier search, but from k=0, so it lands on that tag's
        ' first occurrence again; b8 plays the role b7 had above.
        idn4s = New Byte(3) {&H8, &H0, &H70, &H0}

        While True

            pos = Array.IndexOf(bs, idn4s(0), k)

            If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then

                pos = -1
                FLAG_Found = False
                Exit While

            End If

            FLAG_Found = True
            Sstart = idn4s.Length - 1

            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn4s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then
                Exit While
            End If

            k = pos + 1

            b8 = 1
        End While

        Console.Write((pos))

        bs6 = New Byte(Val("&H0" & BitConverter.ToString(New Byte(0) {bs((pos + Readstart8 - b8))}))) {}

        lastIndex = Val("&H0" & BitConverter.ToString(New Byte(0) {bs((pos + Readstart8 - b8))})) - 1

        For i2 As Integer = 0 To lastIndex
            bs6(i2) = bs(pos + 9 + i2 - b8)
        Next

        Manufacture = System.Text.Encoding.GetEncoding(50220).GetString(bs6)

        k = 0

        ' Any exception in this block is dropped, so SISETUMEI and Form1.SISETUMEI may be left
        ' unset, and k keeps its scan value instead of going back to 0.
        Try

            idn4s = New Byte(3) {&H8, &H0, &H80, &H0}

            While True
                pos = Array.IndexOf(bs, idn4s(0), k)


                If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then
                    pos = -1
                    FLAG_Found = False
                    Exit While

                End If

                FLAG_Found = True
                Sstart = idn4s.Length - 1

                i = 1
                While i <= Sstart
                    If bs(pos + i) <> idn4s(i) Then
                        FLAG_Found = False
                        Exit While
                    End If
                    i += 1
                End While

                If FLAG_Found Then


                    Exit While


                End If

                k = pos + 1

            End While
            If ((bs((pos + 4)) = &H4C) And (bs((pos + 5)) = &H4F)) Then
                Readstart2 = 6
                Readstart3 = 8
            Else
                Readstart2 = 4
                Readstart3 = 8

            End If

            Console.Write((pos))

            lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart2))})

            idne = New Byte(Val("&H0" & lengthHex)) {}

            lastIndex = Val("&H0" & lengthHex) - 1

            For i2 As Integer = 0 To lastIndex
                idne(i2) = bs((pos + Readstart3 + i2))
            Next

            SISETUMEI = Encoding.GetEncoding(50220).GetString(idne)
            ' Copies the value to the form as well as keeping it here.
            Form1.SISETUMEI = SISETUMEI

            k = 0
        Catch ex2 As Exception


        End Try


        ' Starts from k=0 when the block above finished, otherwise from wherever the failed scan
        ' left k.
        idn4s = New Byte(3) {&H10, &H0, &H10, &H0}

        While True
            pos = Array.IndexOf(bs, idn4s(0), k)

            If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then

                pos = -1
                FLAG_Found = False
                Exit While

            End If

            FLAG_Found = True
            Sstart = idn4s.Length - 1


            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn4s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then


                Exit While


            End If

            k = pos + 1
        End While

        If ((bs((pos + 4)) = &H50) And (bs((pos + 5)) = &H4E)) Then
            Readstart2 = 6
            Readstart3 = 8
        Else
            Readstart2 = 4
            Readstart3 = 8

        End If

        lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart2))})

        idne = New Byte(Val("&H0" & lengthHex)) {}

        lastIndex = Val("&H0" & lengthHex) - 1


        For i2 As Integer = 0 To lastIndex
            idne(i2) = bs((pos + Readstart3 + i2))
        Next

        ' The value is scanned for an ESC byte (0x1B): if one is found it is decoded as
        ' ISO-2022-JP (50220), otherwise as Shift_JIS (932).
        For i2 As Integer = 0 To lastIndex
            If bs(pos + Readstart3 + i2) = &H1B Then
                b9 = 1
                Exit For
            End If
        Next

        If b9 = 1 Then

            ret_NAME = Encoding.GetEncoding(50220).GetString(idne)


        Else
            ret_NAME = Encoding.GetEncoding(932).GetString(idne)



        End If


        ' nameLength counts the character decoded from the extra zero byte at the end of idne,
        ' which is why the slices below stop one character early.
        nameLength = ret_NAME.Length
        markPos = -1

        ' Records the index just after the first "<" in ao and just after the second in ap, with
        ' b10 and b11 set to mark each; any later "<" is ignored.
        While True

            markPos = ret_NAME.IndexOf("<", markPos + 1)

            If markPos = (-1) Then


                Exit While

            End If

            If ao = 0 Then
                ao = markPos + 1
                b10 = 1

            Else

                If ap = 0 Then
                    ap = markPos + 1
                    b11 = 1

                End If

            End If

        End While

        ' With no "<" the whole decoded value is used; when there is no "^" and no ESC, the value
        ' is decoded again with 932, which gives the same text as ret_NAME.
        If b10 = 0 Then

            If ret_NAME.Contains("^") Then
                NAME = ret_NAME

            Else
                If b9 = 1 Then
                    NAME = ret_NAME

                Else
                    NAME = Encoding.GetEncoding(932).GetString(idne)

                End If
            End If

            Try
                ' When there is no Chr(1), InStr returns 0 and Mid gets length -1, which throws
                ' ArgumentException; it is caught and NAME is kept whole.
                NAME = Mid(NAME, 1, InStr(NAME, Chr(&H1)) - 1)
            Catch ex As ArgumentException
            End Try


        ElseIf (b10 = 1) And (b11 = 0) Then

            ' One "<": for "AB<CD" plus the trailing character (length 6), ao=3, so NAME =
            ' Substring(3, 2) = "CD" and YOMIGANA = Substring(0, 2) = "AB".
            NAME = ret_NAME.Substring(ao, nameLength - ao - 1)
            YOMIGANA = ret_NAME.Substring(0, ao - 1)
            YOMIGANA = Replace(YOMIGANA, "", "")
            YOMIGANA = YOMIGANA.Replace("^", "!")


        ElseIf (b10 = 1) And (b11 = 1) Then

            ' Two "<": for "A<B<C" plus the trailing character (length 6), ao=2 and ap=4, so NAME
            ' = Substring(2, 1) = "B" and YOMIGANA = Substring(4, 1) = "C".
            NAME = ret_NAME.Substring(ao, ap - ao - 1)

            YOMIGANA = ret_NAME.Substring(ap, nameLength - ap - 1)
            YOMIGANA = Replace(YOMIGANA, "", "")
            YOMIGANA = YOMIGANA.Replace("^", "!")

        End If
        ' "^" is turned into "!" in the name, just as in YOMIGANA above.
        NAME = NAME.Replace("^", "!")
        NAME = Replace(NAME, "", "")


        ' In VB, string comparison with Nothing treats it as "", so an empty name is also replaced
        ' by YOMIGANA when that has text.
        If (NAME = Nothing) AndAlso (YOMIGANA <> Nothing) Then

            NAME = YOMIGANA

        End If

        ' k is not reset, so this scan starts from where the name scan left k.
        idn4s = New Byte(3) {&H10, &H0, &H20, &H0}

        While True
            pos = Array.IndexOf(bs, idn4s(0), k)


            If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While

            End If

            FLAG_Found = True
            Sstart = idn4s.Length - 1

            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn4s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then


                Exit While


            End If

            k = pos + 1

        End While


        If ((bs((pos + 4)) = &H4C) And (bs((pos + 5)) = &H4F)) Then
            Readstart2 = 6
            Readstart3 = 8
        Else
            Readstart2 = 4
            Readstart3 = 8

        End If

        lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart2))})

        ' idLength is kept so a zero length can be detected after the ID has been decoded.
        Dim idLength As Integer = Val("&H0" & lengthHex)
        idne = New Byte(idLength) {}

        lastIndex = Val("&H0" & lengthHex) - 1

        For i2 As Integer = 0 To lastIndex
            idne(i2) = bs((pos + Readstart3 + i2))
        Next

        ret_ID = Encoding.GetEncoding(50220).GetString(idne)

        ' The ID is cleaned the same way as the character set: "!" and Chr(&HB) are removed, and
        ' it is cut at the first Chr(1).
        ret_ID = ret_ID.Replace("!", "")
        ret_ID = ret_ID.Replace(Chr(&HB), "")
        ret_ID = Mid(ret_ID, 1, InStr(ret_ID & Chr(&H1), Chr(&H1)) - 1)

        ID = ret_ID

        ' A zero-length ID triggers a search for the next occurrence of the same tag, starting one
        ' byte past the empty one.
        If idLength = 0 Then

            k = pos + 1
            While True
                pos = Array.IndexOf(bs, idn4s(0), k)

                If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then
                    pos = -1
                    FLAG_Found = False
                    Exit While

                End If

                FLAG_Found = True
                Sstart = idn4s.Length - 1

                i = 1
                While i <= Sstart
                    If bs(pos + i) <> idn4s(i) Then
                        FLAG_Found = False
                        Exit While
                    End If
                    i += 1
                End While

                If FLAG_Found Then


                    Exit While


                End If

                k = pos + 1
            End While

            If ((bs((pos + 4)) = &H4C) And (bs((pos + 5)) = &H4F)) Then
                Readstart2 = 6
                Readstart3 = 8
            Else
                Readstart2 = 4
                Readstart3 = 8

            End If

            lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart2))})

            bs15 = New Byte(Val("&H0" & lengthHex)) {}

            lastIndex = Val("&H0" & lengthHex) - 1

            ' The copy stops at the first space byte (0x20): idSize is the count of bytes before
            ' it, or the full length if there is no space.
            For i2 As Integer = 0 To lastIndex
                If bs(pos + Readstart3 + i2) = &H20 Then


                    idSize = i2
                    Exit For
                End If

                bs15(i2) = bs(pos + Readstart3 + i2)
                idSize = (i2 + 1)
            Next

            ' This array has exactly idSize elements, so unlike the other reads no zero byte is
            ' added after the value; if the first byte is a space the array is empty.
            bs6 = New Byte((idSize - 1)) {}

            For i2 As Integer = 0 To idSize - 1
                bs6(i2) = bs((pos + Readstart3 + i2))
            Next

            ret_ID2 = Encoding.GetEncoding(50220).GetString(bs6)
            ' Chr(&H15) and "!" are removed from the ID taken from the second occurrence.
            ret_ID2 = ret_ID2.Replace(Chr(&H15), "")
            ret_ID2 = ret_ID2.Replace("!", "")

            ID = ret_ID2

        End If


        ' The scan starts from k as left by the ID search, so it only finds a birth date tag at or
        ' after that point.
        idn4s = New Byte(3) {&H10, &H0, &H30, &H0}

        While True 'C//5生年月日
            pos = Array.IndexOf(bs, idn4s(0), k)

            If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While

            End If

            FLAG_Found = True
            Sstart = idn4s.Length - 1


            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn4s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then


                Exit While


            End If

            k = pos + 1

        End While


        If ((bs((pos + 4)) = &H44) And (bs((pos + 5)) = &H41)) Then 'DA
            Readstart2 = 6
            Readstart3 = 8
        Else
            Readstart2 = 4
            Readstart3 = 8

        End If

        lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart2))})

        bs3 = New Byte(Val("&H0" & lengthHex)) {}

        lastIndex = Val("&H0" & lengthHex) - 1
        For i2 As Integer = 0 To lastIndex
            bs3(i2) = bs((pos + Readstart3 + i2))
        Next

        birthDateText = Encoding.GetEncoding(50220).GetString(bs3)

        Try
            ' CInt turns the text into a number and Format turns it back into digits for the exact
            ' yyyyMMdd parse; text that isn't a number throws and goes to the retry in the catch
            ' block.
            Birth_day = Date.ParseExact(Format(CInt(birthDateText)), "yyyyMMdd", _culture)
            Birth_day_str = CStr(ut.JIKAN_KEIKA_PH3(birthDateText, 1))

        Catch ex2 As Exception
            ' Retry on the next occurrence of the birth date tag, starting one byte past the first
            ' one.
            k = pos + 1

            While True

                pos = Array.IndexOf(bs, idn4s(0), k)

                If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then
                    pos = -1
                    FLAG_Found = False
                    Exit While
                End If

                FLAG_Found = True
                Sstart = idn4s.Length - 1

                i = 1
                While i <= Sstart
                    If bs(pos + i) <> idn4s(i) Then
                        FLAG_Found = False
                        Exit While
                    End If
                    i += 1
                End While

                If FLAG_Found Then
                    Exit While
                End If

                k = pos + 1

            End While
            If ((bs((pos + 4)) = &H44) And (bs((pos + 5)) = &H41)) Then 'DA
                Readstart2 = 6
                Readstart3 = 8
            Else
                Readstart2 = 4
                Readstart3 = 8

            End If

            lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart2))})

            bs6 = New Byte(Val("&H0" & lengthHex)) {}

            lastIndex = Val("&H0" & lengthHex) - 1

            For i2 As Integer = 0 To lastIndex
                bs6(i2) = bs((pos + Readstart3 + i2))

            Next

            birthDateText = Encoding.GetEncoding(50220).GetString(bs6)
            ' This call is outside the inner Try, so an exception here reaches the caller, and the
            ' fields after it stay cleared.
            Birth_day_str = CStr(ut.JIKAN_KEIKA_PH3(birthDateText, 1))

            ' If the second parse also fails, Birth_day keeps the default Date value set at the
            ' start of the load.
            Try
                Birth_day = Date.ParseExact(Format(CInt(birthDateText)), "yyyyMMdd", _culture)
            Catch ex3 As Exception

            End Try


        End Try



        idn4s = New Byte(3) {&H10, &H0, &H40, &H0}

        While True
            pos = Array.IndexOf(bs, idn4s(0), k)

            If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While

            End If

            FLAG_Found = True
            Sstart = idn4s.Length - 1

            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn4s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then
                Exit While
            End If

            k = pos + 1

        End While


        ' Length and value offsets are chosen the same way as for every element above.
        If ((bs((pos + 4)) = &H43) And (bs((pos + 5)) = &H53)) Then
            Readstart2 = 6
            Readstart3 = 8
        Else
            Readstart2 = 4
            Readstart3 = 8

        End If

        lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart2))})

        idne = New Byte(Val("&H0" & lengthHex)) {}

        lastIndex = Val("&H0" & lengthHex) - 1
        For i2 As Integer = 0 To lastIndex
            idne(i2) = bs((pos + Readstart3 + i2))
        Next

        ret_SEX = Encoding.GetEncoding(50220).GetString(idne)

        ' "L" is tested first: a value containing "L" gets one fixed text, one containing "G" (and
        ' no "L") gets the other, and any other value leaves SEX as Nothing.
        If ret_SEX.Contains("L") Then
            SEX = "女"
        ElseIf ret_SEX.Contains("G") Then
            SEX = "男"
        End If

        ' This pattern is compared over all four bytes like the others, so it doesn't match the
        ' name tag that starts with the same three bytes.
        idn4s = New Byte(3) {&H10, &H0, &H10, &H10}

        While True
            pos = Array.IndexOf(bs, idn4s(0), k)

            If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While
            End If

            FLAG_Found = True
            Sstart = idn4s.Length - 1

            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn4s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then


                Exit While


            End If

            k = pos + 1

        End While

        If ((bs((pos + 4)) = &H41) And (bs((pos + 5)) = &H53)) Then
            Readstart6 = 6
            Readstart7 = 8
        Else
            Readstart6 = 4
            Readstart7 = 8

        End If
        Console.Write((pos))

        lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart6))})

        bs30_1 = New Byte(Val("&H0" & lengthHex)) {}

        lastIndex = Val("&H0" & lengthHex) - 1
        For i2 As Integer = 0 To lastIndex
            bs30_1(i2) = bs((pos + Readstart7 + i2))
        Next

        ' Code page 51932 is EUC-JP.
        ret_AGE = Encoding.GetEncoding(51932).GetString(bs30_1)

        If IsDBNull(ret_AGE) Then

            ret_AGE = ""

        End If

        ' A value that is only Chr(1) is treated as empty, so AGE stays Nothing.
        If ret_AGE = Chr(&H1) Then

            ret_AGE = ""

        End If

        ' "X" is removed before parsing, so a value such as "045X" becomes "045", which
        ' Integer.Parse turns into 45 and CStr into "45"; a parse failure is dropped and AGE stays
        ' Nothing.
        ret_AGE = Replace(ret_AGE, "X", "")
        Try

            If ret_AGE <> Nothing Then

                AGE = CStr(Integer.Parse(ret_AGE))

            End If
        Catch ex2 As Exception


        End Try

        ' The last lookup; it also starts from the current k instead of 0.
        idn4s = New Byte(3) {&H18, &H0, &H15, &H0}

        While True
            pos = Array.IndexOf(bs, idn4s(0), k)

            If (pos < 0) Or ((pos + idn4s.Length - 1) >= bs.Length) Then
                pos = -1
                FLAG_Found = False
                Exit While
            End If

            FLAG_Found = True
            Sstart = idn4s.Length - 1

            i = 1
            While i <= Sstart
                If bs(pos + i) <> idn4s(i) Then
                    FLAG_Found = False
                    Exit While
                End If
                i += 1
            End While

            If FLAG_Found Then
                Exit While
            End If

            k = pos + 1

        End While

        If ((bs((pos + 4)) = &H43) And (bs((pos + 5)) = &H53)) Then
            Readstart2 = 6
            Readstart3 = 8
        Else
            Readstart2 = 4
            Readstart3 = 8

        End If
        Console.Write((pos))

        lengthHex = BitConverter.ToString(New Byte(0) {bs((pos + Readstart2))})

        bs14 = New Byte(Val("&H0" & lengthHex)) {}

        lastIndex = Val("&H0" & lengthHex) - 1

        For i2 As Integer = 0 To lastIndex
            bs14(i2) = bs((pos + Readstart3 + i2))
        Next

        ' This value is decoded as EUC-JP (51932), like the age, not as ISO-2022-JP.
        KENSA_BUI = Encoding.GetEncoding(51932).GetString(bs14)

        k = 0

    End Sub


End Class
