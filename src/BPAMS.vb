' Two row classes load, insert, change and delete records of the B_SiteProgressLibrary and
' B_SiteProgress tables, and a filter module cleans list text before it is put into SQL. Each
' property wraps one private field, and each method builds a SQL string from those properties or
' from its arguments. The string goes to AddData, GetData, UpdateData or DeleteData with the
' "TCDataSource" name. GetMyDetails and GetDetailsPropId copy the first returned row into the
' object through Ini_sub, while the list methods return DataSet or DataTable results. When a call
' fails, the error goes to ErrorLog and is swallowed in every method except B_SiteProgress.Update,
' which logs the error and then rethrows it.
#Region " Imports "
Imports System
Imports System.DateTime
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports RALNETEC.DataAccess
Imports System.EventArgs
Imports System.Object
Imports System.Collections.SortedList
Imports System.Convert
#End Region

#Region " B_SiteProgressLibrary Class "
''' <remarks>
''' 	This class is used to represent a row in the '[dbo].[B_SiteProgressLibrary]' table.
''' </remarks>
Public Class B_SiteProgressLibrary
#Region "Enums"

    ''' <summary>
    ''' Members take the default values Common = 0, North = 1, South = 2, East = 3 and West = 4.
    ''' Save writes that number into the Direction column, and Ini_sub converts the stored number
    ''' back to a member.
    ''' </summary>
    Public Enum enDirection
        Common
        North
        South
        East
        West

    End Enum
#End Region

#Region " Member Variables "

    'Primary key for B_SiteProgressLibrary.
    Private miID As Int32
    ''' <summary>
    ''' Holds the Id of the B_SiteProgress row that owns this attachment, which is the join
    ''' GetDetailByParentId uses.
    ''' </summary>
    Private miParentId As Int32
    Private miAttachmentType As Int32
    ''' <summary>
    ''' Holds text even though its prefix marks an integer. Save quotes it through GetQuote.
    ''' </summary>
    Private miFileName As String
    Private msAttachmentPath As String
    ''' <summary>
    ''' Only Save, Ini_sub and the Direction property touch this field.
    ''' </summary>
    Private menDirection As enDirection

#End Region

#Region " Properties "

    ''' <summary>
    ''' 	The primary key for B_SiteProgressLibrary
    ''' </summary>
    Public Property ID() As Int32
        Get
            Return miID
        End Get

        Set(ByVal Value As Int32)
            miID = Value
        End Set
    End Property

    Public Property ParentId() As Int32
        Get
            Return miParentId
        End Get

        Set(ByVal Value As Int32)
            miParentId = Value
        End Set
    End Property

    Public Property AttachmentType() As Int32
        Get
            Return miAttachmentType
        End Get

        Set(ByVal Value As Int32)
            miAttachmentType = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return miFileName
        End Get

        Set(ByVal Value As String)
            miFileName = Value
        End Set
    End Property

    Public Property AttachmentPath() As String
        Get
            Return msAttachmentPath
        End Get

        Set(ByVal Value As String)
            msAttachmentPath = Value
        End Set
    End Property

    Public Property Direction() As enDirection
        Get
            Return menDirection
        End Get

        Set(ByVal Value As enDirection)
            menDirection = Value
        End Set
    End Property
#End Region

#Region " Methods "

    ''' <summary>
    ''' 	Saves a B_SiteProgressLibrary
    ''' </summary>
    ''' <remarks>
    ''' 	This method inserts a record into the '[dbo].[B_SiteProgressLibrary]' table.
    ''' </remarks>
    Public Function Save()
        ' ParentId, AttachmentType and Direction go into the VALUES list as bare numbers, while
        ' FileName and AttachmentPath go through GetQuote. The column order in the INSERT must
        ' match the order of the values that follow it.
        Try
            Dim lsSQL As String

            'Insert a row in the table
            lsSQL = "INSERT INTO B_SiteProgressLibrary(ParentId, AttachmentType, FileName, AttachmentPath, Direction ) VALUES (" _
                    & ParentId _
                    & "," & AttachmentType _
                    & "," & GetQuote(FileName, False) _
                    & "," & GetQuote(AttachmentPath, False) _
                    & "," & Direction _
                    & ")"

            ' ID is overwritten with whatever AddData returns for this insert, so read ID only
            ' after Save returns. If AddData throws, ID keeps its earlier value and the exception
            ' is only logged.
            ID = AddData(lsSQL, "B_SiteProgressLibrary", "TCDataSource", Nothing)
            Return Nothing
        Catch lobjException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_SiteProgressLibrary", "Save", lobjException.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Loads one library row by Id into this object. When no row matches, only miID is reset to 0
    ''' and the other fields keep their old values, so callers test ID = 0 to detect "not found".
    ''' </summary>
    Public Function GetMyDetails(ByVal piId As Int32)

        Dim lobjDataSet As DataSet
        Dim lsbSQL As New StringBuilder()

        Try
            lsbSQL.Append(" Select Id, ParentId, AttachmentType, FileName, AttachmentPath, Direction ") _
                .Append(" From B_SiteProgressLibrary ") _
                .Append(" Where Id = " & piId)
            lobjDataSet = GetData(lsbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            ' Only the first row is used. Id is the table key, so at most one row is expected.
            If lobjDataSet.Tables(0).Rows.Count <> 0 Then
                Ini_sub(lobjDataSet.Tables(0).Rows(0))
            Else
                miID = 0
            End If
        Catch lobjException As Exception
            ErrorLog(Today, _
              "RALNETEC.BPAMS.FormTemplates", _
              "B_SiteProgressLibrary", _
              "GetSiteInformationById", _
              lobjException.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the attachments of one progress record together with the name of the person who
    ''' attached them. psAttachmentType and psDirection are optional comma lists of numbers. A blank
    ''' or all-space value adds no filter for that column.
    ''' </summary>
    Public Function GetDetailByParentId(ByVal piParentId As Int32, Optional ByVal psAttachmentType As String = "", Optional ByVal psDirection As String = "") As DataSet
        Dim lobjDataSet As DataSet
        Dim lsbSQL As New StringBuilder()

        Try
            ' The inner joins drop any attachment whose B_SiteProgress parent or whose AttachBy
            ' person has no matching row. Replace swaps each '$' in Person.Name for a space in
            ' AttachByName.
            lsbSQL.Append(" Select PL.Id, PL.ParentId, PL.AttachmentType, PL.FileName, PL.AttachmentPath, PL.Direction, SP.AttachBy, Replace(P.Name, '$', ' ') as AttachByName ") _
                .Append(" From B_SiteProgressLibrary PL Inner Join B_SiteProgress SP On SP.Id=PL.ParentId ") _
                .Append(" Inner Join Person P on P.PersonId= SP.AttachBy ") _
                .Append(" Where PL.ParentId = " & piParentId)
            ' The list is passed through FilterIdList, so "1, 3" stays "1, 3" and the SQL gains
            ' "AND PL.AttachmentType IN (1, 3)".
            If Trim(psAttachmentType) <> "" Then
                lsbSQL.Append(" AND PL.AttachmentType IN (" & SqlTextFilter.FilterIdList(psAttachmentType) & ") ")
            End If
            If Trim(psDirection) <> "" Then
                lsbSQL.Append(" AND PL.Direction IN (" & SqlTextFilter.FilterIdList(psDirection) & ") ")
            End If

            lobjDataSet = GetData(lsbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)

            Return lobjDataSet
        Catch lobjException As Exception
            ErrorLog(Today, _
              "RALNETEC.BPAMS.FormTemplates", _
              "B_SiteProgressLibrary", _
              "GetDetailByParentId", _
              lobjException.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies a result row into the properties, converting each column value straight to the
    ''' property's type. Every column named here must exist in the row and must not be null.
    ''' </summary>
    Friend Sub Ini_sub(ByVal pyDataRow As DataRow)
        ID = pyDataRow("Id")
        ParentId = pyDataRow("ParentId")
        AttachmentType = pyDataRow("AttachmentType")
        FileName = pyDataRow("FileName")
        AttachmentPath = pyDataRow("AttachmentPath")
        ' The numeric Direction column becomes an enDirection member, so the value 2 gives South.
        Direction = pyDataRow("Direction")
    End Sub

    ''' <summary>
    ''' Deletes one library row by Id inside a transaction. The Boolean returned by BeginTrans is
    ''' handed to both CommitTrans and RollBackTrans.
    ''' </summary>
    Public Function DeleteByID(ByVal piId As Int32)
        Dim lblnBeginTrans As Boolean
        Dim lsDeleteSQL As String

        Try
            ' The flag must be set before the delete so that the Catch block can pass the same
            ' value to RollBackTrans if DeleteData throws.
            lblnBeginTrans = BeginTrans("TCDataSource")

            lsDeleteSQL = " Delete From B_SiteProgressLibrary where Id = " & piId
            DeleteData(lsDeleteSQL, "TCDataSource", Nothing)

            CommitTrans(lblnBeginTrans, "TCDataSource")
        Catch lobjException As Exception
            ErrorLog(Today, _
              "RALNETEC.BPAMS.FormTemplates", _
              "B_SiteProgressLibrary", _
              "DeleteByID", _
              lobjException.Message)
            ' Runs after the error is logged. The exception is not rethrown, so the caller cannot
            ' tell that the delete failed.
            RollBackTrans(lblnBeginTrans, "TCDataSource")
        Finally
            lsDeleteSQL = Nothing
        End Try
    End Function

#End Region


End Class

#End Region

''' <summary>
''' Represents one progress entry of a proposal, identified either by Id or by the pair ProposalId
''' and SerialNo. It offers insert, full update, single-row loads and several list queries.
''' </summary>
Public Class B_SiteProgress

#Region " Member Variables "

    'Primary key for B_SiteProgress.
    Private miID As Int32
    ''' <summary>
    ''' Used as the main filter in GetDetailsPropId, GetSiteProgressByPropId and GetSILList.
    ''' </summary>
    Private miProposalID As Int32
    Private miMessageId As Int32
    Private miType As Int32
    Private miSubType As Int32
    Private miSerialNo As Int32
    ''' <summary>
    ''' Dates are written through GetQuote in Save and Update. A Date field that was never set holds
    ''' the Date type's default value, and that value is what gets written.
    ''' </summary>
    Private mdtAttachDate As Date
    Private miAttachBy As Int32
    Private miStatus As Int32
    Private msRemarks As String
    Private mdtPlannedDate As Date
    Private mdtActualDate As Date
    ''' <summary>
    ''' Stored as one quoted string, not as separate rows, so any list format inside it is kept
    ''' exactly as given.
    ''' </summary>
    Private msDeptIDs As String
    Private miThirdPartyID As Int32
    Private miRecommendation As Int32
    Private miInspectionType As Int32
    Private miFlowID As Int32
    Private msInspectionTeam As String


#End Region

#Region " Properties "

    ''' <summary>
    ''' 	The primary key for B_SiteProgress
    ''' </summary>
    Public Property ID() As Int32
        Get
            Return miID
        End Get

        Set(ByVal Value As Int32)
            miID = Value
        End Set
    End Property

    Public Property ProposalID() As Int32
        Get
            Return miProposalID
        End Get

        Set(ByVal Value As Int32)
            miProposalID = Value
        End Set
    End Property

    Public Property MessageId() As Int32
        Get
            Return miMessageId
        End Get

        Set(ByVal Value As Int32)
            miMessageId = Value
        End Set
    End Property

    Public Property Type() As Int32
        Get
            Return miType
        End Get

        Set(ByVal Value As Int32)
            miType = Value
        End Set
    End Property

    Public Property SubType() As Int32
        Get
            Return miSubType
        End Get

        Set(ByVal Value As Int32)
            miSubType = Value
        End Set
    End Property

    Public Property SerialNo() As Int32
        Get
            Return miSerialNo
        End Get

        Set(ByVal Value As Int32)
            miSerialNo = Value
        End Set
    End Property

    Public Property AttachBy() As Int32
        Get
            Return miAttachBy
        End Get

        Set(ByVal Value As Int32)
            miAttachBy = Value
        End Set
    End Property

    Public Property Status() As Int32
        Get
            Return miStatus
        End Get

        Set(ByVal Value As Int32)
            miStatus = Value
        End Set
    End Property

    Public Property AttachDate() As Date
        Get
            Return mdtAttachDate
        End Get

        Set(ByVal Value As Date)
            mdtAttachDate = Value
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

    Public Property PlannedDate() As Date
        Get
            Return mdtPlannedDate
        End Get

        Set(ByVal Value As Date)
            mdtPlannedDate = Value
        End Set
    End Property

    Public Property ActualDate() As Date
        Get
            Return mdtActualDate
        End Get

        Set(ByVal Value As Date)
            mdtActualDate = Value
        End Set
    End Property

    Public Property DeptIDs() As String
        Get
            Return msDeptIDs
        End Get

        Set(ByVal Value As String)
            msDeptIDs = Value
        End Set
    End Property

    Public Property ThirdPartyID() As Int32
        Get
            Return miThirdPartyID
        End Get

        Set(ByVal Value As Int32)
            miThirdPartyID = Value
        End Set
    End Property

    Public Property Recommendation() As Int32
        Get
            Return miRecommendation
        End Get

        Set(ByVal Value As Int32)
            miRecommendation = Value
        End Set
    End Property

    Public Property InspectionType() As Int32
        Get
            Return miInspectionType
        End Get

        Set(ByVal Value As Int32)
            miInspectionType = Value
        End Set
    End Property

    Public Property FlowID() As Int32
        Get
            Return miFlowID
        End Get

        Set(ByVal Value As Int32)
            miFlowID = Value
        End Set
    End Property

    Public Property InspectionTeam() As String
        Get
            Return msInspectionTeam
        End Get

        Set(ByVal Value As String)
            msInspectionTeam = Value
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' 	Saves a B_SiteProgress
    ''' </summary>
    ''' <remarks>
    ''' 	This method inserts a record into the '[dbo].[B_SiteProgress]' table.
    ''' </remarks>
    Public Function Save()
        ' The INSERT lists 17 columns and the VALUES part appends 17 values in the same order.
        ' Adding a field means adding it in both places at the same position.
        Try

            Dim lsSQL As String

            'Insert a row in the table
            lsSQL = "INSERT INTO B_SiteProgress(ProposalId, MessageId, Type, SubType, SerialNo, AttachDate, AttachBy, Status, Remarks,PlannedDate,ActualDate,DeptIDs, ThirdPartyID ,Recommendation,InspectionType,FlowID,InspectionTeam) VALUES (" _
                    & ProposalID _
                    & "," & MessageId _
                    & "," & Type _
                    & "," & SubType _
                    & "," & SerialNo _
                    & "," & GetQuote(AttachDate, False) _
                    & "," & AttachBy _
                    & "," & Status _
                    & "," & GetQuote(Remarks, False) _
                    & "," & GetQuote(PlannedDate, False) _
                    & "," & GetQuote(ActualDate, False) _
                    & "," & GetQuote(DeptIDs, False) _
                    & "," & ThirdPartyID _
                    & "," & Recommendation _
                    & "," & InspectionType _
                    & "," & FlowID _
                    & "," & GetQuote(InspectionTeam, False) _
                    & ")"

            ' ID takes the value AddData returns. After an exception, ID is left unchanged and the
            ' error is only logged.
            ID = AddData(lsSQL, "B_SiteProgress", "TCDataSource", Nothing)
            Return Nothing
        Catch lobjException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "B_SiteProgress", "Save", lobjException.Message)
        Finally
        End Try
    End Function


    Public Function Update()
        ' Overwrites every column of the row whose Id equals ID with the current property values.
        ' The object should first be filled through GetMyDetails or GetDetailsPropId, or the unset
        ' fields will replace the stored data.
        Dim lsbSQL As New StringBuilder()

        Try
            lsbSQL.Append(" Update B_SiteProgress set  ") _
                .Append(" ProposalId = " & ProposalID & ",") _
                .Append(" MessageId = " & MessageId & ",") _
                .Append(" Type = " & Type & ",") _
                .Append(" SubType = " & SubType & ",") _
                .Append(" SerialNo = " & SerialNo & ",") _
                .Append(" AttachDate = " & GetQuote(AttachDate, False) & ",") _
                .Append(" AttachBy = " & AttachBy & ",") _
              .Append(" Remarks = " & GetQuote(Remarks, False) & ",") _
                  .Append(" PlannedDate = " & GetQuote(PlannedDate, False) & ",") _
                  .Append(" ActualDate = " & GetQuote(ActualDate, False) & ",") _
                  .Append(" DeptIDs = " & GetQuote(DeptIDs, False) & ",") _
                  .Append(" ThirdPartyID = " & ThirdPartyID & ",") _
                     .Append(" Status = " & Status & ",") _
                   .Append(" Recommendation = " & Recommendation & ",") _
                   .Append(" InspectionType = " & InspectionType & ",") _
              .Append(" FlowID = " & FlowID & ",") _
              .Append(" InspectionTeam = " & GetQuote(InspectionTeam, False) & "") _
                  .Append(" Where Id = " & ID)

            ' Exactly one comma-free clause, InspectionTeam, comes before WHERE. Any new column
            ' has to end with a comma and go ahead of it.
            UpdateData(lsbSQL.ToString(), "TCDataSource", Nothing)
        Catch lobjException As Exception
            ErrorLog(Today, _
                  "RALNETEC.BPAMS.FormTemplates", _
                  "B_SiteProgress", _
                  "Update", _
                  lobjException.Message)
            ' Unlike the other methods, Update passes the failure on to the caller after logging
            ' it.
            Throw lobjException
        Finally
            lsbSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' 	This method retrieves a row from the '[dbo].[B_SiteProgress]' table.
    ''' </summary>
    ''' <remarks>
    ''' 	It Selects a single record from the table by its primary key.
    ''' </remarks>
    Public Function GetMyDetails(ByVal piId As Int32)

        ' Loads the row with Id = piId. When nothing matches, only miID becomes 0 and the other
        ' properties keep their earlier values.
        Dim lobjDataSet As DataSet
        Dim lsbSQL As New StringBuilder()

        Try
            lsbSQL.Append(" Select Id, ProposalId, MessageId, Type, SubType, SerialNo, AttachDate, AttachBy, Status, Remarks, ") _
                .Append(" PlannedDate,ActualDate,DeptIDs, ThirdPartyID,Recommendation,InspectionType,FlowID,InspectionTeam  From B_SiteProgress ") _
                .Append(" Where Id = " & piId)
            lobjDataSet = GetData(lsbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            If lobjDataSet.Tables(0).Rows.Count <> 0 Then
                Ini_sub(lobjDataSet.Tables(0).Rows(0))
            Else
                miID = 0
            End If
        Catch lobjException As Exception
            ErrorLog(Today, _
              "RALNETEC.BPAMS.FormTemplates", _
              "B_SiteInformation", _
              "GetSiteInformationById", _
              lobjException.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the entry for one proposal and serial number. If several rows share that pair, only
    ''' the first row returned is copied, and if none match, ID is set to 0.
    ''' </summary>
    Public Function GetDetailsPropId(ByVal piProposalId As Int32, ByVal piSerialNo As Int32)

        Dim lobjDataSet As DataSet
        Dim lsbSQL As New StringBuilder()

        Try
            lsbSQL.Append(" Select Id, ProposalId, MessageId, Type, SubType, SerialNo, AttachDate, AttachBy, Status, Remarks, ") _
                .Append(" PlannedDate,ActualDate,DeptIDs, ThirdPartyID,Recommendation,InspectionType,FlowID,InspectionTeam  From B_SiteProgress ") _
                .Append(" Where ProposalId = " & piProposalId) _
                .Append(" And SerialNo=" & piSerialNo)
            lobjDataSet = GetData(lsbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            If lobjDataSet.Tables(0).Rows.Count <> 0 Then
                Ini_sub(lobjDataSet.Tables(0).Rows(0))
            Else
                miID = 0
            End If
        Catch lobjException As Exception
            ErrorLog(Today, _
              "RALNETEC.BPAMS.FormTemplates", _
              "B_SiteInformation", _
              "GetSiteInformationById", _
              lobjException.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Column names must match the SELECT lists of GetMyDetails, GetDetailsPropId and
    ''' GetSiteProgressByPropId. A null in any column, such as Remarks or a date, makes the
    ''' conversion fail and sends control to the caller's Catch.
    ''' </summary>
    Friend Sub Ini_sub(ByVal pyDataRow As DataRow)
        ProposalID = pyDataRow("ProposalId")
        ID = pyDataRow("Id")
        MessageId = pyDataRow("MessageId")
        Type = pyDataRow("Type")
        SubType = pyDataRow("SubType")
        SerialNo = pyDataRow("SerialNo")
        AttachDate = pyDataRow("AttachDate")
        AttachBy = pyDataRow("AttachBy")
        Status = pyDataRow("Status")
        Remarks = pyDataRow("Remarks")
        PlannedDate = pyDataRow("PlannedDate")
        ActualDate = pyDataRow("ActualDate")
        DeptIDs = pyDataRow("DeptIDs")
        ThirdPartyID = pyDataRow("ThirdPartyID")
        Recommendation = pyDataRow("Recommendation")
        InspectionType = pyDataRow("InspectionType")
        FlowID = pyDataRow("FlowID")
        InspectionTeam = pyDataRow("InspectionTeam")
    End Sub

    ''' <summary>
    ''' Builds a filtered, sorted list of one proposal's entries. Each optional argument adds a
    ''' clause only when it differs from its default. For example, ProposalId 5, psType "1,2",
    ''' piFlowID 3 and sorting on AttachDate descending yield "Where ProposalId = 5 And Type IN
    ''' (1,2) And FlowID =3 Order by AttachDate DESC".
    ''' </summary>
    Public Function GetSiteProgressByPropId(ByVal piProposalId As Int32, Optional ByVal psType As String = "", Optional ByVal psSubType As String = "", _
    Optional ByVal piMsgId As Int32 = 0, Optional ByVal piStatus As String = "-1", Optional ByVal piFlowID As Int32 = -1, Optional ByVal piSerialNo As Int32 = 0, Optional ByVal psSortOnColumn As String = "Id ", Optional ByVal SortBy As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending) As DataSet
        Dim lobjDataSet As DataSet
        Dim lsbSQL As New StringBuilder()


        Try
            lsbSQL.Append(" Select Id, ProposalId, MessageId, Type, SubType, SerialNo, AttachDate, AttachBy, Status, Remarks, ") _
                .Append(" PlannedDate,ActualDate,DeptIDs, ThirdPartyID,Recommendation,InspectionType,FlowID,InspectionTeam From B_SiteProgress ") _
                .Append(" Where ProposalId = " & piProposalId)
            If Trim(psType) <> "" Then
                lsbSQL = lsbSQL.Append(" And Type IN (" & SqlTextFilter.FilterIdList(psType) & ")")

            End If
            If Trim(psSubType) <> "" Then
                lsbSQL = lsbSQL.Append(" And SubType IN (" & SqlTextFilter.FilterIdList(psSubType) & ")")

            End If

            ' The string "-1", after trimming, means no status filter. Any other value is reduced
            ' to digits, commas, minus signs and spaces and is then used inside IN ( ).
            If Trim(piStatus) <> "-1" Then
                lsbSQL = lsbSQL.Append(" And Status IN (" & SqlTextFilter.FilterIdList(piStatus) & ")")

            End If

            ' Zero or a negative value for piMsgId, piFlowID or piSerialNo means "do not filter".
            ' This is why the FlowID default of -1 and the SerialNo default of 0 both return every
            ' row.
            If piMsgId > 0 Then
                lsbSQL = lsbSQL.Append(" And MessageId IN (" & piMsgId & ")")

            End If
            If piFlowID > 0 Then
                lsbSQL = lsbSQL.Append(" And FlowID =" & piFlowID)

            End If
            If piSerialNo > 0 Then
                lsbSQL = lsbSQL.Append(" And SerialNo =" & piSerialNo)

            End If
            ' The sort column text is reduced by FilterColumnList, so "Id)" becomes "Id".
            ' SortOrder.None adds no ORDER BY at all, even when a column is given.
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = System.Windows.Forms.SortOrder.Ascending Then
                    lsbSQL.Append(" Order by " & SqlTextFilter.FilterColumnList(psSortOnColumn) & " ASC ")
                ElseIf SortBy = System.Windows.Forms.SortOrder.Descending Then
                    lsbSQL.Append(" Order by " & SqlTextFilter.FilterColumnList(psSortOnColumn) & " DESC ")
                End If
            End If

            lobjDataSet = GetData(lsbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)

            Return lobjDataSet
        Catch lobjException As Exception
            ErrorLog(Today, _
              "RALNETEC.BPAMS.FormTemplates", _
              "B_SiteProgress", _
              "GetSiteProgressByPropId", _
              lobjException.Message)
        Finally
            If lobjDataSet IsNot Nothing Then lobjDataSet.Dispose()
            lobjDataSet = Nothing
            lsbSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the inward and outward entries of a proposal, newest first, each with the issuer's
    ''' name and designation. The inner joins leave out any entry whose person or designation is
    ''' missing. On failure the error is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetSILList(ByVal piProposalID As Int64) As DataTable
        Dim lsSQL As String

        Try
            ' "ID" and "Remarks" are not prefixed with a table alias. They resolve to
            ' BP_InwardOutward only while Person and Designation have no columns with those names.
            lsSQL = " Select ID,ProposalID,InwardOutwardDate,IssuedBy, Remarks, " _
       & " Replace(P.Name, '$', ' ') as Name, Deg.DesignationName " _
       & " From BP_InwardOutward IOW " _
       & " Inner Join Person P on P.PersonId= IOW.IssuedBy " _
       & " Inner Join Designation Deg on Deg.DesignationID= P.DesignID " _
       & " where ProposalID =" & piProposalID
            lsSQL = lsSQL & " ORDER BY IOW.InwardOutwardDate DESC"
            Return GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
        Catch lobjException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SiteProgress", "GetSILList", lobjException.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the name, mobile number and department of every person whose DeptID equals deptId,
    ''' in whatever order the database returns them. On failure it returns Nothing after logging.
    ''' </summary>
    Public Function GetPersonNameList(ByVal deptId As Int32) As DataTable
        Dim lsSQL As String
        Try
            lsSQL = " SELECT Name,Mobile,DeptID FROM Person "
            lsSQL = lsSQL & "WHERE DeptID = " & deptId
            Return GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
        Catch lobjException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SiteProgress", "GetPersonNameList", lobjException.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function


#End Region
End Class

'Keeps only the characters that may appear in a list of numeric ids or a list of column names.
Friend Module SqlTextFilter

    ''' <summary>
    ''' Keeps only digits, commas, minus signs and spaces, so "1, 2;3x" becomes "1, 23". Removing a
    ''' separator can join two numbers into one. A Nothing input is returned as Nothing.
    ''' </summary>
    Friend Function FilterIdList(ByVal psList As String) As String
        If psList Is Nothing Then Return psList
        Dim lsbResult As New StringBuilder()
        For Each lcChar As Char In psList
            ' Each character is tested on its own, and nothing checks that the kept characters
            ' form a well-formed list.
            If Char.IsDigit(lcChar) OrElse lcChar = ","c OrElse lcChar = "-"c OrElse lcChar = " "c Then
                lsbResult.Append(lcChar)
            End If
        Next
        Return lsbResult.ToString()
    End Function

    ''' <summary>
    ''' Keeps letters, digits, underscores, dots, commas, spaces and square brackets, so "PL.Name,
    ''' [Id]" passes through unchanged. Parentheses, quotes and semicolons are removed.
    ''' </summary>
    Friend Function FilterColumnList(ByVal psList As String) As String
        If psList Is Nothing Then Return psList
        Dim lsbResult As New StringBuilder()
        For Each lcChar As Char In psList
            ' Char.IsLetterOrDigit also accepts letters and digits from outside the Latin
            ' alphabet, not only A to Z and 0 to 9.
            If Char.IsLetterOrDigit(lcChar) OrElse lcChar = "_"c OrElse lcChar = "."c OrElse lcChar = ","c _
                OrElse lcChar = " "c OrElse lcChar = "["c OrElse lcChar = "]"c Then
                lsbResult.Append(lcChar)
            End If
        Next
        Return lsbResult.ToString()
    End Function

End Module
