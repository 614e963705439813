Option Explicit On
Option Strict On

Imports System.IO

Public Class AutoCompare

#Region "Private Constants"

    Private Const CONFIG_FOLDER_NAME As String = "config"
    Private Const BIN_FOLDER_NAME As String = "bin"
    Private Const LOG_FOLDER_NAME As String = "log"

#End Region

#Region "Private Members"

    Private m_base_folder As String = ""
    Private m_config_folder As String
    Private m_bin_folder As String
    Private m_log_folder As String
    Private m_config_files As ConfigFileCollection
    Private m_cal_files As CalibrationFileCollection

#End Region

#Region "Constructors"

    Public Sub New(ByVal p_base_folder As String)

        m_config_files = New ConfigFileCollection
        m_cal_files = New CalibrationFileCollection

        If Not p_base_folder.EndsWith(GlobalVars.SLASH) Then
            p_base_folder = p_base_folder & GlobalVars.SLASH
        End If

        m_base_folder = p_base_folder
        m_config_folder = m_base_folder & CONFIG_FOLDER_NAME
        m_bin_folder = m_base_folder & BIN_FOLDER_NAME
        m_log_folder = m_base_folder & LOG_FOLDER_NAME

        If Not Utils.CreateAndCheckDirectory(m_config_folder) Then Throw New ArgumentException("Could not find or create folder: " & m_config_folder)
        If Not Utils.CreateAndCheckDirectory(m_bin_folder) Then Throw New ArgumentException("Could not find or create folder: " & m_bin_folder)
        If Not Utils.CreateAndCheckDirectory(m_log_folder) Then Throw New ArgumentException("Could not find or create folder: " & m_log_folder)

        ReadConfigFolder()
        ReadResultFolder()

    End Sub

#End Region

#Region "Private Methods"

    Private Sub ReadConfigFolder()

        Dim dir_info As New DirectoryInfo(m_config_folder)
        Dim file_names As New List(Of FileInfo)

        file_names.AddRange(dir_info.GetFiles("*.txt"))

        For Each fi As FileInfo In file_names
            m_config_files.Add(fi.FullName)
        Next

    End Sub

    Private Sub ReadResultFolder()

        Dim dir_info As New DirectoryInfo(m_bin_folder)
        Dim file_names As New List(Of FileInfo)

        file_names.AddRange(dir_info.GetFiles("*.bin"))

        For Each fi As FileInfo In file_names
            m_cal_files.Add(fi.FullName)
        Next

    End Sub

    Private Function CompareData(ByVal p_data1 As Byte(), ByVal p_data2 As Byte(), ByVal p_length As Int32, ByVal p_exclude_range As ConfigFile.ExcludeRangeCollection) As List(Of Integer)

        Dim return_value As New List(Of Integer)

        For i As Integer = 0 To p_length - 1
            If p_exclude_range.AddressInRange(i) Then Continue For
            If p_data1(i) <> p_data2(i) Then return_value.Add(i)
        Next

        Return return_value

    End Function

#End Region

#Region "Properties"

    Public Property CompareResults As Results

#End Region

#Region "Public Methods"

    Public Function _do_compare(ByVal p_software_name As String, ByVal p_calibration_name As String, ByVal p_calibration_binary_data As Byte()) As Results

        Dim config_file As ConfigFile
        Dim cal_file As CalibrationFile

        p_software_name = p_software_name.Trim
        config_file = m_config_files.Search(p_software_name)

        If config_file Is Nothing Then Return New Results

        p_calibration_name = p_calibration_name.Trim
        If p_calibration_name.ToUpper.EndsWith(".BIN") Then
            p_calibration_name = p_calibration_name.Remove(p_calibration_name.Length - 4, 4)
        End If

        cal_file = m_cal_files.Search(p_calibration_name)

        If cal_file Is Nothing Then
            Return New Results
        ElseIf cal_file.BinaryData.Length <> config_file.CalibrationSize Then
            Return New Results
        ElseIf p_calibration_binary_data.Length < config_file.CalibrationSize Then
            Return New Results
        End If

        Return New Results(CompareData(p_calibration_binary_data, cal_file.BinaryData, config_file.CalibrationSize, config_file.ExcludeRanges))

    End Function

    Public Sub DoCompare(ByVal p_software_name As String, ByVal p_calibration_name As String, ByVal p_calibration_binary_data As Byte())
        CompareResults = _do_compare(p_software_name, p_calibration_name, p_calibration_binary_data)
    End Sub

    Public Sub WriteCompareResults(ByVal p_pn As Int32, ByVal p_sn As Int32)
        CompareResults.Write(m_log_folder, p_pn, p_sn)
    End Sub

#End Region

    Public Class ConfigFile


        Public Sub New(ByVal p_file_name As String)
            m_file_name = p_file_name
            SoftwareName = Path.GetFileNameWithoutExtension(m_file_name)

            If Not File.Exists(m_file_name) Then Throw New ArgumentException("Could not find file: " & m_file_name)

            Try
                Text = File.ReadAllText(m_file_name)
            Catch ex As Exception
                Throw New ArgumentException("Could not read file: " & m_file_name, ex)
            End Try

            Parse()
        End Sub

        Private Sub Parse()

            Dim lines As String() = Text.Split(New String() {vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)

            If lines.Length = 0 Then Return

            Try
                CalibrationSize = Convert.ToInt32(lines(0))
            Catch ex As Exception
                Throw New Exception("Error in config file syntax in file: " & m_file_name, ex)
            End Try

            ExcludeRanges = New ExcludeRangeCollection

            For i As Integer = 1 To lines.Length - 1
                ExcludeRanges.Add(lines(i))
            Next

        End Sub

        Private m_file_name As String = ""

        Public Property SoftwareName As String = ""
        Public Property Text As String = ""
        Public Property CalibrationSize As Int32 = 0
        Public Property ExcludeRanges As ExcludeRangeCollection = New ExcludeRangeCollection

        Public Class ExcludeRange

            Public Sub New(ByVal p_start_addr As Int32, ByVal p_size As Int32)
                StartAddress = p_start_addr
                Size = p_size
            End Sub

            Public Sub New(ByVal p_text As String)
                Dim s1 As String
                Dim s2 As String

                Dim sa As String() = p_text.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)

                If sa.Length <> 2 Then Throw New ArgumentException("Bad exclude string")

                s1 = sa(0)
                s2 = sa(1)

                Try
                    If s1.ToUpper.StartsWith("&H") Then
                        StartAddress = Convert.ToInt32(s1.Remove(0, 2), 16)
                    Else
                        StartAddress = Convert.ToInt32(s1)
                    End If
                Catch ex As Exception
                    Throw New ArgumentException("could not convert start addr to integer", ex)
                End Try

                Try
                    If s2.ToUpper.StartsWith("&H") Then
                        Size = Convert.ToInt32(s2.Remove(0, 2), 16)
                    Else
                        Size = Convert.ToInt32(s2)
                    End If
                Catch ex As Exception
                    Throw New ArgumentException("could not convert size to integer", ex)
                End Try

            End Sub

            Public Property StartAddress As Int32 = -1
            Public Property Size As Int32 = 0

            Public ReadOnly Property StopAddress As Int32
                Get
                    Select Case Size
                        Case 0
                            Return -1
                        Case Else
                            Return StartAddress + Size - 1
                    End Select
                End Get
            End Property

        End Class

        Public Class ExcludeRangeCollection
            Inherits List(Of ExcludeRange)

            Public Sub New()

            End Sub

            Public Overloads Sub Add(ByVal p_start_addr As Int32, ByVal p_stop_addr As Int32)
                Dim er As New ExcludeRange(p_start_addr, p_stop_addr - p_start_addr + 1)
                MyBase.Add(er)
            End Sub

            Public Overloads Sub Add(ByVal p_text As String)
                Dim er As New ExcludeRange(p_text)
                MyBase.Add(er)
            End Sub

            Public Function AddressInRange(ByVal addr As Int32) As Boolean

                For i As Integer = 0 To Me.Count - 1

                    For j As Integer = 1 To Me(i).Size

                        If addr >= Me(i).StartAddress And addr <= Me(i).StopAddress Then
                            Return True
                        End If

                    Next

                Next

                Return False

            End Function

        End Class

    End Class

    Public Class ConfigFileCollection
        Inherits List(Of ConfigFile)

        Public Sub New()

        End Sub

        Public Overloads Sub Add(ByVal p_name As String)
            Dim cf As New ConfigFile(p_name)
            MyBase.Add(cf)
        End Sub

        Public Function Search(ByVal p_name As String) As ConfigFile

            For i As Integer = 0 To Count - 1
                If Me(i).SoftwareName = p_name Then
                    Return Item(i)
                End If
            Next

            Return Nothing

        End Function

    End Class

    Public Class CalibrationFile

        Public Sub New(ByVal p_file_name As String)
            m_file_name = p_file_name
            CalibrationName = Path.GetFileNameWithoutExtension(m_file_name)

            If Not File.Exists(m_file_name) Then Throw New ArgumentException("Could not find file: " & m_file_name)

            Try
                BinaryData = File.ReadAllBytes(m_file_name)
            Catch ex As Exception
                Throw New ArgumentException("Could not read file: " & m_file_name, ex)
            End Try

        End Sub

        Private m_file_name As String = ""

        Public Property CalibrationName As String
        Public Property BinaryData As Byte()

    End Class

    Public Class CalibrationFileCollection
        Inherits List(Of CalibrationFile)

        Public Sub New()

        End Sub

        Public Overloads Sub Add(ByVal p_name As String)
            Dim cf As New CalibrationFile(p_name)
            MyBase.Add(cf)
        End Sub

        Public Function Search(ByVal p_name As String) As CalibrationFile

            For i As Integer = 0 To Count - 1
                If Me(i).CalibrationName = p_name Then
                    Return Item(i)
                End If
            Next

            Return Nothing

        End Function

    End Class

    Public Class Results


        Public Sub New()
            Diff = New List(Of Integer)
            Checked = False
        End Sub

        Public Sub New(ByVal p_diff As List(Of Integer))
            Diff = New List(Of Integer)
            Checked = True
            Diff = p_diff
        End Sub

        Public Property Checked As Boolean = False
        Public Property Diff As List(Of Integer)
        Public ReadOnly Property Passed As Boolean
            Get
                Return Diff.Count = 0
            End Get
        End Property

        Public Sub Write(ByVal p_folder As String, ByVal p_pn As Integer, p_sn As Integer)

            If Not Checked Then Return

            Dim file_path As String = p_folder & "\" & DateTime.Now.ToString("yyyy-MM-dd") & ".xls"
            Dim result As String = ""

            If Passed Then
                result = result & "PASS"
            Else
                result = result & "FAIL - " & CStr(Diff.Count) & " bytes changed"
            End If

            File.AppendAllText(file_path, String.Format("{0}." & vbTab & "{1}" & vbTab & "{2}" & vbTab & " {3}" & vbCrLf, DateTime.Now.ToString("HH:mm:ss"), p_pn, p_sn, result))

        End Sub

    End Class

End Class
