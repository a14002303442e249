' Stores free-text remarks for a proposal in the B_GIFT_UtilityRemarks table, one kind for each
' enGIFT_UtilityType value. Save inserts the fields and keeps the new key in ID. GetRemarks loads
' the first row for a given proposal and type into the instance through Ini_UtilityRemarks. Update
' rewrites Remarks and AuthorityId for that same proposal-and-type pair, and DeleteByProposalID
' removes the pair. GetAllRemarksByProposalId returns rows as a DataSet. Save and
' DeleteByProposalID name TCDataSource, and only Update passes exceptions on; the others log them
' and carry on.
Imports System.Text
Imports RALNETEC.DataAccess
Public Class B_GIFT_UtilityRemarks

#Region " Properties "

    Private miID As Integer
    Private miProposalId As Integer
    ''' <summary>
    ''' Held as the enum but written into SQL as its underlying number; for example,
    ''' PowerReqBuilding becomes 2.
    ''' </summary>
    Private msRemarkType As enGIFT_UtilityType
    Private msRemarks As String
    Private miAuthorityId As Integer

    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal Value As Integer)
            miID = Value
        End Set
    End Property

    Public Property RemarkType() As enGIFT_UtilityType
        Get
            Return msRemarkType
        End Get
        Set(ByVal Value As enGIFT_UtilityType)
            msRemarkType = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property

    Public Property AuthorityId() As Integer
        Get
            Return miAuthorityId
        End Get
        Set(ByVal Value As Integer)
            miAuthorityId = Value
        End Set
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Inserts ProposalId, RemarkType, Remarks and AuthorityId in a TCDataSource transaction and
    ''' returns the new key, which is also kept in ID. ID is not used by the insert, so a second
    ''' call adds another row instead of updating the first.
    ''' </summary>
    Public Function Save()
        Dim lbBeginTrans As Boolean
        Dim lsSql As New StringBuilder
        Try

            lsSql.Append(" Insert Into B_GIFT_UtilityRemarks ").Append(" (ProposalId,RemarkType,Remarks,AuthorityId) ").Append(" Values (").Append(miProposalId & "," & msRemarkType & ",").Append(GetQuote(msRemarks) & "," & miAuthorityId & " )")

            lbBeginTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            miID = clsDataAccessFunctions.AddData(lsSql.ToString(), "B_GIFT_UtilityRemarks", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbBeginTrans, "TCDataSource")
            Return miID

        Catch ex As Exception
            ' Assigning to the function name sets the return value to -1, which the caller
            ' receives once the Finally block has run; the rollback follows the logging.
            Save = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Save", "B_GIFT_UtilityRemarks", ex.Message)
            RollBackTrans(lbBeginTrans, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a proposal's remarks. The parameter shadows the miProposalId field, so the
    ''' instance's own ProposalId plays no part. With the default All (-1), no RemarkType filter is
    ''' added; with DcsReqBuilding, the query gains " And RemarkType=3". A query error returns
    ''' Nothing.
    ''' </summary>
    Public Function GetAllRemarksByProposalId(ByVal miProposalId As Integer, Optional ByVal penType As enGIFT_UtilityType = enGIFT_UtilityType.All) As DataSet
        Dim lsSql As New StringBuilder
        Dim lds As DataSet
        Try
            lsSql.Append(" Select Id,ProposalId,RemarkType,Remarks,AuthorityId From B_GIFT_UtilityRemarks ").Append(" Where ProposalID = " & miProposalId)
            If penType <> enGIFT_UtilityType.All Then
                lsSql.Append(" And RemarkType=" & penType)
            End If
            lds = GetData(lsSql.ToString())
            Return lds

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_GIFT_UtilityRemarks", "GetRemarksByProposalId", ex.Message)

        Finally
            If Not lds Is Nothing Then
                lds.Dispose()
            End If
            lds = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the first remark that matches the proposal and type into this instance. When nothing
    ''' matches or the query throws, only ID is set to 0 and the other fields keep their values, so
    ''' ID acts as the found flag.
    ''' </summary>
    Public Function GetRemarks(ByVal miProposalId As Integer, ByVal penType As enGIFT_UtilityType)
        Dim lsSql As New StringBuilder
        Dim lds As DataSet
        Try
            lsSql.Append(" Select Id,ProposalId,RemarkType,Remarks,AuthorityId From B_GIFT_UtilityRemarks ").Append(" Where ProposalID = " & miProposalId)
            lsSql.Append(" And RemarkType=" & penType)
            lds = GetData(lsSql.ToString())
            ' Rows.Count is used as a Boolean here, so any nonzero count is treated as found.
            If lds.Tables(0).Rows.Count Then
                Ini_UtilityRemarks(lds.Tables(0).Rows(0))
            Else
                miID = 0
            End If
        Catch ex As Exception
            miID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_GIFT_UtilityRemarks", "GetRemarksByProposalId", ex.Message)

        Finally
            If Not lds Is Nothing Then
                lds.Dispose()
            End If
            lds = Nothing
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Assigns through the properties. RemarkType turns the stored number back into the enum, so 2
    ''' becomes PowerReqBuilding.
    ''' </summary>
    Friend Sub Ini_UtilityRemarks(ByVal pyDataRow As DataRow)
        Me.ID = pyDataRow("Id")
        Me.ProposalId = pyDataRow("ProposalId")
        Me.RemarkType = pyDataRow("RemarkType")
        Me.Remarks = pyDataRow("Remarks")
        Me.AuthorityId = pyDataRow("AuthorityId")
    End Sub

    ''' <summary>
    ''' Targets rows by ProposalId and RemarkType rather than ID, so every row for that pair
    ''' receives the new Remarks and AuthorityId. It runs without a transaction, and unlike the
    ''' other methods it logs the exception and then rethrows it.
    ''' </summary>
    Public Function Update()
        Dim lsSql As New StringBuilder

        Try

            lsSql.Append(" Update B_GIFT_UtilityRemarks set  ").Append(" Remarks = " & GetQuote(msRemarks) & ",").Append(" AuthorityId =" & AuthorityId)
            lsSql.Append(" where ProposalId   = " & miProposalId)
            lsSql.Append(" And RemarkType   = " & msRemarkType)
            UpdateData(lsSql.ToString)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_GIFT_UtilityRemarks", "Update", ex.Message)
            Throw ex
        Finally
            lsSql = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Deletes the remarks of one proposal and type in a TCDataSource transaction. The RemarkType
    ''' condition is always added, so passing All matches only rows stored with -1, not every type.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miProposalID As Integer, ByVal penType As enGIFT_UtilityType)
        Dim lbBeginTrans As Boolean
        Dim lsSql As String
        Try
            lbBeginTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSql = " Delete From B_GIFT_UtilityRemarks where ProposalID = " & miProposalID & " And RemarkType=" & penType
            clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbBeginTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_GIFT_UtilityRemarks", "DeleteByID", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lbBeginTrans, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function
#End Region

    ''' <summary>
    ''' All (-1) is the no-filter sentinel for GetAllRemarksByProposalId; the other members are the
    ''' numbers stored in the RemarkType column.
    ''' </summary>
    Public Enum enGIFT_UtilityType
        All = -1
        UtilityStatementBuilding = 1
        PowerReqBuilding = 2
        DcsReqBuilding = 3
    End Enum

End Class
