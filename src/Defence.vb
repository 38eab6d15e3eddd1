Imports System.Net
Imports System
Imports My.Resources


Namespace MAP
Module Defence

    ''' <summary>
    ''' Builds a number from the host name: upper-case it, append Chr(0), prefix "MEG", take the
    ''' last three characters and join their 3-digit character codes, keeping the last eight digits.
    ''' For host "AB" the characters A, B, Chr(0) give "065066000", kept as 65066000. Any exception
    ''' is shown in a message box and -1 is returned.
    ''' </summary>
    Function MashineSerialNumber(ByVal strDrive As String) As Long
        Try
            Dim i As Integer
            Dim str_four As String
            Dim str_three As String
            Dim full_serial_i As String = ""
            Dim serial_i As String

            Dim temp_name As String = Dns.GetHostName().ToString()
            temp_name = temp_name.ToUpper() + Chr(0)
            serial_i = Microsoft.VisualBasic.Right("MEG" + Trim(temp_name), 3)

            For i = 1 To Len(serial_i)
                str_four = Mid(serial_i, i, 1)
                str_three = Microsoft.VisualBasic.Right("000" + Trim(Str(Asc(str_four))), 3)
                full_serial_i += Trim(str_three)
            Next i
            full_serial_i = Microsoft.VisualBasic.Right("00000000" + full_serial_i, 8)

            MashineSerialNumber = Val(full_serial_i)

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message + vbCrLf + ex.StackTrace)
            MashineSerialNumber = -1
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the decoded AnswerKey has a check value of 2 and its digits after the
    ''' first, XORed with the constant chosen by that first digit, equal the first seven digits of
    ''' the machine number. A first digit outside 1 to 7 leaves hash_user at 0, which the nonzero
    ''' test rejects.
    ''' </summary>
    Function text_out() As Boolean
        Dim str_answer As String
        Dim code_manager As Byte
        Dim top_code_0, hash_user, hash_btn_2 As Long
        Dim serial_user As String

        serial_user = Trim(Str(System.Math.Abs(MashineSerialNumber("c:\"))))
        text_out = False
        str_answer = clear_key()
        code_manager = Val(Left(str_answer, 1))

        If AddKey() = 2 Then
            top_code_0 = Val(Mid(str_answer, 2))

            If code_manager = 1 Then hash_user = top_code_0 Xor 3452971
            If code_manager = 2 Then hash_user = top_code_0 Xor 3376542
            If code_manager = 3 Then hash_user = top_code_0 Xor 1298472
            If code_manager = 4 Then hash_user = top_code_0 Xor 9087321
            If code_manager = 5 Then hash_user = top_code_0 Xor 9845023
            If code_manager = 6 Then hash_user = top_code_0 Xor 3213453
            If code_manager = 7 Then hash_user = top_code_0 Xor 9823569

            serial_user = Left(serial_user, 7)
            hash_btn_2 = Val(serial_user)

            If hash_user = hash_btn_2 Then
                If hash_user <> 0 Then
                    text_out = True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the trial end date, first setting it to today plus 30 days while the setting still
    ''' holds 1 January 1980.
    ''' </summary>
    Function d_r() As DateTime
        If My.Settings.DateEndPeriod = New Date(1980, 1, 1) Then
            My.Settings.DateEndPeriod = DateTime.Now.Date.AddDays(30)
        End If
        Return My.Settings.DateEndPeriod
    End Function

    ''' <summary>
    ''' A valid key always allows use; otherwise the PeriodExpired flag, once set, keeps returning
    ''' False even if the clock is later moved back inside the period.
    ''' </summary>
    Function data_demo() As Boolean

        If text_out() Then
            Return True
        End If
        If My.Settings.PeriodExpired Then
            Return False
        End If
        If DateTime.Today > d_r() Then
            My.Settings.PeriodExpired = True
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Expands AnswerKey to binary, drops the bits at positions 7, 5 and 3 (highest first, so each
    ''' cut leaves the lower positions in place) and reads the rest as octal; "1234" gives
    ''' 1010011100, then 1001100, then octal 114, returned as "76".
    ''' </summary>
    Function clear_key() As String
        Dim x_hash As String
        x_hash = oct_to_bool(My.Settings.AnswerKey)
        x_hash = cut_str(x_hash, 7, 1)
        x_hash = cut_str(x_hash, 5, 1)
        x_hash = cut_str(x_hash, 3, 1)
        clear_key = bool_to_val(x_hash).ToString()
    End Function

    ''' <summary>
    ''' Reads the three bits clear_key drops, in order 3, 5, 7, as one number; for "1234" they are
    ''' 1, 0, 1, so this returns 5.
    ''' </summary>
    Function AddKey() As Long
        Dim hash_add, hash_add2 As String
        hash_add = ""
        hash_add2 = ""
        hash_add2 = oct_to_bool(My.Settings.AnswerKey)
        hash_add = Mid(hash_add2, 7, 1) + hash_add
        hash_add = Mid(hash_add2, 5, 1) + hash_add
        hash_add = Mid(hash_add2, 3, 1) + hash_add
        AddKey = Int(bool_to_val(hash_add))
    End Function

    ''' <summary>
    ''' Writes each character in binary, padding every digit after the first to three bits, so "57"
    ''' becomes "101111"; non-digits count as 0, and 8 or 9 lose their top bit to the 3-character
    ''' cut.
    ''' </summary>
    Function oct_to_bool(ByVal in_val As String) As String
        Dim str_in_bool As String
        Dim n As Long
        str_in_bool = ""
        in_val = Trim(in_val)
        For n = 1 To Len(in_val)
            Dim str_in_val As String
            str_in_val = val_to_bool(Val(Mid(in_val, n, 1)))
            If n > 1 Then str_in_val = Microsoft.VisualBasic.Right("000" + str_in_val, 3)
            str_in_bool = str_in_bool + str_in_val
        Next n
        oct_to_bool = Trim(str_in_bool)
    End Function

    ''' <summary>
    ''' Parses the octal digits with the &amp;O prefix, so "114" yields 76.
    ''' </summary>
    Function bool_to_val(ByVal in_bool As String) As Double
        Dim str_out_val As String
        str_out_val = bool_to_oct(in_bool)
        bool_to_val = Val("&O" + str_out_val)
    End Function

    Function bool_to_oct(ByVal in_bool As String) As String
        Dim j, full_len_str As Long
        Dim ost_del As Double
        full_len_str = Len(Trim(in_bool))
        ' A fraction near 0.33 needs two leading zeros and one near 0.67 needs one, so "1011"
        ' becomes "001011" and then "13".
        ost_del = full_len_str / 3 - Int(full_len_str / 3)
        Dim str_otvet As String = ""

        If ost_del < 0.5 And ost_del > 0 Then
            in_bool = "00" + Trim(in_bool)
            ost_del = 0
        End If
        If ost_del > 0.5 And ost_del > 0 Then
            in_bool = "0" + Trim(in_bool)
            ost_del = 0
        End If

        full_len_str = Len(Trim(in_bool))

        For j = 1 To full_len_str - 3 + 1 Step 3
            str_otvet = str_otvet & bool_to_oct_triade(Mid(in_bool, j, 3))
        Next j

        bool_to_oct = Trim(str_otvet)

    End Function

    ''' <summary>
    ''' Left-pads to three bits and weights them 1, 2 and 4 from the right, so "101" gives "5".
    ''' </summary>
    Function bool_to_oct_triade(ByVal in_bool As String) As String
        Dim one_sym_b As Byte
        Dim one_sym, in_val As Long
        in_bool = Microsoft.VisualBasic.Right("000" + Trim(in_bool), 3)

        in_val = 0
        For one_sym_b = 0 To 2
            one_sym = Val(Mid(in_bool, 3 - one_sym_b, 1))
            in_val = in_val + 2 ^ one_sym_b * one_sym
        Next one_sym_b

        bool_to_oct_triade = Trim(Str(in_val))
    End Function

    ''' <summary>
    ''' Removes len_cut characters from 1-based pos; cut_str("abcdef", 3, 1) gives "abdef".
    ''' </summary>
    Function cut_str(ByVal in_str As String, ByVal pos As Long, ByVal len_cut As Long) As String
        cut_str = Microsoft.VisualBasic.Left(in_str, pos - 1) + Mid(in_str, pos + len_cut)
    End Function

    ''' <summary>
    ''' Builds binary by repeated halving, writing 1 when the half has a fraction; 6 gives "110",
    ''' and zero or negative input gives an empty string.
    ''' </summary>
    Function val_to_bool(ByVal in_val As Double) As String
        Dim str_osn As String = ""
        Dim in_val_a, in_val_c, i_in_val_b As Double

        in_val_a = in_val

        While in_val_a > 0
            in_val_c = in_val_a / 2
            i_in_val_b = in_val_c - Int(in_val_c)
            If i_in_val_b > 0 Then
                str_osn = "1" + str_osn
            Else
                str_osn = "0" + str_osn
            End If
            in_val_a = Int(in_val_c)
        End While
        val_to_bool = Trim(str_osn)
    End Function

End Module
End Namespace
