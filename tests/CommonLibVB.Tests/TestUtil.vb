Imports System.Reflection

' WinForms under Mono must be set up from one thread at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestUtil
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>A new empty folder under the temp path.</summary>
    Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "clvb_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Reads a non-public field or property (designer controls are Friend).</summary>
    Function Member(ByVal o As Object, ByVal name As String) As Object
        Dim p = o.GetType().GetProperty(name, Flags)
        If p IsNot Nothing Then Return p.GetValue(o)
        Return o.GetType().GetField(name, Flags).GetValue(o)
    End Function

    Function Invoke(ByVal o As Object, ByVal name As String, ParamArray args As Object()) As Object
        Return o.GetType().GetMethod(name, Flags).Invoke(o, args)
    End Function

    ''' <summary>A DataGridView with one text column per name.</summary>
    Function Grid(ByVal names As String(), ByVal ParamArray rows As Object()()) As DataGridView
        Dim g As New DataGridView With {.AllowUserToAddRows = False}
        For Each n In names
            g.Columns.Add(n, n)
        Next
        For Each r In rows
            g.Rows.Add(r)
        Next
        Return g
    End Function
End Module
