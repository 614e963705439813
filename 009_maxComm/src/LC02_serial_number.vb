''' <summary>
''' Converts between a 9-byte ECU identification block and readable text for part number, serial
''' number, hardware revision and hardware date. Compute decodes the bytes into private fields and
''' then sets the ready flag, which ToString and WriteReport check before producing output.
''' FromUserText validates text typed by a user and stores each field as it passes, and ToEcuByte
''' packs the stored fields back into the byte layout that Compute reads. A hardware date in year
''' 2000 acts as "no date" and is shown as an empty string.
''' </summary>
Public Class LC02_serial_number

    Private SerialEcuPn As String
    Private SerialEcuSn As String
    Private SerialHwRev As String
    Private SerialHwDate As Date

    Private SerialReady As Boolean

    ''' <summary>
    ''' Leaves every field unset, so Ready is False until Compute runs.
    ''' </summary>
    Public Sub New()
        SerialReady = False
    End Sub

    Public Sub New(ByVal b() As Byte)
        Me.Compute(b)
    End Sub

    ''' <summary>
    ''' The array needs at least 9 bytes (indices 0 to 8). The decoders for part number, serial
    ''' number and revision do not catch errors, so a short array throws before SerialReady is set.
    ''' </summary>
    Public Sub Compute(ByVal b() As Byte)
        '---------Partnumber and Serial number
        Call Compute_pn(b)
        Call Compute_sn(b)

        '---------global parameters
        Call Compute_glob_par(b)

        Call Compute_hwdate(b)
        ' Only Compute sets this flag. FromUserText does not, so ToString and WriteReport ignore
        ' fields that were filled from user text.
        SerialReady = True
    End Sub

    Public Overrides Function ToString() As String
        Dim s1 As String = ""

        If SerialReady Then
            s1 = s1 + "EcuPN: " + vbTab + Me.EcuPN + vbCrLf
            s1 = s1 + "EcuSN: " + vbTab + Me.EcuSN + vbCrLf
            ' The date is empty when its year is 2000, so this line can show only the label.
            s1 = s1 + "HW Date: " + vbTab + Me.HwDate + vbCrLf
            s1 = s1 + "HW Rev: " + vbTab + Me.HwRev + vbCrLf
        End If

        Return s1
    End Function

    Public Sub Clear()
        ' Only the flag is reset. The decoded values stay in the fields.
        SerialReady = False
    End Sub


#Region "variable calculation"

#Region "serial related"

    Private Sub Compute_pn(ByVal b() As Byte)
        ' 24-bit little-endian value stored as its decimal text. For example, bytes 0x40, 0xE2,
        ' 0x01 give 1*65536 + 226*256 + 64 = 123456.
        SerialEcuPn = b(2) * 65536 + b(1) * 256 + b(0)
    End Sub

    Private Sub Compute_sn(ByVal b() As Byte)
        SerialEcuSn = b(5) * 65536 + b(4) * 256 + b(3)
    End Sub

    Private Sub Compute_glob_par(ByVal b() As Byte)
        ' The high nibble is the major digit and the low nibble the minor one, so 0x23 gives
        ' "2.3". Nibbles of 10 to 15 produce two-digit parts such as "10.3".
        SerialHwRev = ((b(6) And &HF0) >> 4).ToString + "." + (b(6) And &HF).ToString
    End Sub

    Private Sub Compute_hwdate(ByVal b() As Byte)
        Dim hwDateVal As Integer
        Dim giorno, anno As Integer
        Dim dt As Date

        Try
            ' The 16-bit little-endian word holds decimal digits: day of year followed by a
            ' two-digit year. For example, b(8)=17 and b(7)=171 give 4523, which is day 45 of
            ' 2023, or 14 February 2023.
            hwDateVal = b(8) * 256 + b(7)

            Dim temp As String

            temp = hwDateVal.ToString
            anno = Val("20" + temp.Substring(temp.Length - 2, 2))
            ' With a two-digit value the day text is empty, Val returns 0, and the result is the
            ' day before 1 January. A one-digit value makes Substring throw, which leads to the
            ' catch below.
            giorno = Val((temp.Substring(0, temp.Length - 2)))

            Dim leap As Boolean = Date.IsLeapYear(anno)

            'convert date
            Dim capodanno As New Date(anno, 1, 1)
            ' Day 1 maps to 1 January. A count past the end of the year rolls into the next year.
            dt = capodanno.AddDays(giorno - 1)

        Catch ex As Exception
            ' Sentinel date: its year 2000 is what the HwDate properties turn into an empty
            ' string.
            dt = New Date(2000, 1, 1)
        End Try

        SerialHwDate = dt
    End Sub

#End Region

#End Region

#Region "variable access"

    ''' <summary>
    ''' indicates the if object has been already computed
    ''' </summary>
    Public ReadOnly Property Ready() As Boolean
        Get
            Return SerialReady
        End Get
    End Property


    ''' <summary>
    ''' return string of part number
    ''' </summary>
    Public ReadOnly Property EcuPN() As String
        Get
            Return SerialEcuPn
        End Get
    End Property

    ''' <summary>
    ''' return string of serial number
    ''' </summary>
    Public ReadOnly Property EcuSN() As String
        Get
            Return SerialEcuSn
        End Get
    End Property

    ''' <summary>
    ''' return string of harware revision number
    ''' </summary>
    Public ReadOnly Property HwRev() As String
        Get
            Return SerialHwRev
        End Get
    End Property

    ''' <summary>
    ''' return string of harware revision date
    ''' </summary>
    Public ReadOnly Property HwDate() As String
        Get
            Dim anno As Integer
            Dim dato As New Date

            dato = SerialHwDate

            anno = dato.Year

            Dim s As String

            ' Any date in year 2000 is treated as missing, including a real one produced by
            ' FromUserText.
            Select Case anno
                Case 2000
                    s = String.Empty
                Case Else
                    ' In .NET custom formats "/" becomes the current culture's date separator, so
                    ' the output can differ between machines.
                    s = dato.ToString("dd/MM/yyyy")
            End Select

            Return s
        End Get
    End Property

    ''' <summary>
    ''' return string in the given format of harware revision date
    ''' </summary>
    Public ReadOnly Property HwDate(ByVal format As String) As String
        Get
            Dim anno As Integer
            Dim dato As New Date

            dato = SerialHwDate

            anno = dato.Year

            Dim s As String

            Select Case anno
                Case 2000
                    s = String.Empty
                Case Else
                    s = dato.ToString(format)
            End Select

            Return s
        End Get
    End Property

#End Region

#Region "File operations"

    ''' <summary>
    ''' write a report file containing the detailed information in this object
    ''' </summary>
    ''' <param name="nome_file"></param>
    ''' <returns></returns>
    Public Function WriteReport(ByVal nome_file As String) As Boolean
        Dim ctr_report As String
        ' Returns False without writing when Compute has not run, and also when the file write
        ' throws.
        If Me.Ready Then

            ctr_report = ""
            ctr_report = ctr_report + Me.EcuPN + vbCrLf
            ctr_report = ctr_report + Me.EcuSN + vbCrLf
            ctr_report = ctr_report + Me.HwRev + vbCrLf
            ' Writes four lines with the date as yyyyMMdd and no trailing line break. The date
            ' line is empty for the year-2000 sentinel.
            ctr_report = ctr_report + Me.HwDate("yyyyMMdd")

            Try
                IO.File.WriteAllText(nome_file, ctr_report)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If

        Return False
    End Function

#End Region

#Region "Generate data"

    ''' <summary>
    ''' Each value names the check in FromUserText that rejected the input. TryError covers text
    ''' that cannot be converted to a number.
    ''' </summary>
    Public Enum SerialNumberError As Integer
        NoError
        PartNumberNone
        PartNumberTooBig
        PartNumberLessThanZero
        PartNumberEqualToZero

        SerialNumberNone
        SerialNumberTooBig
        SerialNumberLessThanZero
        SerialNumberEqualToZero

        HwRevNone
        HwRevTooLong
        HwRevTooShort
        HwRevWithoutDot
        HwRev1stNumberError
        HwRev2ndNumberError

        HwDateNone
        HwDateTooLong
        HwDateTooShort

        HwDateDayError
        HwDateMonthError
        HwDateYearError

        HwDateNotValid

        TryError
    End Enum


    ''' <summary>
    ''' Checks run in order and return at the first failure. Fields that passed earlier checks are
    ''' already overwritten by then, so a failed call can leave the object partly updated.
    ''' </summary>
    Public Function FromUserText(ByVal pn As String, ByVal sn As String, ByVal hwrev As String, ByVal hwdate As String) As SerialNumberError
        pn = pn.Trim()
        sn = sn.Trim()
        hwrev = hwrev.Trim()
        hwdate = hwdate.Trim()

        Dim mypn As Long
        Dim mysn As Long

        If pn = "" Then Return SerialNumberError.PartNumberNone
        If sn = "" Then Return SerialNumberError.SerialNumberNone
        If hwrev = "" Then Return SerialNumberError.HwRevNone
        If hwdate = "" Then Return SerialNumberError.HwDateNone

        Try

            ' Non-numeric text makes CLng throw, and the outer catch returns TryError.
            mypn = CLng(pn)

            ' The 999999 limit stays under the 24-bit maximum of 16777215, so ToEcuByte can encode
            ' the value in three bytes.
            If mypn > 999999 Then Return SerialNumberError.PartNumberTooBig
            If mypn < 0 Then Return SerialNumberError.PartNumberLessThanZero
            If mypn = 0 Then Return SerialNumberError.PartNumberEqualToZero
            Me.SerialEcuPn = pn


            mysn = CLng(sn)

            If mysn > 999999 Then Return SerialNumberError.SerialNumberTooBig
            If mysn < 0 Then Return SerialNumberError.SerialNumberLessThanZero
            If mysn = 0 Then Return SerialNumberError.SerialNumberEqualToZero
            SerialEcuSn = sn

            'hwrev
            If hwrev.Length > 3 Then Return SerialNumberError.HwRevTooLong
            If hwrev.Length < 3 Then Return SerialNumberError.HwRevTooShort
            ' The format must be exactly digit, dot, digit, such as "2.3". A non-digit character
            ' makes CInt throw, giving TryError.
            If hwrev(1) <> "."c Then Return SerialNumberError.HwRevWithoutDot


            Dim rev1 As Integer = CInt(hwrev(0).ToString)
            Dim rev2 As Integer = CInt(hwrev(2).ToString)

            If (rev1 < 0 Or rev1 > 9) Then Return SerialNumberError.HwRev1stNumberError
            If (rev2 < 0 Or rev2 > 9) Then Return SerialNumberError.HwRev2ndNumberError

            Me.SerialHwRev = hwrev

            'hwdate
            If hwdate.Length > 10 Then Return SerialNumberError.HwDateTooLong
            ' The date must be exactly ten characters in dd?MM?yyyy form. The characters at
            ' positions 2 and 5 are not checked.
            If hwdate.Length < 10 Then Return SerialNumberError.HwDateTooShort


            Dim giorno As Integer = CInt(hwdate.Substring(0, 2))
            Dim mese As Integer = CInt(hwdate.Substring(3, 2))
            Dim anno As Integer = CInt(hwdate.Substring(6, 4))

            If giorno < 1 Or giorno > 31 Then Return SerialNumberError.HwDateDayError
            If mese < 1 Or mese > 12 Then Return SerialNumberError.HwDateMonthError
            ' The range is limited to 2000 to 2099 because ToEcuByte stores only the last two year
            ' digits.
            If anno < 2000 Or anno > 2099 Then Return SerialNumberError.HwDateYearError

            Try
                ' The Date constructor rejects impossible combinations such as 31/02, which the
                ' separate range checks allow.
                SerialHwDate = New Date(anno, mese, giorno)
            Catch ex As Exception
                Return SerialNumberError.HwDateNotValid
            End Try

        Catch ex As Exception
            Return SerialNumberError.TryError
        End Try

        Return SerialNumberError.NoError
    End Function

    ''' <summary>
    ''' Reverses Compute. It needs all fields set, either by Compute or by a successful
    ''' FromUserText, and returns a 9-byte array.
    ''' </summary>
    Public Function ToEcuByte() As Byte()
        Dim b(8) As Byte

        'construct partnumber
        Dim partNumber As Long = CLng(SerialEcuPn)
        Dim serialNumber As Long = CLng(SerialEcuSn)

        Dim hwrev1 As Byte = CByte(SerialHwRev(0).ToString)
        Dim hwrev2 As Byte = CByte(SerialHwRev(2).ToString)

        ' Low byte first, as Compute_pn and Compute_sn read them.
        b(2) = partNumber \ (256 * 256)
        ' Worked example for 123456: b(2) = 1, b(1) = 57920 \ 256 = 226, b(0) = 57920 - 57856 =
        ' 64.
        b(1) = (partNumber - b(2) * (256 * 256)) \ 256
        b(0) = (partNumber - b(2) * (256 * 256) - b(1) * 256)

        b(5) = serialNumber \ (256 * 256)
        b(4) = (serialNumber - b(5) * (256 * 256)) \ 256
        b(3) = (serialNumber - b(5) * (256 * 256) - b(4) * 256)

        ' Packs the two revision digits into nibbles, so "2.3" becomes 0x23.
        Dim c As UShort = hwrev1 And &HF
        c = c << 4
        c = c + (hwrev2 And &HF)
        b(6) = CByte(c)

        ' Day-of-year digits are followed by a two-digit year. For example, 14 February 2023 gives
        ' "45" + "23" = 4523. The largest value, 36699, still fits in 16 bits.
        Dim dateString As String = SerialHwDate.DayOfYear
        Dim yearString As String = (SerialHwDate.Year - 2000).ToString("00")

        Dim dateValue As Integer = CInt(Val(dateString + yearString))

        ' The high byte goes in b(8) and the low byte in b(7), matching the order Compute_hwdate
        ' reads them.
        b(8) = dateValue \ 256

        b(7) = dateValue And &HFF

        Return b
    End Function
#End Region

End Class
