' Stand-in for the maker's CSWorkFlow library (a message's flows and their targets), which can't be had here.
' VMsgFlow is one row of Message_Flow (keyed by FlowID), VMsgFlowTarget the target row of a flow in
' Message_Flow_Target, with the columns the project's own inbox queries read. New(flowId) loads the
' row, Update writes every property back, Create inserts a new row. Failures are raised to the caller.
Imports System.Collections
Imports System.Data
Imports RALNETEC.DataAccess

Namespace CSWorkFlow

    Public Module modWorkFlow
        ''' <summary>The "no value / no filter" number, as the callers' -1 defaults.</summary>
        Public Const EMPTY_INT As Integer = -1

        ''' <summary>The first row of a parameterised query on Message_Flow(_Target), or Nothing.</summary>
        Friend Function GetRow(ByVal psSQL As String, ByVal plFlowId As Long) As DataRow
            Dim lobjParams As New SortedList
            AddParam(lobjParams, "@FlowID", DbType.Int64, plFlowId)
            Dim lobjTable As DataTable = clsDataAccessFunctions.GetData(psSQL, "", Nothing, "DataSource", lobjParams).Tables(0)
            If lobjTable.Rows.Count = 0 Then Return Nothing
            Return lobjTable.Rows(0)
        End Function

        Friend Sub AddParam(ByVal pobjParams As SortedList, ByVal psName As String, ByVal penType As DbType, ByVal pobjValue As Object)
            pobjParams.Add(psName, New DBParameter(psName, penType, pobjValue))
        End Sub

        Friend Function ToDate(ByVal pobjValue As Object) As Date
            If IsDBNull(pobjValue) Then Return #1/1/1900#
            Return CDate(pobjValue)
        End Function
    End Module

    ''' <summary>One step (flow) of a message from a source to its target(s).</summary>
    Public Class VMsgFlow
        Public Enum Flow_Status
            OpenFlow = 1
            ClosedFlow = 2
        End Enum

        Public Property FlowId As Long
        Public Property MsgId As Long
        Public Property FlowOrder As Integer
        Public Property FlowSequenceNo As Integer
        Public Property InwardNo As String = ""
        Public Property InwardDate As Date = #1/1/1900#
        Public Property OutwardDate As Date = #1/1/1900#
        Public Property FlowStatus As Flow_Status = Flow_Status.OpenFlow
        Public Property Remarks As String = ""
        Public Property MsgFlowSrcClsId As Integer
        Public Property MsgFlowSrcId As Long
        Public Property MsgFlowSrcPostId As Long
        Public Property PrevFlowId As Long
        Public Property TargetDesignationID As Integer

        Public Sub New()
        End Sub

        ''' <summary>Loads the flow row plFlowId.</summary>
        Public Sub New(ByVal plFlowId As Long)
            Dim lobjRow As DataRow = GetRow("SELECT * FROM Message_Flow WHERE FlowID = @FlowID", plFlowId)
            If lobjRow Is Nothing Then Throw New DataException("Message_Flow " & plFlowId & " not found")
            FlowId = lobjRow("FlowID")
            MsgId = lobjRow("MsgID")
            FlowOrder = lobjRow("FlowOrder")
            FlowSequenceNo = lobjRow("FlowSequenceNo")
            InwardNo = Convert.ToString(lobjRow("InwardNo"))
            InwardDate = ToDate(lobjRow("InwardDate"))
            OutwardDate = ToDate(lobjRow("OutwardDate"))
            FlowStatus = lobjRow("FlowStatus")
            Remarks = Convert.ToString(lobjRow("Remarks"))
            MsgFlowSrcClsId = lobjRow("MsgFlowSrcClsId")
            MsgFlowSrcId = lobjRow("MsgFlowSrcId")
            MsgFlowSrcPostId = lobjRow("MsgFlowSrcPostId")
            PrevFlowId = lobjRow("PrevFlowId")
            TargetDesignationID = lobjRow("TargetDesignationID")
        End Sub

        Private Function Params() As SortedList
            Dim lobjParams As New SortedList
            AddParam(lobjParams, "@FlowID", DbType.Int64, FlowId)
            AddParam(lobjParams, "@MsgID", DbType.Int64, MsgId)
            AddParam(lobjParams, "@FlowOrder", DbType.Int32, FlowOrder)
            AddParam(lobjParams, "@FlowSequenceNo", DbType.Int32, FlowSequenceNo)
            AddParam(lobjParams, "@InwardNo", DbType.String, If(InwardNo, ""))
            AddParam(lobjParams, "@InwardDate", DbType.DateTime, InwardDate)
            AddParam(lobjParams, "@OutwardDate", DbType.DateTime, OutwardDate)
            AddParam(lobjParams, "@FlowStatus", DbType.Int32, CInt(FlowStatus))
            AddParam(lobjParams, "@Remarks", DbType.String, If(Remarks, ""))
            AddParam(lobjParams, "@MsgFlowSrcClsId", DbType.Int32, MsgFlowSrcClsId)
            AddParam(lobjParams, "@MsgFlowSrcId", DbType.Int64, MsgFlowSrcId)
            AddParam(lobjParams, "@MsgFlowSrcPostId", DbType.Int64, MsgFlowSrcPostId)
            AddParam(lobjParams, "@PrevFlowId", DbType.Int64, PrevFlowId)
            AddParam(lobjParams, "@TargetDesignationID", DbType.Int32, TargetDesignationID)
            Return lobjParams
        End Function

        ''' <summary>Inserts the flow and takes its new FlowId.</summary>
        Public Sub Create()
            FlowId = clsDataAccessFunctions.GetData("INSERT INTO Message_Flow (MsgID, FlowOrder, FlowSequenceNo, InwardNo, InwardDate, OutwardDate, FlowStatus, Remarks," & _
                " MsgFlowSrcClsId, MsgFlowSrcId, MsgFlowSrcPostId, PrevFlowId, TargetDesignationID) VALUES (@MsgID, @FlowOrder, @FlowSequenceNo, @InwardNo," & _
                " @InwardDate, @OutwardDate, @FlowStatus, @Remarks, @MsgFlowSrcClsId, @MsgFlowSrcId, @MsgFlowSrcPostId, @PrevFlowId, @TargetDesignationID)" & _
                " RETURNING FlowID", "", Nothing, "DataSource", Params()).Tables(0).Rows(0)(0)
        End Sub

        ''' <summary>Writes every property back to the row FlowId.</summary>
        Public Sub Update()
            clsDataAccessFunctions.UpdateData("UPDATE Message_Flow SET MsgID = @MsgID, FlowOrder = @FlowOrder, FlowSequenceNo = @FlowSequenceNo, InwardNo = @InwardNo," & _
                " InwardDate = @InwardDate, OutwardDate = @OutwardDate, FlowStatus = @FlowStatus, Remarks = @Remarks, MsgFlowSrcClsId = @MsgFlowSrcClsId," & _
                " MsgFlowSrcId = @MsgFlowSrcId, MsgFlowSrcPostId = @MsgFlowSrcPostId, PrevFlowId = @PrevFlowId, TargetDesignationID = @TargetDesignationID" & _
                " WHERE FlowID = @FlowID", "DataSource", Params())
        End Sub
    End Class

    ''' <summary>The target (person and post) a flow is sent to, and whether it is still open for them.</summary>
    Public Class VMsgFlowTarget
        ''' <summary>Stored in ResponderActive; the inbox queries take '1' and '2' as open.</summary>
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
        Public Property TargetId As Long
        Public Property TargetPostId As Long
        Public Property TargetType As TragetType = TragetType.LeadTarget
        Public Property SentDate As Date = #1/1/1900#
        Public Property ResponderActive As ResponderStatus = ResponderStatus.OpenForTarget

        Public Sub New()
        End Sub

        ''' <summary>Loads the target row of flow plFlowId.</summary>
        Public Sub New(ByVal plFlowId As Long)
            Dim lobjRow As DataRow = GetRow("SELECT * FROM Message_Flow_Target WHERE FlowID = @FlowID", plFlowId)
            If lobjRow Is Nothing Then Throw New DataException("Message_Flow_Target of flow " & plFlowId & " not found")
            FlowId = lobjRow("FlowID")
            MsgId = lobjRow("MsgID")
            TargetClsId = lobjRow("TargetClsId")
            TargetSubClsId = lobjRow("TargetSubClsId")
            TargetId = lobjRow("TargetId")
            TargetPostId = lobjRow("TargetPostId")
            TargetType = lobjRow("TargetType")
            SentDate = ToDate(lobjRow("SentDate"))
            ResponderActive = CInt(lobjRow("ResponderActive"))
        End Sub

        Private Function Params() As SortedList
            Dim lobjParams As New SortedList
            AddParam(lobjParams, "@FlowID", DbType.Int64, FlowId)
            AddParam(lobjParams, "@MsgID", DbType.Int64, MsgId)
            AddParam(lobjParams, "@TargetClsId", DbType.Int32, TargetClsId)
            AddParam(lobjParams, "@TargetSubClsId", DbType.Int32, TargetSubClsId)
            AddParam(lobjParams, "@TargetId", DbType.Int64, TargetId)
            AddParam(lobjParams, "@TargetPostId", DbType.Int64, TargetPostId)
            AddParam(lobjParams, "@TargetType", DbType.Int32, CInt(TargetType))
            AddParam(lobjParams, "@SentDate", DbType.DateTime, SentDate)
            AddParam(lobjParams, "@ResponderActive", DbType.String, CInt(ResponderActive).ToString())
            Return lobjParams
        End Function

        Public Sub Create()
            clsDataAccessFunctions.UpdateData("INSERT INTO Message_Flow_Target (FlowID, MsgID, TargetClsId, TargetSubClsId, TargetId, TargetPostId, TargetType, SentDate, ResponderActive)" & _
                " VALUES (@FlowID, @MsgID, @TargetClsId, @TargetSubClsId, @TargetId, @TargetPostId, @TargetType, @SentDate, @ResponderActive)", "DataSource", Params())
        End Sub

        ''' <summary>Writes every property back to the target row(s) of flow FlowId.</summary>
        Public Sub Update()
            clsDataAccessFunctions.UpdateData("UPDATE Message_Flow_Target SET MsgID = @MsgID, TargetClsId = @TargetClsId, TargetSubClsId = @TargetSubClsId, TargetId = @TargetId," & _
                " TargetPostId = @TargetPostId, TargetType = @TargetType, SentDate = @SentDate, ResponderActive = @ResponderActive WHERE FlowID = @FlowID", "DataSource", Params())
        End Sub
    End Class

End Namespace
