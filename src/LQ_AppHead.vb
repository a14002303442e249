' Maps one row of the LQ_AppHead table onto an object and reads and writes it with SQL text built
' by concatenation and run through clsDataAccessFunctions. Save inserts the current property
' values and keeps the new key in Id. GetLAQDetail loads one row by Id into the properties through
' Initialize_Data. Update writes the properties back to the row whose key is Id, so Id must first
' be set by Save or GetLAQDetail. Delete removes every row of a proposal. Each method logs
' failures through clsFunctions.ErrorLog, and all but GetLAQDetail pass the failure on to the
' caller.
Imports RALNETEC.DataAccess
Imports Microsoft.VisualBasic

Public Class LQ_AppHead

#Region " Variables "
    ''' <summary>
    ''' Backing fields for one LQ_AppHead row; Save and Update read them through the properties, and
    ''' Initialize_Data fills them from a DataRow.
    ''' </summary>
    Private miId As Integer
    Private miProposalId As Integer
    ''' <summary>
    ''' The Int16 fields are concatenated into the SQL as bare numbers, so whatever values the
    ''' caller stores are written as they are.
    ''' </summary>
    Private miIsAnyacqland As Int16
    Private miLandAcqStatus As Integer
    Private miIsPlanedRoadwidening As Int16
    Private miTypeOfPlan As Integer
    Private miIsDPReservation As Int16
    Private msTypeOfReservation As String
#End Region

#Region " Properties "
    Public Property Id() As Integer
        Get
            Id = miId
        End Get
        Set(ByVal value As Integer)
            miId = value
        End Set
    End Property

    Public Property ProposalId() As Integer
        Get
            ProposalId = miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property

    Public Property IsAnyacqland() As Int16
        Get
            Return miIsAnyacqland
        End Get
        Set(ByVal Value As Int16)
            miIsAnyacqland = Value
        End Set
    End Property

    Public Property LandAcqStatus() As Integer
        Get
            Return miLandAcqStatus
        End Get
        Set(ByVal Value As Integer)
            miLandAcqStatus = Value
        End Set
    End Property

    Public Property IsPlanedRoadwidening() As Int16
        Get
            Return miIsPlanedRoadwidening
        End Get
        Set(ByVal Value As Int16)
            miIsPlanedRoadwidening = Value
        End Set
    End Property

    Public Property TypeOfPlan() As Integer
        Get
            Return miTypeOfPlan
        End Get
        Set(ByVal Value As Integer)
            miTypeOfPlan = Value
        End Set
    End Property

    Public Property IsDPReservation() As Int16
        Get
            Return miIsDPReservation
        End Get
        Set(ByVal Value As Int16)
            miIsDPReservation = Value
        End Set
    End Property

    Public Property TypeOfReservation() As String
        Get
            Return msTypeOfReservation
        End Get
        Set(ByVal Value As String)
            msTypeOfReservation = Value
        End Set
    End Property
#End Region

#Region "Save Method"
    ''' <summary>
    ''' Inserts a new row from the current properties and records the key that AddData returns; it
    ''' has no declared return type and returns nothing.
    ''' </summary>
    Public Function Save()
        'Save record in LQ_AppHead Table
        Dim lsSQL As String
        Try
            ' Id is left out of the column list because the key comes back from AddData. The
            ' numeric values go in as digits, and only TypeOfReservation is passed through
            ' GetQuote.
            lsSQL = "Insert Into LQ_AppHead (ProposalId, IsAnyacqland, LandAcqStatus, IsPlanedRoadwidening, TypeOfPlan, IsDPReservation, TypeOfReservation ) " _
                               & " Values (" & ProposalId & "" _
                               & "," & IsAnyacqland & "" _
                               & "," & LandAcqStatus & "" _
                               & "," & IsPlanedRoadwidening & "" _
                               & "," & TypeOfPlan & "" _
                               & "," & IsDPReservation & "" _
                               & "," & clsFunctions.GetQuote(TypeOfReservation, False) & "" _
                               & ")"
            ' Storing the returned key in miId lets a later Update on this instance target the row
            ' just inserted. The insert uses the "DataSource" name, while the reads, Update and
            ' Delete use "TCDataSource".
            miId = clsDataAccessFunctions.AddData(lsSQL.ToString, "LQ_AppHead", "DataSource", Nothing)

        Catch lerrException As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LQ_AppHead", "Save", lerrException.Message)
            ' Re-raises with the number, source and description of the caught error, so the caller
            ' still sees the failure after it is logged.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function
#End Region

#Region " GetLAQDetail "
    'Purpose : This function is used to get the LQ_AppHead details
    Public Function GetLAQDetail(ByVal piId As Integer)
        ' Callers read the result from the properties rather than from a return value: a found row
        ' overwrites all eight properties, while Id = 0 marks either no match or a failure.
        Dim lsSQL As String
        Dim lItem_DataSet As DataSet
        Try
            lsSQL = "Select Id, ProposalId, IsAnyacqland, LandAcqStatus, IsPlanedRoadwidening, TypeOfPlan, IsDPReservation, TypeOfReservation" _
                  & " From LQ_AppHead" _
                  & " Where Id=" & piId
            lItem_DataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            With lItem_DataSet
                ' Only the first row is used; because the query filters on the key, at most one
                ' row is expected.
                If .Tables(0).Rows.Count > 0 Then
                    Initialize_Data(.Tables(0).Rows(0))
                Else
                    ' When no row matches, only Id is reset, and the other properties keep
                    ' whatever values they held before the call.
                    Id = 0
                End If
            End With
        Catch lerrException As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "FR_AppHead", "GetLAQDetail", lerrException.Message)
            ' Errors are logged and swallowed here, so the caller can only detect them through Id
            ' being 0.
            Id = 0
        Finally
            lsSQL = Nothing
            lItem_DataSet = Nothing
        End Try
    End Function
#End Region

#Region " Initialize Data "
    'Purpose : Function to set the values to properties from data row collection
    Friend Sub Initialize_Data(ByVal pyDataRow As DataRow)
        ' Column names must match the SELECT that produced the row. A DBNull in any column throws
        ' on conversion; GetLAQDetail catches that and sets Id to 0, as for a row not found.
        With pyDataRow
            Id = .Item("Id")
            ProposalId = .Item("ProposalID")
            IsAnyacqland = .Item("IsAnyacqland")
            LandAcqStatus = .Item("LandAcqStatus")
            IsPlanedRoadwidening = .Item("IsPlanedRoadwidening")
            TypeOfPlan = .Item("TypeOfPlan")
            IsDPReservation = .Item("IsDPReservation")
            TypeOfReservation = .Item("TypeOfReservation")
        End With
    End Sub
#End Region

#Region " Get LAQ Detail By ProposalId "
    'Purpose : This function is used to get the LQ_AppHead details
    Public Function GetGetLAQDetailByProposalId(ByVal piProposalId As Integer) As DataSet
        ' Returns every LQ_AppHead row for a proposal as a DataSet, without loading any row into
        ' the properties. For example, piProposalId 7 gives "... Where ProposalId=7 Order by Id
        ' Asc". Errors are logged and rethrown.
        Dim lsSQL As String
        Dim lItem_DataSet As DataSet
        Try
            lsSQL = "Select Id, ProposalId, IsAnyacqland, LandAcqStatus, IsPlanedRoadwidening, TypeOfPlan, IsDPReservation, TypeOfReservation" _
                  & " From LQ_AppHead" _
                  & " Where ProposalId=" & piProposalId

            lsSQL = lsSQL & " Order by Id Asc "
            lItem_DataSet = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return lItem_DataSet
        Catch lerrException As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "FR_AppHead", "GetGetLAQDetailByProposalId", lerrException.Message)
            Throw
        Finally
            lsSQL = Nothing
            ' Clearing the local variable does not affect the DataSet reference that has already
            ' been returned.
            lItem_DataSet = Nothing
        End Try
    End Function
#End Region

#Region "Update Method"
    ''' <summary>
    ''' Overwrites the six data columns of the row whose key is Id. ProposalId is not in the SET
    ''' list, so a proposal cannot be moved by this method.
    ''' </summary>
    Public Function Update()
        Dim lblnBeginTrans As Boolean
        Dim lsSQL As String
        Try
            'BEGIN TRANS
            lblnBeginTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSQL = "UPDATE LQ_AppHead SET "
            lsSQL = lsSQL & " IsAnyacqland = " & IsAnyacqland & "," & vbCrLf _
                          & " LandAcqStatus = " & LandAcqStatus & "," & vbCrLf _
                          & " IsPlanedRoadwidening = " & IsPlanedRoadwidening & "," & vbCrLf _
                          & " TypeOfPlan = " & TypeOfPlan & "," & vbCrLf _
                          & " IsDPReservation = " & IsDPReservation & "," & vbCrLf _
                          & " TypeOfReservation = " & clsFunctions.GetQuote(TypeOfReservation, False)
            ' With Id still 0 from a failed or missed GetLAQDetail, the WHERE clause matches key
            ' 0.
            lsSQL = lsSQL & " WHERE Id = " & Id & ""
            'Execute sql query
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
            Call clsDataAccessFunctions.CommitTrans(lblnBeginTrans, "TCDataSource")
            'COMMIT TRANS
        Catch lerrException As Exception
            ' Rolls back before logging and rethrowing; the flag from BeginTrans goes to both
            ' CommitTrans and RollBackTrans.
            Call clsDataAccessFunctions.RollBackTrans(lblnBeginTrans, "TCDataSource")
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LQ_AppHead", "Update", lerrException.Message)
            Throw
        End Try
    End Function
#End Region

#Region "Delete:Delete Record from DB"
    'Purpose : This function is used to delete record from LQ_AppHead
    Public Function Delete(ByVal piProposalId As Integer)
        ' Deletes by ProposalId rather than by Id, so every LQ_AppHead row of that proposal is
        ' removed in one statement.
        Dim lblnBeginTrans As Boolean
        Dim lsSql As String
        Try
            'BEGIN TRANS
            lblnBeginTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")

            lsSql = " Delete From LQ_AppHead Where ProposalId = " & piProposalId
            'Execute sql query
            clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource", Nothing)
            'COMMIT TRANS
            Call clsDataAccessFunctions.CommitTrans(lblnBeginTrans, "TCDataSource")
        Catch lerrException As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LQ_AppHead", "Delete", lerrException.Message)
            ' Here logging comes before the rollback, the reverse of Update, and the exception is
            ' then rethrown.
            Call clsDataAccessFunctions.RollBackTrans(lblnBeginTrans, "TCDataSource")
            Throw
        Finally
            lsSql = Nothing
        End Try
    End Function
#End Region

End Class
