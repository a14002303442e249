' Holds one rejection record of a proposal in private fields exposed as properties, and moves it
' to and from the B_PropRejection table through the shared data-access helpers. Save inserts the
' current field values and stores the returned key in Id. Update writes the editable columns back
' for the row matching Id. GetMayDetail loads one row by key and passes it to Ini_Process, which
' fills the fields. GetRejectionList and GetMaxVersion only query and leave the instance
' unchanged. Each method with a Catch logs through ErrorLog, and of these only Update rethrows.
Option Explicit On
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports System.Text
Imports RALNETEC.DataAccess.clsEnums
Imports RALNETEC.DataAccess.clsFunctions

Public Class B_PropRejection
    Private miId As Integer
    Private miProposalId As Integer
    Private miMessageId As Integer
    ''' <summary>
    ''' The enum is written into the SQL text as its underlying integer.
    ''' </summary>
    Private miRejectionType As enRejectionType
    Private msRejectionNo As String
    Private mdtRejectionDate As Date
    Private miRejectBy As Integer
    Private miVerifyBy As Integer
    Private miValidateBy As Integer
    Private msRejectionRemarks As String
    ''' <summary>
    ''' GetRejectionList sorts on Version, and GetMaxVersion reports its highest value for a
    ''' proposal, message and rejection type.
    ''' </summary>
    Private miVersion As Integer

    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property
    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Public Property MessageId() As Integer
        Get
            Return miMessageId
        End Get
        Set(ByVal Value As Integer)
            miMessageId = Value
        End Set
    End Property
    Public Property RejectionType() As enRejectionType
        Get
            Return miRejectionType
        End Get
        Set(ByVal Value As enRejectionType)
            miRejectionType = Value
        End Set
    End Property
    Public Property RejectionNo() As String
        Get
            Return msRejectionNo
        End Get
        Set(ByVal Value As String)
            msRejectionNo = Value
        End Set
    End Property
    Public Property RejectionDate() As Date
        Get
            Return mdtRejectionDate
        End Get
        Set(ByVal Value As Date)
            mdtRejectionDate = Value
        End Set
    End Property
    Public Property RejectBy() As Integer
        Get
            Return miRejectBy
        End Get
        Set(ByVal Value As Integer)
            miRejectBy = Value
        End Set
    End Property
    Public Property VerifyBy() As Integer
        Get
            Return miVerifyBy
        End Get
        Set(ByVal Value As Integer)
            miVerifyBy = Value
        End Set
    End Property
    Public Property ValidateBy() As Integer
        Get
            Return miValidateBy
        End Get
        Set(ByVal Value As Integer)
            miValidateBy = Value
        End Set
    End Property
    Public Property RejectionRemarks() As String
        Get
            Return msRejectionRemarks
        End Get
        Set(ByVal Value As String)
            msRejectionRemarks = Value
        End Set
    End Property
    Public Property Version() As Integer
        Get
            Return miVersion
        End Get
        Set(ByVal Value As Integer)
            miVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts every field except Id, because the key comes back from AddData. A failure rolls
    ''' back, is logged and does not reach the caller, and the function returns no value either way.
    ''' </summary>
    Public Function Save()
        Dim lsSQL As String
        Try
            ' VerifyBy is read through its property here, and the property getter returns
            ' miVerifyBy, so the value is the same as the field's.
            lsSQL = "Insert Into B_PropRejection (ProposalId, MessageId, RejectionType, RejectionNo, RejectionDate, RejectBy, VerifyBy, ValidateBy, RejectionRemarks,  Version) " & vbCrLf & _
                "VALUES (" & miProposalId & "," & miMessageId & "," & miRejectionType & "," & GetQuote(msRejectionNo) & "," & GetQuote(mdtRejectionDate) & "," & miRejectBy & _
                ", " & VerifyBy & "," & miValidateBy & "," & GetQuote(msRejectionRemarks) & "," & miVersion & ")"
            ' Id is set before CommitTrans, so if the commit throws, Id already holds the new key
            ' even though the rollback runs.
            Id = CInt(AddData(lsSQL.ToString, "B_PropRejection"))
            CommitTrans()
        Catch Ex As Exception
            RollBackTrans()
            ErrorLog(Today, "RALNETEC.BPAMS", "B_PropRejection", "Save", Ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Always filters on the proposal. Each optional filter is a comma-separated list, and a blank
    ''' list adds no condition. For example, psMessageId "3, 7" adds " AND MessageId In (3,7)". Rows
    ''' come back ordered by Version, lowest first.
    ''' </summary>
    Public Function GetRejectionList(ByVal piProposalid As Integer, Optional ByVal psMessageId As String = "", Optional ByVal psRejectionType As String = "", Optional ByVal piVersion As String = "") As DataTable
        Dim lsSQL As New StringBuilder
        Dim lodt As DataTable
        Try
            lsSQL.Append(" Select Id, ProposalId, MessageId, RejectionType, RejectionNo, RejectionDate, RejectBy, VerifyBy, ValidateBy, ").Append(" RejectionRemarks, Version ").Append(" From B_PropRejection ").Append(" Where  ProposalId =").Append(piProposalid)
            ' Every list passes through ToIntegerList, so only parsed integers reach the SQL text.
            ' A non-numeric entry raises ArgumentException, which the Catch logs, and the function
            ' then returns Nothing.
            If Trim(psMessageId) <> "" Then
                lsSQL.Append(" AND MessageId In (").Append(ToIntegerList(psMessageId)).Append(")")
            End If
            If Trim(psRejectionType) <> "" Then
                lsSQL.Append(" AND RejectionType IN (").Append(ToIntegerList(psRejectionType)).Append(")")
            End If
            If Trim(piVersion) <> "" Then
                lsSQL.Append(" AND Version IN ( ").Append(ToIntegerList(piVersion)).Append(")")
            End If
            lsSQL.Append(" Order By Version Asc")
            lodt = GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            Return lodt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropRejection", "GetRejectionList", ex.Message)
        Finally
            If lodt IsNot Nothing Then
                lodt.Dispose()
            End If
            lodt = Nothing
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Splits on commas, trims and parses each part, and rebuilds the list with invariant-culture
    ''' digits. For example, "5, 12,3" becomes "5,12,3". An empty part, as in "5,,3", fails to parse
    ''' and throws. Callers only pass non-blank text.
    ''' </summary>
    Private Shared Function ToIntegerList(ByVal psValues As String) As String
        Dim loList As New StringBuilder
        For Each lsPart As String In psValues.Split(","c)
            Dim liValue As Integer
            If Not Integer.TryParse(Trim(lsPart), liValue) Then
                Throw New ArgumentException("List contains a value that is not a whole number.")
            End If
            If loList.Length > 0 Then
                loList.Append(",")
            End If
            loList.Append(liValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return loList.ToString
    End Function
    ''' <summary>
    ''' Isnull(Max(Version),0) turns "no matching rows" into 0 rather than NULL, so CInt succeeds.
    ''' Existing versions 1 and 2 give 2. On an error the function logs and returns its default of
    ''' 0, which looks the same as having no rows. Unlike the other queries, it calls GetData with
    ''' the SQL alone.
    ''' </summary>
    Public Function GetMaxVersion(ByVal piProposalId As Integer, ByVal piMessageId As Integer, ByVal piRejectionType As Integer) As Integer
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Select Isnull(Max(Version),0) as Version From B_PropRejection  ").Append(" Where ProposalId =").Append(piProposalId).Append(" And MessageId=").Append(piMessageId).Append(" And RejectionType=").Append(piRejectionType)
            GetMaxVersion = CInt(GetData(lsSQL.ToString).Tables(0).Rows(0).Item("Version"))
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropRejection", "GetMaxVersion", ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Changes only the date, the number, the three user ids and the remarks of the row with key
    ''' Id. ProposalId, MessageId, RejectionType and Version stay as stored. No transaction call is
    ''' made here, and errors are logged and then rethrown.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Update B_PropRejection set  ").Append(" RejectionDate = ").Append(GetQuote(mdtRejectionDate)).Append(",").Append(" RejectionNo = ").Append(GetQuote(msRejectionNo)).Append(",").Append(" RejectBy = ").Append(miRejectBy).Append(",").Append(" VerifyBy = ").Append(miVerifyBy).Append(",").Append(" ValidateBy = ").Append(miValidateBy).Append(",").Append(" RejectionRemarks = ").Append(GetQuote(msRejectionRemarks))
            lsSQL.Append(" Where  Id= ").Append(miId)
            UpdateData(lsSQL.ToString, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_PropRejection", "Update", ex.Message)
            Throw (ex)
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the row whose Id equals piID into this instance. When no row matches, every field
    ''' keeps its previous value.
    ''' </summary>
    Public Function GetMayDetail(ByVal piID As Long)
        Dim lssql As String
        Dim lodt As DataTable
        Try
            lssql = "SELECT Id, ProposalId, MessageId, RejectionType, RejectionNo, RejectionDate, RejectBy, VerifyBy, ValidateBy, RejectionRemarks, Version " & _
                "From B_PropRejection " & _
                "Where Id= " & piID

            lodt = GetData(lssql, "", Nothing, "TCDataSource").Tables(0)
            If lodt.Rows.Count > 0 Then
                Ini_Process(lodt.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_PropRejection", "GetMayDetail", ex.Message)
        Finally
            lssql = Nothing
            lodt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies one row's columns into the properties. CStr and CDate throw on a DBNull value, so a
    ''' NULL RejectionNo, RejectionRemarks or RejectionDate fails here. RejectionType receives an
    ''' Integer and relies on implicit conversion to the enum.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As DataRow)
        Id = CInt(pyDataRow.Item("ID"))
        ProposalId = CInt(pyDataRow.Item("ProposalID"))
        MessageId = CInt(pyDataRow.Item("MessageId"))
        RejectionType = CInt(pyDataRow.Item("RejectionType"))
        RejectionNo = CStr(pyDataRow.Item("RejectionNo"))
        RejectionDate = CDate(pyDataRow.Item("RejectionDate"))
        RejectBy = CInt(pyDataRow.Item("RejectBy"))
        VerifyBy = CInt(pyDataRow.Item("VerifyBy"))
        ValidateBy = CInt(pyDataRow.Item("ValidateBy"))
        RejectionRemarks = CStr(pyDataRow.Item("RejectionRemarks"))
        Version = CInt(pyDataRow.Item("Version"))
    End Sub
End Class
