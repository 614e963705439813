Imports System.IO.Ports

''' <summary>
''' Controllo Comunicazione con porta RS232 (porta COM e USB Serial)
''' </summary>
Public Class SerialPortEx
    Inherits SerialPort
    ''' <summary>Evento -- Fired when 1 byte is received</summary>
    ''' <param name="r1"></param>
    Public Event ByteReceived(ByVal r1 As Byte)
    ''' <summary>Evento -- Fired on receive of complete data</summary>
    ''' <param name="r1"></param>
    Public Event ByteCollectionReceived(ByVal r1 As List(Of Byte))


#Region " Constructor and Destructors "

    ''' <summary>
    ''' Defaults are 8 data bits, no parity, one stop bit, and a 100 ms write timeout.
    ''' </summary>
    Public Sub New(Optional use_data_received_event As Boolean = True)
        'Load Default Values
        WriteTimeout = 100
        DataBits = 8
        Parity = IO.Ports.Parity.None
        StopBits = IO.Ports.StopBits.One
        WriteBufferSize = 4096
        Me._use_data_received_event = use_data_received_event
        If Me._use_data_received_event Then
            ' Without this handler neither ByteReceived nor ByteCollectionReceived is ever raised.
            AddHandler Me.DataReceived, AddressOf Me.ReadRs232
        End If
    End Sub
    
#End Region
#Region " Public Methods "


    Public Overloads Sub Open()
        ' Errors are swallowed, so callers must check IsOpen afterwards.
        Try

            MyBase.Open()
            ' The stream's finalizer is suppressed while the port is in use. Dispose re-registers
            ' it.
            GC.SuppressFinalize(BaseStream)
        Catch ex As Exception
            'Nothing
        End Try
    End Sub


    Public Overloads Sub Close()
        If Me.IsOpen Then
            Try
                MyBase.Close()
            Catch ex As Exception
                'Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' This does not disposes the object, this only
    ''' tidies up allocated resources
    ''' </summary>
    Public Overloads Sub Dispose()
        ' Passing False skips disposing the Container.
        If Me.IsOpen Then
            BaseStream.Close()
        End If
        Me.Dispose(False)
    End Sub
#End Region

#Region " Overridden Methods "

    ''' <summary>Providing our own DISPOSE</summary>
    ''' <param name="disposing"></param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing And Not Me.Container Is Nothing Then
            Me.Container.Dispose()
        End If

        Try
            GC.ReRegisterForFinalize(BaseStream)
        Catch ex As Exception
            'Nothing
        End Try
        MyBase.Dispose(disposing)
    End Sub


#End Region

#Region " Private Variables "
    Private _use_data_received_event As Boolean = True
#End Region

#Region " Private Methods "

    Private Sub ReadRs232(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
        Dim b As Byte
        Dim res As New List(Of Byte)
        Try
            'There is separate thread for this event
            While Me.BytesToRead > 0
                b = CByte(Me.ReadByte)
                res.Add(b)
                RaiseEvent ByteReceived(b)
            End While
            ' The list holds only the bytes available during this call, not a framed message.
            RaiseEvent ByteCollectionReceived(res)
        Catch ex As Exception
            ' On an error, bytes already read are dropped without raising ByteCollectionReceived.
            Exit Sub
        End Try
    End Sub

#End Region

End Class
