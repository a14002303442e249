' Reads progress, completion and workflow-message data for building proposals, and issues numbered
' document serials from a per-category counter in Proposal_Config. The read methods each build one
' SQL string with the proposal id and optional filters concatenated in. They run it through
' GetData on "TCDataSource" and hand back the DataSet. Comma-separated id lists and sort
' expressions are passed through the two private checkers at the end before being spliced into
' SQL, and these throw on anything unexpected. Every public method catches its own exceptions and
' passes them to ErrorLog, so a failure returns the type's default value (Nothing, or False for
' the Boolean one) instead of throwing.
Option Strict Off
Imports System
Imports System.Configuration
Imports System.Data
Imports System.Data.OracleClient
Imports System.Text

Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsDBFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.Engine.OWF.objWorkFlowFunctions
Imports RALNETEC.Engine.Components
Imports RALNETEC.Engine.OWF

Imports RALNETEC.BPAMS.mdlFunctions
Imports RALNETEC.BPAMS.mdlLORRETOR
Imports RALNETEC.BPAMS.mdlConstants





Partial Public Class ProposalAppendixA
    ''' <summary>
    ''' Members up to AutoDCRKey take the implicit values 0 to 11, and Transfer is set explicitly to
    ''' 14, so no member has the value 12 or 13.
    ''' </summary>
    Public Enum ProposalMsgTypeEnum
        Proposal
        Plinth
        Occupation
        IOD
        Discretions
        Refusal_Letter
        Commencement
        Notify_Other_Dept
        CompletionCertificate
        WorkStartNotice
        TDR
        AutoDCRKey
        Transfer = 14
    End Enum

    Public Enum CheckListTypeEnum
        SiteVisitCheckList = 1
        ProposalCheckList = 2
    End Enum

    ''' <summary>
    ''' Values are fixed explicitly and do not follow declaration order; for example, PlinthLayout =
    ''' 11 is declared before 4, 5 and 6. No member has the value 7, and values 1 to 27 cover plot
    ''' questions, while the PL_ and OC_ groups sit at 200 to 204 and 300 to 304.
    ''' </summary>
    Public Enum PlotDetailsCheckList
        IsPlotUnderTPScheme = 1
        IsPlotInCongestedArea = 2
        IsPlotLiesUnderSocietyLayout = 3
        PlinthLayout = 11
        PetrolPumpRestaurant = 13
        IsThereAnyExistingStructure = 4
        IsItToBeExtended = 5
        IsItToBeDemolished = 6
        IndividualPlot = 8
        PlotFromApprovedLORRETORLayout = 9
        PlotFromMHADALayout = 10
        CharitableTrustPlot = 12

        BuildingHeightProposed = 14
        HotelorHospital = 15
        NationalHeritage = 16
        PMCheritageList = 17
        KoregaonParkLay = 18
        CanalorRiver = 19
        ExtendedArea = 20
        AirportBoundry = 21

        AdditionalFSI = 22
        ToBeclaimedfor = 23
        ReligiousBuilding = 24
        PlotFromPHADALayout = 25
        IsThereAnyExistingIndustry = 26
        LORRETORBuilding = 27

        '5 issues
        PL_RevisiedPlanIsSanctionedAsperChange = 200
        PL_AllMandatoryDocumentsSubmitted = 201
        PL_DevelopmentChargesPaid = 202
        PL_CompoundingFeeToPay = 203
        PL_CCConditionsComplied = 204


        ''' <summary>
        ''' The OC_ group repeats several PL_ checks in a different order, so a value cannot be
        ''' mapped between groups by adding 100. For example, RevisiedPlanIsSanctionedAsperChange is
        ''' 200 under PL_ but 303 under OC_, and DevelopmentChargesPaid is 202 against 300.
        ''' </summary>
        OC_DevelopmentChargesPaid = 300
        OC_CompoundingFeeToPay = 301
        OC_PCCConditionsComplied = 302
        OC_RevisiedPlanIsSanctionedAsperChange = 303
        OC_ArchitectCompletionCertificate = 304

    End Enum
    ''' <summary>
    ''' Returns the efficiency view rows for one proposal, falling back to a second view when the
    ''' first has none; the caller gets Nothing only when a query throws.
    ''' </summary>
    Public Function GetAppProgressTimeline(ByVal piProposalId As Integer) As DataSet

        Try

            Dim ssql As String
            Dim dsAppProgressTimeline As DataSet

            ssql = "Select  * From VW_ProjectEfficiency " & _
                                " Where ProposalId IN (" & piProposalId & ")"

            dsAppProgressTimeline = GetData(ssql.ToString, "", Nothing, "TCDataSource", Nothing)

            ' When VW_ProjectEfficiency returns zero rows, VW_ProjectEfficiency1 is queried with
            ' the same filter. If that is empty too, the empty DataSet from the second query is
            ' returned rather than Nothing.
            If dsAppProgressTimeline.Tables(0).Rows.Count = 0 Then
                ssql = "Select  * From VW_ProjectEfficiency1 " & _
                                   " Where ProposalId IN (" & piProposalId & ")"

                dsAppProgressTimeline = GetData(ssql.ToString, "", Nothing, "TCDataSource", Nothing)

            End If

            GetAppProgressTimeline = dsAppProgressTimeline
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetAppProgressTimeline", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetAppProgressTimeline but with a single view and no fallback, so an unknown
    ''' proposal yields a DataSet with an empty table.
    ''' </summary>
    Public Function GetCompletionTimeline(ByVal piProposalId As Integer) As DataSet

        Try

            Dim ssql As String
            Dim dsAppProgressTimeline As DataSet

            ssql = "Select  * From VW_CompletionPendency " & _
                                " Where ProposalId IN (" & piProposalId & ")"
            dsAppProgressTimeline = GetData(ssql.ToString, "", Nothing, "TCDataSource", Nothing)


            GetCompletionTimeline = dsAppProgressTimeline
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetCompletionTimeline", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists the workflow messages linked to a proposal through BP_ProposalMessages, one row per
    ''' message for its latest flow step. Each row carries the target person's name, the sender name
    ''' and a text label for the message state.
    ''' </summary>
    Public Function GetApplicationProcessList(ByVal piProposalId As Integer, Optional ByVal psMsgType As String = "", Optional ByVal psMsgSubTypID As String = "") As DataSet

        Try

            Dim ssql As String
            Dim dsApplicationProcessList As DataSet

            ' The subquery keeps only the Message_Flow_Target rows whose FlowID is the highest for
            ' that message, so each message shows its current recipient. The CASE maps state codes
            ' 0, 1, 2, 3 and 6 to labels and any other code to '-'. SourceName replaces '$' in the
            ' sender name with spaces and gives a blank when the name is null.
            ssql = "SELECT Distinct P.Name as Name, " & _
                     "PROP.BCPNO as VPNO, Msg.State as Status , Msg.MsgID , Msg.VALIDITY, MT.FlowId ,Msg.MESSAGEMODE " & _
                     ",Msg.MsgTypId, Msg.MsgSubTypId, Msg.CategoryId, Msg.Rating, PROP.ArchitectTypeName as ArchitectName, PROP.ApplicantName, " & _
                            "Case Msg.State " & _
                            "WHEN 1 " & _
                            "THEN 'InProcess' " & _
                            "WHEN 2 " & _
                            "THEN 'Rejected' " & _
                            "WHEN 3 " & _
                            "THEN 'Approved' " & _
                            "WHEN 0 " & _
                            "THEN 'Draft' " & _
                            "WHEN 6 " & _
                            "THEN 'Amend' " & _
                            "Else '-' " & _
                            "END as FileStatus, " & _
                            "Isnull(Replace(P1.Name,'$',' '),' ') as SourceName " & _
                     "FROM Message Msg " & _
                     "INNER JOIN BP_ProposalMessages PRMSG " & _
                            "ON PRMSG.MessageID = Msg.MsgID " & _
                     "INNER JOIN ELLANO_TemplateProposals PROP " & _
                            "ON PROP.ProposalId = PRMSG.ProposalId " & _
                     "INNER JOIN Message_Flow MF " & _
                            "ON Msg.MsgID = MF.MsgID  " & _
                     "INNER JOIN Message_Flow_Target MT " & _
                            "ON Msg.MsgID = MT.MsgID AND MF.FlowId = MT.FlowId " & _
                     "INNER JOIN Person P " & _
                            "on P.PersonID=MT.TargetID  " & _
                     "INNER JOIN Person P1 " & _
                            "on P1.PersonID=Msg.MsgSrcId  " & _
                     "Where " & _
                            "MT.FLOWID IN ( select max (FlowID) " & _
                            "From Message_Flow_Target MFT " & _
                            "Where MFT.MSGID=msg.MSGID " & _
                            ") " & _
                     "And PROP.ProposalID IN (" & piProposalId & ")"

            ' Both optional filters take comma-separated numeric ids, for example " 4, 7" becomes
            ' "4,7". A non-numeric entry throws in GetNumericIdListSql, and the catch below turns
            ' that into a logged error and a Nothing result.
            If Trim(psMsgType) <> "" Then
                ssql = ssql & " And Msg.MsgTypId IN (" & GetNumericIdListSql(psMsgType) & ")"
            End If

            If Trim(psMsgSubTypID) <> "" Then
                ssql = ssql & " AND Msg.MsgSubTypId IN (" & GetNumericIdListSql(psMsgSubTypID) & ")"
            End If

            ssql = ssql & " Order By Msg.MsgId "

            dsApplicationProcessList = GetData(ssql.ToString, "", Nothing, "TCDataSource", Nothing)


            GetApplicationProcessList = dsApplicationProcessList
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetApplicationProcessList", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Issues the next serial for a category and formats it as prefix, zone, four-digit count,
    ''' ward, case type and optional two-digit year. The count lives in the Proposal_Config row for
    ''' this Type with LocId 0 whose FromDate..ToDate covers today. A missing row is created
    ''' starting at 1; an existing row is read and incremented.
    ''' </summary>
    Public Function getSingleDocumentSerialNoPRIRIVIA(ByVal piCategoryID As Long, _
                                        Optional ByVal piZoneId As Long = 0, _
                                        Optional ByVal psPrefix As String = "", _
                                        Optional ByVal piWardId As Long = 0, _
                                        Optional ByVal psCaseType As String = "", _
                                        Optional ByVal abCheckForOLDCase As Boolean = False, _
                                        Optional ByVal plDepartmentID As Long = -1, _
                                        Optional ByVal pbIsFinYearPrefix As Boolean = False, _
                                        Optional ByVal pbWithPrefix As Boolean = False, _
                                        Optional ByVal pbIsFinYear As Boolean = True, Optional ByVal psOrgShtName As String = "") As String

        Dim sSqlString As String
        Dim dt As DataTable
        Dim dsTemp As DataSet
        Dim lCurrentIncount As Long
        Dim sPrefix As String
        Dim sSerailNo As String
        Dim sCaseType As String
        Dim sWardShortNo As String
        Dim sZoneShortNo As String
        Dim sCurrentFinYear, sCurrentFinYearTo As Date
        Dim sDataSourceType As String

        Try

            ' The "covers today" test uses sysdate on Oracle. Otherwise it uses today's date
            ' written as MM/dd/yyyy and converted by the server, so when a period ends a new row
            ' is created on the first call after it.
            sSqlString = " SELECT CurrentIncount,Prefix,FromDate,Todate FROM Proposal_Config " & _
                            "WHERE Type =  " & piCategoryID


            sDataSourceType = UCase(GetDataSourceType)
            If sDataSourceType = "ORACLE" Then
                sSqlString += " AND (sysdate) between FromDate and ToDate "
            Else
                sSqlString += " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
            End If

            ' -1 means "no department": the SELECT and UPDATE then skip the DeptID test, while a
            ' newly inserted row stores DeptID = -1.
            If plDepartmentID <> -1 Then
                sSqlString += " AND DeptID = " & plDepartmentID
            End If

            sSqlString += " AND LocId = 0 "

            dt = GetData(sSqlString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            'for financial year
            If pbIsFinYear = True Then
                ' With pbIsFinYear the period is the financial year (1 April to 31 March) holding
                ' today; otherwise it is the calendar year. These bounds are stored only when a
                ' new config row is inserted. An existing row supplies its own dates below.
                sCurrentFinYear = New DateTime(Year(Now) - IIf(Month(Now) < 4, 1, 0), 4, 1)
                ' Worked example for the financial-year case: on 15 Feb 2024 the month is below 4,
                ' so the period is 1 Apr 2023 to 31 Mar 2024. On 15 May 2024 it is 1 Apr 2024 to
                ' 31 Mar 2025.
                sCurrentFinYearTo = New DateTime(Year(Now) + 1 - IIf(Month(Now) < 4, 1, 0), 3, 31)
            Else
                ' The string is "01/01/yyyy", which reads as 1 January whether the culture puts
                ' month or day first.
                sCurrentFinYear = CDate("01/01/" & Year(Now))
                sCurrentFinYearTo = New DateTime(Year(Now), 12, 31)
            End If

            ' The first serial in a new period is 1. The inserted row stores psPrefix as given,
            ' even if blank, together with the period bounds computed above.
            If dt.Rows.Count() = 0 Then
                lCurrentIncount = 1
                sSqlString = " INSERT INTO Proposal_Config(Prefix,CurrentIncount,LocId,Type,FromDate,ToDate,DeptID) VALUES(" & _
                            GetQuote(psPrefix, False) & ", " & lCurrentIncount & ",0," & piCategoryID & "," & _
                            GetQuote(sCurrentFinYear, False) & "," & GetQuote(sCurrentFinYearTo, False) & "," & plDepartmentID & _
                            ")"

                AddData(sSqlString, "Proposal_Config", "TCDataSource", Nothing)
            Else

                ' The next serial is the stored count plus one, for example stored 6 gives 7. The
                ' stored prefix is used only when psPrefix is blank. The row's own FromDate
                ' replaces the computed one, so the year suffix follows the stored period.
                lCurrentIncount = dt.Rows(0).Item(0) + 1
                If Len(psPrefix.Trim) = 0 Then
                    sPrefix = dt.Rows(0).Item(1)
                End If
                sCurrentFinYear = dt.Rows(0).Item(2)
                sCurrentFinYearTo = dt.Rows(0).Item(3)
                ' The UPDATE repeats the SELECT's conditions (Type, LocId 0, department, today in
                ' range) so it writes the same row that was read. With plDepartmentID = -1 it
                ' matches such rows for every department.
                sSqlString = "UPDATE Proposal_Config SET " & _
                        "CurrentIncount = " & lCurrentIncount & _
                        " WHERE LocId = 0 AND Type = " & piCategoryID

                If plDepartmentID <> -1 Then sSqlString += " AND DeptID = " & plDepartmentID


                Dim sDBType As String
                sDBType = UCase(GetDataSourceType)
                If sDBType = "ORACLE" Then
                    sSqlString += " AND (sysdate) between FromDate and ToDate "
                Else
                    sSqlString += " AND convert(datetime,'" & Format(Now(), "MM/dd/yyyy") & "' ) between FromDate and ToDate "
                End If

                UpdateData(sSqlString, "TCDataSource", Nothing)

            End If

            ' With pbWithPrefix the caller's prefix plus "/" is used. Otherwise sPrefix holds the
            ' stored prefix (set only when a row existed and psPrefix was blank) and gets no
            ' separator added here.
            If pbWithPrefix = False Then
                If sPrefix <> "" Then
                    sPrefix = sPrefix
                End If
            Else
                sPrefix = psPrefix & "/"
            End If

            ' Zone and ward short names come from "DataSource", not "TCDataSource". Each gets a
            ' trailing "/" only when found, so a missing name drops its segment entirely.
            If piZoneId <> 0 Then
                sSqlString = " select LocationShortName from Record$location where locationid = " & piZoneId
                sZoneShortNo = GetValue(sSqlString, "DataSource", Nothing)
                If sZoneShortNo <> "" Then
                    sZoneShortNo = sZoneShortNo & "/"
                End If
            End If


            If piWardId <> 0 Then
                sSqlString = " select LocationShortName from Record$location where locationid = " & piWardId
                sWardShortNo = GetValue(sSqlString, "DataSource", Nothing)
                If sWardShortNo <> "" Then
                    sWardShortNo = sWardShortNo & "/"
                End If
            End If


            ' Counts up to four digits are zero-padded through the 10000 offset: 7 becomes 10007,
            ' and its right four characters give "0007/". A five-digit count such as 12345 is used
            ' as is, giving "12345/".
            If Trim(Len(CStr(lCurrentIncount))) <= 4 Then
                lCurrentIncount = 10000 + lCurrentIncount
                sSerailNo = Microsoft.VisualBasic.Right(lCurrentIncount, 4) & "/"
            Else
                sSerailNo = lCurrentIncount & "/"
            End If

            If psCaseType <> "" Then
                sCaseType = psCaseType
            End If

            'if Financial Year prefix then

            If (pbIsFinYearPrefix = True) Then
                ' For TORDAVEX the two-digit year follows the case type with no separator, as in
                ' "BP/Z1/0007/W2/N24". Other organisations get "BP/Z1/0007/W2/N/24". The digits
                ' come from the start year of the period.
                If psOrgShtName = "TORDAVEX" Then
                    getSingleDocumentSerialNoPRIRIVIA = sPrefix & sZoneShortNo & sSerailNo & sWardShortNo & sCaseType & Microsoft.VisualBasic.Right(Year(sCurrentFinYear), 2)
                Else
                    getSingleDocumentSerialNoPRIRIVIA = sPrefix & sZoneShortNo & sSerailNo & sWardShortNo & sCaseType & "/" & Microsoft.VisualBasic.Right(Year(sCurrentFinYear), 2)

                End If

            Else 'otherwise

                ' Example without the year: prefix "BP/", zone "Z1/", count 7, ward "W2/" and case
                ' "N" give "BP/Z1/0007/W2/N". With an empty case type the result ends in the last
                ' segment's "/".
                getSingleDocumentSerialNoPRIRIVIA = sPrefix & sZoneShortNo & sSerailNo & sWardShortNo & sCaseType

            End If


        Catch ex As Exception
            ' On failure the result is Nothing. Nothing here undoes a counter insert or update
            ' that already ran before the exception.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getSingleDocumentSerialNoPRIRIVIA", ex.Message)
        Finally
            dt = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns proposal messages of the given type and subtype id lists, optionally narrowed to one
    ''' proposal and a StatusDate range, then sorted. Both lists are required, because an empty
    ''' string fails numeric parsing and the call returns Nothing.
    ''' </summary>
    Public Function getApprovedProcess(ByVal psMsgType As String, ByVal psMsgSubType As String, _
                                       Optional ByVal plProposalId As Long = 0, _
                               Optional ByVal psSortBy As String = "Msg.StatusDate", _
                               Optional ByVal pbSortAscending As Boolean = False, _
                              Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                                   Optional ByVal pdtToDate As Date = #1/1/1900#) As DataSet
        Dim dsProposal As DataSet
        Dim sSqlString As New StringBuilder

        Try

            ' FileNo shows BCPNO, or TempNo when BCPNO is an empty string. DISTINCT removes
            ' duplicates the joins could produce when a message is linked to a proposal more than
            ' once.
            sSqlString.Append(" SELECT DISTINCT Msg.MsgId as MsgId, Msg.ThreadId as ThreadId," & _
                            "ISNULL(PROP.ProposalID,0) as ProposalID,Msg.State as state," & _
                            " Msg.Subject as Subject, Msg.MsgCreateDt as CreateOn,Msg.MsgSubTypId , Msg.StatusDate," & _
                            " PROP.BCPNO as bcpno, PROP.TempNo as tempno,Prop.ApplicantName as ApplicantName,Prop.ArchitectTypeName as ArchitectTypeName, Prop.ArchitectTypeName as Name , " & _
                            " PROP.CaseType as CaseType, isNull(Prop.ProposalType,0) as ProposalType, PROP.RevNo as RevNo, PROP.PlotNo as PlotNo, PROP.FinalPlotNo as FinalPlotNo," & _
                             " PROP.HissaNo as HissaNo, PROP.CTSNo as CTSNo, Prop.OwnerFName, " & _
                            " PROP.TikaNo as TikaNo, PROP.GutNo as GutNo, isNull(Prop.ReservationID,0) as ReservationID, " & _
                            " PROP.ArchitectID as ArchitectID,PROP.CurrentStageID as CurrentStageID, PROP.InwardDate as ProposalInwardDate, PROP.InwardDate as InwardDate ," & _
                             " CASE PROP.BCPNO  WHEN '' THEN PROP.TempNo  ELSE PROP.BCPNO END  AS FileNo, DeveloperName, " & _
                            " MsgCreateDt, messagebody, PhaseID, StartDate,AreaCode ,OwnerAddrress,WardID," & _
                            " Isnull(Msg.CATEGORYID,0) as CATEGORYID, Msg.MessageNo, Msg.Validity, PROP.DocID as MainMsgID,PROP.CaseSubType " & _
                             " FROM Message Msg  " & _
                             " INNER JOIN BP_ProposalMessages PRMSG ON PRMSG.MessageID = Msg.MsgID  " & _
                             " INNER JOIN ELLANO_TemplateProposals PROP ON PROP.ProposalId = PRMSG.ProposalId  ")


            sSqlString.Append(" Where Msg.MsgTypId IN (" & GetNumericIdListSql(psMsgType) & ") AND Msg.MsgSubTypId IN (" & GetNumericIdListSql(psMsgSubType) & ")")


            If plProposalId > 0 Then
                sSqlString.Append(" AND PRMSG.ProposalId = " & plProposalId)
            End If

            ' The 1/1/1900 default marks "no date filter", so a range is added only when the from
            ' date's year is after 1900.
            If pdtFromDate.Year > 1900 Then
                sSqlString.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, "Msg.StatusDate", " AND ", " BETWEEN "))
            End If

            ' psSortBy must pass GetSortExpressionSql. DESC is appended once at the end, so for
            ' "Msg.StatusDate, Msg.MsgId" only the last column is descending. An empty sort falls
            ' back to newest MsgCreateDt first.
            If psSortBy <> "" Then
                sSqlString.Append(" Order By " & GetSortExpressionSql(psSortBy))
                If pbSortAscending = False Then
                    sSqlString.Append(" DESC ")
                End If
            Else
                sSqlString.Append(" Order By  Msg.MsgCreateDt  DESC ")
            End If

            dsProposal = GetData(sSqlString.ToString, "", Nothing, "TCDataSource", Nothing)

            getApprovedProcess = dsProposal
            Exit Function
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "getApprovedProcess", ex.Message)
        Finally
            sSqlString = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Moves a proposal from one applicant to another through a database procedure and returns True
    ''' once the call completes, or False when it throws. On Oracle it calls the procedure named by
    ''' DBA_STR plus "TransferArchitect" with five positional parameters. On other databases it
    ''' executes DBO.UpdateNewApplicantDetails.
    ''' </summary>
    Public Function UpdateNewApplicantDetails(ByVal piProposalId As Integer, ByVal piOldApplicantId As Integer, ByVal piNewApplicantId As Integer, ByVal psApplicantName As String, ByVal piApplicantType As Integer) As Boolean

        Dim sSqlString As String
        Dim lCommand As OracleCommand
        Dim lConnection As OracleConnection
        Dim lreader As OracleDataReader
        Dim lOraParam As OracleParameter

        Try

            Dim sDataSourceType As String

            sDataSourceType = UCase(GetDataSourceType)
            If sDataSourceType = "ORACLE" Then

                lConnection = New OracleConnection
                lCommand = New OracleCommand

                ' Connection string and schema prefix come from the "DataSource" configuration
                ' section, the same source GetValue uses on the other path.
                lConnection.ConnectionString = ConfigurationSettings.GetConfig("DataSource")("ConnectionString")
                lCommand.CommandText = ConfigurationSettings.GetConfig("DataSource")("DBA_STR") & "TransferArchitect"
                lCommand.CommandType = CommandType.StoredProcedure

                ' Parameters are added by name in the procedure's argument order with the values
                ' passed in unchanged.
                lOraParam = lCommand.Parameters.Add("iProposalId", piProposalId)
                lOraParam = lCommand.Parameters.Add("iOldApplicantId", piOldApplicantId)
                lOraParam = lCommand.Parameters.Add("iNewApplicantId", piNewApplicantId)
                lOraParam = lCommand.Parameters.Add("psApplicantName", psApplicantName)
                lOraParam = lCommand.Parameters.Add("iApplicantType", piApplicantType)

                lCommand.Connection = lConnection
                lConnection.Open()
                lreader = lCommand.ExecuteReader
                lConnection.Close()
                UpdateNewApplicantDetails = True

            Else

                ' The integer ids are concatenated directly, and the applicant name is quoted with
                ' apostrophes doubled, for example O'Neil becomes 'O''Neil'.
                sSqlString = " EXEC DBO.UpdateNewApplicantDetails " & piProposalId & "," & _
                                    piOldApplicantId & "," & piNewApplicantId & "," & _
                                    "'" & Replace(psApplicantName, "'", "''") & "'" & "," & piApplicantType
                Call GetValue(sSqlString, "DataSource", Nothing)
                UpdateNewApplicantDetails = True

            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "UpdateNewApplicantDetails", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Like GetApplicationProcessList, but proposals are matched through the shared ThreadId
    ''' instead of BP_ProposalMessages, Subject is included, and only message types above 3 are
    ''' returned. There are no optional type filters.
    ''' </summary>
    Public Function GetApplicationNOCList(ByVal piProposalId As Integer) As DataSet

        Try

            Dim ssql As String
            Dim dsApplicationProcessList As DataSet

            ssql = "SELECT Distinct P.Name as Name, " & _
                     "PROP.BCPNO as VPNO, Msg.State as Status , Msg.MsgID , Msg.VALIDITY, MT.FlowId ,Msg.MESSAGEMODE " & _
                     ", MSg.Subject, Msg.MsgTypId, Msg.MsgSubTypId, Msg.CategoryId, Msg.Rating, " & _
                        "PROP.ArchitectTypeName as ArchitectName, PROP.ApplicantName, " & _
                            "Case Msg.State " & _
                            "WHEN 1 " & _
                            "THEN 'InProcess' " & _
                            "WHEN 2 " & _
                            "THEN 'Rejected' " & _
                            "WHEN 3 " & _
                            "THEN 'Approved' " & _
                            "WHEN 0 " & _
                            "THEN 'Draft' " & _
                            "WHEN 6 " & _
                            "THEN 'Amend' " & _
                            "Else '-' " & _
                            "END as FileStatus, " & _
                            "Isnull(Replace(P1.Name,'$',' '),' ') as SourceName " & _
                     "FROM Message Msg " & _
                     "INNER JOIN ELLANO_TemplateProposals PROP " & _
                            "ON PROP.ThreadId = Msg.ThreadId " & _
                     "INNER JOIN Message_Flow MF " & _
                            "ON Msg.MsgID = MF.MsgID  " & _
                     "INNER JOIN Message_Flow_Target MT " & _
                            "ON Msg.MsgID = MT.MsgID AND MF.FlowId = MT.FlowId " & _
                     "INNER JOIN Person P " & _
                            "on P.PersonID=MT.TargetID  " & _
                     "INNER JOIN Person P1 " & _
                            "on P1.PersonID=Msg.MsgSrcId  " & _
                     "Where " & _
                            "MT.FLOWID IN ( select max (FlowID) " & _
                            "From Message_Flow_Target MFT " & _
                            "Where MFT.MSGID=msg.MSGID " & _
                            ") " & _
                     "And PROP.ProposalID IN (" & piProposalId & ")"

            ' Fixed filter: rows with MsgTypId 0 to 3 are excluded, along with any type at or
            ' below 3.
            ssql = ssql & " And Msg.MsgTypId >3"


            ssql = ssql & " Order By Msg.MsgId "

            dsApplicationProcessList = GetData(ssql.ToString, "", Nothing, "TCDataSource", Nothing)


            GetApplicationNOCList = dsApplicationProcessList
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ProposalAppendixA", "GetApplicationNOCList", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list from parsed Long values, so " 5, 12" becomes "5,12" and "-1"
    ''' is accepted. An empty string, an empty entry as in "5,,6", or any non-number throws
    ''' ArgumentException.
    ''' </summary>
    Private Function GetNumericIdListSql(ByVal psList As String) As String
        Dim sbList As New StringBuilder
        For Each sPart As String In psList.Split(","c)
            Dim lId As Long
            If Not Long.TryParse(sPart.Trim(), lId) Then
                Throw New ArgumentException("Invalid identifier list.")
            End If
            If sbList.Length > 0 Then sbList.Append(",")
            sbList.Append(lId)
        Next
        Return sbList.ToString()
    End Function

    ''' <summary>
    ''' Accepts only letters, digits, underscore, dot, comma and space, and returns the text
    ''' unchanged. "Msg.StatusDate, Msg.MsgId" passes, while "Msg.StatusDate;" or one containing a
    ''' quote throws ArgumentException.
    ''' </summary>
    Private Function GetSortExpressionSql(ByVal psSortBy As String) As String
        For Each c As Char In psSortBy
            If Not (Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "."c OrElse c = ","c OrElse c = " "c) Then
                Throw New ArgumentException("Invalid sort expression.")
            End If
        Next
        Return psSortBy
    End Function

End Class
