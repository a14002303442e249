' Holds one proposal feedback record in private fields exposed through plain properties, and moves
' it to and from the BP_ProposalFeedback table by building SQL text. GetMyDetail loads a single
' row into the current instance through Ini_FeedBack. GetAllFeedBack returns a DataSet of the rows
' that match whichever filters are given, and adds a MeetingOn range through DateRangeFilteration.
' AddFeedBack inserts the current field values and keeps what AddData returns as the ID, and
' Update writes the fields back to the row with that ID. Errors in these four are logged through
' clsFunctions.ErrorLog instead of being raised to the caller.
Imports RALNETEC.DataAccess
Public Class BP_ProposalFeedBack
    ''' <summary>
    ''' Stored as a number in the Status column, since AddFeedBack and Update write it with CShort,
    ''' so 0 is Pending and 1 is Resolved.
    ''' </summary>
    Public Enum enStatus
        Pending = 0
        Resolved = 1
    End Enum
    Private miId As Int32
    Public Property ID As Int32
        Get
            Return miId
        End Get
        Set(ByVal value As Int32)
            miId = value
        End Set
    End Property

    Private miProposalID As Int32
    Public Property ProposalID As Int32
        Get
            Return miProposalID
        End Get
        Set(ByVal value As Int32)
            miProposalID = value
        End Set
    End Property

    Private miType As Int16
    Public Property Type As Int16
        Get
            Return miType
        End Get
        Set(ByVal value As Int16)
            miType = value
        End Set
    End Property

    Private miSourceID As Int32
    Public Property SourceID As Int32
        Get
            Return miSourceID
        End Get
        Set(ByVal value As Int32)
            miSourceID = value
        End Set
    End Property

    Private msName As String
    Public Property Name As String
        Get
            Return msName
        End Get
        Set(ByVal value As String)
            msName = value
        End Set
    End Property

    Private msAddress As String
    Public Property Address As String
        Get
            Return msAddress
        End Get
        Set(ByVal value As String)
            msAddress = value
        End Set
    End Property

    Private msPhoneNo As String
    Public Property PhoneNo As String
        Get
            Return msPhoneNo
        End Get
        Set(ByVal value As String)
            msPhoneNo = value
        End Set
    End Property

    Private miLocationID As Int32
    Public Property LocationID As Int32
        Get
            Return miLocationID
        End Get
        Set(ByVal value As Int32)
            miLocationID = value
        End Set
    End Property

    Private msFileNo As String
    Public Property FileNo As String
        Get
            Return msFileNo
        End Get
        Set(ByVal value As String)
            msFileNo = value
        End Set
    End Property

    Private msSubject As String
    Public Property Subject As String
        Get
            Return msSubject
        End Get
        Set(ByVal value As String)
            msSubject = value
        End Set
    End Property

    Private msRemarks As String
    Public Property Remarks As String
        Get
            Return msRemarks
        End Get
        Set(ByVal value As String)
            msRemarks = value
        End Set
    End Property

    Private miTargetPostID As Int32
    Public Property TargetPostID As Int32
        Get
            Return miTargetPostID
        End Get
        Set(ByVal value As Int32)
            miTargetPostID = value
        End Set
    End Property

    Private miStatus As enStatus
    Public Property Status As enStatus
        Get
            Return miStatus
        End Get
        Set(ByVal value As enStatus)
            Me.miStatus = value
        End Set
    End Property

    Private msResolvedRemarks As String
    Public Property ResolvedRemarks As String
        Get
            Return msResolvedRemarks
        End Get
        Set(ByVal value As String)
            msResolvedRemarks = value
        End Set
    End Property


    ''' <summary>
    ''' AddFeedBack writes this value, but Update leaves it out of its SET list, so saving changes
    ''' here through Update has no effect on the row.
    ''' </summary>
    Private mdCreatedOn As DateTime
    Public Property CreatedOn As DateTime
        Get
            Return mdCreatedOn
        End Get
        Set(ByVal value As DateTime)
            mdCreatedOn = value
        End Set
    End Property

    ''' <summary>
    ''' GetAllFeedBack's date range filters on this column.
    ''' </summary>
    Private mdMeetingOn As DateTime
    Public Property MeetingOn As DateTime
        Get
            Return mdMeetingOn
        End Get
        Set(ByVal value As DateTime)
            mdMeetingOn = value
        End Set
    End Property

    ''' <summary>
    ''' Finds the row whose ID equals piID and, when piProposalID is above zero, also requires a
    ''' matching ProposalID. If a row is found, its values overwrite this instance's fields. If none
    ''' is found, the fields keep their current values. There is no declared return type and no
    ''' Return, so callers get Nothing.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Int64, Optional piProposalID As Int32 = 0)
        Dim lsSql As String
        Dim lods As DataSet
        Try
            lsSql = "SELECT ID, PROPOSALID, Type, SourceID, Name, Address, PhoneNo, LocationID, FileNo, "
            lsSql = lsSql & " Subject, Remarks, TargetPostID, Status,ResolvedRemarks, CreatedOn, MeetingOn from BP_ProposalFeedback where ID = " & piID

            ' Zero or a negative value leaves this condition out, so the lookup uses ID alone.
            If piProposalID > 0 Then
                lsSql = lsSql & " AND PROPOSALID = " & piProposalID
            End If
            lods = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            ' Only the first row of the first table is read, and any further rows are ignored.
            With lods.Tables(0)
                If .Rows.Count > 0 Then
                    Ini_FeedBack(lods.Tables(0).Rows(0))
                End If
            End With
        Catch ex As Exception
            ' The failure is logged and swallowed, so some, all or none of the fields may already
            ' have been overwritten by Ini_FeedBack.
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS", "BP_FeedBack", "GetMyDetail", ex.Message)
        Finally
            lods = Nothing
        End Try
    End Function

    ''' <summary>
    ''' An argument left at its default adds no condition. The defaults are 0 for the two leading
    ''' IDs, -1 for status, type, source and location, an empty string for the FileNo text, and
    ''' 1/1/1900 for both dates. For example, piProposalID 5 with piStatus 1 gives "where 1 = 1 And
    ''' ProposalID=5 And Status=1 Order By ID ASC". Returns the DataSet, or Nothing if building or
    ''' running the query throws.
    ''' </summary>
    Public Function GetAllFeedBack(Optional ByVal piProposalID As Int32 = 0, _
                                   Optional ByVal piTargetPostID As Int32 = 0, _
                                   Optional ByVal piStatus As Integer = -1, _
                                   Optional ByVal psBCPNOLike As String = "", _
                                   Optional ByVal pdFromDate As DateTime = #1/1/1900#, _
                                   Optional ByVal pdToDate As DateTime = #1/1/1900#, Optional piType As Int16 = -1, Optional piSourceID As Int32 = -1, Optional piLocationID As Int32 = -1) As DataSet
        Dim lsSql As String
        Dim lods As DataSet
        Try
            lsSql = "SELECT ID, PROPOSALID, Type, SourceID, Name, Address, PhoneNo, LocationID, FileNo, "
            ' The always-true 1 = 1 lets every later filter start with And, without checking
            ' whether it is the first condition.
            lsSql = lsSql & " Subject, Remarks, TargetPostID, Status,ResolvedRemarks, CreatedOn, MeetingOn from BP_ProposalFeedback where 1 = 1"

            If piProposalID > 0 Then
                lsSql = lsSql & " And ProposalID=" & piProposalID
            End If

            If piTargetPostID > 0 Then
                lsSql = lsSql & " And TargetPostID=" & piTargetPostID
            End If


            ' Setting either date is enough to add a range; the other date stays at 1/1/1900, and
            ' DateRangeFilteration decides what that bound becomes.
            If pdFromDate <> #1/1/1900# Or pdToDate <> #1/1/1900# Then
                lsSql &= DateRangeFilteration(pdFromDate, pdToDate, "MeetingOn")
            End If

            If piStatus <> -1 Then
                lsSql = lsSql & " And Status=" & piStatus
            End If

            ' Matches the text anywhere inside FileNo; the input is trimmed and each single quote
            ' is doubled so it stays inside the quoted literal.
            If psBCPNOLike <> "" Then
                lsSql = lsSql & " AND FileNo Like '%" & psBCPNOLike.Trim.Replace("'", "''") & "%'"
            End If

            If piType <> -1 Then
                lsSql = lsSql & " And Type=" & piType
            End If
            If piSourceID <> -1 Then
                lsSql = lsSql & " And SourceID=" & piSourceID
            End If
            If piLocationID <> -1 Then
                lsSql = lsSql & " And LocationID=" & piLocationID
            End If

            ' Results come back in ascending ID order.
            lsSql = lsSql & " Order By ID ASC"
            lods = clsDataAccessFunctions.GetData(lsSql, "", Nothing, "TCDataSource", Nothing)
            Return lods
        Catch ex As Exception
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS", "BP_ProposalFeedback", "GetAllFeedBack", ex.Message)
        Finally
            lods = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts every field except ID, then sets miId to what AddData returns, so a later Update on
    ''' the same instance targets that row.
    ''' </summary>
    Public Function AddFeedBack()
        Dim lblnTrans As Boolean
        Dim lsSql As String
        Try

            ' The Boolean returned here is passed back to CommitTrans and RollBackTrans, so both
            ' act according to what BeginTrans reported.
            lblnTrans = clsDataAccessFunctions.BeginTrans("DataSource")

            lsSql = "INSERT INTO BP_ProposalFeedback (PROPOSALID, Type, SourceID, Name, Address, PhoneNo, LocationID, "
            lsSql = lsSql & " FileNo, Subject,  Remarks,  TargetPostID, Status ,ResolvedRemarks, CreatedOn, MeetingOn"
            lsSql = lsSql & ")" & vbNewLine & "VALUES("
            lsSql = lsSql & miProposalID & "," & miType & "," & miSourceID & "," & clsFunctions.GetQuote(Me.msName, False) & "," & clsFunctions.GetQuote(Me.msAddress, False) & ","
            ' Values follow the column list above in the same order: numbers are concatenated
            ' unquoted, text and dates go through clsFunctions.GetQuote, and Status is written as
            ' a short number.
            lsSql = lsSql & clsFunctions.GetQuote(Me.msPhoneNo, False) & "," & miLocationID & "," & clsFunctions.GetQuote(Me.msFileNo, False) & "," & clsFunctions.GetQuote(Me.msSubject, False) & "," & clsFunctions.GetQuote(Me.msRemarks, False) & "," & Me.miTargetPostID & "," & CShort(Me.miStatus) & "," & clsFunctions.GetQuote(Me.msResolvedRemarks, False) & "," & clsFunctions.GetQuote(Me.mdCreatedOn, False) & "," & clsFunctions.GetQuote(Me.mdMeetingOn, False)
            lsSql = lsSql & ")"
            miId = clsDataAccessFunctions.AddData(lsSql, "BP_ProposalFeedback", "TCDataSource", Nothing)

            Call clsDataAccessFunctions.CommitTrans(lblnTrans, "DataSource")
        Catch ex As Exception
            ' On any error the rollback runs and the message is logged; nothing is thrown, so a
            ' caller cannot tell failure from success by an exception.
            Call clsDataAccessFunctions.RollBackTrans(lblnTrans, "DataSource")
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS", "BP_ProposalFeedback", "AddFeedBack", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Rewrites every column except ID, ProposalID and CreatedOn in the row whose ID equals miId,
    ''' so ID must already be set, either by GetMyDetail, by AddFeedBack or through the property.
    ''' </summary>
    Public Function Update()
        Dim lblnTrans As Boolean
        Dim lsSql As String
        Try

            lblnTrans = clsDataAccessFunctions.BeginTrans("DataSource")

            lsSql = "UPDATE BP_ProposalFeedback SET "
            lsSql = lsSql & " Type = " & Me.miType & "," & vbNewLine &
                    " SourceID = " & miSourceID & "," & vbNewLine &
                    " Name = " & clsFunctions.GetQuote(Me.Name, False) & "," & vbNewLine &
                    " Address = " & clsFunctions.GetQuote(Me.Address, False) & "," & vbNewLine &
                    " PhoneNo = " & clsFunctions.GetQuote(Me.msPhoneNo, False) & "," & vbNewLine &
                    " LocationID = " & Me.LocationID & "," & vbNewLine &
                    " FileNo = " & clsFunctions.GetQuote(Me.msFileNo, False) & "," & vbNewLine &
                    " Subject = " & clsFunctions.GetQuote(Me.msSubject, False) & "," & vbNewLine &
                    " Remarks = " & clsFunctions.GetQuote(Me.msRemarks, False) & "," & vbNewLine &
                    " TargetPostID = " & Me.miTargetPostID & "," & vbNewLine &
                    " Status = " & CShort(Me.miStatus) & "," & vbNewLine &
                    " ResolvedRemarks = " & clsFunctions.GetQuote(Me.msResolvedRemarks, False) & "," & vbNewLine &
                    " MeetingOn = " & clsFunctions.GetQuote(Me.mdMeetingOn, False)
            ' The key comes from the private field, which the ID property also sets.
            lsSql = lsSql & " WHERE ID = " & miId

            clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)

            Call clsDataAccessFunctions.CommitTrans(lblnTrans, "DataSource")
        Catch ex As Exception
            Call clsDataAccessFunctions.RollBackTrans(lblnTrans, "DataSource")
            clsFunctions.ErrorLog(Today.Date, "RALNETEC.BPAMS", "BP_ProposalFeedback", "Update", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Copies one row into the properties by column name, relying on implicit conversion from the
    ''' row's Object values; a DBNull in any of these columns makes its assignment throw.
    ''' </summary>
    Friend Sub Ini_FeedBack(ByVal pyDataRow As DataRow)
        ID = pyDataRow("ID")
        ProposalID = pyDataRow("ProposalID")
        Type = pyDataRow("Type")
        SourceID = pyDataRow("SourceID")
        Name = pyDataRow("Name")
        Address = pyDataRow("Address")
        PhoneNo = pyDataRow("PhoneNo")
        LocationID = pyDataRow("LocationID")
        Me.FileNo = pyDataRow("FileNo")
        Subject = pyDataRow("Subject")
        Remarks = pyDataRow("Remarks")
        TargetPostID = pyDataRow("TargetPostID")
        ' The numeric column is converted to enStatus without a range check, so a stored number
        ' other than 0 or 1 is kept as it is.
        Status = pyDataRow("Status")
        ResolvedRemarks = pyDataRow("ResolvedRemarks")
        CreatedOn = pyDataRow("CreatedOn")
        MeetingOn = pyDataRow("MeetingOn")
    End Sub

    ''' <summary>
    ''' Builds a condition to append to a WHERE clause from psOperator, the field name,
    ''' psRangeOperator and two bounds. The start bound is formatted at midnight, and the end bound
    ''' at 23:59:59, so that the whole end day is included. For example, with MeetingOn on the
    ''' non-Oracle path, the result reads " AND MeetingOn BETWEEN " followed by the quoted start
    ''' text, AND, and the quoted end text. When the end date is 1/1/1900, the end bound becomes the
    ''' text Date(GetDate()) instead of a formatted date.
    ''' </summary>
    Public Shared Function DateRangeFilteration(ByVal pdtStartDate As Date, ByVal pdtEndDate As Date, ByVal psDatabaseFieldName As String, Optional ByVal psOperator As String = " AND ", Optional ByVal psRangeOperator As String = " BETWEEN ") As String

        Dim lsSQL As String
        ' Never assigned, so the comparisons against it match only the default Date value.
        Dim lsDateValue As Date

        lsSQL = ""
        ' The data source type, compared without regard to case, picks the syntax: ORACLE wraps
        ' each bound in TO_DATE with a format mask, and every other value uses the bounds as
        ' quoted text.
        Select Case UCase(clsDataAccessFunctions.GetDataSourceType)
            Case "ORACLE"
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Handling date format problem for ORACLE
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If pdtStartDate <> #1/1/1900# Or pdtEndDate <> #1/1/1900# Then
                    ' The .NET patterns write month-day-year followed by literal time digits,
                    ' which matches the mm-dd-yyyy HH24:MI:SS mask given to TO_DATE.
                    lsSQL &= " " & psOperator & psDatabaseFieldName & " " & psRangeOperator & " TO_DATE(" & clsFunctions.GetQuote(IIf(pdtStartDate = lsDateValue, " 1-1-1900", pdtStartDate.ToString("MM-dd-yyyy 00:00:00"))) & ",'mm-dd-yyyy HH24:MI:SS') AND TO_DATE(" & CType(IIf(pdtEndDate = lsDateValue Or pdtEndDate = #1/1/1900#, " Date(GetDate()) ", clsFunctions.GetQuote(pdtEndDate.ToString("MM-dd-yyyy 23:59:59"), False)), String) & ",'mm-dd-yyyy HH24:MI:SS')" & vbNewLine
                End If
            Case Else
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' In case of Access nor 
                ' In case of MS SQL Server
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If pdtStartDate <> #1/1/1900# Or pdtEndDate <> #1/1/1900# Then
                    ' Uses the same bounds as the Oracle branch, but adds milliseconds to the time
                    ' and does not wrap them in TO_DATE.
                    lsSQL &= " " & psOperator & psDatabaseFieldName & " " & psRangeOperator & " " & clsFunctions.GetQuote(IIf(pdtStartDate = lsDateValue, " 1-1-1900", pdtStartDate.ToString("MM-dd-yyyy 00:00:00.000"))) & " AND " & CType(IIf(pdtEndDate = lsDateValue Or pdtEndDate = #1/1/1900#, " Date(GetDate()) ", clsFunctions.GetQuote(pdtEndDate.ToString("MM-dd-yyyy 23:59:59.000"), False)), String) & vbNewLine
                End If
        End Select


        ' Returns an empty string when both dates are 1/1/1900, so appending the result changes
        ' nothing.
        Return lsSQL
    End Function

End Class
