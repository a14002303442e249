' Holds one verification record of B_PropertyDetails, linked to a proposal by ProposalId, and
' reads and writes it through the RALNETEC.DataAccess helpers. Save inserts the fields and keeps
' the returned key in miId. Update writes back the row matched by both miId and miProposalId, so
' both must already hold the loaded or saved values. GetPropertyList and GetPropertyDetail fill
' the properties from the first row found, through Ini_Process. Delete removes every row of the
' proposal rather than a single record.
Imports RALNETEC.DataAccess

Public Class B_PropertyDetails


#Region "Class Property Declarations"
    Private miId As Integer
    Private miProposalId As Integer
    ''' <summary>
    ''' Stored as text and written between single quotes with inner quotes doubled, while Remarks
    ''' goes through GetQuote instead.
    ''' </summary>
    Private msPropertyId As String
    Private miStatus As Integer
    Private mdtVerifyDate As Date
    Private msRemarks As String
    Private miVerifiedBy As Integer

#End Region

#Region "Class Property Definitions"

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
        Set(ByVal value As Integer)
            miProposalId = value
        End Set
    End Property

    Public Property PropertyId() As String
        Get
            PropertyId = msPropertyId
        End Get
        Set(ByVal value As String)
            msPropertyId = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = miStatus
        End Get
        Set(ByVal value As Integer)
            miStatus = value
        End Set
    End Property


    Public Property VerifyDate() As Date
        Get
            VerifyDate = mdtVerifyDate
        End Get
        Set(ByVal value As Date)
            mdtVerifyDate = value
        End Set
    End Property


    Public Property Remarks() As String
        Get
            Remarks = msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property

    Public Property VerifiedBy() As Integer
        Get
            VerifiedBy = miVerifiedBy
        End Get
        Set(ByVal value As Integer)
            miVerifiedBy = value
        End Set
    End Property

#End Region 'Class Property Definitions

#Region "Data Access Methods"

    ''' <summary>
    ''' Not wrapped in a transaction. Errors are logged and rethrown; after a failure miId
    ''' keeps its earlier value.
    ''' </summary>
    Public Function Save()
        Try
            ' Id is left out so the database assigns it; AddData returns that key into miId.
            Dim lsSQL As String = "INSERT INTO B_PropertyDetails(ProposalId, PropertyId, Status, VerifyDate, Remarks, VerifiedBy  "
            lsSQL += ")" & vbCrLf & _
                "VALUES (" & miProposalId & _
                                    ",'" & Replace(msPropertyId, "'", "''") & "'," & _
                                    miStatus & "," & _
                                    clsFunctions.GetQuote(mdtVerifyDate, False) & "," & _
                                    clsFunctions.GetQuote(msRemarks, False) & ","
            ' VerifiedBy is appended as a bare number and closes the VALUES list.
            lsSQL += miVerifiedBy & ")"
            miId = clsDataAccessFunctions.AddData(lsSQL, "B_PropertyDetails", "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropertyDetails", "Save", ex.Message)
            Throw
        Finally

        End Try

    End Function
    ''' <summary>
    ''' ProposalId is not changed by this statement. Errors roll the transaction back and are
    ''' logged, then rethrown.
    ''' </summary>
    Public Function Update()
        Dim lbTrans As Boolean
        Dim lsSQL As String
        Try
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            lsSQL = "UPDATE B_PropertyDetails SET "
            lsSQL = lsSQL & " PropertyId ='" & Replace(msPropertyId, "'", "''") & "'," & _
            vbCrLf & " Status = " & miStatus & "," & _
            vbCrLf & " VerifyDate = " & clsFunctions.GetQuote(mdtVerifyDate, False) & "," & _
            vbCrLf & " Remarks = " & clsFunctions.GetQuote(msRemarks, False) & "," & _
            vbCrLf & " VerifiedBy = " & miVerifiedBy
            ' Matching on both keys means that if ProposalId has been changed since the record was
            ' loaded, no row matches and nothing is updated.
            lsSQL = lsSQL & " WHERE ID = " & miId & " And ProposalId = " & miProposalId
            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_PropertyDetails", "Update", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads only the first row returned for piProposalID into the properties; with no rows the
    ''' properties keep their earlier values. The query has no ORDER BY, so which row comes first is
    ''' left to the database.
    ''' </summary>
    Public Function GetPropertyList(ByVal piProposalID As Long)
        Dim lsSQL As String
        Dim dts As DataTable
        Try
            ' The 1 = 1 condition lets the next filter begin with AND.
            lsSQL = "Select Id, ProposalId, PropertyId, Status, VerifyDate, Remarks, VerifiedBy From B_PropertyDetails where 1 = 1 "
            lsSQL = lsSQL + " AND   ProposalID = " & piProposalID
            dts = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If dts.Rows.Count > 0 Then
                Ini_Process(dts.Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_PropertyDetails", "GetPropertyList", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
            dts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' With no matching Id the properties keep their previous values. Errors are logged and rethrown.
    ''' </summary>
    Public Function GetPropertyDetail(ByVal piID As Long)
        Dim lsSQL As String
        Dim dts As DataTable
        Try
            lsSQL = "SELECT Id, ProposalId, PropertyId, Status, VerifyDate, Remarks, VerifiedBy  From B_PropertyDetails where Id = " & piID
            dts = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If dts.Rows.Count > 0 Then
                Ini_Process(dts.Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_PropertyDetails", "GetPropertyDetail", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
            dts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the columns as ID and ProposalID. DataRow lookup by name ignores case when there is no
    ''' exact match, so these find the Id and ProposalId columns of both selects.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = pyDataRow("ID")
        ProposalId = pyDataRow("ProposalID")
        PropertyId = pyDataRow("PropertyId")
        Status = pyDataRow("Status")
        VerifyDate = pyDataRow("VerifyDate")
        Remarks = pyDataRow("Remarks")
        VerifiedBy = pyDataRow("VerifiedBy")

    End Sub

    ''' <summary>
    ''' Removes every B_PropertyDetails row with miProposalId, not only the record in miId. Unlike
    ''' Save and Update, on an error it rolls back and logs without rethrowing, so callers see no
    ''' failure.
    ''' </summary>
    Public Function Delete()
        Dim lbTrans As Boolean
        Try
            Dim lsSQL As String
            lbTrans = clsDataAccessFunctions.BeginTrans("DataSource")
            lsSQL = "Delete From B_PropertyDetails WHERE ProposalId = " & miProposalId
            clsDataAccessFunctions.DeleteData(lsSQL, "TCDataSource", Nothing)
            ' The commit is reached only after DeleteData returns without error.
            clsDataAccessFunctions.CommitTrans(lbTrans, "DataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbTrans, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_PropertyDetails", "Delete", ex.Message)
        Finally
        End Try
    End Function
#End Region 'Data Access Methods
End Class
