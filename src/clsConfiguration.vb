''' <summary>
''' Reads working-hour settings and lists pending workflow items. GetInwardDate turns a timestamp
''' into the date and time a submission counts as received, using WorkStart and WorkEnd from the
''' first Org_Config row and then a database working-day check. GetPendingProposals and
''' GetPendingDocuments assemble filtered SELECTs that keep only the latest flow target of each
''' message and can also keep only the items pending longer than a given number of days. Both
''' database names are looked up when an instance is created. The "DataSource" name qualifies the
''' message tables in GetPendingDocuments, which runs on "TCDataSource", while the other two methods
''' run on "DataSource".
''' </summary>
Public Class clsConfiguration

    ''' <summary>
    ''' Field initialisers run on construction, so creating an instance already calls
    ''' GetDatabaseName.
    ''' </summary>
    Private msDataBaseName As String = DataAccess.clsFunctions.GetDatabaseName("DataSource")
    Private msTCDataBaseName As String = DataAccess.clsFunctions.GetDatabaseName("TCDataSource")

    ''' <summary>
    ''' GetPendingDocuments switches only on DocumentPending. Every other value, None included,
    ''' takes the general query.
    ''' </summary>
    Enum enEventType
        None = -1
        DocumentPending = 1
        Failed_In_Rules = 2
        Not_In_Format = 3

    End Enum



    ''' <summary>
    ''' Times inside working hours keep their date and time. Times before the start stay on the same
    ''' date, and times after the end move to the next date, in both cases with the time reset to
    ''' 9:30. isWorkingDay then supplies the filing date, and the time becomes 9:30 whenever that
    ''' date differs from the one chosen here.
    ''' </summary>
    Public Function GetInwardDate(ByVal mdInwardDate As DateTime) As DateTime

        Dim lsSql As String
        Dim ldGetInwardDate As Date
        lsSql = "Select WorkStart, WorkEnd From Org_Config "

        Dim ldr As DataRow
        Dim ldfilingdate As Date
        Dim lsworkstart As String
        Dim lsworkend As String

        Dim ts As TimeSpan


        Dim hh As Integer
        Dim mm As Integer
        Dim ss As Integer
        Dim shh As Integer
        Dim smm As Integer
        Dim ehh As Integer
        Dim emm As Integer

        Dim ustrworkstart() As String
        Dim ustrworkend() As String

        ' Only the first Org_Config row is used, and an empty table makes Rows(0) throw. The
        ' parsing below expects text such as "9:30 AM" and "6:00 PM".
        ldr = DataAccess.clsDataAccessFunctions.GetData(lsSql, "", Nothing, "DataSource", Nothing).Tables(0).Rows(0)
        lsworkstart = ldr("WorkStart")
        lsworkend = ldr("WorkEnd")

        ustrworkstart = lsworkstart.Split(":")
        ustrworkend = lsworkend.Split(":")

        ' The start hour is used as is, with AM stripped from its minutes. The end hour gains 12
        ' when PM appears and the hour is below 12. So "9:30 AM" gives shh 9 and smm 30, and "6:00
        ' PM" gives ehh 18 and emm 0.
        shh = ustrworkstart(0)
        smm = CInt(Replace(ustrworkstart(1), "AM", ""))
        ehh = ustrworkend(0)
        If InStr(ustrworkend(1), "PM") > 0 And ehh < 12 Then ehh = ehh + 12
        emm = CInt(Replace(ustrworkend(1), "PM", ""))

        hh = mdInwardDate.Hour
        mm = mdInwardDate.Minute
        ss = mdInwardDate.Second

        ' With 9:30 AM to 6:00 PM, 14:10 lies strictly between 9 and 18 and keeps its date and
        ' time. 18:20 is past 18:00 and moves to the next date at 9:30. 07:05 falls before 9 and
        ' stays on the same date at 9:30.
        If hh > shh And hh < ehh Then
            ldGetInwardDate = mdInwardDate.Date
        ElseIf hh = shh Then
            ' At the starting hour only a minute earlier than smm is raised to 30, so 9:10 becomes
            ' 9:30 while 9:45 is kept.
            If mm < smm Then
                mm = 30
            End If
            ldGetInwardDate = mdInwardDate.Date
        ElseIf hh = ehh Then
            If mm <= emm Then
                ldGetInwardDate = mdInwardDate.Date
            Else
                ' The reset time is the literal 9:30, not a value read from WorkStart.
                hh = 9
                mm = 30
                ldGetInwardDate = mdInwardDate.AddDays(1).Date
            End If


        ElseIf hh >= 0 And hh < shh Then
            hh = 9
            mm = 30
            ldGetInwardDate = mdInwardDate.Date
        ElseIf hh >= 6 And hh <= 23 Then
            hh = 9
            mm = 30
            ldGetInwardDate = mdInwardDate.AddDays(1).Date
        End If

        lsSql = ""
        ' The date is sent as a yyyyMMdd string in the invariant culture, so the text does not
        ' depend on the server's culture.
        lsSql = " select " & DataAccess.clsDataAccessFunctions.DBUser & "isWorkingDay('" & ldGetInwardDate.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "') "

        ldfilingdate = DataAccess.clsDataAccessFunctions.GetValue(lsSql, "DataSource", Nothing)
        ' When the database returns a different date, the time is reset, so 14:10 becomes 9:30 on
        ' the returned date.
        If ldfilingdate <> ldGetInwardDate Then
            hh = 9
            mm = 30
        End If

        ' Seconds from the input are kept in every case, so 18:20:45 after hours becomes 9:30:45
        ' on the next date.
        ts = New System.TimeSpan(0, hh, mm, ss)
        ldfilingdate = ldfilingdate.Add(ts)

        Return ldfilingdate
    End Function


    ''' <summary>
    ''' Get pending proposals
    ''' </summary>
    Public Function GetPendingProposals(ByVal piNoOfDays As Integer, Optional ByVal psDocumentStatus As String = "", Optional ByVal psDrawingStatus As String = "", Optional ByVal psMsgState As String = "", Optional ByVal psDesignationId As String = "", Optional ByVal psTargetId As String = "", Optional ByVal psTargetPostId As String = "") As DataSet
        Dim lsSql As String
        Try
            ' Distinct proposals are joined to their message's latest flow target, found by the
            ' subquery that takes the highest FlowID for each message. While FileNo is empty,
            ' TempNo is reported as FileNo. Rows whose StartDate equals the fixed literal are left
            ' out.
            lsSql = "Select Distinct BP.ProposalID, BP.DocID, BP.ApplicantID,BP.ConsultantID,BP.InitiatorType, MFT.TargetID, MFT.TargetPostId, " & _
                    "CASE BP.FileNo " & _
                    " WHEN '' THEN BP.TempNo " & _
                    " ELSE BP.FileNo" & _
                    " END " & _
                    " AS FileNo " & _
                    "From B_ProjectDetails BP " & _
                    "Inner Join BP_Proposal_Status BPS On BPS.ProposalId=BP.ProposalId " & _
                    "Inner Join Message Msg on msg.MSGID=BP.DOCID " & _
                    "Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                    "Inner Join Person P on P.PersonID=MFT.TargetID " & _
                    "Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID " & _
                    "Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT  Where MT.MSGID=msg.MSGID Order By FlowID DESC)" & _
                    " And StartDate<>'1900-01-01 12:00:00.000' "

            ' CountPendingDays measures from Msg.StartDate to the current local time, sent in ISO
            ' form. A piNoOfDays of 0 or less adds no age filter, and the test is strictly
            ' greater, so 5 keeps only items pending more than 5 days.
            If piNoOfDays > 0 Then
                lsSql = lsSql & " And dbo.CountPendingDays(Msg.StartDate,'" & Date.Now.ToString("yyyy-MM-dd'T'HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "') >" & piNoOfDays
            End If

            ' Each status or ID argument is a ready-made comma-separated list placed inside IN (
            ' ), such as "2,4". A blank or whitespace-only argument adds no condition.
            If Trim(psDocumentStatus) <> "" Then
                lsSql = lsSql & " And BPS.DocSubStatus IN (" & psDocumentStatus & ")"
            End If

            If Trim(psDrawingStatus) <> "" Then
                lsSql = lsSql & " And BPS.DrawingSubStatus IN (" & psDrawingStatus & ")"
            End If

            If Trim(psMsgState) <> "" Then
                lsSql = lsSql & " And Msg.State IN (" & psMsgState & ")"
            End If

            If Trim(psDesignationId) <> "" Then
                lsSql = lsSql & " And Dsg.DesignationID IN (" & psDesignationId & ")"
            End If

            If Trim(psTargetId) <> "" Then
                lsSql = lsSql & " And MFT.TargetID IN (" & psTargetId & ")"
            End If

            If Trim(psTargetPostId) <> "" Then
                lsSql = lsSql & " And MFT.TargetPostId IN (" & psTargetPostId & ")"
            End If
            Return DataAccess.clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "DataSource", Nothing)

        Catch ex As Exception
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "clsConfiguration", "GetPendingProposals", ex.Message)
            Throw
        End Try
    End Function


    Public Function GetPendingDocuments(ByVal piNoOfDays As Integer, Optional ByVal psProposalsStatus As String = "", Optional ByVal psMsgState As String = "", Optional ByVal psDesignationId As String = "", Optional ByVal psTargetId As String = "", Optional ByVal psTargetPostId As String = "", Optional ByVal miType As enEventType = enEventType.None) As DataSet
        Dim lsSql As String
        Try

            ' DocumentPending keeps proposals whose SubDivisionLayoutDate still equals the fixed
            ' literal, joins their newest PDF attachment (the highest AttachId among files ending
            ' in .pdf) and ages them from its AttachedOn. Every other type ages them from
            ' Msg.LastModified instead.
            If miType = enEventType.DocumentPending Then
                ' The message tables are prefixed with the DataSource database name and DBUser
                ' because this query runs on TCDataSource. Unprefixed tables such as
                ' ELLANO_TemplateProposals are resolved there.
                lsSql = "Select Distinct BP.ProposalID, BP.DocID, BP.ArchitectID as ApplicantId, MFT.TargetID, MFT.TargetPostId, " & _
                           "CASE BP.BCPNo " & _
                           " WHEN '' THEN BP.TempNo " & _
                           " ELSE BP.BCPNO" & _
                           " END " & _
                           " AS FileNo, AttachedOn " & _
                           "From ELLANO_TemplateProposals BP " & _
                           "Inner Join " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Message Msg on msg.MSGID=BP.DOCID " & _
                           "Inner Join BP_Proposal_AnnexureA1 A1 on A1.ProposalId=BP.ProposalID " & _
                           "Inner Join " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                           "Inner Join " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Person P on P.PersonID=MFT.TargetID " & _
                           "Inner Join " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Designation Dsg On Dsg.DesignationID=P.DesignID " & _
                           "Inner Join " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Message_Flow_Attachments MFA On MFA.MsgId=Msg.MsgId " & _
                           "Where SubDivisionLayoutDate ='1900-01-01 12:00:00.000'" & _
                           " And MFT.FLOWID IN ( select Top 1 (FlowID) From " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Message_Flow_Target MT  Where MT.MSGID=msg.MSGID Order By FlowID DESC)" & _
                           " And MFA.AttachId IN ( select Top 1 (AttachId) From " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Message_Flow_Attachments MFA1 Where MFA1.MSGID=msg.MSGID And AttachedFileName Like'%.pdf' Order By AttachId DESC) "

                If piNoOfDays > 0 Then
                    lsSql = lsSql & " And dbo.CountPendingDays(MFA.AttachedOn,'" & Date.Now.ToString("yyyy-MM-dd'T'HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "') > " & piNoOfDays
                End If


            Else

                lsSql = "Select Distinct BP.ProposalID, BP.DocID, BP.ArchitectID as ApplicantId, MFT.TargetID, MFT.TargetPostId, " & _
                    "CASE BP.BCPNo " & _
                    " WHEN '' THEN BP.TempNo " & _
                    " ELSE BP.BCPNO" & _
                    " END " & _
                    " AS FileNo " & _
                    "From ELLANO_TemplateProposals BP " & _
                    "Inner Join " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Message Msg on msg.MSGID=BP.DOCID " & _
                    "Inner Join BP_Proposal_AnnexureA1 A1 on A1.ProposalId=BP.ProposalID " & _
                    "Inner Join " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                    "Inner Join " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Person P on P.PersonID=MFT.TargetID " & _
                    "Inner Join " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Designation Dsg On Dsg.DesignationID=P.DesignID " & _
                    "Where MFT.FLOWID IN ( select Top 1 (FlowID) From " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Message_Flow_Target MT  Where MT.MSGID=msg.MSGID Order By FlowID DESC) "

                If piNoOfDays > 0 Then
                    lsSql = lsSql & " And dbo.CountPendingDays(Msg.LastModified,'" & Date.Now.ToString("yyyy-MM-dd'T'HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "') > " & piNoOfDays
                End If

            End If

           
            ' These filters take the same comma-separated IN lists as GetPendingProposals, with
            ' ProposalStatus in place of the document and drawing statuses.
            If Trim(psProposalsStatus) <> "" Then
                lsSql = lsSql & " And BP.ProposalStatus IN (" & psProposalsStatus & ")"
            End If

            If Trim(psMsgState) <> "" Then
                lsSql = lsSql & " And Msg.State IN (" & psMsgState & ")"
            End If

            If Trim(psDesignationId) <> "" Then
                lsSql = lsSql & " And Dsg.DesignationID IN (" & psDesignationId & ")"
            End If

            If Trim(psTargetId) <> "" Then
                lsSql = lsSql & " And MFT.TargetID IN (" & psTargetId & ")"
            End If

            If Trim(psTargetPostId) <> "" Then
                lsSql = lsSql & " And MFT.TargetPostId IN (" & psTargetPostId & ")"
            End If
            Return DataAccess.clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource", Nothing)

        Catch ex As Exception
            DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "clsConfiguration", "GetPendingDocuments", ex.Message)
        End Try
    End Function

End Class
