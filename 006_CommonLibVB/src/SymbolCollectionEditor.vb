' Designer editor for an array of clock symbols that lets items be removed one at a time but never
' creates new ones.
Imports System.ComponentModel.Design

Friend Class SymbolCollectionEditor
    Inherits ArrayEditor
    Public Sub New()
        MyBase.New(GetType(CommonLibVB.AnalogClock.Symbol()))
    End Sub

    Protected Overrides Function CanRemoveInstance(ByVal value As Object) As Boolean
        Return True
    End Function

    Protected Overrides Function CreateInstance(ByVal itemType As Type) As Object
        ' Adding an item in the editor always throws, so the list cannot grow.
        Throw New InvalidOperationException()
    End Function

    Protected Overrides Function CanSelectMultipleInstances() As Boolean
        Return False
    End Function
End Class
