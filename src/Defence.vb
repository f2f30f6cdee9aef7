''' <summary>
''' Decides whether the program runs as licensed or as a trial. A key stored in settings as octal
''' digits is expanded to a bit string. Three marker bits are pulled out and checked by AddKey, and
''' the remaining bits are read back as a number whose first digit picks an XOR constant. text_out
''' compares the result with a number that MashineSerialNumber builds from the host name. data_demo
''' accepts a matching key first and otherwise falls back to a 30-day period whose end date d_r
''' creates on first use.
''' </summary>
Module Defence
    Public Function ErrorReport2(ByVal MyFunction As String, ByVal ex As Exception) As Boolean
        Dim ff As String = Application.StartupPath & "\report.txt"
        Dim msg As String = ex.Message
        Dim msg2 As String = ex.Source
        If msg <> "" Then MsgBox(msg)
        ' Errors from here on are ignored, so failing to open or write the report does not raise.
        ' The message box above is still shown first.
        On Error Resume Next
        ' The report is appended to report.txt next to the executable, using the fixed file number
        ' 1.
        FileOpen(1, ff, OpenMode.Append)
        WriteLine(1, "++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++")
        WriteLine(1, "++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++")
        WriteLine(1, "!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
        WriteLine(1, "Report Created " & Date.Now())
        WriteLine(1, msg)
        WriteLine(1, msg2)
        WriteLine(1, "CurrentFunction=" & MyFunction)
        FileClose(1)
    End Function
    Public Function MashineSerialNumber(ByVal strDrive As String) As Long
        Try
            Dim SerialNo As String = ""
            Dim devsn As String
            Dim cpu_id As String
            Dim serialnumber As String
            Dim l As Integer

            devsn = System.Net.Dns.GetHostName().ToString
            devsn = devsn.ToUpper() & vbNullChar
            ' Trim does not remove the appended null character, so this takes the last two
            ' host-name characters plus the null. "MEG" only fills in names shorter than two
            ' characters.
            serialnumber = Microsoft.VisualBasic.Right("MEG" & Trim(devsn), 3)
            For l = 1 To Len(serialnumber)
                cpu_id = Mid(serialnumber, l, 1)
                ' Each character becomes its character code padded to three digits. The null
                ' always gives "000".
                devsn = Microsoft.VisualBasic.Right("000" & Microsoft.VisualBasic.Trim(Microsoft.VisualBasic.Str(Microsoft.VisualBasic.Asc(cpu_id))), 3)
                SerialNo = SerialNo & Microsoft.VisualBasic.Trim(devsn)
            Next
            ' Nine digits are built, so the first one is dropped. For example, host "PC01" gives
            ' "048049000", which becomes 48049000.
            SerialNo = Microsoft.VisualBasic.Right("00000000" & SerialNo, 8)
            Return CLng(Val(SerialNo))
        Catch ex As Exception
            ErrorReport2("MashineSerialNumber", ex)
            ' -1 marks failure. text_out takes the absolute value, so it compares against "1".
            Return -1
        End Try
    End Function
    Public Function text_out() As Boolean
        Dim retval As Long
        Dim serialValue As Long
        Dim serialText As String = Microsoft.VisualBasic.Trim(CStr(System.Math.Abs(MashineSerialNumber("c:\"))))
        text_out = False
        Dim strans As String
        strans = clear_key()
        Dim keyPrefix As Byte
        ' The first decoded digit selects the XOR constant. A prefix outside 1 to 7 leaves retval
        ' at 0, which the final test rejects.
        keyPrefix = Val(Strings.Left(strans, 1))
        Dim keyBody As String = Strings.Mid(strans, 2)
        If AddKey() <> 1 Then Exit Function
        Dim keyValue As Long = Val(keyBody)
        If keyPrefix = 1 Then retval = keyValue Xor 3452971
        If keyPrefix = 2 Then retval = keyValue Xor 3376542
        If keyPrefix = 3 Then retval = keyValue Xor 1298472
        If keyPrefix = 4 Then retval = keyValue Xor 9087321
        If keyPrefix = 5 Then retval = keyValue Xor 9845023
        If keyPrefix = 6 Then retval = keyValue Xor 3213453
        If keyPrefix = 7 Then retval = keyValue Xor 9823569
        ' Only the first seven digits of the machine number are compared, e.g. 48049000 becomes
        ' 4804900.
        serialText = Left(serialText, 7)
        serialValue = Val(serialText)
        If retval = serialValue And retval <> 0 Then text_out = True
    End Function
    Public Function d_r() As Date
        ' 1/1/1980 is treated as unset. The first call fixes the end date 30 days from today and
        ' saves it.
        If My.Settings.DateEndPeriod = #1/1/1980# Then My.Settings.DateEndPeriod = Date.Now.Date.AddDays(30) : My.Settings.Save()
        d_r = My.Settings.DateEndPeriod
    End Function
    Public Function data_demo() As Boolean
        If text_out() = True Then
            data_demo = True
            Exit Function
        End If
        ' Once flagged, the trial stays over even if the date moves back before the end date.
        If My.Settings.PeriodExpired = True Then
            data_demo = False
            Exit Function
        End If
        If Date.Today > d_r() Then
            My.Settings.PeriodExpired = True
            data_demo = False
        Else
            data_demo = True
        End If
    End Function
    Public Function clear_key() As String
        ' Bits 7, 5 and 3 are removed in that order, highest first, so the earlier positions do
        ' not shift. The rest is read as octal and returned as decimal text.
        Return bool_to_val(cut_str(cut_str(cut_str(oct_to_bool(My.Settings.AnswerKey), 7, 1), 5, 1), 3, 1)).ToString
    End Function
    Public Function AddKey() As Long
        Dim value As String = ""
        Dim bits As String = oct_to_bool(My.Settings.AnswerKey)
        value = Mid(bits, 7, 1) & value
        value = Mid(bits, 5, 1) & value
        value = Mid(bits, 3, 1) & value
        ' Bits 3, 5 and 7 read left to right give 0 to 7. A key is only accepted when they are
        ' "001".
        Return Int(bool_to_val(value))
    End Function
    Public Function oct_to_bool(ByVal in_val As String) As String
        oct_to_bool = ""
        in_val = Trim(in_val)
        Dim i As Long
        For i = 1 To Len(in_val)
            Dim oct As String = val_to_bool(Val(Mid(in_val, i, 1)))
            ' Only digits after the first are padded to three bits, so "52" gives "101010" and
            ' "12" gives "1010". A first digit of 0 contributes nothing.
            If i > 1 Then oct = Microsoft.VisualBasic.Right("000" & oct, 3)
            Dim bool As String = oct
            oct_to_bool &= bool
        Next
        oct_to_bool = Trim(oct_to_bool)
    End Function
    Public Function bool_to_val(ByVal in_bool As String) As Double
        bool_to_val = Val("&O" & bool_to_oct(in_bool))
    End Function
    Public Function bool_to_oct(ByVal in_bool As String) As String
        Dim lb As Long = Len(Trim(in_bool))
        bool_to_oct = ""
        Dim fraction As Double = lb / 3 - Int(lb / 3)
        ' The bits are left-padded to a multiple of three. A length leaving remainder 1 (fraction
        ' 1/3) gets two zeros, and remainder 2 (fraction 2/3) gets one.
        If fraction < 0.5 And fraction > 0.0 Then in_bool = "00" & Trim(in_bool) : fraction = 0.0
        If fraction > 0.5 And fraction > 0.0 Then in_bool = "0" & Trim(in_bool) : fraction = 0.0
        lb = Len(Trim(in_bool))
        Dim i As Long
        For i = 1 To lb - 3 + 1 Step 3
            bool_to_oct &= bool_to_oct_triade(Mid(in_bool, i, 3))
        Next
        bool_to_oct = Trim(bool_to_oct)
    End Function
    Public Function bool_to_oct_triade(ByVal in_bool As String) As String
        in_bool = Microsoft.VisualBasic.Right("000" & Trim(in_bool), 3)
        Dim num As Byte = 0
        Dim sum As Long
        Do
            ' num 0 reads the rightmost bit with weight 1, up to the leftmost with weight 4, so
            ' "101" gives 5.
            Dim positon As Long = Val(Mid(in_bool, 3 - num, 1))
            sum += 2 ^ num * positon
            num += 1
        Loop While num <= 2
        bool_to_oct_triade = Trim(Str(sum))
    End Function
    Public Function cut_str(ByVal in_str As String, ByVal pos As Long, ByVal len_cut As Long) As String
        ' Removes len_cut characters starting at 1-based pos, e.g. ("abcdef", 3, 1) gives "abdef".
        cut_str = Strings.Left(in_str, pos - 1) & Strings.Mid(in_str, pos + len_cut)
    End Function
    Public Function val_to_bool(ByVal in_val As Double) As String
        Dim remaining As Double = in_val
        Dim half As Double

        val_to_bool = ""
        ' Zero or negative input gives an empty string. For 6, the remainders build "0", then
        ' "10", then "110".
        Do While remaining > 0
            half = remaining / 2
            If half - Int(half) > 0 Then val_to_bool = "1" & val_to_bool Else val_to_bool = "0" & val_to_bool
            remaining = Int(half)
        Loop
        val_to_bool = Trim(val_to_bool)
    End Function
End Module
