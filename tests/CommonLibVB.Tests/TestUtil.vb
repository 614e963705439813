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

    ''' <summary>Runs act while a timer hands each modal window that opens to answer, once.</summary>
    Sub Answering(ByVal answer As Action(Of Form), ByVal act As Action)
        Dim seen As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso seen.Add(f)).ToList().ForEach(answer)
            t.Start()
            act()
        End Using
    End Sub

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
