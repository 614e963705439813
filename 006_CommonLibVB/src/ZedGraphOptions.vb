Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

''' <summary>
''' Serializable is required because Save and Load persist the whole object graph with
''' BinaryFormatter.
''' </summary>
<Serializable()> Public Class ZedGraphOptions
    Public Property DataSalvataggio As DateTime
    Public Property GraphVars As ZedGraphVarCollection
    Public ReadOnly Property HasGraphVars As Boolean
        Get
            ' Returns False both when the collection is Nothing and when it is empty.
            Return GraphVars IsNot Nothing AndAlso GraphVars.Count > 0
        End Get
    End Property
    Public Sub ClearGraphVars()
        GraphVars.Clear()
    End Sub
    Public Sub New()
        GraphVars = New ZedGraphVarCollection
    End Sub
    Public Shared Function Load(p_nome_file As String) As ZedGraphOptions
        ' The Finally block closes this stream even when deserialization throws, including when
        ' the binder refuses a type.
        Dim stream As Stream = File.Open(p_nome_file, FileMode.Open)
        Dim bformatter As New BinaryFormatter With {.Binder = New OptionsBinder()}

        Dim g As Object
        Try
            g = bformatter.Deserialize(stream)
        Finally
            stream.Close()
        End Try
        ' g is typed Object, so this assignment and the return rely on late binding, and the
        ' timestamp read from the file is replaced by the load time.
        g.DataSalvataggio = DateTime.Now

        Return g
    End Function
    Public Shared Sub Save(p_nome_file As String, o As ZedGraphOptions)
        o.DataSalvataggio = DateTime.Now
        o.GraphVars.RemoveDouble()
        ' Serializing into memory first means the file is written only after serialization
        ' succeeds.
        Using stream As New MemoryStream
            Dim bformatter As New BinaryFormatter
            bformatter.Serialize(stream, o)
            File.WriteAllBytes(p_nome_file, stream.ToArray())
        End Using
    End Sub
    ''' <summary>
    ''' Load builds only the types that Save writes, and names only those and their declared field
    ''' types; any other type named in the file is refused.
    ''' </summary>
    Private Class OptionsBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            ' A name that cannot be resolved gives Nothing, which is not in the list below, so it
            ' is refused too.
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName)
            If {GetType(ZedGraphOptions), GetType(ZedGraphVarCollection), GetType(ZedGraphVar), GetType(List(Of ZedGraphVar)), GetType(IList(Of ZedGraphVar)), GetType(ZedGraphVar()), GetType(Color)}.Contains(t) Then Return t
            Throw New System.Runtime.Serialization.SerializationException(typeName)
        End Function
    End Class
End Class
