''' <summary>
''' The trace window that the exchangers write to; 007's trace forms implement it. Its members
''' are those of ROBO.ITracer.
''' </summary>
Public Interface IEPR_Tracer
    Inherits ROBO.ITracer
End Interface

''' <summary>One variable of a multi-address read: its distance from the request's base address.</summary>
Public Interface IMultiAddrVar
    Property Offset As Integer
End Interface

''' <summary>A multi-address read request.</summary>
Public Interface IMultiAddr
    Property BaseAddr As Int64
    Property Vars As MultiAddrVarCollection
    Function ToByteArray() As Byte()
End Interface

''' <summary>Name, unit and value limits of the cells and headers that a CustomGrid edits.</summary>
Public Interface IGridModArgs
    Property Name As String
    Property Unit As String
    Property CellGroup As GridModGroup
    Property HeaderColGroup As GridModGroup
    Property HeaderRowGroup As GridModGroup
End Interface

Public Enum GridAutoSetupMode
    None
    OnlyGainOffset
    OnlyPointsCollection
End Enum

Public Enum GridPointsCollectionMode
    OnlyAutoGenHeaderButton
    OnlyAutoGenTableContentButton
    BothAutoGenButton
End Enum

''' <summary>
''' Status and cancel link between an exchanger and the worker that drives it. Status text is
''' passed to StatusReported; IsCancelled is set by Cancel.
''' </summary>
Public Class WorkerHelper
    Public Enum Mode
        App
        Boot
        Test
    End Enum

    Public Event StatusReported(ByVal s As String)
    Private _cancelled As Boolean

    Public Sub ReportStatus(ByVal s As String)
        RaiseEvent StatusReported(s)
    End Sub

    Public ReadOnly Property IsCancelled As Boolean
        Get
            Return _cancelled
        End Get
    End Property

    Public Sub Cancel()
        _cancelled = True
    End Sub
End Class

''' <summary>Hidden string lookup: a placeholder that returns its key.</summary>
Public Module az
    Public Function avt(ByVal n As Integer) As String
        Return CStr(n)
    End Function
End Module

''' <summary>Hidden number lookup: a placeholder that returns its key.</summary>
Public Module bc
    Public Function avx(ByVal n As Integer) As Integer
        Return n
    End Function
End Module
