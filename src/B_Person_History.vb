' Maps rows of RS_UserRegHistory onto an object whose fields back its properties. Save inserts the
' fields as a new row whose Version is one more than the person's current highest, and keeps the
' new key in HistoryID. GetDetailsByPersonId and GetMyDetailById load a single row into the fields
' through Ini_PersonHistory, or set HistoryID to 0 when nothing matches, and Update writes all
' fields back by HistoryID. GetPersonHistory, GetPersonAttachmentHistory and GetMaxHistoryID are
' queries whose filters come from their arguments, not from the fields. Errors are logged through
' clsFunctions.ErrorLog, and only Update passes them on to the caller.
Option Strict On
Option Explicit On

Imports System
Imports System.Text
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess

Public Class B_Person_History
    Private miPersonId As Integer
    Private miDesigId As Integer
    Private mdtHistoryDate As Date
    Private msRegistrationNo As String
    Private mdtValidityDate As Date
    Private miVersion As Integer
    ''' <summary>
    ''' Primary key of the row. It is set by Save from the AddData result, by the loaders from the
    ''' row they read, or to 0 when a loader finds nothing.
    ''' </summary>
    Private miHistoryID As Integer
    Private msIPAddress As String
    Private msCreatedBY As String
    Private msVerifiedBy As String
    Private mdtVerifiedOn As Date
    Private msVerifiedIPAddress As String
    ''' <summary>
    ''' Held as Short and written unquoted. The Flag filters in GetPersonHistory and
    ''' GetDetailsByPersonId compare against this column.
    ''' </summary>
    Private miFlag As Short
    Public Sub New()
    End Sub
    Public Property PersonId() As Integer
        Get
            Return miPersonId
        End Get
        Set(ByVal value As Integer)
            miPersonId = value
        End Set
    End Property
    Public Property DesignID() As Integer
        Get
            Return miDesigId
        End Get
        Set(ByVal value As Integer)
            miDesigId = value
        End Set
    End Property
    Public Property HistoryDate() As Date
        Get
            Return mdtHistoryDate
        End Get
        Set(ByVal value As Date)
            mdtHistoryDate = value
        End Set
    End Property
    Public Property RegistrationNo() As String
        Get
            Return msRegistrationNo
        End Get
        Set(ByVal value As String)
            msRegistrationNo = value
        End Set
    End Property
    Public Property ValidityDate() As Date
        Get
            Return mdtValidityDate
        End Get
        Set(ByVal value As Date)
            mdtValidityDate = value
        End Set
    End Property
    Public Property Version() As Integer
        Get
            Return miVersion
        End Get
        Set(ByVal value As Integer)
            miVersion = value
        End Set
    End Property
    Public Property HistoryID() As Integer
        Get
            Return miHistoryID
        End Get
        Set(ByVal value As Integer)
            miHistoryID = value
        End Set
    End Property
    Public Property IPAddress() As String
        Get
            Return msIPAddress
        End Get
        Set(ByVal value As String)
            msIPAddress = value
        End Set
    End Property
    Public Property CreatedBY() As String
        Get
            Return msCreatedBY
        End Get
        Set(ByVal value As String)
            msCreatedBY = value
        End Set
    End Property
    Public Property VerifiedBy() As String
        Get
            Return msVerifiedBy
        End Get
        Set(ByVal value As String)
            msVerifiedBy = value
        End Set
    End Property
    Public Property VerifiedOn() As Date
        Get
            Return mdtVerifiedOn
        End Get
        Set(ByVal value As Date)
            mdtVerifiedOn = value
        End Set
    End Property
    Public Property VerifiedIPAddress() As String
        Get
            Return msVerifiedIPAddress
        End Get
        Set(ByVal value As String)
            msVerifiedIPAddress = value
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
    ''' <summary>
    ''' Any value already in Version is ignored, because the inserted version is computed from the
    ''' table. HistoryID is not in the column list, so it is taken from AddData's return value.
    ''' </summary>
    Public Function Save() As Object
        Try
            Dim lsSql As String
            Dim lsVersion As String
            Dim lsHistoryDate As String
            ' IsNull turns an empty history into 1, so a person's first insert gets Version 2. If
            ' the highest stored version is 4, the new row gets 5.
            lsSql = "select IsNull(Max(Version),1) as Version from RS_UserRegHistory where PersonId=" & miPersonId
            lsVersion = CStr(clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "DataSource", Nothing).Tables(0).Rows(0).Item("Version"))
            lsSql = "Insert Into RS_UserRegHistory (PersonId,DesignID,HistoryDate, RegistrationNo,ValidityDate,Version,IPAddress, CreatedBY , VerifiedBy , VerifiedOn , VerifiedIPAddress , Flag "
            ' In VB, + binds tighter than &, so CDbl(lsVersion) + 1 is added numerically before
            ' concatenation. For example, "4" becomes 5, not "41".
            lsSql += ")" & vbCrLf & "VALUES (" & miPersonId & "," & miDesigId & "," & _
                    clsFunctions.GetQuote(mdtHistoryDate, False) & "," & clsFunctions.GetQuote(msRegistrationNo, False) & "," & clsFunctions.GetQuote(ValidityDate, False) & _
                     ", " & CDbl(lsVersion) + 1 & "," & clsFunctions.GetQuote(msIPAddress, False) & "," & clsFunctions.GetQuote(msCreatedBY, False) & ", " & _
                    clsFunctions.GetQuote(msVerifiedBy, False) & "," & clsFunctions.GetQuote(mdtVerifiedOn, False) & "," & _
                    clsFunctions.GetQuote(msVerifiedIPAddress, False) & "," & miFlag & ")"
            ' On success HistoryID points to the inserted row, which lets Update be called on the
            ' same object afterwards.
            miHistoryID = CInt(clsDataAccessFunctions.AddData(lsSql.ToString(), "RS_UserRegHistory", "TCDataSource", Nothing))
            clsDataAccessFunctions.CommitTrans(True, "DataSource")
        Catch mb As Exception
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Person_History", "Save", mb.Message)
        End Try
    End Function
    ''' <summary>
    ''' The arguments deliberately share names with the private fields and hide them, so each filter
    ''' uses the value passed in. An argument of -1 or "" adds no condition for that column, and
    ''' calling with no arguments returns every row sorted by HistoryID ascending.
    ''' </summary>
    Public Function GetPersonHistory(Optional ByVal miPersonId As Integer = -1, Optional ByVal miVersion As Integer = -1, Optional ByVal miHistoryID As Integer = -1, Optional ByVal msFlag As String = "", Optional ByVal msDesignId As String = "", Optional ByVal psSortBy As String = "HistoryID", Optional ByVal pbSortAscending As Boolean = True) As DataSet
        Dim myDs As DataSet
        Dim mySql As New StringBuilder
        Try
            ' The constant "1 =1" condition lets every optional filter below start with AND,
            ' whichever ones are present.
            mySql.Append(" Select HistoryID,PersonId,DesignID,HistoryDate, RegistrationNo,ValidityDate,Version,IPAddress, CreatedBY , VerifiedBy , VerifiedOn , VerifiedIPAddress , Flag From RS_UserRegHistory ").Append(" Where 1 =1 ")
            If miPersonId <> -1 Then
                mySql.Append(" AND PersonId = ").Append(miPersonId)
            End If
            If miVersion <> -1 Then
                mySql.Append(" AND Version = ").Append(miVersion)
            End If
            If miHistoryID <> -1 Then
                mySql.Append(" AND HistoryID = ").Append(miHistoryID)
            End If
            If Trim(msFlag) <> "" Then
                ' Flag and DesignID lists are pasted inside IN (...) verbatim, so they are checked
                ' first with IsNumberList. For example, "1,2" passes and "1 or 1" throws, which is
                ' then caught and logged.
                If Not IsNumberList(msFlag) Then Throw New ArgumentException("Invalid flag list.", "msFlag")
                mySql.Append(" AND Flag In (").Append(msFlag).Append(")")
            End If
            If Trim(msDesignId) <> "" Then
                If Not IsNumberList(msDesignId) Then Throw New ArgumentException("Invalid designation list.", "msDesignId")
                mySql.Append(" AND DesignID In (").Append(msDesignId).Append(")")
            End If
            If psSortBy <> "" Then
                ' Only word characters, dots, square brackets, spaces and commas are allowed. For
                ' example, "[Version], HistoryDate" passes, while anything with quotes, dashes or
                ' parentheses throws.
                If Not Regex.IsMatch(psSortBy, "^[\w\.\[\]\s,]+$") Then Throw New ArgumentException("Invalid sort expression.", "psSortBy")
                mySql.Append(" Order By ").Append(psSortBy)
                ' DESC is appended after the whole expression. With "Version, HistoryDate", only
                ' HistoryDate sorts descending and Version stays ascending.
                If pbSortAscending = False Then
                    mySql.Append(" DESC ")
                End If
            Else
                ' An empty sort expression falls back to HistoryID ascending, and pbSortAscending
                ' is ignored in that case.
                mySql.Append(" Order By  HistoryID  ASC ")
            End If
            myDs = clsDataAccessFunctions.GetData(mySql.ToString(), "", Nothing, "TCDataSource", Nothing)
            Return myDs
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_Person_History", "GetPersonHistory", ex.Message)
        Finally
            If Not (myDs Is Nothing) Then
                myDs.Dispose()
            End If
            myDs = Nothing
            mySql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Accepts one or more optionally signed integers, each optionally in single quotes, separated
    ''' by commas with optional surrounding spaces. For example, " 5 , '-2'" matches and "5,,6" does
    ''' not.
    ''' </summary>
    Private Shared Function IsNumberList(ByVal psList As String) As Boolean
        Return Regex.IsMatch(psList, "^\s*'?-?\d+'?(\s*,\s*'?-?\d+'?)*\s*$")
    End Function
    ''' <summary>
    ''' Loads the row for a person with a given Flag into this object. The query has no ORDER BY, so
    ''' when several rows match, which one comes first is decided by the database.
    ''' </summary>
    Public Function GetDetailsByPersonId(ByVal piPersonId As Integer, ByVal piFlag As Integer) As Object
        Dim lDataSet As DataSet
        Dim lSQL As New StringBuilder
        Try
            lSQL.Append(" Select HistoryID,PersonId,DesignID,HistoryDate, " & _
                       " RegistrationNo,ValidityDate,Version,IPAddress, " & _
                       " CreatedBY , VerifiedBy , VerifiedOn , VerifiedIPAddress , " & _
                       " Flag From RS_UserRegHistory ").Append(" Where PersonId=").Append(piPersonId).Append(" And Flag=").Append(piFlag)
            lDataSet = clsDataAccessFunctions.GetData(lSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            If lDataSet.Tables(0).Rows.Count <> 0 Then
                Ini_PersonHistory(lDataSet.Tables(0).Rows(0))
            Else
                ' HistoryID = 0 is the not-found marker callers can test. The other fields keep
                ' the values they had before the call.
                Me.miHistoryID = 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_Person_History", "GetDetailsByPersonId", ex.Message)
        Finally
            If Not (lDataSet Is Nothing) Then
                lDataSet.Dispose()
            End If
            lDataSet = Nothing
            lSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same load-or-zero behaviour as GetDetailsByPersonId, but matched on the primary key, so at
    ''' most the row with that HistoryID is used.
    ''' </summary>
    Public Function GetMyDetailById(ByVal piHistoryID As Integer) As Object
        Dim lDataSet As DataSet
        Dim lSQL As New StringBuilder
        Try
            lSQL.Append(" Select HistoryID,PersonId,DesignID,HistoryDate, " & _
                       " RegistrationNo,ValidityDate,Version,IPAddress, " & _
                       " CreatedBY , VerifiedBy , VerifiedOn , VerifiedIPAddress , " & _
                       " Flag From RS_UserRegHistory ").Append(" Where HistoryID=").Append(piHistoryID)
            lDataSet = clsDataAccessFunctions.GetData(lSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            If lDataSet.Tables(0).Rows.Count <> 0 Then
                Ini_PersonHistory(lDataSet.Tables(0).Rows(0))
            Else
                Me.miHistoryID = 0
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "B_Person_History", "GetMyDetailById", ex.Message)
        Finally
            If Not (lDataSet Is Nothing) Then
                lDataSet.Dispose()
            End If
            lDataSet = Nothing
            lSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' All thirteen columns go through CInt, CDate, CStr or CShort, which throw on DBNull. A row
    ''' with any NULL column is rejected partway through, and the exception reaches the calling
    ''' loader's handler.
    ''' </summary>
    Friend Sub Ini_PersonHistory(ByVal pyDataRow As DataRow)
        HistoryID = CInt(pyDataRow("HistoryID"))
        PersonId = CInt(pyDataRow("PersonId"))
        DesignID = CInt(pyDataRow("DesignID"))
        HistoryDate = CDate(pyDataRow("HistoryDate"))
        RegistrationNo = CStr(pyDataRow("RegistrationNo"))
        ValidityDate = CDate(pyDataRow("ValidityDate"))
        Version = CInt(pyDataRow("Version"))
        IPAddress = CStr(pyDataRow("IPAddress"))
        CreatedBY = CStr(pyDataRow("CreatedBY"))
        VerifiedBy = CStr(pyDataRow("VerifiedBy"))
        VerifiedOn = CDate(pyDataRow("VerifiedOn"))
        VerifiedIPAddress = CStr(pyDataRow("VerifiedIPAddress"))
        Flag = CShort(pyDataRow("Flag"))
    End Sub
    ''' <summary>
    ''' Returns history rows together with their attachments. The inner join matches PersonId to
    ''' ReferenceId and requires equal version numbers, so a history version with no attachment
    ''' yields no row.
    ''' </summary>
    Public Function GetPersonAttachmentHistory(ByVal iPersonId As Integer, Optional ByVal miVersion As Integer = -1) As DataTable
        Dim myDt As DataTable
        Dim mySql As New StringBuilder
        Try
            ' RA.Version <> 0 leaves out attachments stored under version 0. Ambiguous columns are
            ' qualified with BP or RA because both tables share Version and the audit columns.
            mySql.Append(" Select HistoryID,PersonId,DesignID,HistoryDate, RegistrationNo, ").Append(" ValidityDate,BP.Version,IPAddress,RA.AttachedFileName ,RA.Attachment, BP.CreatedBY , BP.VerifiedBy , BP.VerifiedOn , BP.VerifiedIPAddress , BP.Flag ").Append(" From RS_UserRegHistory BP ").Append(" Inner join Record_Attachments RA  on BP.PersonId=RA.ReferenceId and BP.Version = RA.version ").Append(" Where  RA.Version <> 0 AND  BP.PersonId =").Append(iPersonId)
            ' -1 returns attachments for every version of the person; any other value limits the
            ' result to that version.
            If miVersion <> -1 Then
                mySql.Append(" AND BP.Version = ").Append(miVersion)
            End If
            mySql.Append(" Order By ValidityDate Asc")
            myDt = clsDataAccessFunctions.GetData(mySql.ToString(), "", Nothing, "TCDataSource", Nothing).Tables(0)
            Return myDt
        Catch mb As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Person_History", "GetPersonAttachmentHistory", mb.Message)
        Finally
            If Not (myDt Is Nothing) Then
                myDt.Dispose()
            End If
            myDt = Nothing
            mySql = Nothing
        End Try

    End Function
    ''' <summary>
    ''' When the person has no rows, Max yields NULL and CInt of DBNull throws. The exception is
    ''' logged, and the function returns Integer's default of 0 because no Return runs.
    ''' </summary>
    Public Function GetMaxHistoryID(ByVal iPersonId As Integer) As Integer
        Dim mysql As New StringBuilder
        Try
            mysql.Append(" Select Max(HistoryID) as HistoryID From RS_UserRegHistory  ").Append(" Where PersonId =").Append(iPersonId)
            Return CInt(clsDataAccessFunctions.GetData(mysql.ToString(), "", Nothing, "DataSource", Nothing).Tables(0).Rows(0).Item("HistoryID"))
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "RS_UserRegHistory", "GetMaxHistoryID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overwrites every column, including PersonId and Version, from the current fields for the row
    ''' matching HistoryID. The fields should therefore come from a loader or a previous Save.
    ''' </summary>
    Public Function Update() As Object
        Dim mysql As New StringBuilder
        Try
            ' Version is copied from the property unchanged, so an update never bumps the version;
            ' Save is the only place a new version number is computed.
            mysql.Append(" Update RS_UserRegHistory  set  ").Append(" PersonId  = ").Append(PersonId).Append(",").Append(" DesignID  =").Append(DesignID).Append(",").Append(" HistoryDate  = ").Append(clsFunctions.GetQuote(HistoryDate, False)).Append(",").Append(" RegistrationNo  = ").Append(clsFunctions.GetQuote(RegistrationNo, False)).Append(",").Append(" ValidityDate  = ").Append(clsFunctions.GetQuote(ValidityDate, False)).Append(",").Append(" IPAddress  = ").Append(clsFunctions.GetQuote(IPAddress, False)).Append(",").Append(" CreatedBY   = ").Append(clsFunctions.GetQuote(CreatedBY, False)).Append(",").Append(" VerifiedBy   = ").Append(clsFunctions.GetQuote(VerifiedBy, False)).Append(",").Append(" VerifiedOn   = ").Append(clsFunctions.GetQuote(VerifiedOn, False)).Append(",").Append(" VerifiedIPAddress   = ").Append(clsFunctions.GetQuote(VerifiedIPAddress, False)).Append(",").Append(" Flag   = ").Append(Flag).Append(",").Append(" Version  =" & vbTab & " ").Append(Version)
            mysql.Append(" where HistoryID = ").Append(HistoryID)
            clsDataAccessFunctions.UpdateData(mysql.ToString(), "TCDataSource", Nothing)

        Catch mb As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "RS_UserRegHistory", "Update", mb.Message)
            ' Unlike the other methods, Update rethrows after logging, so callers must handle a
            ' failed update themselves.
            Throw mb
        Finally
            mysql = Nothing
        End Try
    End Function


End Class
