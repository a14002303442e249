Imports RALNETEC.DataAccess


''' <summary>
''' Maps one WR_AppChildDetails row, which is tied to a parent through ParentId. Save inserts the
''' row and fills Id, and GetTRDetail loads a row by Id. Update and Delete change a row by Id, each
''' inside its own transaction on TCDataSource.
''' </summary>
Public Class WR_AppChildDetails

#Region " Class Member Declarations "
    ''' <summary>
    ''' miId becomes the database key once Save or GetTRDetail runs, and Update uses it in its WHERE
    ''' clause.
    ''' </summary>
    Private miId, miParentId, miConnectionType As Integer
    Private msConsumerNo, msHolderName As String
    Private miUsageType As Integer
    Private mdConnectionSize As Double
    Private miConnectionStatus, miCurrentBillStatus As Integer
    Private mdPendingAmount As Double
    ''' <summary>
    ''' The backing field is Short while its property is Integer. Assignments narrow implicitly, so
    ''' a value outside the Short range throws OverflowException when it is set.
    ''' </summary>
    Private miIsConnectionClose As Short
#End Region

#Region " Properties "
    Public Property Id() As Integer
        Set(ByVal Value As Integer)
            miId = Value
        End Set
        Get
            Return miId
        End Get
    End Property

    Public Property ParentId() As Integer
        Set(ByVal Value As Integer)
            miParentId = Value
        End Set
        Get
            Return miParentId
        End Get
    End Property
    Public Property ConnectionType() As Integer
        Set(ByVal Value As Integer)
            miConnectionType = Value
        End Set
        Get
            Return miConnectionType
        End Get
    End Property

    Public Property ConsumerNo() As String
        Set(ByVal Value As String)
            msConsumerNo = Value
        End Set
        Get
            Return msConsumerNo
        End Get
    End Property

    Public Property HolderName() As String
        Set(ByVal Value As String)
            msHolderName = Value
        End Set
        Get
            Return msHolderName
        End Get
    End Property

    Public Property UsageType() As Integer
        Set(ByVal Value As Integer)
            miUsageType = Value
        End Set
        Get
            Return miUsageType
        End Get
    End Property

    Public Property ConnectionSize() As Double
        Set(ByVal Value As Double)
            mdConnectionSize = Value
        End Set
        Get
            Return mdConnectionSize
        End Get
    End Property

    Public Property ConnectionStatus() As Integer
        Set(ByVal Value As Integer)
            miConnectionStatus = Value
        End Set
        Get
            Return miConnectionStatus
        End Get
    End Property

    Public Property CurrentBillStatus() As Integer
        Set(ByVal Value As Integer)
            miCurrentBillStatus = Value
        End Set
        Get
            Return miCurrentBillStatus
        End Get
    End Property

    Public Property PendingAmount() As Double
        Set(ByVal Value As Double)
            mdPendingAmount = Value
        End Set
        Get
            Return mdPendingAmount
        End Get
    End Property
    ''' <summary>
    ''' A value such as 40000 would overflow when stored in the Short field. Values from -32768 to
    ''' 32767 round-trip unchanged.
    ''' </summary>
    Public Property IsConnectionClose() As Integer
        Set(ByVal Value As Integer)
            miIsConnectionClose = Value
        End Set
        Get
            Return miIsConnectionClose
        End Get
    End Property

#End Region

#Region " Class Methods "
    ''' <summary>
    ''' Builds the INSERT by concatenation. Id is left out of the column list, and the value AddData
    ''' returns becomes miId. Only ConsumerNo and HolderName go through GetQuote, while the numbers
    ''' are written as plain text.
    ''' </summary>
    Public Function Save()
        Dim lsSQL As String
        Try
            lsSQL = "Insert Into WR_AppChildDetails (ParentId, ConnectionType, ConsumerNo, HolderName, " & _
                    "UsageType, ConnectionSize, ConnectionStatus, CurrentBillStatus, PendingAmount, " & _
                    "IsConnectionClose ) " & _
                    " Values (" & ParentId & "," & ConnectionType & "," & _
                    clsFunctions.GetQuote(ConsumerNo) & "," & clsFunctions.GetQuote(HolderName) & "," & _
                    UsageType & "," & ConnectionSize & "," & _
                    ConnectionStatus & "," & CurrentBillStatus & "," & PendingAmount & "," & _
                    IsConnectionClose & ")"

            miId = clsDataAccessFunctions.AddData(lsSQL.ToString, "WR_AppChildDetails")
        Catch loEx As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "WR_AppChildDetails", "Save", loEx.Message)
            ' Inside Catch, the legacy Err object holds the caught exception's number, source and
            ' description. Err.Raise throws a new exception built from these, so callers do not
            ' receive the original exception object.
            Err.Raise(Err.Number, Err.Source, Err.Description)

        End Try
    End Function

    ''' <summary>
    ''' Loads the row whose Id equals piId into this object. When no row matches, Id is set to 0 and
    ''' every other property keeps its previous value, so callers can test Id for 0.
    ''' </summary>
    Public Function GetTRDetail(ByVal piId As Integer)
        Dim lsSQL As String
        Dim ds As DataSet
        Try
            lsSQL = "Select  Id, ParentId, ConnectionType, ConsumerNo, HolderName, UsageType, " & _
                    "ConnectionSize, ConnectionStatus, CurrentBillStatus, PendingAmount, " & _
                    "IsConnectionClose " & _
                    " From WR_AppChildDetails Where Id=" & piId

            ds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource")

            ' Only Tables(0) is read, and it is expected to hold at most one row for a given Id.
            If ds.Tables(0).Rows.Count > 0 Then
                Initialize_Data(ds.Tables(0).Rows(0))
            Else
                Id = 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TR_AppHead", "GetTRDetail", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
            ds = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies each column into its property. Any DBNull value makes the conversion throw.
    ''' IsConnectionClose goes through the Short narrowing in its setter.
    ''' </summary>
    Friend Sub Initialize_Data(ByVal pyDataRow As DataRow)
        Id = CInt(pyDataRow("Id"))
        ParentId = CInt(pyDataRow("ParentId"))
        ConnectionType = CInt(pyDataRow("ConnectionType"))
        ConsumerNo = CStr(pyDataRow("ConsumerNo"))
        HolderName = CStr(pyDataRow("HolderName"))
        UsageType = CInt(pyDataRow("UsageType"))
        ConnectionSize = CDbl(pyDataRow("ConnectionSize"))
        ConnectionSize = CDbl(pyDataRow("ConnectionSize"))
        ConnectionStatus = CInt(pyDataRow("ConnectionStatus"))
        CurrentBillStatus = CInt(pyDataRow("CurrentBillStatus"))
        PendingAmount = CDbl(pyDataRow("PendingAmount"))
        IsConnectionClose = CInt(pyDataRow("IsConnectionClose"))
    End Sub

    ''' <summary>
    ''' Returns every child row for the given parent without changing this object. Setting ds to
    ''' Nothing in Finally happens after the Return value has been taken, so the caller still
    ''' receives the DataSet.
    ''' </summary>
    Public Function GetWRChildDetailByParentId(ByVal piParentId As Integer) As DataSet
        Dim lsSQL As String
        Dim ds As DataSet
        Try
            lsSQL = "Select  Id, ParentId, ConnectionType, ConsumerNo, HolderName, UsageType, " & _
                    "ConnectionSize, ConnectionStatus, CurrentBillStatus, PendingAmount, " & _
                    "IsConnectionClose " & _
                    " From WR_AppChildDetails Where ParentId=" & piParentId
            ds = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource")
            Return ds
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "WR_AppChildDetails", "GetWRChildDetailByParentId", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Wraps a single UPDATE in a transaction. ParentId is not in the SET list, so this method
    ''' cannot move a child to another parent. The row is chosen by the Id property, which must
    ''' already be set by Save or GetTRDetail.
    ''' </summary>
    Public Function Update()
        Dim lblnRet As Boolean
        Dim lsSQL As String
        Try
            ' The flag returned by BeginTrans is passed unchanged to both CommitTrans and
            ' RollBackTrans.
            lblnRet = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSQL = "UPDATE WR_AppChildDetails SET "
            lsSQL = lsSQL & " ConnectionType = " & ConnectionType & "," & _
                            vbCrLf & " ConsumerNo = " & clsFunctions.GetQuote(ConsumerNo) & "," & _
                            vbCrLf & " HolderName = " & clsFunctions.GetQuote(HolderName) & "," & _
                            vbCrLf & " UsageType = " & UsageType & "," & _
                            vbCrLf & " ConnectionSize = " & ConnectionSize & "," & _
                            vbCrLf & " ConnectionStatus = " & ConnectionStatus & "," & _
                            vbCrLf & " CurrentBillStatus = " & CurrentBillStatus & "," & _
                            vbCrLf & " PendingAmount = " & PendingAmount & "," & _
                            vbCrLf & " IsConnectionClose = " & IsConnectionClose


            lsSQL = lsSQL & " WHERE Id = " & Id & ""

            clsDataAccessFunctions.UpdateData(lsSQL, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lblnRet, "TCDataSource")
        Catch ex As Exception
            ' Here the rollback happens before the error is logged. Delete does these two steps in
            ' the opposite order.
            clsDataAccessFunctions.RollBackTrans(lblnRet, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "WR_AppChildDetails", "Update", ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Takes the key as a parameter instead of reading the Id property, so any row can be deleted
    ''' from any instance. The object's own fields are left unchanged.
    ''' </summary>
    Public Function Delete(ByVal piId As Integer)
        Dim lblnRet As Boolean
        Dim lsSQL As String
        Try
            lblnRet = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSQL = " Delete From WR_AppChildDetails Where Id = " & piId
            clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lblnRet, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "WR_AppChildDetails", "Delete", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lblnRet, "TCDataSource")
            Throw
        Finally
            lsSQL = Nothing
        End Try
    End Function
#End Region

End Class
