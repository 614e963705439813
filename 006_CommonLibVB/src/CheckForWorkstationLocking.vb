Imports Microsoft.Win32

Public Class CheckForWorkstationLocking
  Implements IDisposable

  ''' <summary>
  ''' Subscribes to the static SystemEvents.SessionSwitch, which keeps this instance reachable until
  ''' Dispose removes the handler.
  ''' </summary>
  Public Sub Run()

    AddHandler SystemEvents.SessionSwitch,
      AddressOf SystemEvents_SessionSwitch

  End Sub

  Public Event SessionLocked()
  Public Event SessionUnlocked()

  Private Sub SystemEvents_SessionSwitch(sender As Object, e As SessionSwitchEventArgs)

    ' Only lock and unlock raise events; logon, logoff, remote and console switches are ignored.
    Select Case e.Reason

      Case SessionSwitchReason.SessionLock
        RaiseEvent SessionLocked()

      Case SessionSwitchReason.SessionUnlock
        RaiseEvent SessionUnlocked()

    End Select

  End Sub

#Region " D i s p o s e   p a t t e r n "

  Private disposedValue As Boolean = False        ' To detect redundant calls

  Protected Overridable Sub Dispose(disposing As Boolean)
    ' Guard so the handler is removed at most once.
    If Not Me.disposedValue Then

      RemoveHandler SystemEvents.SessionSwitch,
        AddressOf SystemEvents_SessionSwitch

    End If
    Me.disposedValue = True
  End Sub

#Region " I D i s p o s a b l e   S u p p o r t "
  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#End Region

End Class
