Imports max_Comm.ROBO.Var

Namespace ROBO
''' <summary>
''' Types of the robot link that StatusTreeView uses. RoboStatus is the robot's state, shown as a
''' tree of StatusTreeNode sections built from the ROBO.Var values.
''' </summary>
Public Module Exchanger

    Public Class RoboStatus
        ''' <summary>
        ''' Section titles. Shared and writable like ErrorCodes.ErrorCodesTitle; StatusTreeView opens
        ''' the sections by these labels.
        ''' </summary>
        Public Shared RoboState As String = "Robo State"
        Public Shared OperatingMode As String = "Operating Mode"
        Public Shared RunningProgram As String = "Running Program"
        Public Shared ActivePlate As String = "Active Plate"

        Public State As String = ""
        Public Position As New Coord
        Public Mode As String = ""
        Public Program As String = ""
        Public PlateCenter As New CenterCoord
        Public Errors As New ErrorCodes
        Public MaxVelocities As New MaxProfileVelocities
        Public MaxAccelerations As New MaxAccelerations
        Public TransferSpeeds As New TransferSpeeds
        Public Memory As New MemoryInfo

        ''' <summary>
        ''' One root node per section: state with the current position, mode, program, plate centre,
        ''' error codes, then the motion limits and the memory info.
        ''' </summary>
        Public Function ToTreeNodes() As StatusTreeNodes
            Dim nodes As New StatusTreeNodes
            Dim n As New StatusTreeNode(RoboState, Me.State)
            n.Children.Add(Me.Position.ToTreeNode("Position"))
            nodes.Add(n)
            nodes.Add(New StatusTreeNode(OperatingMode, Me.Mode))
            nodes.Add(New StatusTreeNode(RunningProgram, Me.Program))
            nodes.Add(Me.PlateCenter.ToTreeNode(ActivePlate))
            nodes.Add(Me.Errors.ToTreeNode)
            nodes.Add(Me.MaxVelocities.ToTreeNode)
            nodes.Add(Me.MaxAccelerations.ToTreeNode)
            nodes.Add(Me.TransferSpeeds.ToTreeNode)
            nodes.Add(Me.Memory.ToTreeNode)
            Return nodes
        End Function
    End Class

End Module
End Namespace
