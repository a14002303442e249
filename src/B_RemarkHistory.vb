' Keeps a versioned history of remarks in B_RemarkHistory. Each row is picked out by an ID shared
' by all its versions together with its own HistoryID. Save inserts the current properties as the
' next version of that ID, and GetRemarkDetails reads rows filtered by either key.
' UpdateRemarkHistory and DeleteByID change or remove the one row matching both keys inside a
' transaction. Errors are logged through clsFunctions.ErrorLog rather than rethrown.
Option Strict Off
Option Explicit On
Imports System.Data
Imports RALNETEC.DataAccess
Public Class B_RemarkHistory
#Region "Class member declarations"
    Private miID As Integer
    Private msRemark As String
    Private mdtReceivedOn As DateTime
    Private mdtDispatchedOn As DateTime
    Private miVersion As Integer
    ''' <summary>
    ''' Set by Save from AddData's return value, and paired with ID to pick a single row.
    ''' </summary>
    Private miHistoryID As Integer
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region


#Region "Class Property"
    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal pIntValue As Integer)
            miID = pIntValue
        End Set
    End Property
    Public Property Remark() As String
        Get
            Return msRemark
        End Get
        Set(ByVal pStrValue As String)
            msRemark = pStrValue
        End Set
    End Property
    Public Property ReceivedOn() As DateTime
        Get
            Return mdtReceivedOn
        End Get
        Set(ByVal value As DateTime)
            mdtReceivedOn = value
        End Set
    End Property
    Public Property DispatchedOn() As DateTime
        Get
            Return mdtDispatchedOn
        End Get
        Set(ByVal value As DateTime)
            mdtDispatchedOn = value
        End Set
    End Property
    Public Property Version() As Integer
        Get
            Return miVersion
        End Get
        Set(ByVal pIntValue As Integer)
            miVersion = pIntValue
        End Set
    End Property
    Public Property HistoryID() As Integer
        Get
            Return miHistoryID
        End Get
        Set(ByVal pIntValue As Integer)
            miHistoryID = pIntValue
        End Set
    End Property
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' The new Version is the highest stored Version for this ID plus one. IsNull turns the empty
    ''' MAX into 0, so the first remark for an ID gets 1.
    ''' </summary>
    Public Function Save()
        Try
            Dim lsSQL As String
            Dim lsVersion As String
            Dim lblnResult As Boolean
            Try
                lsSQL = "select IsNull(Max(Version),0) as Version from B_RemarkHistory where ID=" & miID
                lsVersion = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0).Rows(0).Item("Version")
                ' lsVersion holds text, but Option Strict Off makes lsVersion + 1 a numeric sum
                ' before & joins it in, so "2" gives 3 and not "21".
                lsSQL = "Insert Into B_RemarkHistory(ID,Remark,ReceivedOn,DispatchedOn,Version " & _
                    ")" & vbNewLine & "VALUES (" & miID & "," & _
                    clsFunctions.GetQuote(msRemark, False) & "," & _
                    clsFunctions.GetQuote(mdtReceivedOn, False) & "," & _
                    clsFunctions.GetQuote(mdtDispatchedOn, False) & "," & _
                    lsVersion + 1 & ")"
                miHistoryID = RALNETEC.DataAccess.clsDataAccessFunctions.AddData(lsSQL.ToString, "B_RemarkHistory", "TCDataSource", Nothing)
                lblnResult = True
                RALNETEC.DataAccess.clsDataAccessFunctions.CommitTrans(lblnResult, "DataSource")
            Catch Excep As Exception
                lblnResult = True
                RALNETEC.DataAccess.clsDataAccessFunctions.RollBackTrans(lblnResult, "DataSource")
                DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_RemarkHistory", "Save", Excep.Message)
            End Try
        Finally
        End Try
    End Function
    ''' <summary>
    ''' A key left at -1 adds no filter, so a call with no arguments returns every row. "Where 1 =1"
    ''' lets each filter begin with AND. The parameters shadow the fields of the same names, so the
    ''' object's own keys are not used here. An exception gives Nothing after logging.
    ''' </summary>
    Public Function GetRemarkDetails(Optional ByVal miID As Integer = -1, Optional ByVal miHistoryID As Integer = -1) As DataSet
        Dim lobjDsRemark As DataSet
        Dim lsbSql As New Text.StringBuilder

        Try
            lsbSql.Append(" select HistoryID,ID,Remark,ReceivedOn,DispatchedOn,Version from B_RemarkHistory BR ").Append( _
                          " Where 1 =1 ")
            If miID <> -1 Then lsbSql.Append(" AND BR.ID = ").Append(miID)
            If miHistoryID <> -1 Then lsbSql.Append(" AND BR.HistoryID = ").Append(miHistoryID)

            lobjDsRemark = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsbSql.ToString, "", Nothing, "TCDataSource", Nothing)

            Return lobjDsRemark
        Catch ex As Exception
            Call clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "B_RemarkHistory", "GetRemarkDetails", ex.Message)
        Finally
            If lobjDsRemark IsNot Nothing Then lobjDsRemark.Dispose()
            lobjDsRemark = Nothing
            lsbSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' A DBNull in any column, such as an empty DispatchedOn, makes its assignment throw.
    ''' </summary>
    Friend Sub Ini_RemarkHistory(ByVal pyDataRow As DataRow)
        HistoryID = pyDataRow.Item("HistoryID")
        ID = pyDataRow.Item("ID")
        Remark = pyDataRow.Item("Remark")
        ReceivedOn = pyDataRow.Item("ReceivedOn")
        DispatchedOn = pyDataRow.Item("DispatchedOn")
        Version = pyDataRow.Item("Version")
    End Sub
    ''' <summary>
    ''' Only Remark changes, and Version and both dates stay as stored. The row and the text come
    ''' from the arguments, not from this object's fields.
    ''' </summary>
    Public Function UpdateRemarkHistory(ByVal miID As Integer, ByVal miHistoryID As Integer, ByVal msRemark As String)
        Dim blnStatus As Boolean
        Dim lsbSql As New Text.StringBuilder
        Try
            blnStatus = DataAccess.clsDataAccessFunctions.BeginTrans("DataSource")
            lsbSql.Append(" Update B_RemarkHistory set ").Append( _
                          " Remark  = ").Append(DataAccess.clsFunctions.GetQuote(msRemark, False)).Append( _
                          " where ID  =  ").Append(miID).Append(" AND HistoryID = ").Append(miHistoryID)
            DataAccess.clsDataAccessFunctions.UpdateData(lsbSql.ToString, "TCDataSource", Nothing)

            DataAccess.clsDataAccessFunctions.CommitTrans(blnStatus, "DataSource")
        Catch ex As Exception
            Call clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "B_RemarkHistory", "UpdateRemarkHistory", ex.Message)
            DataAccess.clsDataAccessFunctions.RollBackTrans(blnStatus, "DataSource")
        Finally
            lsbSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes one version and leaves the others for the ID in place. Save numbers from the highest
    ''' version that remains, so deleting version 3 of 1, 2, 3 makes the next Save create another
    ''' version 3.
    ''' </summary>
    Public Function DeleteByID(ByVal miID As Integer, ByVal miHistoryID As Integer)
        Dim lsSQL As String
        Dim lblnResult As Boolean

        Try

            lblnResult = DataAccess.clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSQL = " Delete From B_RemarkHistory where ID = " & miID & " AND HistoryID=" & miHistoryID & ";"
            DataAccess.clsDataAccessFunctions.DeleteData(lsSQL.ToString, "TCDataSource", Nothing)

            DataAccess.clsDataAccessFunctions.CommitTrans(lblnResult, "TCDataSource")
        Catch ex As Exception
            Call clsFunctions.ErrorLog(Date.Today, "RALNETEC.BPAMS.FormTemplates", "B_RemarkHistory", "DeleteByID", ex.Message)
            DataAccess.clsDataAccessFunctions.RollBackTrans(lblnResult, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function

#End Region
End Class
