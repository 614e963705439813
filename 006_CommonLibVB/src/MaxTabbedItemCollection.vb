''' <summary>The items of a MaxTabbedPanelBase; each item added gets the panel as its Owner.</summary>
Public Class MaxTabbedItemCollection
    Inherits System.Collections.ObjectModel.Collection(Of MaxTabbedItem)

    Private ReadOnly _owner As MaxTabbedPanelBase

    Public Sub New(ByVal owner As MaxTabbedPanelBase)
        _owner = owner
    End Sub

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As MaxTabbedItem)
        item.Owner = _owner
        MyBase.InsertItem(index, item)
    End Sub

    ''' <summary>Removes the first item with the key; an unknown key is ignored.</summary>
    Public Shadows Sub Remove(ByVal key As String)
        For i As Integer = 0 To Count - 1
            If Items(i).Key = key Then
                RemoveAt(i)
                Exit Sub
            End If
        Next
    End Sub
End Class
