Imports System.Drawing

Namespace ROBO.Var
''' <summary>
''' Coordinata di posizione
''' </summary>
Public Class AxisPosCenter
    Implements ICloneable

    Public Value As Single


    Private Const FixedPointScale As Single = 10000.0F

    ''' <summary>
    ''' Crea oggetto posizione vuoto (Value = NaN)
    ''' </summary>
    Public Sub New()
        ' NaN marks the value as unset. CenterCoord.HasNaN relies on it.
        Me.Value = Single.NaN
    End Sub
    Public Sub New(p_value As Single)
        Me.Value = p_value
    End Sub


    ''' <summary>
    ''' Conversione stringa
    ''' </summary>
    Public Overrides Function ToString() As String
        ' The "." in the format is the current culture's decimal separator, so under Italian
        ' culture 12.5 prints as 12,5000mm. NaN prints as the culture's NaN symbol followed by mm.
        Return Me.Value.ToString("0.0000") & "mm"
    End Function
    ''' <summary>
    ''' Conversione stringa troncata
    ''' </summary>
    Public Function ToString_1dec() As String
        ' The format rounds to one decimal rather than cutting off digits, so 12.36 shows as
        ' 12.4mm.
        Return Me.Value.ToString("0.0") & "mm"
    End Function


    ''' <summary>
    ''' Conversione valore quota mm double in int 32 bit Robostar con i 4 decimali
    ''' </summary>
    ''' <returns>valore int</returns>
    Public Function ToRoboCoord() As Integer
        ' CLng rounds to the nearest whole number, with halves going to the even neighbour. For
        ' example, 12.34567 mm × 10000 = 123456.7, which becomes 123457, and -5 mm becomes -50000.
        ' Unlike AxisPos, this keeps the sign.
        Dim robo_fixed As Long = CLng(Me.Value * AxisPosCenter.FixedPointScale)
        ' Clamps to the signed 32-bit range so CInt below cannot overflow. For example, 300000 mm
        ' × 10000 = 3,000,000,000, which is sent as 2147483647.
        If robo_fixed > Int32.MaxValue Then
            robo_fixed = Int32.MaxValue
        ElseIf robo_fixed < Int32.MinValue Then
            robo_fixed = Int32.MinValue
        End If
        Return CInt(robo_fixed)
    End Function
    ''' <summary>
    ''' Conversione quota double in byte array robostar 32 bit
    ''' nell'endian usato da robostar
    ''' </summary>
    Public Function ToRoboCoordByteArray() As Byte()
        ' Uses the same False flag as the readers in this file. Changing it here alone would make
        ' written and read values disagree on byte order.
        Return CommonLib.BitEndianConverter.GetBytes(Me.ToRoboCoord(), False)
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New AxisPosCenter(Me.Value)
    End Function

    ''' <summary>
    ''' Ritorna true o false se è uguale a 0
    ''' </summary>
    Public Function IsZero() As Boolean
        If Math.Abs(Me.Value) < 0.001F Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
''' <summary>
''' defines an X/Y/Z coordinate.
''' </summary>
Public Class CenterCoord
    Implements ICloneable

    Public X As New AxisPosCenter
    Public Y As New AxisPosCenter
    Public Z As New AxisPosCenter


    ''' <summary>
    ''' Crea oggetto  vuoto (Value = NaN)
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.X = New AxisPosCenter()
        Me.Y = New AxisPosCenter()
        Me.Z = New AxisPosCenter()

    End Sub
    Public Sub New(p_x As Single, p_y As Single, p_z As Single)
        MyBase.New
        Me.X = New AxisPosCenter(p_x)
        Me.Y = New AxisPosCenter(p_y)
        Me.Z = New AxisPosCenter(p_z)
    End Sub
    Public Sub New(p As PointF, p_z As Single)
        MyBase.New
        Me.X = New AxisPosCenter(p.X)
        Me.Y = New AxisPosCenter(p.Y)
        Me.Z = New AxisPosCenter(p_z)
    End Sub

    ''' <summary>
    '''  check if the coordinate has a NaN value in either of its members.
    ''' </summary>
    ''' <returns>true if there is a NaN value, false otherwise</returns>
    Public Function HasNaN() As Boolean

        ' Single.IsNaN is needed because NaN compares unequal to everything, itself included, so
        ' an equality test would never find it. NaN marks an axis that was never set by the
        ' parameterless constructor.
        If Single.IsNaN(Me.X.Value) Then
            Return True
        ElseIf Single.IsNaN(Me.Y.Value) Then
            Return True
        ElseIf Single.IsNaN(Me.Z.Value) Then
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Conversione Treenode
    ''' </summary>
    Public Function ToTreeNode(title As String) As max_Comm.ROBO.StatusTreeNode
        Dim node As New ROBO.StatusTreeNode(title, "")
        node.Children.Add(New ROBO.StatusTreeNode("X", Me.X.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("Y", Me.Y.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("Z", Me.Z.ToString))
        Return node
    End Function

    ''' <summary>
    ''' Aggiornamento layer completo Treenode
    ''' </summary>
    Public Sub UpdateTreeNode(item As ROBO.StatusTreeNode)
        ' Children are matched by index, not label, so the order X, Y, Z must match ToTreeNode. A
        ' node with fewer than three children makes the List indexer throw.
        item.Children(0).Value = Me.X.ToString
        item.Children(1).Value = Me.Y.ToString
        item.Children(2).Value = Me.Z.ToString


    End Sub

    ''' <summary>
    ''' Conversione da coordinate cartesiane del Robo (int32) a array di byte
    ''' </summary>
    Public Function ToByteArray() As Byte()

        Dim b As New List(Of Byte)
        ' X, Y and Z are appended in this order, one 32-bit value each, so the array holds X first
        ' and Z last.
        b.AddRange(Me.X.ToRoboCoordByteArray)
        b.AddRange(Me.Y.ToRoboCoordByteArray)
        b.AddRange(Me.Z.ToRoboCoordByteArray)
        Return b.ToArray

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Copies the three values into new AxisPosCenter objects, so the clone does not share axis
        ' objects with the source.
        Return New CenterCoord(Me.X.Value, Me.Y.Value, Me.Z.Value)

    End Function
End Class

Public Class MaxProfileVelocity
    Implements ICloneable
    Public Value As Single

    Private Const FixedPointScale As Single = 10.0F

    ''' <summary>
    ''' Crea oggetto velocità vuoto (Value = NaN)
    ''' </summary>
    Public Sub New()
        Me.Value = Single.NaN
    End Sub
    Public Sub New(p_value As Single)
        Me.Value = p_value
    End Sub
    ''' <summary>
    ''' Costruttore fa la conversione dai valori robo
    ''' </summary>
    ''' <param name="pos">posizione del valore nei byte</param>
    Public Sub New(b() As Byte, pos As Byte)
        ' The stored integer carries one decimal, so a raw 125 reads back as 12.5.
        Me.Value = CommonLib.MyBuffer.GetULong(b, pos, False) / MaxProfileVelocity.FixedPointScale
    End Sub


    ''' <summary>
    ''' Conversione stringa
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Value.ToString("0.0") & "°/s"
    End Function

    ''' <summary>
    ''' Conversione valore in uint 32 bit Robostar con 1 decimale
    ''' </summary>
    ''' <returns>valore int</returns>
    Public Function ToRoboSpeed() As UInteger
        ' One decimal of fixed point: 12.5 × 10 = 125. CUInt rounds halves to even, so 0.25 × 10 =
        ' 2.5 becomes 2.
        Return CUInt(Me.Value * MaxProfileVelocity.FixedPointScale)
    End Function
    ''' <summary>
    ''' Conversione quota single in byte array robostar 32 bit
    ''' nell'endian usato da robostar
    ''' </summary>
    Public Function ToRoboSpeedByteArray() As Byte()
        Return CommonLib.BitEndianConverter.GetBytes(Me.ToRoboSpeed(), False)
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New MaxProfileVelocity(Me.Value)
    End Function


End Class

Public Class MaxAcceleration
    Implements ICloneable
    Public Value As Single

    Private Const FixedPointScale As Single = 10.0F

    ''' <summary>
    ''' Crea oggetto velocità vuoto (Value = NaN)
    ''' </summary>
    Public Sub New()
        Me.Value = Single.NaN
    End Sub
    Public Sub New(p_value As Single)
        Me.Value = p_value
    End Sub
    ''' <summary>
    ''' Costruttore fa la conversione dai valori robo
    ''' </summary>
    Public Sub New(b() As Byte, pos As Byte)
        ' A raw value of 37 reads back as 3.7.
        Me.Value = CommonLib.MyBuffer.GetULong(b, pos, False) / MaxAcceleration.FixedPointScale
    End Sub


    ''' <summary>
    ''' Conversione stringa
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Value.ToString("0.0") & "°/s"
    End Function

    ''' <summary>
    ''' Conversione valore in uint 32 bit Robostar con 1 decimale
    ''' </summary>
    ''' <returns>valore int</returns>
    Public Function ToRoboSpeed() As UInteger
        ' Scaled by 10 like the speeds: 3.7 becomes 37.
        Return CUInt(Me.Value * MaxAcceleration.FixedPointScale)
    End Function
    ''' <summary>
    ''' Conversione quota single in byte array robostar 32 bit
    ''' nell'endian usato da robostar
    ''' </summary>
    Public Function ToRoboSpeedByteArray() As Byte()
        Return CommonLib.BitEndianConverter.GetBytes(Me.ToRoboSpeed(), False)
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New MaxAcceleration(Me.Value)
    End Function
End Class

Public Class TransferSpeed
    Implements ICloneable
    Public Value As Single

    Private Const FixedPointScale As Single = 10.0F

    ''' <summary>
    ''' Crea oggetto velocità vuoto (Value = NaN)
    ''' </summary>
    Public Sub New()
        Me.Value = Single.NaN
    End Sub
    Public Sub New(p_value As Single)
        Me.Value = p_value
    End Sub
    ''' <summary>
    ''' Costruttore fa la conversione dai valori robo
    ''' </summary>
    Public Sub New(b() As Byte, pos As Byte)
        ' A raw value of 1000 reads back as 100.0.
        Me.Value = CommonLib.MyBuffer.GetULong(b, pos, False) / TransferSpeed.FixedPointScale
    End Sub


    ''' <summary>
    ''' Conversione stringa
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Value.ToString("0.0") & "°/s"
    End Function

    ''' <summary>
    ''' Conversione valore in uint 32 bit Robostar con 1 decimale
    ''' </summary>
    ''' <returns>valore int</returns>
    Public Function ToRoboSpeed() As UInteger
        ' Scaled by 10: 100.0 becomes 1000.
        Return CUInt(Me.Value * TransferSpeed.FixedPointScale)
    End Function
    ''' <summary>
    ''' Conversione quota single in byte array robostar 32 bit
    ''' nell'endian usato da robostar
    ''' </summary>
    Public Function ToRoboSpeedByteArray() As Byte()
        Return CommonLib.BitEndianConverter.GetBytes(Me.ToRoboSpeed(), False)
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New TransferSpeed(Me.Value)
    End Function

End Class


Public Class MaxProfileVelocities
    Implements ICloneable
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public X As New MaxProfileVelocity
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public Y As New MaxProfileVelocity
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public Z As New MaxProfileVelocity
    ''' <summary>
    ''' Valori robo del sistema polare
    ''' </summary>
    Public R As New MaxProfileVelocity

    ''' <summary>
    ''' Crea oggetto Velocità coordinata FORMATO ROBO (INT32 Bit) 
    ''' </summary>
    ''' <param name="b">byte array da cui costruire oggetto</param>
    Public Sub New(b() As Byte)
        MyBase.New
        Me.X = New MaxProfileVelocity(b, 0)
        Me.Y = New MaxProfileVelocity(b, 4)
        Me.Z = New MaxProfileVelocity(b, 8)
        Me.R = New MaxProfileVelocity(b, 12)
    End Sub
    ''' <summary>
    ''' costruttore base 
    ''' </summary>
    Public Sub New()
        Me.X = New MaxProfileVelocity()
        Me.Y = New MaxProfileVelocity()
        Me.Z = New MaxProfileVelocity()
        Me.R = New MaxProfileVelocity()

    End Sub
    Public Sub New(p_x As Single, p_y As Single, p_z As Single, p_r As Single)
        MyBase.New
        Me.X = New MaxProfileVelocity(p_x)
        Me.Y = New MaxProfileVelocity(p_y)
        Me.Z = New MaxProfileVelocity(p_z)
        Me.R = New MaxProfileVelocity(p_r)
    End Sub

    ''' <summary>
    ''' Conversione Treenode
    ''' </summary>
    Public Function ToTreeNode() As ROBO.StatusTreeNode
        Dim node As New ROBO.StatusTreeNode("V-MAX", "")
        node.Children.Add(New ROBO.StatusTreeNode("X", Me.X.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("Y", Me.Y.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("Z", Me.Z.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("R", Me.R.ToString))
        Return node
    End Function

    ''' <summary>
    ''' Aggiornamento layer completo Treenode
    ''' </summary>
    Public Sub UpdateTreeNode(item As ROBO.StatusTreeNode)

        ' Relies on the X, Y, Z, R order created by ToTreeNode. The node needs at least four
        ' children.
        item.Children(0).Value = Me.X.ToString
        item.Children(1).Value = Me.Y.ToString
        item.Children(2).Value = Me.Z.ToString
        item.Children(3).Value = Me.R.ToString


    End Sub
    ''' <summary>
    ''' Conversione da valori cartesiani e polari del Robo a array di byte
    ''' </summary>
    Public Function ToByteArray() As Byte()

        Dim b As New List(Of Byte)
        ' Order X, Y, Z, R, one 32-bit value each.
        b.AddRange(Me.X.ToRoboSpeedByteArray)
        b.AddRange(Me.Y.ToRoboSpeedByteArray)
        b.AddRange(Me.Z.ToRoboSpeedByteArray)
        b.AddRange(Me.R.ToRoboSpeedByteArray)
        Return b.ToArray

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New MaxProfileVelocities(Me.X.Value, Me.Y.Value, Me.Z.Value, Me.R.Value)

    End Function

End Class

Public Class MaxAccelerations
    Implements ICloneable
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public X As New MaxAcceleration
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public Y As New MaxAcceleration
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public Z As New MaxAcceleration
    ''' <summary>
    ''' Valori robo del sistema polare
    ''' </summary>
    Public R As New MaxAcceleration

    ''' <summary>
    ''' Crea oggetto Velocità coordinata FORMATO ROBO (INT32 Bit) 
    ''' </summary>
    ''' <param name="b">byte array da cui costruire oggetto</param>
    Public Sub New(b() As Byte)
        MyBase.New
        Me.X = New MaxAcceleration(b, 0)
        Me.Y = New MaxAcceleration(b, 4)
        Me.Z = New MaxAcceleration(b, 8)
        Me.R = New MaxAcceleration(b, 12)

    End Sub
    ''' <summary>
    ''' costruttore base 
    ''' </summary>
    Public Sub New()
        Me.X = New MaxAcceleration()
        Me.Y = New MaxAcceleration()
        Me.Z = New MaxAcceleration()
        Me.R = New MaxAcceleration()
    End Sub
    Public Sub New(p_x As Single, p_y As Single, p_z As Single, p_r As Single)
        MyBase.New
        Me.X = New MaxAcceleration(p_x)
        Me.Y = New MaxAcceleration(p_y)
        Me.Z = New MaxAcceleration(p_z)
        Me.R = New MaxAcceleration(p_r)
    End Sub

    ''' <summary>
    ''' Conversione Treenode
    ''' </summary>
    Public Function ToTreeNode() As ROBO.StatusTreeNode
        Dim node As New ROBO.StatusTreeNode("APT-ACC.", "")
        node.Children.Add(New ROBO.StatusTreeNode("X", Me.X.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("Y", Me.Y.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("Z", Me.Z.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("R", Me.R.ToString))
        Return node
    End Function


    ''' <summary>
    ''' Aggiornamento layer completo Treenode
    ''' </summary>
    Public Sub UpdateTreeNode(item As ROBO.StatusTreeNode)
        ' Same positional contract as ToTreeNode: X, Y, Z, R at indexes 0 to 3.
        item.Children(0).Value = Me.X.ToString
        item.Children(1).Value = Me.Y.ToString
        item.Children(2).Value = Me.Z.ToString
        item.Children(3).Value = Me.R.ToString


    End Sub

    ''' <summary>
    ''' Conversione da valori cartesiani e polari del Robo a array di byte
    ''' </summary>
    Public Function ToByteArray() As Byte()
        Dim b As New List(Of Byte)
        b.AddRange(Me.X.ToRoboSpeedByteArray)
        b.AddRange(Me.Y.ToRoboSpeedByteArray)
        b.AddRange(Me.Z.ToRoboSpeedByteArray)
        b.AddRange(Me.R.ToRoboSpeedByteArray)
        Return b.ToArray

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New MaxAccelerations(Me.X.Value, Me.Y.Value, Me.Z.Value, Me.R.Value)
    End Function

End Class


Public Class TransferSpeeds
    Implements ICloneable
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public X As New TransferSpeed
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public Y As New TransferSpeed
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public Z As New TransferSpeed
    ''' <summary>
    ''' Valori robo del sistema polare
    ''' </summary>
    Public R As New TransferSpeed

    ''' <summary>
    ''' Crea oggetto Velocità coordinata FORMATO ROBO (INT32 Bit) 
    ''' </summary>
    ''' <param name="b">byte array da cui costruire oggetto</param>
    Public Sub New(b() As Byte)
        MyBase.New
        Me.X = New TransferSpeed(b, 0)
        Me.Y = New TransferSpeed(b, 4)
        Me.Z = New TransferSpeed(b, 8)
        Me.R = New TransferSpeed(b, 12)
    End Sub
    ''' <summary>
    ''' costruttore base 
    ''' </summary>
    Public Sub New()
        Me.X = New TransferSpeed()
        Me.Y = New TransferSpeed()
        Me.Z = New TransferSpeed()
        Me.R = New TransferSpeed()
    End Sub
    Public Sub New(p_x As Single, p_y As Single, p_z As Single, p_r As Single)
        MyBase.New
        Me.X = New TransferSpeed(p_x)
        Me.Y = New TransferSpeed(p_y)
        Me.Z = New TransferSpeed(p_z)
        Me.R = New TransferSpeed(p_r)
    End Sub

    ''' <summary>
    ''' Conversione Treenode
    ''' </summary>
    Public Function ToTreeNode() As ROBO.StatusTreeNode
        Dim node As New ROBO.StatusTreeNode("APT-VS", "")
        node.Children.Add(New ROBO.StatusTreeNode("X", Me.X.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("Y", Me.Y.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("Z", Me.Z.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("R", Me.R.ToString))
        Return node
    End Function

    ''' <summary>
    ''' Aggiornamento layer completo Treenode
    ''' </summary>
    Public Sub UpdateTreeNode(item As ROBO.StatusTreeNode)

        ' Positional update; the node must have been built by ToTreeNode of this class.
        item.Children(0).Value = Me.X.ToString
        item.Children(1).Value = Me.Y.ToString
        item.Children(2).Value = Me.Z.ToString
        item.Children(3).Value = Me.R.ToString


    End Sub
    ''' <summary>
    ''' Conversione da valori cartesiani e polari del Robo a array di byte
    ''' </summary>
    Public Function ToByteArray() As Byte()
        Dim b As New List(Of Byte)
        b.AddRange(Me.X.ToRoboSpeedByteArray)
        b.AddRange(Me.Y.ToRoboSpeedByteArray)
        b.AddRange(Me.Z.ToRoboSpeedByteArray)
        b.AddRange(Me.R.ToRoboSpeedByteArray)
        Return b.ToArray

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New TransferSpeeds(Me.X.Value, Me.Y.Value, Me.Z.Value, Me.R.Value)
    End Function
End Class

''' <summary>
''' parametri memoria robostar
''' </summary>
Public Class MemoryInfo
    ''' <summary>
    ''' Num pagine
    ''' </summary>
    Public NumPages As UInt16 = 0
    ''' <summary>
    ''' Dimensione singola pagina
    ''' </summary>
    Public PageSize As UInt16 = 0

    ''' <summary>
    ''' Both fields stay 0 until filled from a response packet.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Costruttore da pacchetto di risposta
    ''' </summary>
    Public Sub New(b() As Byte)
        ' Bytes 0 to 1 hold the page count and bytes 4 to 5 the page size. Bytes 2 to 3 are not
        ' read.
        Me.NumPages = CommonLib.MyBuffer.GetUWord(b, 0, False)
        Me.PageSize = CommonLib.MyBuffer.GetUWord(b, 4, False)
    End Sub

    ''' <summary>
    ''' Conversione Treenode
    ''' </summary>
    Public Function ToTreeNode() As ROBO.StatusTreeNode
        Dim node As New ROBO.StatusTreeNode("Memory Info", "")
        node.Children.Add(New ROBO.StatusTreeNode("Num.Pages", Me.NumPages.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("Page Size", Me.PageSize.ToString))
        Return node
    End Function

    ''' <summary>
    ''' Aggiornamento layer completo Treenode
    ''' </summary>
    Public Sub UpdateTreeNode(item As ROBO.StatusTreeNode)
        ' NumPages at index 0 and PageSize at index 1, in the same order ToTreeNode adds them.
        item.Children(0).Value = Me.NumPages.ToString
        item.Children(1).Value = Me.PageSize.ToString
    End Sub
End Class

Public Class ErrorCodes
    Inherits List(Of max_Comm.ROBO.Var.ErrorCode)

    ''' <summary>
    ''' Shared and writable; a change renames the root node of every ErrorCodes tree built
    ''' afterwards.
    ''' </summary>
    Public Shared ErrorCodesTitle As String = "Error Codes"

    Public Sub New()
        MyBase.New
        ' Exactly three entries are created because ToTreeNode and UpdateTreeNode read items 0, 1
        ' and 2 directly. Removing one makes both throw. Item 2 is shown as "Last Err".
        Me.Add(New ErrorCode())
        Me.Add(New ErrorCode())
        Me.Add(New ErrorCode())

    End Sub
    ''' <summary>
    ''' Conversione Treenode
    ''' </summary>
    Public Function ToTreeNode() As ROBO.StatusTreeNode
        Dim node As New ROBO.StatusTreeNode(Var.ErrorCodes.ErrorCodesTitle, "")
        ' This shows the raw decimal number, for example 255. UpdateTreeNode later replaces it
        ' with the ErrorCode text for the same value.
        node.Children.Add(New max_Comm.ROBO.StatusTreeNode("Err 1", Me.Item(0).Value.ToString))
        node.Children.Add(New max_Comm.ROBO.StatusTreeNode("Err 2", Me.Item(1).Value.ToString))
        node.Children.Add(New max_Comm.ROBO.StatusTreeNode("Last Err", Me.Item(2).Value.ToString))
        Return node
    End Function


    ''' <summary>
    ''' Aggiornamento layer completo Treenode
    ''' </summary>
    Public Sub UpdateTreeNode(item As ROBO.StatusTreeNode)

        ' Every child is indexed by position. The node must come from ToTreeNode, or at least have
        ' three children, or the List indexer throws. This writes ErrorCode.ToString, so 0 shows
        ' as "None" and 255 as 0x000000FF.
        item.Children(0).Value = Me.Item(0).ToString
        item.Children(1).Value = Me.Item(1).ToString
        item.Children(2).Value = Me.Item(2).ToString

    End Sub

End Class

Public Class ErrorCode
    Public Value As UInt32 = 0
    ''' <summary>
    ''' This is Shared and writable, so changing it alters the text for every ErrorCode.
    ''' </summary>
    Public Shared ErrorCodeStringNoError As String = "None"

    Public Sub New()
        MyBase.New
    End Sub
    Public Sub New(b() As Byte)
        ' Reads only the first 32-bit value of the buffer. Without a buffer, Value stays 0, which
        ' displays as "None".
        Me.Value = CommonLib.MyBuffer.GetULong(b, 0, False)
    End Sub
    Public Overrides Function ToString() As String

        ' Zero means no error and shows the shared "None" text. Other values show as eight hex
        ' digits, so 255 becomes 0x000000FF.
        If Me.Value = 0 Then
            Return ErrorCodeStringNoError
        Else
            Return "0x" & Me.Value.ToString("X8")
        End If
    End Function
End Class

Public Class Coord
    Implements ICloneable
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public X As New AxisPos
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public Y As New AxisPos
    ''' <summary>
    ''' Valori robo del sistema cartesiano
    ''' </summary>
    Public Z As New AxisPos
    ''' <summary>
    ''' Valori robo del sistema polare
    ''' </summary>
    Public R As New AxisPos


    ''' <summary>
    ''' Uses X and Y as width and height. Z and R are ignored.
    ''' </summary>
    Public Function GetPlaneSize() As SizeF
        Return New SizeF(Me.X.Value, Me.Y.Value)
    End Function

    Public Function GetPlaneLocation() As PointF
        Return New PointF(Me.X.Value, Me.Y.Value)
    End Function
    ''' <summary>
    ''' Crea oggetto coordinata FORMATO ROBO (INT32 Bit) 
    ''' </summary>
    ''' <param name="b">byte array da cui costruire oggetto</param>
    Public Sub New(b() As Byte)
        MyBase.New
        Me.X = New AxisPos(b, 0)
        Me.Y = New AxisPos(b, 4)
        Me.Z = New AxisPos(b, 8)
        Me.R = New AxisPos(b, 12)
    End Sub
    ''' <summary>
    ''' costruttore base 
    ''' </summary>
    Public Sub New()
        Me.X = New AxisPos()
        Me.Y = New AxisPos()
        Me.Z = New AxisPos()
        Me.R = New AxisPos()
    End Sub
    Public Sub New(p_x As Single, p_y As Single, p_z As Single, p_r As Single)
        MyBase.New
        Me.X = New AxisPos(p_x)
        Me.Y = New AxisPos(p_y)
        Me.Z = New AxisPos(p_z)
        Me.R = New AxisPos(p_r)
    End Sub
    Public Sub New(p As PointF, p_z As Single)
        MyBase.New
        Me.X = New AxisPos(p.X)
        Me.Y = New AxisPos(p.Y)
        Me.Z = New AxisPos(p_z)
        ' R is set to 0 rather than NaN so that HasNaN does not report this coordinate as
        ' incomplete.
        Me.R = New AxisPos(0)

    End Sub
    Public Sub New(p_x As Single, p_y As Single, p_z As Single)
        MyBase.New
        Me.X = New AxisPos(p_x)
        Me.Y = New AxisPos(p_y)
        Me.Z = New AxisPos(p_z)
        ' R defaults to 0 for the same reason as in the PointF constructor.
        Me.R = New AxisPos(0)
    End Sub

    ''' <summary>
    ''' check if the axis has a NaN value in either of its members.
    ''' </summary>
    ''' <returns>true if there is a NaN value, false otherwise</returns>
    Public Function HasNaN() As Boolean

        ' R counts as well. The constructors taking a PointF or three values set R to 0, so only
        ' the parameterless constructor leaves R as NaN.
        If Single.IsNaN(Me.X.Value) Then
            Return True
        ElseIf Single.IsNaN(Me.Y.Value) Then
            Return True
        ElseIf Single.IsNaN(Me.Z.Value) Then
            Return True
        ElseIf Single.IsNaN(Me.R.Value) Then
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Conversione Treenode
    ''' </summary>
    Public Function ToTreeNode(title As String) As ROBO.StatusTreeNode
        Dim node As New ROBO.StatusTreeNode(title, "")
        node.Children.Add(New ROBO.StatusTreeNode("X", Me.X.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("Y", Me.Y.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("Z", Me.Z.ToString))
        node.Children.Add(New ROBO.StatusTreeNode("R", Me.R.ToString))
        Return node
    End Function

    ''' <summary>
    ''' Aggiornamento layer completo Treenode
    ''' </summary>
    Public Sub UpdateTreeNode(item As ROBO.StatusTreeNode)
        ' The four children are read by index in X, Y, Z, R order; labels are not checked.
        item.Children(0).Value = Me.X.ToString
        item.Children(1).Value = Me.Y.ToString
        item.Children(2).Value = Me.Z.ToString
        item.Children(3).Value = Me.R.ToString


    End Sub

    ''' <summary>
    ''' Conversione da coordinate cartesiane e polari del Robo (int32) a array di byte
    ''' </summary>
    Public Function ToByteArray() As Byte()

        Dim b As New List(Of Byte)
        ' Axes are written in X, Y, Z, R order, one 32-bit value each.
        b.AddRange(Me.X.ToRoboCoordByteArray)
        b.AddRange(Me.Y.ToRoboCoordByteArray)
        b.AddRange(Me.Z.ToRoboCoordByteArray)
        b.AddRange(Me.R.ToRoboCoordByteArray)
        Return b.ToArray

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Builds new AxisPos objects from the four values, so changing the clone leaves the
        ' original untouched.
        Return New Coord(Me.X.Value, Me.Y.Value, Me.Z.Value, Me.R.Value)
    End Function
End Class

''' <summary>
''' Coordinata di posizione
''' </summary>
Public Class AxisPos
    Implements ICloneable

    Public Value As Single


    Private Const FixedPointScale As Single = 10000.0F

    ''' <summary>
    ''' Crea oggetto posizione vuoto (Value = NaN)
    ''' </summary>
    Public Sub New()
        ' NaN marks the axis as unset so that Coord.HasNaN can detect it.
        Me.Value = Single.NaN
    End Sub
    Public Sub New(p_value As Single)
        Me.Value = p_value
    End Sub
    ''' <summary>
    ''' Costruttore fa la conversione dai valori robo (int32) in quote mm
    ''' (4 dec)
    ''' </summary>
    ''' <param name="pos">posizione del valore nei byte</param>
    Public Sub New(b() As Byte, pos As Byte)
        ' The stored integer carries four decimals, so a raw 123457 reads back as 12.3457 mm.
        Me.Value = CommonLib.MyBuffer.GetULong(b, pos, False) / Var.AxisPos.FixedPointScale
    End Sub


    ''' <summary>
    ''' Conversione stringa
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Value.ToString("0.0000") & "mm"
    End Function
    ''' <summary>
    ''' Conversione stringa troncata
    ''' </summary>
    Public Function ToString_1dec() As String
        ' Rounds to one decimal, so 12.36 shows as 12.4mm.
        Return Me.Value.ToString("0.0") & "mm"
    End Function


    ''' <summary>
    ''' Conversione valore quota mm double in uint 32 bit Robostar con i 4 decimali
    ''' </summary>
    ''' <returns>valore int</returns>
    Public Function ToRoboCoord() As UInteger
        ' Same rounding as CLng elsewhere: 0.00005 mm × 10000 = 0.5, which rounds to 0, while
        ' 0.00015 mm gives 1.5, which rounds to 2.
        Dim robo_fixed As Long = CLng(Me.Value * AxisPos.FixedPointScale)
        ' The result is unsigned. Anything below zero is sent as 0, so -5 mm goes out as 0. Values
        ' up to 429496.7295 mm fit, so 300000 mm is sent unchanged as 3,000,000,000.
        If robo_fixed > UInt32.MaxValue Then
            robo_fixed = UInt32.MaxValue
        ElseIf robo_fixed < 0 Then
            robo_fixed = 0
        End If
        Return CUInt(robo_fixed)
    End Function
    ''' <summary>
    ''' Conversione quota double in byte array robostar 32 bit
    ''' nell'endian usato da robostar
    ''' </summary>
    Public Function ToRoboCoordByteArray() As Byte()
        ' One 32-bit unsigned value per axis, using the same byte-order flag as the reading
        ' constructor.
        Return CommonLib.BitEndianConverter.GetBytes(Me.ToRoboCoord(), False)
    End Function
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New AxisPos(Me.Value)
    End Function

    ''' <summary>
    ''' Ritorna true o false se è uguale a 0
    ''' </summary>
    Public Function IsZero() As Boolean
        If Me.Value < 0.001F Then
            Return True
        Else
            Return False
        End If
    End Function
End Class

End Namespace

Namespace ROBO
<Serializable> Public Class StatusTreeNode
    Public Label As String = ""
    Public Value As String = ""

    ''' <summary>
    ''' StatusTreeNodes is also marked Serializable, so a node serializes together with all of its
    ''' children.
    ''' </summary>
    Private _children As New StatusTreeNodes

    Public Sub New(ByVal p_label As String, p_value As String)
        Label = p_label
        Value = p_value
    End Sub

    Public Sub New(ByVal p_label As String)
        Label = p_label
        Value = ""
    End Sub

    Public ReadOnly Property Children() As StatusTreeNodes
        Get
            Return Me._children
        End Get
    End Property

    Public ReadOnly Property HasChildren() As Boolean
        Get
            ' True once any child has been added; nodes created by the constructors start with
            ' none.
            Return Me.Children.Count > 0
        End Get
    End Property


End Class

<Serializable> Public Class StatusTreeNodes
    Inherits List(Of StatusTreeNode)

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Overloads only hides List.Contains when called through a StatusTreeNodes reference. Through
    ''' a List(Of StatusTreeNode) reference, the base method is used instead. Matching is by Label
    ''' only, so a node with the same label and a different Value counts as present. A Nothing item
    ''' throws here.
    ''' </summary>
    Public Overloads Function Contains(item As StatusTreeNode) As Boolean
        For Each i As StatusTreeNode In Me
            If item.Label = i.Label Then Return True
        Next
        Return False
    End Function


    ''' <summary>
    ''' Returns the first node with this label, or -1 when none matches. Duplicate labels after the
    ''' first are never found.
    ''' </summary>
    Public Overloads Function IndexOf(p_label As String) As Integer
        For i As Integer = 0 To Me.Count - 1
            If Me.Item(i).Label = p_label Then Return i
        Next
        Return -1
    End Function
End Class
End Namespace
