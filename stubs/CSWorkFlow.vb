' Stand-in for the maker's CSWorkFlow library (message flows and their targets), which can't be had here.
Namespace CSWorkFlow

    Public Module modWorkFlow
        ''' <summary>The "no value / no filter" number.</summary>
        Public Const EMPTY_INT As Integer = -1
    End Module

    Public Class VMsgFlow
        Public Enum Flow_Status
            OpenFlow = 1
            ClosedFlow = 2
        End Enum
        Public Property FlowId As Long
        Public Property MsgId As Long
        Public Property FlowOrder As Integer
        Public Property InwardNo As String
        Public Property InwardDate As Date
        Public Property OutwardDate As Date
        Public Property FlowStatus As Flow_Status
        Public Property Remarks As String
        Public Property MsgFlowSrcClsId As Integer
        Public Property MsgFlowSrcId As Long
        Public Property MsgFlowSrcPostId As Long
        Public Property PrevFlowId As Long
        Public Property FlowSequenceNo As Integer
        Public Property TargetDesignationID As Integer

        Public Sub New()
        End Sub
        Public Sub New(ByVal plFlowId As Long)
        End Sub
        Public Function Create() As Boolean
        End Function
        Public Function Update() As Boolean
        End Function
    End Class

    Public Class VMsgFlowTarget
        Public Enum ResponderStatus
            OpenForTarget = 1
            Closed = 4
        End Enum
        Public Enum TragetType
            LeadTarget = 1
        End Enum
        Public Property FlowId As Long
        Public Property MsgId As Long
        Public Property TargetClsId As Integer
        Public Property TargetSubClsId As Integer
        Public Property TargetPostId As Long
        Public Property TargetId As Long
        Public Property TargetType As TragetType
        Public Property SentDate As Date
        Public Property ResponderActive As ResponderStatus

        Public Sub New()
        End Sub
        Public Sub New(ByVal plFlowId As Long)
        End Sub
        Public Function Create() As Boolean
        End Function
        Public Function Update() As Boolean
        End Function
    End Class

End Namespace
