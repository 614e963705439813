''' <summary>
''' A form that holds a list of CAN ids to exclude, kept in step with the ExcludedIds collection of
''' a CCP object, and shows that object's display messages on a timer. Set_CCP links the CCP and
''' copies the ids already listed into its collection. After that, each add or remove edits the
''' collection and rebuilds the list from it. A user close only hides the form; the Close overload
''' below really closes it.
''' </summary>
Public Class CAN_Logger

    Private _ccp As CCP
    Private AllowClose As Boolean = False
    'prefixe et format hexadecimal des ids, textes de la boite de saisie
    Private Const HeaderOffset As String = "0x"
    Private Const OffsetFormat As String = "x"
    Private Const ADD_CONFIRMATION As String = "CAN id to exclude (0x.. hex or decimal)"
    Private Const ADD_DIALOG_TITLE As String = "Add Id"

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        '
        ' Add any constructor code after InitializeComponent() call.
        '

    End Sub

    Public Sub Set_CCP(ByVal ccp As CCP)
        Me._ccp = ccp
        Me._ccp.ExcludedIds.Clear()
        For Each itm As Object In ListViewIds.Items
            ' Listed ids carry the "0x" prefix, so the first two characters are removed and the
            ' rest is read as hex, for example "0x1a" gives 26.
            _ccp.ExcludedIds.Add(Convert.ToUInt16(itm.ToString.Remove(0, 2), 16))
        Next
    End Sub

    Private Sub UpdateList()
        ListViewIds.Sorted = True
        ListViewIds.Items.Clear()
        For Each itm As UInteger In _ccp.ExcludedIds
            ' Ids are shown as the prefix plus lowercase hex, for example 26 becomes "0x1a", which
            ' is the form Set_CCP and _remove_id parse back.
            ListViewIds.Items.Add(HeaderOffset & itm.ToString(OffsetFormat))
        Next
    End Sub

    Public Sub _add_id()
        ' Trimming and lowercasing let input such as " 0X1A " match the lowercase prefix.
        Dim tmp As String = InputBox(ADD_CONFIRMATION, ADD_DIALOG_TITLE, HeaderOffset).Trim.ToLower

        Select Case tmp
            ' An empty answer or the untouched default prefix leaves the list unchanged.
            Case "", HeaderOffset
                Return
        End Select

        Dim tmpid As UShort = 0
        ' Bad text, or a value above 65535 for UInt16, throws here and the add is silently
        ' dropped.
        Try
            If tmp.StartsWith(HeaderOffset) Then
                tmp = tmp.Remove(0, 2)
                tmpid = Convert.ToUInt16(tmp, 16)
            Else
                tmpid = Convert.ToUInt16(tmp)
            End If
        Catch ex As Exception
            Return
        End Try

        ' Each id is kept only once in the collection.
        For Each itm As UInteger In _ccp.ExcludedIds
            If itm = tmpid Then Return
        Next

        _ccp.ExcludedIds.Add(tmpid)
        UpdateList()
    End Sub

    Public Sub _remove_id()
        Dim tmp As Integer = ListViewIds.SelectedIndex
        Select Case tmp
            ' -1 means nothing is selected, so there is nothing to remove.
            Case -1
            Case Else
                Dim tmpid As UShort = Convert.ToUInt16(ListViewIds.SelectedItem.ToString.Remove(0, 2), 16)
                _ccp.ExcludedIds.Remove(tmpid)
                UpdateList()
        End Select
    End Sub

    Private Sub CAN_Logger_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' AllowClose is set only by the Close overload, so other closes just hide the form.
        If (AllowClose = False) Then
            Hide()
            e.Cancel = True
        End If
    End Sub

    Private Sub CAN_Logger_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub

    Private Sub CAN_Logger_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' The timer runs only while the form is visible and not paused.
        TimerRefresh.Enabled = Visible AndAlso Not CheckBoxPause.Checked
    End Sub

    Private Sub ButtonAddId_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddId.Click
        _add_id()
    End Sub

    Private Sub ButtonClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClear.Click
        ListViewCcpMessages.Items.Clear()
    End Sub

    Private Sub CheckBoxPause_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxPause.CheckedChanged
        TimerRefresh.Enabled = CBool(CheckBoxPause.Checked = False)
    End Sub

    Private Sub ListViewIds_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListViewIds.KeyUp
        If e.KeyCode = Keys.Delete Then
            _remove_id()
        End If
    End Sub

    Public Overloads Sub Close()
        AllowClose = True
        MyBase.Close()
    End Sub

    Private Sub RefresCcpMessages(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRefresh.Tick
        If Not (_ccp Is Nothing) Then
            Dim tmp As CCP.CANMsg() = _ccp.DisplayMsgList()
            Dim maxCount As Integer = 1000
            Dim first As Integer = 0
            ' With 1500 messages, first is 500, so only the newest 1000 are read.
            If tmp.Length > maxCount Then
                first = tmp.Length - maxCount
            End If
            For cou As Integer = first To tmp.Length - 1 Step +1
                ' Rows are trimmed from the bottom and new ones inserted at the top, so the newest
                ' message comes first and at most 1000 rows remain.
                While ListViewCcpMessages.Items.Count >= maxCount
                    ListViewCcpMessages.Items.RemoveAt(ListViewCcpMessages.Items.Count - 1)
                End While
                ListViewCcpMessages.Items.Insert(0, tmp(cou).ToString)
            Next cou
        End If
    End Sub
End Class
