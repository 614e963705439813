' Shared helper functions for file cleanup, bit testing, number and string formatting, point and
' color arithmetic, form placement and control lookup on Windows Forms. The functions do not
' depend on one another and can be called in any order. The only state kept between calls is the
' Random instance held by GetRandomColor.
Imports System.Management
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

Public Class Utils
    ''' <summary>
    ''' Deletes only files directly inside p_path, not subfolders. A backslash is appended first so
    ''' the prefix test compares full paths: p_path "C:\tmp" with prefix "log" matches
    ''' "C:\tmp\log1.txt". An empty prefix deletes every file. Any exception returns False, and
    ''' files deleted before the failure stay deleted.
    ''' </summary>
    Public Shared Function DeleteDirectoryFiles(ByVal p_path As String, Optional ByVal p_start_with As String = "") As Boolean
        Try
            Dim is_dir As Boolean = p_path.EndsWith("\")
            If Not is_dir Then
                p_path &= "\"
            End If

            Dim files() As String = System.IO.Directory.GetFiles(p_path)
            Dim i As Integer

            For i = 0 To files.Length - 1
                If p_start_with = "" Or files(i).StartsWith(p_path & p_start_with) Then
                    System.IO.File.Delete(files(i))
                End If
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the folder already exists or was created. A creation error is swallowed,
    ''' so the final existence check alone decides the result.
    ''' </summary>
    Public Shared Function CreateAndCheckDirectory(ByVal nome As String) As Boolean
        If System.IO.Directory.Exists(nome) Then
            Return True
        End If

        Try
            System.IO.Directory.CreateDirectory(nome)
        Catch ex As Exception
        End Try

        Return System.IO.Directory.Exists(nome)
    End Function
    ''' <summary>
    ''' True when any bit of mask is set in flag_byte. For example, &amp;H05 And &amp;H04 = 4 gives
    ''' True, and &amp;H05 And &amp;H02 = 0 gives False.
    ''' </summary>
    Public Shared Function GetFlagStatus(ByVal flag_byte As Byte, ByVal mask As Byte) As Boolean
        Dim n As Integer

        n = flag_byte And mask
        If n > 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Both separator characters split the string in the same way. Empty entries are kept, so
    ''' adjacent separators yield "" items.
    ''' </summary>
    Public Shared Function XmlSplit(ByVal s As String) As String()
        Dim separators() As Char = {Chr(XMLTREE_SEPARATOR), Chr(XMLNODE_SEPARATOR)}
        Return s.Split(separators, StringSplitOptions.None)
    End Function
    ''' <summary>
    ''' Looks for the first '.' and only then for ','. It returns the string length minus the
    ''' separator index minus 2: for "12.345", 6 - 2 - 2 = 2. The loop body returns on its first
    ''' pass if a separator exists, so strings shorter than 3 characters and strings with no
    ''' separator return 0.
    ''' </summary>
    Public Shared Function Format2DecPlaces(ByVal f As String) As Integer
        Dim i As Integer

        For i = f.Length To 3 Step -1
            Dim index As Integer = f.IndexOf(".")
            If index >= 0 Then
                Return f.Length - index - 2
            End If
            index = f.IndexOf(",")
            If index >= 0 Then
                Return f.Length - index - 2
            End If
        Next i

        Return 0
    End Function
    ''' <summary>
    ''' Euclidean distance, narrowed to Integer on return. For example, (0,0) to (3,4) gives 5.
    ''' </summary>
    Public Shared Function Distanza(ByVal p1 As Point, ByVal p2 As Point) As Integer
        Distanza = Math.Sqrt(Math.Pow(p1.X - p2.X, 2) + Math.Pow(p1.Y - p2.Y, 2))
    End Function
    ''' <summary>
    ''' A negative count falls back to the default ToString. Otherwise the "n" format adds
    ''' culture-dependent group separators, so 1234.5 with 2 gives "1,234.50" under en-US.
    ''' </summary>
    Public Shared Function Double2String(ByVal d As Double, Optional ByVal numero_decimali As Integer = -1) As String
        If numero_decimali >= 0 Then
            Return String.Format("{0:n" & numero_decimali & "}", d)
        End If
        Return d.ToString
    End Function
    ''' <summary>
    ''' Empty or unparseable input gives 0.0. Parsing follows the current culture's decimal
    ''' separator.
    ''' </summary>
    Public Shared Function String2Double(ByVal s As String) As Double
        If s = "" Then Return 0.0
        Try
            Return Double.Parse(s)
        Catch ex As Exception
        End Try

        Return 0.0
    End Function
    ''' <summary>
    ''' Two values count as equal when they render identically at 10 decimal places. Otherwise the
    ''' raw values are compared. The ByRef arguments are never modified.
    ''' </summary>
    Public Shared Function DoubleCompare(ByRef d1 As Double, ByRef d2 As Double) As Integer
        Dim format As String = "0.0000000000"

        If d1.ToString(format) = d2.ToString(format) Then Return 0
        If d1 < d2 Then Return -1
        Return 1
    End Function
    ''' <summary>
    ''' Appends LenToReach - s.Length copies of c: "ab" padded to 5 with '*' gives "ab***". If s is
    ''' already at least LenToReach long, the loop does not run and s is returned unchanged.
    ''' </summary>
    Public Shared Function AddTrailingChar(ByVal s As String, ByVal c As Char, ByVal LenToReach As Integer) As String
        Dim i As Integer
        Dim tot As Integer

        AddTrailingChar = s
        tot = LenToReach - s.Length - 1
        For i = 0 To tot
            AddTrailingChar &= c
        Next i
    End Function
    ''' <summary>
    ''' Same count as AddTrailingChar, but the padding goes in front: "7" padded to 3 with '0' gives
    ''' "007".
    ''' </summary>
    Public Shared Function AddStartingChar(ByVal s As String, ByVal c As Char, ByVal LenToReach As Integer) As String
        Dim i As Integer
        Dim tot As Integer

        AddStartingChar = ""
        tot = LenToReach - s.Length - 1
        For i = 0 To tot
            AddStartingChar &= c
        Next i

        AddStartingChar &= s
    End Function
    ''' <summary>
    ''' Checks only the right and bottom edges against the primary screen's working-area width and
    ''' height. A form that sticks out left or above is not moved.
    ''' </summary>
    Public Shared Sub CorrectFormLocationToEnsureFullVisibility(ByRef f As Form)
        Dim screen_res_w As Integer
        Dim screen_res_h As Integer

        screen_res_w = Screen.PrimaryScreen.WorkingArea.Width
        screen_res_h = Screen.PrimaryScreen.WorkingArea.Height
        If f.Left + f.Width > screen_res_w Then
            f.Left = screen_res_w - f.Width
        End If
        If f.Top + f.Height > screen_res_h Then
            f.Top = screen_res_h - f.Height
        End If
    End Sub
    ''' <summary>
    ''' Euclidean distance in RGB space with alpha ignored. The result ranges from 0 to about 441.67
    ''' for black versus white.
    ''' </summary>
    Public Shared Function ColorDistance(ByVal c1 As Color, ByVal c2 As Color) As Double
        Dim Rs As Double = Math.Pow(Convert.ToDouble(c1.R) - Convert.ToDouble(c2.R), 2)
        Dim Gs As Double = Math.Pow(Convert.ToDouble(c1.G) - Convert.ToDouble(c2.G), 2)
        Dim Bs As Double = Math.Pow(Convert.ToDouble(c1.B) - Convert.ToDouble(c2.B), 2)
        Dim SQRT As Double = Math.Sqrt(Rs + Gs + Bs)
        Return SQRT
    End Function
    Public Shared Function GetRandomColor() As Color
        ' Static keeps one Random across calls, so calls in quick succession do not repeat the
        ' same seed and colors. Next's upper bound is exclusive, so each channel is 0 to 185.
        Static r As New Random()
        Return Color.FromArgb(r.Next(0, 186), r.Next(0, 186), r.Next(0, 186))
    End Function
    ''' <summary>
    ''' Depth-first recursive search by Name through nested Controls. container is late-bound
    ''' Object, so any type with a Controls collection is accepted.
    ''' </summary>
    Public Shared Function ControlExists(ByRef container As Object, ByVal name As String) As Boolean
        Dim i As Object

        For i = 0 To container.Controls.Count - 1
            Dim ctrl As Control
            ctrl = CType(container.Controls(i), Control)
            If ctrl.Name = name Then
                Return True
            End If
            If ctrl.Controls.Count > 0 And ControlExists(ctrl, name) Then
                Return True
            End If
        Next i

        Return False
    End Function
    ''' <summary>
    ''' Controls.Find with searchAllChildren True searches every nesting level and takes the first
    ''' match. On a miss, control_found is left unchanged and False is returned.
    ''' </summary>
    Public Shared Function FindControlByName(ByRef container As Object, ByVal name As String, ByRef control_found As Control) As Boolean
        Dim fun_results As Object

        fun_results = container.Controls.Find(name, True)
        If fun_results.Length = 0 Then
            Return False
        End If
        control_found = fun_results(0)

        Return True
    End Function
    ''' <summary>
    ''' Searches only direct children of container.
    ''' </summary>
    Public Shared Function FindControlByName1level(ByRef container As Control, ByVal name As String, ByRef control_found As Control) As Boolean
        Dim fun_results() As Control

        fun_results = container.Controls.Find(name, False)
        If fun_results.Length = 0 Then Return False
        control_found = fun_results(0)

        Return True
    End Function
End Class
