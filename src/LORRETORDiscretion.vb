' Maps one row of the ELLANO_Discretion table onto this class's properties and builds the SQL text
' to insert, load, update, delete and list such rows through the TCDataSource connection. Each
' instance holds one record in private fields. GetLORRETORDiscretionRecord fills those fields
' through Ini_LORRETORDiscretion, and CreateDiscretion and UpdateDiscretion read them back into
' SQL. UpdateDiscretion keys on ProposalID and DiscretionID, so both must be set first, either by
' loading a record or by CreateDiscretion storing the new ID. The bulk update, delete and list
' methods work only from their arguments and leave the fields untouched, and each public data
' method catches exceptions and logs them through ErrorLog instead of letting them reach the
' caller.
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class LORRETORDiscretion

#Region "Private Variables"
    ''' <summary>
    ''' Key pair with mlDiscretionID: UpdateDiscretion's WHERE clause uses both, and
    ''' CreateDiscretion inserts this one but not mlDiscretionID.
    ''' </summary>
    Private mlProposalID As Long
    ''' <summary>
    ''' Set from the value AddData returns after an insert, or from a loaded row; it never appears
    ''' in the INSERT column list.
    ''' </summary>
    Private mlDiscretionID As Long
    Private msDiscretionName As String
    Private msRemarkName As String
    Private msDescription As String
    ''' <summary>
    ''' Stored and written as a string, and passed through GetQuote like the other text columns.
    ''' </summary>
    Private mdRequired As String
    Private mdProposed As String
    Private msRemarks As String
    Private miStatus As Integer
    Private miConcessionby As Integer
    Private miApprovedBy As Integer
    ''' <summary>
    ''' Written only by CreateDiscretion; UpdateDiscretion leaves the stored Version column as it
    ''' was.
    ''' </summary>
    Private miVersion As Integer
    Private msAutoDCRID As String
    ''' <summary>
    ''' A Short, so a loaded Flag value must fit in 16 bits or the conversion in
    ''' Ini_LORRETORDiscretion fails.
    ''' </summary>
    Private miFlag As Short
    Private miParentId As Integer
    ''' <summary>
    ''' UpdateDiscretionByProposalID changes only rows whose DeleteStatus is 0, and getDiscretionAll
    ''' can filter on this column.
    ''' </summary>
    Private miDeleteStatus As Integer
    Private miOtherStatus As Integer
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The properties are plain get/set wrappers with no validation. Setting them changes nothing
    ''' in the database until CreateDiscretion or UpdateDiscretion runs.
    ''' </summary>
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal value As Long)
            mlProposalID = value
        End Set
    End Property
    Public Property DiscretionID() As Long
        Get
            Return mlDiscretionID
        End Get
        Set(ByVal value As Long)
            mlDiscretionID = value
        End Set
    End Property
    Public Property DiscretionName() As String
        Get
            Return msDiscretionName
        End Get
        Set(ByVal value As String)
            msDiscretionName = value
        End Set
    End Property

    Public Property RemarkName() As String
        Get
            Return (msRemarkName)
        End Get
        Set(ByVal Value As String)
            msRemarkName = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return (msDescription)
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Property Required() As String
        Get
            Return (mdRequired)
        End Get
        Set(ByVal Value As String)
            mdRequired = Value
        End Set
    End Property

    Public Property Proposed() As String
        Get
            Return (mdProposed)
        End Get
        Set(ByVal Value As String)
            mdProposed = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return (msRemarks)
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Return miStatus
        End Get
        Set(ByVal value As Integer)
            miStatus = value
        End Set
    End Property
    Public Property Concessionby() As Integer
        Get
            Return (miConcessionby)

        End Get
        Set(ByVal Value As Integer)

            miConcessionby = value
        End Set
    End Property

    Public Property ApprovedBy() As Integer
        Get
            Return (miApprovedBy)

        End Get
        Set(ByVal Value As Integer)

            miApprovedBy = Value
        End Set
    End Property
    Public Property AutoDCRID() As String
        Get
            Return (msAutoDCRID)

        End Get
        Set(ByVal Value As String)

            msAutoDCRID = value
        End Set
    End Property

    Public Property Flag() As Short
        Get
            Return miFlag
        End Get
        Set(ByVal value As Short)
            miFlag = value
        End Set
    End Property

    Public Property Version() As Integer
        Get
            Return (miVersion)

        End Get
        Set(ByVal Value As Integer)

            miVersion = Value
        End Set
    End Property
    Public Property ParentId() As Integer
        Get
            Return (miParentId)
        End Get
        Set(ByVal Value As Integer)
            miParentId = Value
        End Set
    End Property
    Public Property DeleteStatus() As Integer
        Get
            Return (miDeleteStatus)
        End Get
        Set(ByVal Value As Integer)
            miDeleteStatus = Value
        End Set
    End Property

    Public Property OtherStatus() As Integer
        Get
            Return (miOtherStatus)
        End Get
        Set(ByVal Value As Integer)
            miOtherStatus = Value
        End Set
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates entry for ELLANO_Discretion table.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function CreateDiscretion()
        Const msMETHOD_NAME As String = "CreateDiscretion"
        ' Declared outside Try so the Catch block can pass the same BeginTrans result to
        ' RollBackTrans.
        Dim lbTranStatus As Boolean
        Dim lsSQL As String
        Try
            lbTranStatus = BeginTrans("TCDataSource")
            ' The column list and VALUES must stay in the same order. The 16 columns here,
            ' ProposalID through OtherStatus, match the 16 values appended below one for one.
            lsSQL = "INSERT INTO ELLANO_Discretion( ProposalID, DiscretionName, RemarkName, " & vbCrLf & _
                    " Description, Required, Proposed, Remarks , ConcessionBy , Status, ApprovedBy, AutoDCRID, Flag, Version, ParentId,DeleteStatus, OtherStatus " & _
                    ")" & vbCrLf & _
                    "VALUES("
            lsSQL = lsSQL & mlProposalID & ", "

            lsSQL = lsSQL & "" & GetQuote(msDiscretionName) & ",  "
            ' Text fields go through GetQuote before being spliced in, while numeric fields are
            ' concatenated as their plain string form.
            lsSQL = lsSQL & vbCrLf & _
                            GetQuote(msRemarkName) & "," & GetQuote(msDescription) & ", " & vbCrLf & _
                            GetQuote(mdRequired) & "," & GetQuote(mdProposed) & ", " & vbCrLf & _
                            GetQuote(msRemarks) & "," & miConcessionby & "," & miStatus & "," & miApprovedBy & "," & GetQuote(msAutoDCRID) & ", " & _
                            miFlag & ", " & miVersion & ", " & miParentId & "," & miDeleteStatus & "," & miOtherStatus & ")" & vbCrLf

            ' The value AddData returns is kept as this object's DiscretionID, so a later
            ' UpdateDiscretion on the same instance targets the new row.
            mlDiscretionID = AddData(lsSQL, "ELLANO_Discretion", "TCDataSource")
            CommitTrans(lbTranStatus, "TCDataSource")
            ' Success returns the new ID. The Catch path sets the result to -1 instead, so callers
            ' can compare against -1.
            Return (mlDiscretionID)

        Catch loErr As Exception
            RollBackTrans(lbTranStatus, "TCDataSource")
            CreateDiscretion = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORDiscretion", msMETHOD_NAME, loErr.Message)
        Finally

        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fetchs the record from ELLANO_Discretion table.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetLORRETORDiscretionRecord(ByVal plProposalID As Long, ByVal plDiscretionID As Long)
        Const msMETHOD_NAME As String = "GetLORRETORDiscretionRecord"
        'Create a DataSet
        Dim loDataSet As New DataSet
        Dim lsSQL As String
        Try
            ' Ini_LORRETORDiscretion looks these columns up by name, so their order is free, but a
            ' column dropped from this list makes the load fail.
            lsSQL = "SELECT   ProposalID, DiscretionID, DiscretionName, RemarkName, " & vbCrLf & _
                    " Description, Required, Proposed, Remarks, ConcessionBy, Status,ApprovedBy, AutoDCRID, Flag, Version, ParentId, DeleteStatus, OtherStatus "
            lsSQL = lsSQL & " FROM ELLANO_Discretion WHERE ProposalID = " & plProposalID
            lsSQL = lsSQL & " AND DiscretionID = " & plDiscretionID

            loDataSet = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' With no matching row, the properties keep their previous values. The function never
            ' assigns a return value, so it yields Nothing in every case.
            If loDataSet.Tables(0).Rows.Count > 0 Then
                Ini_LORRETORDiscretion(loDataSet.Tables(0).Rows(0))
            End If

        Catch loErr As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORDiscretion", msMETHOD_NAME, loErr.Message)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' assign the values to the properties
    ''' </summary>
    Friend Sub Ini_LORRETORDiscretion(ByVal pyDataRow As DataRow)

        ' Each column goes through its property setter. A NULL in any column fails the conversion,
        ' so the load stops part way with earlier properties already overwritten.
        ' GetLORRETORDiscretionRecord catches and logs that failure.
        ProposalID = pyDataRow("ProposalID")
        ProposalID = pyDataRow("ProposalID")
        DiscretionID = pyDataRow("DiscretionID")
        DiscretionName = pyDataRow("DiscretionName")
        RemarkName = pyDataRow("RemarkName")
        Description = pyDataRow("Description")
        Required = pyDataRow("Required")
        Proposed = pyDataRow("Proposed")
        Remarks = pyDataRow("Remarks")
        Concessionby = pyDataRow("ConcessionBy")
        Status = pyDataRow("Status")
        ApprovedBy = pyDataRow("ApprovedBy")
        AutoDCRID = pyDataRow("AutoDCRID")
        Flag = pyDataRow("Flag")
        Version = pyDataRow("Version")
        ParentId = pyDataRow("ParentId")
        DeleteStatus = pyDataRow("DeleteStatus")
        OtherStatus = pyDataRow("OtherStatus")
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Update entry for Discretion table.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function UpdateDiscretion()
        Const msMETHOD_NAME As String = "UpdateDiscretion"
        Dim lbTransStatus As Boolean
        Dim lsSQL As String

        Try

            lbTransStatus = BeginTrans("TCDataSource")

            ' The SET list covers every field except ProposalID, DiscretionID and Version, so
            ' those three columns keep their stored values.
            lsSQL = "UPDATE ELLANO_Discretion SET "
            lsSQL = lsSQL & " DiscretionName =  " & GetQuote(msDiscretionName) & ",  "
            lsSQL = lsSQL & vbCrLf & _
            " RemarkName =  " & GetQuote(msRemarkName) & ",  " & vbCrLf & _
            " Description =  " & GetQuote(msDescription) & ",  " & vbCrLf & _
            " Required =  " & GetQuote(mdRequired) & ",  " & vbCrLf & _
            " Proposed =  " & GetQuote(mdProposed) & ", " & vbCrLf & _
            " Remarks =  " & GetQuote(msRemarks) & "," & vbCrLf & _
                    " ConcessionBy = " & miConcessionby & "," & vbCrLf & _
                    " Status = " & miStatus & "," & vbCrLf & _
                    " ApprovedBy = " & miApprovedBy & "," & vbCrLf & _
                    " AutoDCRID = " & GetQuote(msAutoDCRID) & ", " & vbCrLf & _
                    " ParentId = " & miParentId & "," & vbCrLf & _
                    " DeleteStatus = " & miDeleteStatus & "," & vbCrLf & _
                    " OtherStatus = " & miOtherStatus & "," & vbCrLf & _
                            " Flag = " & miFlag

            ' Both key values come from the instance. On a fresh object they are still 0, so the
            ' WHERE clause matches a row only if one has those values.
            lsSQL = lsSQL & " WHERE ProposalID  = " & mlProposalID & " AND DiscretionID = " & mlDiscretionID

            UpdateData(lsSQL, "TCDataSource")

            CommitTrans(lbTransStatus, "TCDataSource")

        Catch loErr As Exception

            RollBackTrans(lbTransStatus, "TCDataSource")
            ' Only the failure path assigns a result, and a successful update returns Nothing, so
            ' -1 is the one value a caller can test for.
            UpdateDiscretion = -1
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORDiscretion", msMETHOD_NAME, loErr.Message)
        Finally

        End Try

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Update the DeleteStatus for Discretion table by Discretion ID.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function UpdateDiscretionById(ByVal piDiscretionID As Integer, ByVal piDeleteDtatus As Integer)
        Dim lbTransStatus As Boolean
        Dim lsSQL As String

        Try

            ' Filters on DiscretionID alone, so every row with that ID is updated, whatever its
            ' ProposalID.
            lsSQL = "UPDATE ELLANO_Discretion SET DeleteStatus=" & piDeleteDtatus & " Where DiscretionID=" & piDiscretionID

            UpdateData(lsSQL, "TCDataSource")

            CommitTrans(lbTransStatus, "TCDataSource")

        Catch loErr As Exception

            RollBackTrans(lbTransStatus, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORDiscretion", "UpdateDiscretionById", loErr.Message)
        Finally

        End Try

    End Function
    Public Function UpdateDiscretionByProposalID(ByVal piProposalID As Integer, ByVal piDeleteDtatus As Integer, Optional ByVal sFlag As Integer = 1)
        Dim lbTransStatus As Boolean
        Dim lsSQL As String

        Try

            ' Only rows still at DeleteStatus 0 change, so rows already marked keep their earlier
            ' value. Example: arguments (7, 1) set DeleteStatus to 1 on proposal 7's zero-status
            ' rows of any Flag, while (7, 1, 2) also appends "and Flag =2".
            lsSQL = "UPDATE ELLANO_Discretion SET DeleteStatus=" & piDeleteDtatus & " Where  ProposalID= " & piProposalID & " and DeleteStatus = 0 "
            ' The default of 1 means no Flag filter, so passing 1 cannot limit the update to rows
            ' whose Flag is 1.
            If sFlag <> 1 Then
                lsSQL = lsSQL & "  and  Flag =" & sFlag
            End If
            UpdateData(lsSQL, "TCDataSource")

            CommitTrans(lbTransStatus, "TCDataSource")

        Catch loErr As Exception

            RollBackTrans(lbTransStatus, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORDiscretion", "UpdateDiscretionById", loErr.Message)
        Finally

        End Try

    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Delete a record in the ELLANO_Discretion table.
    ''' </summary>
    ''' <remarks>
    ''' Delete a record in the ELLANO_Discretion table, based on the Primary Keys
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function DeleteDiscretion(ByVal plProposalID As Long, Optional ByVal plDiscretionID As Long = -1)
        Const msMETHOD_NAME As String = "DeleteDiscretion"
        Dim lbTranStatus As Boolean
        Dim lsSQL As String
        Try
            ' Example: DeleteDiscretion(5) removes every row of proposal 5, while
            ' DeleteDiscretion(5, 9) removes only the row with DiscretionID 9 in that proposal.
            lsSQL = " Delete "
            lsSQL = lsSQL & " FROM ELLANO_Discretion WHERE ProposalID = " & plProposalID
            If Not plDiscretionID = -1 Then
                lsSQL = lsSQL & " AND DiscretionID=" & plDiscretionID
            End If
            ' The SQL is built before the transaction starts, so only the delete itself runs
            ' inside it.
            lbTranStatus = BeginTrans("TCDataSource")
            DeleteData(lsSQL, "TCDataSource")
            CommitTrans(lbTranStatus, "TCDataSource")
        Catch loErr As Exception
            RollBackTrans(lbTranStatus, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORDiscretion", msMETHOD_NAME, loErr.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' for fetching multi records based on proposal id
    ''' </summary>
    Public Function getDiscretionAll(ByVal plProposalID As Long, Optional ByVal miFlag As Int16 = -1, Optional ByVal miVersion As Integer = 0, Optional ByVal piDeleleStatus As Integer = -1, Optional ByVal piStatus As Integer = -1) As DataSet
        Const msMETHOD_NAME As String = "getDiscretionAll"
        Dim lsSQL As String
        Try

            ' ProposalID and Version are qualified with DS so they come from ELLANO_Discretion.
            ' DiscretionDate comes from BP_DiscretionGroup, and Isnull supplies a fixed literal
            ' when no group row matches ParentId.
            lsSQL = "SELECT   DS.ProposalID, DiscretionID, DiscretionName, RemarkName,DeleteStatus, " & vbCrLf & _
                    " Description, Required, Proposed, Remarks, ConcessionBy, Status,ApprovedBy, AutoDCRID, Flag, DS.Version, ParentId, Isnull(DG.DiscretionDate,'01/01/1900') as DiscretionDate, OtherStatus "

            ' The left outer join keeps discretions whose ParentId has no matching
            ' BP_DiscretionGroup row.
            lsSQL = lsSQL & " FROM ELLANO_Discretion Ds Left Outer Join BP_DiscretionGroup DG On DG.Id=DS.ParentId WHERE DS.ProposalID = " & plProposalID

            ' The parameters miFlag and miVersion hide the fields of the same name, so these
            ' filters use the arguments, not this instance's values. A value of -1 skips the Flag,
            ' DeleteStatus and Status filters, and a Version of 0 or less skips the Version
            ' filter. Example: arguments (42, 2, 0, 0) add " AND Flag = 2" and " AND
            ' DS.DeleteStatus = 0" but no Version or Status condition.
            If miFlag <> -1 Then
                lsSQL = lsSQL & " AND Flag = " & miFlag
            End If

            If miVersion > 0 Then
                lsSQL = lsSQL & " AND DS.Version = " & miVersion
            End If

            If piDeleleStatus <> -1 Then
                lsSQL = lsSQL & " AND DS.DeleteStatus = " & piDeleleStatus
            End If


            If piStatus <> -1 Then
                lsSQL = lsSQL & " AND DS.Status = " & piStatus
            End If
            ' Newest version first, so row 0 of the result holds the highest Version among the
            ' matching rows.
            lsSQL = lsSQL & " Order By DS.Version DESC"
            ' On an exception this assignment is skipped, so the caller gets Nothing rather than
            ' an empty DataSet.
            getDiscretionAll = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)

        Catch loErr As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORDiscretion", msMETHOD_NAME, loErr.Message)
        Finally

        End Try
    End Function
#End Region

End Class
