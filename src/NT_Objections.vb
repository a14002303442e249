' Runs document checks for one building proposal and records each failure as an objection. It also
' decides whether a proposal may move between workflow stages. CheckProposalforObjections inserts
' an objection header, then calls the CheckConditions_ methods in a fixed order. Each check
' queries its tables and hands an objection number to InsertObjectionInTable, which files it under
' that header when the proposal's checklist marks the document verified. The checks share scratch
' fields for the query, table and row, plus a flag that the extract and property-card steps set
' and InsertObjectionInTable clears. chkSendStatusOfDocument returns a table of blocking reasons,
' and GetObjectionList reads back the newest header.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports CDBNull = RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess

Public Class NT_Objections

#Region "Declaration and Enumeration"

    ''' <summary>
    ''' Set True whenever InsertObjectionInTable finishes storing or listing an objection; no method
    ''' of this class sets it back to False.
    ''' </summary>
    Private blnObjectionInserted As Boolean
    ''' <summary>
    ''' Scratch table shared by every check: each CheckConditions_ method overwrites it with its own
    ''' query result, so nothing in it survives from one check to the next. getHolderName declares a
    ''' local table of the same name, so calling it inside an attorney loop leaves the table being
    ''' walked intact.
    ''' </summary>
    Private ayDataTable As DataTable
    ''' <summary>
    ''' Current row of ayDataTable, overwritten by each check and by each pass of a loop.
    ''' </summary>
    Private ayDataRow As DataRow
    ''' <summary>
    ''' Header ID for the current run, taken from the value AddData returns when
    ''' CheckProposalforObjections inserts the NT_ObjectionHead row. InsertObjectionInTable reads
    ''' the proposal back through it and files every detail row under it, so the header must be
    ''' inserted before any check runs.
    ''' </summary>
    Private mlObjectionHeadID As Long
    ''' <summary>
    ''' SQL text of the latest query, rebuilt by every check and also by the detail insert in
    ''' InsertObjectionInTable.
    ''' </summary>
    Private strQuery As String

    Private Const _NoDocument = "No document exists."
    Private Const _NoObjection = "No objection."
    ''' <summary>
    ''' Passed to AddData as the table argument for detail inserts; the head table constant below
    ''' serves the header insert.
    ''' </summary>
    Private Const _ObjectionTableName = "NT_ObjectionDetails"
    Private Const _ObjectionHeadTableName = "NT_ObjectionHead"
    ''' <summary>
    ''' Cross-step flag for the extract and property-card checks. A failing row in a step sets it,
    ''' and after its loop the step raises its objection only if the flag is True.
    ''' InsertObjectionInTable then clears it, so no step inherits the previous step's result as
    ''' long as every True ends in an InsertObjectionInTable call.
    ''' </summary>
    Private blnIsBINotChecked As Boolean
    ''' <summary>
    ''' Case type handed to the document checklist lookup in InsertObjectionInTable.
    ''' </summary>
    Private miCaseType As Integer
    ''' <summary>
    ''' Chooses InsertObjectionInTable's branch: True stores objections in NT_ObjectionDetails,
    ''' False adds them as described rows to ayDTObjections instead.
    ''' </summary>
    Private mbObjectionInsertIntoDataBase As Boolean = True


    ''' <summary>
    ''' Reason table for chkSendStatusOfDocument; that method recreates it on every call and sets it
    ''' to Nothing once its DataSet is built.
    ''' </summary>
    Private ayDTChkSendStatus As New DataTable
    ''' <summary>
    ''' Objection rows built when objections are listed rather than stored; exposed through
    ''' DTObjections.
    ''' </summary>
    Private ayDTObjections As DataTable

    Enum CaseType
        NewCase = 1
        Repairs = 2
        ChageOfUse = 3
    End Enum

    ''' <summary>
    ''' Selects which stage rules chkSendStatusOfDocument applies; each value maps to one Case
    ''' there, and AELogin maps to an empty one.
    ''' </summary>
    Enum chkSendStatusType
        SingleWinSendToBI = 1
        BILoginSendToAE = 2
        AELogin = 3
        BILoginPrintCC = 4
        ArchitectToSingleWin = 5
    End Enum
#End Region

#Region " Check Proposal For Objection"
    ''' <summary>
    ''' Validates the proposal, opens a new objection header, runs every check in a fixed order and
    ''' returns the objections filed under that header, joined to their descriptions and document
    ''' names. Validation failures show a message box and return Nothing. Any exception is logged
    ''' and the function returns Nothing, while the header and any details already written stay in
    ''' the database.
    ''' </summary>
    Public Function CheckProposalforObjections(ByVal plProposalID As Long, ByVal plCreatedByID As Long, Optional ByVal plCheckDate As Date = #1/1/1900#) As DataSet
        Dim bldSql As New System.Text.StringBuilder
        Try
            ' Zero and negative IDs are rejected before any query runs.
            If Not (plProposalID > 0) Then
                MsgBox("This is an invalid ProposalID number.", MsgBoxStyle.Exclamation, "Document Objections")
                Return Nothing 'flags incorrect number
            End If

            strQuery = "SELECT ProposalID, InwardDate " & _
                    " FROM ELLANO_TemplateProposals WHERE ProposalID = " & plProposalID
            ' Reads the proposal row; if several rows match, only the first is used.
            ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
            If ayDataTable.Rows.Count = 0 Then
                MsgBox("Proposal with this ID number dosen't exist.", MsgBoxStyle.Exclamation, "Document Objections")
                Return Nothing
            Else
                ayDataRow = ayDataTable.Rows(0)
            End If

            ' The date passed by the caller is replaced here by the proposal's InwardDate, so
            ' every date rule measures against the inward date. A null InwardDate cannot be
            ' converted to Date; the exception lands in the Catch below before any header is
            ' written.
            plCheckDate = ayDataTable.Rows(0).Item("InwardDate")

            If ayDataRow("ProposalID") = 0 Then
                MsgBox("Proposal with this ID number dosen't exist.", MsgBoxStyle.Exclamation, "Document Objections")
                Exit Function
            End If

            ' Only when the stored InwardDate is itself 1 January 1900 does the check fall back to
            ' today's date.
            If plCheckDate = #1/1/1900# Then
                plCheckDate = Today()
            End If

            ' The header is stamped with the current date and time, not with the check date;
            ' GetQuote turns that value into a quoted SQL literal.
            bldSql.Append("Insert Into ").Append(_ObjectionHeadTableName).Append("(ProposalID, ObjectionDate, CreatedByID)").Append(" Values (").Append(plProposalID).Append(",").Append(clsFunctions.GetQuote(Now)).Append(",").Append(plCreatedByID).Append(")")
            mlObjectionHeadID = clsDataAccessFunctions.AddData(bldSql.ToString, _ObjectionHeadTableName)


            ' A check that finds no row for its document passes 101, which InsertObjectionInTable
            ' ignores, so a missing document raises nothing here. The order of these calls sets
            ' the order in which objections are filed. An exception in any check skips every check
            ' after it.
            CheckConditions_FireNOC_DATE(plProposalID, plCheckDate)


            CheckConditions_TitleSearch_DATE(plProposalID, plCheckDate)
            CheckConditions_NAOrder_DATE(plProposalID, plCheckDate)
            ' This check and the later owner affidavit check read the same AffidavitDate under the
            ' same rule, so a stale affidavit raises both 38 and 56.
            CheckConditions_WaterAffidavite_DATE(plProposalID, plCheckDate)
            CheckConditions_TPOpinion_DATE(plProposalID, plCheckDate)
            CheckConditions_SocietyNOC_DATE(plProposalID, plCheckDate)
            CheckConditions_DrainageNOC_DATE(plProposalID, plCheckDate)
            CheckConditions_WaterNOC_DATE(plProposalID, plCheckDate)
            CheckConditions_SEAppointLetter_DATE(plProposalID, plCheckDate)
            CheckConditions_DevelopmentLayout_DATE(plProposalID, plCheckDate)
            CheckConditions_PlotAmalgamation_DATE(plProposalID, plCheckDate)
            CheckConditions_PlotSubdivision_DATE(plProposalID, plCheckDate)
            CheckConditions_AuthorityLetter_DATE(plProposalID, plCheckDate)
            CheckConditions_StructuralStability_DATE(plProposalID, plCheckDate)
            CheckConditions_WaterYield_DATE(plProposalID, plCheckDate)
            CheckConditions_MHADALeaseDeed_DATE(plProposalID, plCheckDate)
            CheckConditions_ExtractDetails_DATE(plProposalID, plCheckDate)
            CheckConditions_PropertyCardDetails_DATE(plProposalID, plCheckDate)
            CheckConditions_Charity_Commissioner_Reg_NOC_DATE(plProposalID, plCheckDate)
            ' These checks test flags, text and map rows rather than dates, so they take no check
            ' date.
            CheckConditions_BForm_PaymentDetails(plProposalID)
            CheckConditions_DevAgreement_Registration(plProposalID)
            CheckConditions_TenementNOC_Issuing(plProposalID)
            CheckConditions_DPOpinion_ZoningMap(plProposalID)
            CheckConditions_DevZoningMap_OutwardNo(plProposalID)
            CheckConditions_LandAquisition_Maps(plProposalID)
            CheckConditions_AllotmentLetter_Owner(plProposalID)

            CheckConditions_WaterPortabilityReport_DATE(plProposalID, plCheckDate)
            CheckConditions_OP_Affidavit_Regrding_water_Supply_DATE(plProposalID, plCheckDate)
            ' The extract and property-card checks run last and rely on blnIsBINotChecked being
            ' False when each of them starts.
            CheckConditions_7_12_Objection(plProposalID)
            CheckConditions_PRC_Objection(plProposalID, plCheckDate)

            ' Lists only the objections recorded under the header inserted above.
            strQuery = "SELECT NT_ObjectionDetails.Remarks, NT_ObjectionMaster.ObjectionDesciption, NT_Document_Master.DocumentName " & _
                "FROM NT_ObjectionHead INNER JOIN NT_ObjectionDetails ON NT_ObjectionHead.ObjHeadID = NT_ObjectionDetails.ObjHeadID INNER JOIN " & _
                "NT_ObjectionMaster ON NT_ObjectionDetails.ObjectionID = " & _
                "NT_ObjectionMaster.ObjectionID INNER JOIN NT_Document_Master ON NT_ObjectionMaster.DocumentID = NT_Document_Master.DocumentID WHERE NT_ObjectionHead.CreatedByID = " & plCreatedByID & " AND " & _
                "NT_ObjectionHead.ProposalID = " & plProposalID & " AND NT_ObjectionHead.ObjHeadID = " & mlObjectionHeadID
            ' The inner joins drop any detail row whose objection or document has no master row.
            Return clsDataAccessFunctions.GetData(strQuery)
        Catch ex As Exception
            ' The function then ends without a Return, so the caller gets Nothing.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_Objections", "CheckProposalforobjection", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the fire NOC date for the proposal and raises 43 when it is stale. A null FireNOCDate
    ''' fails the Date conversion inside DateDiff and ends the whole run through the caller's Catch;
    ''' the same holds for every date check below.
    ''' </summary>
    Private Sub CheckConditions_FireNOC_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT FireNOCDate " & _
                    "FROM NT_FireNOC WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            ' DateDiff by month counts calendar-month boundaries from the document date to the
            ' check date and ignores the day. A FireNOCDate of 20 January and a check date
            ' of 1 August give 7, which raises objection 43. A check date of 31 July gives 6 and
            ' raises nothing. A document dated after the check date gives a negative count
            ' and never raises it.
            If DateDiff(DateInterval.Month, ayDataRow.Item("FireNOCDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(43)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Title search report check, objection 32. Only month boundaries count, so a ReportDate of 31
    ''' December against a check date of 1 July gives 7 and raises 32, though barely six months have
    ''' passed.
    ''' </summary>
    Private Sub CheckConditions_TitleSearch_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT ReportDate " & _
                    "FROM NT_TitleSearchReport WHERE ProposalID = " & plProposalID

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("ReportDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(32)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Raises 35 when NAOrderDate is more than six month boundaries before the check date; if the
    ''' proposal has several rows only the first is read.
    ''' </summary>
    Private Sub CheckConditions_NAOrder_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT NAOrderDate " & _
                    "FROM NT_NAOrder WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("NAOrderDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(35)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises 38 for a stale AffidavitDate. A date of 1 March against a check date of 30 September
    ''' gives exactly 6 and passes; against 1 October it gives 7 and raises 38.
    ''' </summary>
    Private Sub CheckConditions_WaterAffidavite_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT AffidavitDate " & _
                    "FROM NT_OwnerPAHAffdvtWater WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("AffidavitDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(38)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises 41 for a stale TPOpinionDate under the same month-boundary rule.
    ''' </summary>
    Private Sub CheckConditions_TPOpinion_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT TPOpinionDate " & _
                    "FROM NT_TPOpinion WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("TPOpinionDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(41)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises 42 when SocietyNOCDate lies more than six month boundaries before the check date.
    ''' </summary>
    Private Sub CheckConditions_SocietyNOC_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT SocietyNOCDate " & _
                    "FROM NT_SocietyNOC WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("SocietyNOCDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(42)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises 45 for a stale DrainageNOCDate; a missing drainage NOC row raises nothing.
    ''' </summary>
    Private Sub CheckConditions_DrainageNOC_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT DrainageNOCDate " & _
                    "FROM NT_DrainageNOC WHERE ProposalID = " & plProposalID

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("DrainageNOCDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(45)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises 46 for a stale WaterNOCDate under the same rule.
    ''' </summary>
    Private Sub CheckConditions_WaterNOC_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT WaterNOCDate " & _
                    "FROM NT_WaterNOC WHERE ProposalID = " & plProposalID

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("WaterNOCDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(46)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises 47 when SEAppointmentDate is more than six month boundaries old.
    ''' </summary>
    Private Sub CheckConditions_SEAppointLetter_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT SEAppointmentDate " & _
                    "FROM NT_SEAppointLetter WHERE ProposalID = " & plProposalID

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("SEAppointmentDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(47)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises 48 for a stale DevLayoutDate.
    ''' </summary>
    Private Sub CheckConditions_DevelopmentLayout_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT DevLayoutDate " & _
                    "FROM NT_DevelopmentLayout WHERE ProposalID = " & plProposalID

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("DevLayoutDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(48)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises 49 for a stale AmlgDate.
    ''' </summary>
    Private Sub CheckConditions_PlotAmalgamation_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT AmlgDate " & _
                    "FROM NT_PlotAmalgamation WHERE ProposalID = " & plProposalID

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("AmlgDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(49)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises 50 for a stale DivisionDate.
    ''' </summary>
    Private Sub CheckConditions_PlotSubdivision_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT DivisionDate " & _
                    "FROM NT_PlotSubdivision WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("DivisionDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(50)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises 51 for a stale LetterDate.
    ''' </summary>
    Private Sub CheckConditions_AuthorityLetter_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT LetterDate " & _
                    "FROM NT_AuthorityLetter WHERE ProposalID = " & plProposalID

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("LetterDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(51)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises 52 for a stale ReportDate; the column shares its name with the title search one but
    ''' is read from a separate table.
    ''' </summary>
    Private Sub CheckConditions_StructuralStability_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT ReportDate " & _
                    "FROM NT_StructuralStability WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("ReportDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(52)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises 53 for a stale ReportDate in the water yield table.
    ''' </summary>
    Private Sub CheckConditions_WaterYield_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT ReportDate " & _
                    "FROM NT_WaterYieldReport WHERE ProposalID = " & plProposalID

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("ReportDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(53)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Tests LeaseEndDate under the same month-count rule the issue-date checks use.
    ''' </summary>
    Private Sub CheckConditions_MHADALeaseDeed_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = "SELECT LeaseEndDate " & _
                    "FROM NT_MAHADALeaseDeed WHERE ProposalID = " & plProposalID

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            ' Raises objection 36 when the lease end falls more than six month boundaries
            ' before the check date. A lease ending in June against a check date in January
            ' gives a negative count and raises nothing.
            If DateDiff(DateInterval.Month, ayDataRow.Item("LeaseEndDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(36)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts the proposal's extract rows whose UtaraDate falls before the inward date less six
    ''' months, computed in SQL to the day rather than by month boundaries. With an InwardDate of 15
    ''' August the cutoff is 15 February: 14 February counts, 15 February does not. plCheckDate is
    ''' not read, and rows with a null UtaraDate are not counted.
    ''' </summary>
    Private Sub CheckConditions_ExtractDetails_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        strQuery = " SELECT ISNULL(COUNT(UtaraDate), 0) AS [InvalidUtaraDateCount]" & _
            " FROM " & _
            " NT_ExtractDetails Ext ,  " & _
            " ELLANO_Templateproposals PROP " & _
            " WHERE(Ext.ProposalID = PROP.ProposalID) " & _
            " AND Ext.ProposalID = " & plProposalID & _
            " AND Ext.UtaraDate < Dateadd(m,-6,PROP.InwardDate) "

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        ' An aggregate with no GROUP BY returns one row, so the count test below is what decides.
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            ' Any nonzero count raises objection 1 once, however many extracts are stale.
            If ayDataRow("InvalidUtaraDateCount") <> 0 Then
                InsertObjectionInTable(1) 'ExtractDetails = 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same day-precise rule for property card dates: a CardDate before the inward date less six
    ''' months counts, and any nonzero count raises 13. CheckConditions_PRC_Objection applies a
    ''' second date rule and can file another 13 under the same header.
    ''' </summary>
    Private Sub CheckConditions_PropertyCardDetails_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)

        strQuery = " SELECT ISNULL(COUNT(CardDate), 0) AS [InvalidCardDateCount]" & _
            " FROM " & _
            " NT_PropCardDetails Ext, " & _
            " ELLANO_Templateproposals PROP " & _
            " WHERE Ext.ProposalID = PROP.ProposalID " & _
            " AND Ext.ProposalID = " & plProposalID & _
            " AND Ext.CardDate < Dateadd(m,-6,PROP.InwardDate) "

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If ayDataRow("InvalidCardDateCount") <> 0 Then
                InsertObjectionInTable(13) 'PropertyCardDetails = 13
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises 33 only when betterment is required and the payment is wholly absent; only the first
    ''' B form row is read.
    ''' </summary>
    Private Sub CheckConditions_BForm_PaymentDetails(ByVal plProposalID As Long)
        strQuery = "SELECT ChallanNo, ChallanDate,IsBettermentReq FROM NT_BForm WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If ayDataRow("IsBettermentReq") = True Then
                ' Both parts must hold: a ChallanNo that is empty after trimming, which compares
                ' equal to Nothing in VB, and a ChallanDate of 1 January 1900. A challan number
                ' without a date, or a date without a number, raises nothing.
                If (Trim(ayDataRow("ChallanNo")) = Nothing) And (ayDataRow("ChallanDate") = #1/1/1900#) Then
                    InsertObjectionInTable(33)
                Else
                End If
            End If
        End If
    End Sub
    'Development Agreement Registration  = 34
    Private Sub CheckConditions_DevAgreement_Registration(ByVal plProposalID As Long)
        ' Raises 34 when the first development agreement row says the agreement is not registered.
        strQuery = "SELECT IsAgrreementReg FROM NT_DevelopmentAgreement WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If ayDataRow("IsAgrreementReg") = False Then
                InsertObjectionInTable(34)
            End If
        End If
    End Sub

    'Tenement NOC Issuing = 28
    Private Sub CheckConditions_TenementNOC_Issuing(ByVal plProposalID As Long)
        ' Raises 28 when the first tenement NOC row says NOC was not given to all tenements.
        strQuery = "SELECT IsNOCGivenAllTenements FROM NT_TenementNOC WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If ayDataRow("IsNOCGivenAllTenements") = False Then
                InsertObjectionInTable(28)
            End If
        End If
    End Sub

    'Dev.Zoning Map/Outward Number mentioned in DP Opinion = 57 in Development Zone Detail Mappings Table
    Private Sub CheckConditions_DevZoningMap_OutwardNo(ByVal plProposalID As Long)
        ' Runs after CheckConditions_DPOpinion_ZoningMap. When the proposal has any zoning-map
        ' detail rows, a second query counts those whose OutwardNo is empty after trimming, and
        ' any such row raises 57. COUNT(OutwardNo) skips nulls, so only empty or all-space outward
        ' numbers are caught.
        strQuery = "SELECT ISNULL(COUNT(*), 0) as [Maps]" & _
                    " FROM NT_DevelopmentZoneHead AS H, NT_DevelopmentZoneDetails AS D" & _
                    " WHERE D.ZoneMapID = H.ZoneMapID AND H.ProposalID = " & plProposalID

        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            ' No mapping rows means nothing to test here; objection 40 covers that case when the
            ' DP opinion says a map exists.
            If (ayDataRow("Maps") <> 0) Then
                strQuery = "SELECT ISNULL(COUNT(OutwardNo), 0) as [NoOutwardNos]" & _
                            " FROM NT_DevelopmentZoneHead AS H, NT_DevelopmentZoneDetails AS D" & _
                            " WHERE D.ZoneMapID = H.ZoneMapID AND H.ProposalID = " & plProposalID & "AND LTRIM(RTRIM(OutwardNo)) = ''"
                ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
                ' The second count query also returns exactly one row, so Rows(0) is present.
                ayDataRow = ayDataTable.Rows(0)
                If (ayDataRow("NoOutwardNos") <> 0) Then
                    InsertObjectionInTable(57)
                Else
                End If
            End If
        End If
    End Sub

    'DP Opinion Zoning Map Exist = 1 and mapping of Zoning Map with Outward Numbers in Development Zone Detail Mappings Table = 40
    Private Sub CheckConditions_DPOpinion_ZoningMap(ByVal plProposalID As Long)
        ' When the DP opinion says a development zoning map exists, the proposal must have at
        ' least one zoning-map detail row, and none raises 40. When the flag is False nothing is
        ' checked.
        strQuery = "SELECT IsDevZonigMap FROM NT_DPOpinion WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If (ayDataRow("IsDevZonigMap") = True) Then
                strQuery = "SELECT ISNULL(COUNT(*), 0) as [Maps]" & _
                    " FROM NT_DevelopmentZoneHead AS H, NT_DevelopmentZoneDetails AS D" & _
                    " WHERE D.ZoneMapID = H.ZoneMapID AND H.ProposalID = " & plProposalID
                ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
                ayDataRow = ayDataTable.Rows(0)
                If (ayDataRow("Maps") = 0) Then
                    InsertObjectionInTable(40)
                Else
                End If
            End If
        End If
    End Sub

    'Road Widening Map missing = 30, Reservation Map missing = 31
    Private Sub CheckConditions_LandAquisition_Maps(ByVal plProposalID As Long)
        ' Each map flag equal to 0 raises its own objection, so a proposal missing both maps gets
        ' both 30 and 31.
        strQuery = "SELECT RoadWideningMap, ReservationMap FROM NT_LandAquisition WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)

            If ((ayDataRow("RoadWideningMap") = 0) Or (ayDataRow("ReservationMap") = 0)) Then
                If ayDataRow("RoadWideningMap") = 0 Then
                    InsertObjectionInTable(30)
                End If
                If ayDataRow("ReservationMap") = 0 Then
                    InsertObjectionInTable(31)
                End If
            End If
        End If
    End Sub

    'POA Registration Regarding Extract Attorny Detail(registration of owners) = 39
    Private Sub CheckConditions_POARegistration_ExtractAttornyDetails(ByVal plProposalID As Long)
        ' Counts extract owners whose trimmed, upper-cased name equals the allotment letter's
        ' person to allot; a count of 0 raises 39. A proposal with no allotment letter row also
        ' counts 0 and so raises 39.
        strQuery = "SELECT ISNULL(COUNT(O.OwnerName), 0) AS [OwnerCount] FROM NT_AllotmentLetterSociety AS A, NT_ExtrctOwnerDetails AS O WHERE UPPER(LTRIM(RTRIM(O.OwnerName))) = UPPER(LTRIM(RTRIM(A.PersonToAllot))) AND A.ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then

            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If ayDataRow("OwnerCount") = 0 Then
                InsertObjectionInTable(39)
            End If
        End If
    End Sub

    'POA Registration regarding Allotment letter Society Person to Allot (Owner Name) = 39
    Private Sub CheckConditions_AllotmentLetter_Owner(ByVal plProposalID As Long)
        ' Same query and rule as CheckConditions_POARegistration_ExtractAttornyDetails; this is
        ' the one CheckProposalforObjections calls. Names match without regard to case or outer
        ' spaces, so ' abc ' equals 'ABC'.
        strQuery = "SELECT ISNULL(COUNT(O.OwnerName), 0) AS [OwnerCount] FROM NT_AllotmentLetterSociety AS A, NT_ExtrctOwnerDetails AS O WHERE UPPER(LTRIM(RTRIM(O.OwnerName))) = UPPER(LTRIM(RTRIM(A.PersonToAllot))) AND A.ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then

            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If ayDataRow("OwnerCount") = 0 Then
                InsertObjectionInTable(39)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Files one objection for the current header. ID 101 marks a check that found no row and
    ''' returns at once. Otherwise it reads the header's proposal ID, then stores the objection or,
    ''' when mbObjectionInsertIntoDataBase is False, adds a described row to ayDTObjections.
    ''' msRemarks carries the comma-joined list built by the extract and property-card steps.
    ''' </summary>
    Private Sub InsertObjectionInTable(ByVal plObjectionID As Long, Optional ByVal msRemarks As String = "")
        If plObjectionID = 101 Then
            Exit Sub
        End If


        Dim dsDataSet As DataSet
        Dim objNTDocumentMaster As New NT_DocumentMaster
        Dim strSql As New System.Text.StringBuilder
        Dim iIsVerified As Integer
        Dim mlDocumentID As Long
        Dim lProposalId As Long
        ' The proposal ID is read back from the header row rather than passed in, which is why the
        ' header must exist before any check calls this.
        strSql.Append("Select Proposalid from NT_ObjectionHead where ObjHeadID = " & mlObjectionHeadID)
        lProposalId = CLng(clsDataAccessFunctions.GetValue(strSql.ToString))
        If mbObjectionInsertIntoDataBase Then
            strSql = New System.Text.StringBuilder
            ' Maps the objection number to the document it concerns, so the checklist lookup below
            ' can be narrowed to that one document.
            strSql.Append("Select DocumentID From NT_ObjectionMaster where ObjectionID = " & plObjectionID)
            mlDocumentID = CLng(clsDataAccessFunctions.GetValue(strSql.ToString))

            ' Fetches the proposal's checklist for just that document, sorted by document, group
            ' and sort IDs.
            dsDataSet = objNTDocumentMaster.GetDocumentCheckList(miCaseType, NT_DocumentMaster.DocumentType.All, lProposalId, False, 0, NT_DocumentMaster.DocumentGroup.All, mlDocumentID, "  NTDM.DocumentID, DocumentGroupID, SortID ", Windows.Forms.SortOrder.Ascending)
            ' Only the first checklist row is used, and only its VerifiedFlag. A document the
            ' proposal's checklist does not hold counts as not verified.
            If dsDataSet.Tables(0).Rows.Count > 0 Then iIsVerified = CInt(dsDataSet.Tables(0).Rows(0).Item("VerifiedFlag"))
            ' The objection row is stored only for a document whose VerifiedFlag is 1. Any
            ' other value stores nothing and leaves blnObjectionInserted as it was, but still
            ' clears blnIsBINotChecked so that the next step starts clear.
            If iIsVerified = 1 Then
                ' GetQuote quotes the remark text; the date and flag checks pass no remark, so
                ' they store the default.
                strQuery = "INSERT INTO NT_ObjectionDetails(ObjHeadID, ObjectionID, Remarks) " & _
                            "VALUES(" & mlObjectionHeadID & ", " & plObjectionID & _
                            ", " & clsFunctions.GetQuote(msRemarks) & ")"
                clsDataAccessFunctions.AddData(strQuery, _ObjectionTableName)
            Else
                blnIsBINotChecked = False
                Exit Sub
            End If
        Else
            strSql = New System.Text.StringBuilder
            ' Listing branch: reads the description and document name from the objection master
            ' and adds one row. If the lookup gives no rows nothing is listed, though both flags
            ' below are still set.
            strSql.Append("Select ObjectionDesciption, DocumentName From NT_ObjectionMaster where ObjectionID = " & plObjectionID)
            dsDataSet = clsDataAccessFunctions.GetData(strSql.ToString)
            If IsNothing(dsDataSet) = False Then
                If dsDataSet.Tables(0).Rows.Count > 0 Then
                    AddRowToayDTObjections(dsDataSet.Tables(0).Rows(0).Item("ObjectionDesciption"), dsDataSet.Tables(0).Rows(0).Item("DocumentName"), msRemarks)
                End If
            End If
        End If

        ' This reset is reached after an objection was stored or listed; the unverified branch
        ' above clears blnIsBINotChecked itself. The extract and property-card checks test
        ' blnIsBINotChecked after each step, so the next step starts clear.
        blnIsBINotChecked = False
        blnObjectionInserted = True
    End Sub

    ''' <summary>
    ''' Appends one row with ObjectionDesc, DocumentName and Description columns to ayDTObjections,
    ''' which must already exist with those columns. Any error is swallowed, so a failed append
    ''' drops the objection without notice. AcceptChanges marks the row Unchanged, so the table
    ''' carries no pending additions.
    ''' </summary>
    Private Function AddRowToayDTObjections(ByVal msObjectionDesciption As String, _
                                ByVal msDocumentName As String, ByVal msDescreption As String)
        Dim NewDataRow As DataRow
        Try
            With ayDTObjections
                NewDataRow = ayDTObjections.NewRow()
                NewDataRow.BeginEdit()
                NewDataRow("ObjectionDesc") = msObjectionDesciption
                NewDataRow("DocumentName") = msDocumentName
                NewDataRow("Description") = msDescreption
                NewDataRow.EndEdit()
                .Rows.Add(NewDataRow)
                NewDataRow.AcceptChanges()
            End With

        Catch ex As Exception

        Finally
            NewDataRow = Nothing
        End Try
    End Function
    'Charity Commissioner Registration regarding Trust Deed NOC Date  = 44
    Private Sub CheckConditions_Charity_Commissioner_Reg_NOC_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        ' A RegDate more than six month boundaries before the check date raises 44.
        strQuery = " SELECT RegDate " & _
                    "FROM NT_CharityRegistration WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("RegDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(44)
            End If
        End If

    End Sub

    'water Portability Report Date  = 54
    Private Sub CheckConditions_WaterPortabilityReport_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        ' Raises 54 for a stale ReportDate in NT_WaterPortabilityReport.
        strQuery = " SELECT ReportDate from NT_WaterPortabilityReport WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else

            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("ReportDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(54)
            End If
        End If

    End Sub

    'Owners Pah Affidavit Regarding Water Supply regarding Date = 56
    Private Sub CheckConditions_OP_Affidavit_Regrding_water_Supply_DATE(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        ' Repeats the AffidavitDate test from CheckConditions_WaterAffidavite_DATE on the same
        ' table, raising 56 whenever that check raises 38.
        strQuery = " SELECT AffidavitDate FROM NT_OwnerPAHAffdvtWater WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ayDataRow = ayDataTable.Rows(0)
            If DateDiff(DateInterval.Month, ayDataRow.Item("AffidavitDate"), plCheckDate) > 6 Then 'for all cases
                InsertObjectionInTable(56)
            End If
        End If


    End Sub
    'Extract regarding Extract BI Checked = 2
    'Extract owner Detail regarding Extract Owner Details BI Checked = 3
    'Extract Owner Group Detail regarding Extract Owner Group Details Deligation Groups Checked = 4
    'Extract Attorny Detail regarding Extract Attorny Details BI Checked = 5
    'Extract Attorny Group Detail regarding Extract Attorny Group Details Deligation Groups Checked = 6
    'Extract regarding Area = 7
    'Extract group wise area regading Owner Group Detail Area = 8
    'Owner Group Status regarding Extract Owner Details Owner Sign Status = 9
    'Composite Area Tallied regarding Extract Attorny Details Cumulative Tallied = 10
    'Proposer Group Status  = 11
    'PAHGroupCount regarding Extract Attorny Details RegNo = 12
    Private Sub CheckConditions_7_12_Objection(ByVal plProposalID As Long)

        ' Runs eleven extract steps in a row, objections 2 to 12 as listed above. Each step
        ' queries rows for the proposal, appends text for each failing row to strObjectionRemark,
        ' sets blnIsBINotChecked, and after its loop raises the objection with the remark's
        ' trailing commas trimmed. Extracts 12 and 15 unchecked give the remark
        ' 'Extract12,Extract15'. These steps list every failing row.
        Dim intRecCountUtaraDetail As Integer
        Dim intRecCountUtaraOwnerDetail As Integer
        Dim intRecCountUtaraOwnerGroupDetail As Integer
        Dim intRecCountUtaraAttornyDetail As Integer
        Dim intRecCountUtaraAttornyGroupDetail As Integer
        Dim intRecCountUtaraGroupArea As Integer
        Dim intRecCountUtaraOwnerDetailgroupwise As Integer
        Dim intRecCountUtaraAttornyDetailgroupwise As Integer
        ' Group number within one extract detail. It is a Byte, so incrementing it past 255 under
        ' one detail raises an overflow exception.
        Dim bytTempExtractDetailGroupIDs As Byte
        Dim bytTempExtractGroupDetailGroupIDs As Byte
        ' Last ExtractDetailID seen, so group numbering restarts at 1 whenever the detail changes.
        Dim lngTempExtractDetailIDs As Long
        Dim strObjectionRemark As String
        'Counts the number of records in a Extract
        strQuery = " SELECT BIChecked,UtaraNo FROM NT_ExtractDetails WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraDetail)
                'if the value of the field BIChecked is 0 for not selected
                If ayDataRow("BIChecked") = 0 Then
                    ' strObjectionRemark starts as Nothing, which & treats as an empty string.
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("UtaraNo") & ","
                    blnIsBINotChecked = True
                Else
                End If
            Next
        End If
        ' Only this step can have set the flag, because the previous InsertObjectionInTable call
        ' cleared it.
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(2, strObjectionRemark.TrimEnd(","))
        Else
        End If
        strObjectionRemark = ""

        'Owner Detaills
        strQuery = " SELECT EOD.BIChecked, EOD.OwnerName,ED.UtaraNo  FROM NT_ExtractDetails ED,NT_ExtrctOwnerDetails EOD  Where ED.ExtractID = EOD.ExtractID And ED.EXtractDetailID = EOD.EXtractDetailID And ED.ProposalID =" & plProposalID
        ' Owner step, objection 3: every unchecked owner is listed as the extract number followed
        ' by the owner name.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraOwnerDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraOwnerDetail)
                'if the value of the field BIChecked is 0 for not selected
                If ayDataRow("BIChecked") = 0 Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("UtaraNo") & " " & ayDataRow("OwnerName") & ","
                    blnIsBINotChecked = True
                Else
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(3, strObjectionRemark.TrimEnd(","))
        Else
        End If
        strObjectionRemark = ""


        ' Owner group step, objection 4. Rows come ordered by GroupDetailID, and the counter
        ' restarts at 1 whenever ExtractDetailID differs from the previous row's. Rows with
        ' ExtractDetailID 7, 7, 9 are numbered Group1, Group2, Group1; numbering is per detail
        ' only while a detail's groups arrive together.
        strQuery = " SELECT EOG.DEChecked,EOG.GroupDetailID,EOG.OwnerIDs, ED.UtaraNo , EOG.ExtractDetailID FROM NT_ExtractDetails ED,NT_ExtractOwnerGrpDetails EOG  Where ED.ExtractID = EOG.ExtractID And ED.EXtractDetailID = EOG.EXtractDetailID And ED.ProposalID =" & plProposalID & " Order by EOG.GroupDetailID"
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraOwnerDetailgroupwise = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraOwnerDetailgroupwise)
                If ayDataRow("ExtractDetailID") <> lngTempExtractDetailIDs Then
                    bytTempExtractDetailGroupIDs = 1
                    lngTempExtractDetailIDs = ayDataRow("ExtractDetailID")
                End If
                'if the value of the field BIChecked is 0 for not selected
                If ayDataRow("DEChecked") = 0 Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("UtaraNo") & " Group" & bytTempExtractDetailGroupIDs & ","
                    blnIsBINotChecked = True
                Else
                End If
                ' The counter advances on every row, checked or not, so the number gives the
                ' group's position rather than its place among failures.
                bytTempExtractDetailGroupIDs = bytTempExtractDetailGroupIDs + 1
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(4, strObjectionRemark.TrimEnd(","))
        Else
        End If


        strObjectionRemark = ""
        ' Reset so the attorney group step restarts numbering. Without it, a first attorney row
        ' under the same ExtractDetailID as the last owner group row would keep its counter at its
        ' start value and be numbered Group0.
        lngTempExtractDetailIDs = 0
        'Attorny Details
        strQuery = " SELECT EAD.BIChecked,EAD.HolderName,ED.UtaraNo FROM NT_ExtractDetails ED, NT_ExtrctAttorDetails EAD Where ED.ExtractID = EAD.ExtractID And ED.EXtractDetailID = EAD.EXtractDetailID And ED.ProposalID =" & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraAttornyDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraAttornyDetail)
                'if the value of the field BIChecked is 0 for not selected
                If ayDataRow("BIChecked") = 0 Then
                    ' HolderName is passed to getHolderName as an ID, so the remark shows the
                    ' OwnerIDs that lookup returns, or nothing for that part when no group
                    ' matches.
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("UtaraNo") & " " & getHolderName(ayDataRow("HolderName")) & ","
                    blnIsBINotChecked = True
                Else
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(5, strObjectionRemark.TrimEnd(","))
        Else
        End If


        strObjectionRemark = ""
        'Attorny Group Details
        strQuery = " SELECT EAG.BIChecked,EAG.GroupDetailID,EAG.GroupNo,ED.UtaraNo,ED.ExtractDetailID  FROM NT_ExtractDetails ED, NT_ExtrctAttorGrpDetails EAG Where ED.ExtractID = EAG.ExtractID And ED.EXtractDetailID = EAG.EXtractDetailID And ED.ProposalID =" & plProposalID
        ' Attorney group step, objection 6, numbered per ExtractDetailID as in the owner group
        ' step. This query has no ORDER BY, so group numbers follow whatever order the database
        ' returns.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraAttornyGroupDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraAttornyGroupDetail)
                If ayDataRow("ExtractDetailID") <> lngTempExtractDetailIDs Then
                    bytTempExtractGroupDetailGroupIDs = 1
                    lngTempExtractDetailIDs = ayDataRow("ExtractDetailID")
                End If
                'if the value of the field BIChecked is 0 for not selected
                If ayDataRow("BIChecked") = 0 Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("UtaraNo") & " Group" & bytTempExtractGroupDetailGroupIDs & ","
                    blnIsBINotChecked = True
                Else
                End If
                bytTempExtractGroupDetailGroupIDs = bytTempExtractGroupDetailGroupIDs + 1
            Next
        End If

        If blnIsBINotChecked = True Then
            InsertObjectionInTable(6, strObjectionRemark.TrimEnd(","))
        Else
        End If


        strObjectionRemark = ""
        'Extract Area Tallied
        strQuery = " SELECT ED.UtaraArea ,ED.UtaraNo,ED.ExtractDetailID, sum (EO.IndivisualArea) as  IndivisualArea " & _
                "FROM NT_ExtractDetails ED, NT_ExtrctOwnerDetails EO  " & _
                "WHERE  ED.AreaDivision <> 1 AND ED.ExtractID = EO.ExtractID and ED.ExtractDetailID = EO.ExtractDetailID AND  ED.ProposalID = " & plProposalID & _
                "group by ED.utaraArea , ED.ExtractDetailID , ED.UtaraNo"
        ' Area step, objection 7, only for extracts whose AreaDivision is not 1: the owners'
        ' IndivisualArea total must equal UtaraArea exactly. UtaraArea 1.20 with owners 0.50 and
        ' 0.60 sums to 1.10 and lists the extract. An extract with no owner rows drops out of the
        ' join and is not tested.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraOwnerDetailgroupwise = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraOwnerDetailgroupwise)
                If ayDataRow("UtaraArea") <> ayDataRow("IndivisualArea") Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("UtaraNo") & ","
                    blnIsBINotChecked = True
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(7, strObjectionRemark.TrimEnd(","))
        Else
        End If

        'Extract Group Area Tallied

        strObjectionRemark = ""
        strQuery = " SELECT ED.UtaraArea, ED.UtaraNo,ED.ExtractDetailID,  sum (EOG.GroupArea) as  GroupArea " & _
                    " FROM NT_ExtractDetails ED, NT_ExtractOwnerGrpDetails EOG " & _
                    " WHERE  ED.AreaDivision <> 1 AND ED.ExtractID = EOG.ExtractID and ED.ExtractDetailID = EOG.ExtractDetailID" & _
                    " AND  ED.ProposalID = " & plProposalID & _
                    "group by ED.utaraArea , ED.ExtractDetailID , ED.UtaraNo"
        ' Group area step, objection 8: the same exact-equality test, using the owner groups'
        ' GroupArea total.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraGroupArea = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraGroupArea)
                If ayDataRow("UtaraArea") <> ayDataRow("GroupArea") Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("UtaraNo") & ","
                    blnIsBINotChecked = True
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(8, strObjectionRemark.TrimEnd(","))
        Else
        End If

        'Group Sign Status
        strObjectionRemark = ""
        strQuery = _
                     " SELECT EOD.OwnerName,ED.UtaraNo,EOD.OwnerGroupStatus FROM NT_ExtrctOwnerDetails EOD, NT_ExtractDetails ED   WHERE ED.ExtractID = EOD.ExtractID And ED.ExtractDetailID = EOD.ExtractDetailID  And ED.AreaDivision = 1 And ED.ProposalID = " & plProposalID

        ' Sign status step, objection 9, covering only extracts with AreaDivision 1, the ones both
        ' area steps skip. Every owner whose OwnerGroupStatus is 0 or negative is listed by name.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraOwnerGroupDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraOwnerGroupDetail)
                If ayDataRow("OwnerGroupStatus") <= 0 Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("UtaraNo") & " " & ayDataRow("OwnerName") & ","
                    blnIsBINotChecked = True
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(9, strObjectionRemark.TrimEnd(","))
        Else
        End If

        strObjectionRemark = ""
        'Attorney Composite Area Tallied

        strQuery = " SELECT EO.IndivisualArea, EO.ExtractDetailID, EAD.Area, ED.UtaraNo FROM " & _
         " (SELECT ExtractID, ExtractDetailID, sum (IndivisualArea) as IndivisualArea FROM NT_ExtrctOwnerDetails WHERE OwnerGroupStatus = 1 AND ProposalID = " & plProposalID & " group by ExtractID, ExtractDetailID) EO , " & _
         " (SELECT ExtractID, ExtractDetailID, sum (Area) as Area FROM NT_ExtrctAttorDetails group by ExtractID, ExtractDetailID) EAD, NT_ExtractDetails ED " & _
         " WHERE EO.ExtractID = EAD.ExtractID AND EAD.ExtractDetailID = ED.ExtractDetailID AND EO.ExtractDetailID = EAD.ExtractDetailID "
        ' Composite step, objection 10: for each extract detail, the IndivisualArea of owners with
        ' OwnerGroupStatus 1 is summed and compared with the attorneys' summed Area. Owners of
        ' 0.40 and 0.30 against an attorney area of 0.60 list the extract. Details with no such
        ' owner or no attorney row are absent and pass.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraAttornyDetailgroupwise = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraAttornyDetailgroupwise)

                If ayDataRow("Area") <> ayDataRow("IndivisualArea") Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("UtaraNo") & ","
                    blnIsBINotChecked = True
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(10, strObjectionRemark.TrimEnd(","))
        Else
        End If

        'Extract owner individual signed status
        strObjectionRemark = ""
        strQuery = _
                      " SELECT ED.UtaraNo,EO.IsProposer,EO.OwnerName,EO.OwnerGroupStatus,EO.ExtractID, ED.ExtractDetailID, ED.ProposalID ,ED.OwnerCount" & _
                      " FROM NT_ExtrctOwnerDetails EO, NT_ExtractDetails ED" & _
                      " WHERE EO.ExtractID = ED.ExtractID AND EO.ExtractDetailID = ED.ExtractDetailID AND ED.ProposalID = " & plProposalID

        ' Proposer step, objection 11: proposers whose OwnerGroupStatus is 0 or blank after
        ' trimming are listed; owners who are not proposers are never tested.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraOwnerGroupDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraOwnerGroupDetail)
                If ayDataRow("IsProposer") = 1 Then
                    If (ayDataRow("OwnerGroupStatus") = 0) Or (Len(Trim(ayDataRow("OwnerGroupStatus"))) = 0) Then
                        strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("UtaraNo") & " " & ayDataRow("OwnerName") & ","
                        blnIsBINotChecked = True
                    End If
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(11, strObjectionRemark.TrimEnd(","))
        Else
        End If

        strObjectionRemark = ""
        strQuery = "SELECT ED.UtaraNo,ED.ExtractID,ED.ExtractDetailID, ED.PAHGroupCount, EA.RegNo,EA.HolderName " & _
                    " FROM NT_ExtractDetails ED, NT_ExtrctAttorDetails EA where ED.ExtractID = EA.ExtractID AND ED.ExtractDetailID = EA.ExtractDetailID" & _
                    " AND ED.ProposalID = " & plProposalID

        ' Registration step, objection 12: when an extract's PAHGroupCount is above 0, every
        ' attorney row with a blank RegNo is listed, with its holder resolved through
        ' getHolderName.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraAttornyDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraAttornyDetail)
                If ayDataRow("PAHGroupCount") > 0 Then
                    If Len(Trim(ayDataRow("RegNo"))) = 0 Then
                        strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("UtaraNo") & " " & getHolderName(ayDataRow("HolderName")) & ","
                        blnIsBINotChecked = True
                    End If
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(12, strObjectionRemark.TrimEnd(","))
        Else
        End If
    End Sub


    Private Sub CheckConditions_PRC_Objection(ByVal plProposalID As Long, ByVal plCheckDate As Date)
        ' Property card steps, objections 13 to 18, then 59, then 20 to 24, using the same remark
        ' and flag pattern as the extract steps, with card numbers shown after the word Extract.
        ' The owner, owner group, attorney and attorney group steps stop at the first unchecked
        ' row, so their remarks name one entry only.
        Dim strObjectionRemark As String
        strQuery = "SELECT CardDate,CardNo FROM NT_PropCardDetails WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            ' Only the first card row is dated. A CardDate of 1 October plus six months is 1
            ' April, which is earlier than a check date of 1 May, so the card is listed under
            ' objection 13. A CardDate of 1 January gives 1 July, which is not earlier, so
            ' nothing is raised. DateAdd clamps month ends, so 31 August gives the end of
            ' February.
            ayDataRow = ayDataTable.Rows(0)
            If DateAdd(DateInterval.Month, 6, ayDataRow.Item("CardDate")) < plCheckDate Then
                strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardNo") & ","
                blnIsBINotChecked = True
            End If
        End If
        ' This 13 is filed on top of any 13 from CheckConditions_PropertyCardDetails_DATE, so one
        ' header can hold two 13 rows, one without a remark and one listing the card.
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(13, strObjectionRemark.TrimEnd(","))
        Else
        End If
        Dim intRecCountCardMain, intRecCountCardOwnerDetail, intRecCountCardOwnerGroupDetail, intRecCountCardAttorDetail, intRecCountCardAttorGroupDetail As Integer
        Dim intRecCountCardOwnerDetailgroupwise, intRecCountUtaraOwnerDetailgroupwise, intRecCountCardAttorDetailgroupwise As Integer
        Dim bytTempCardDetailGroupIDs, bytTempCardGroupDetailGroupIDs As Byte
        Dim lngTempCardDetailIDs, lngTempCardDetailIDsForGroup As Long
        strObjectionRemark = ""
        ' Card step, objection 14: every card whose BIChecked is 0 is listed.
        strQuery = "SELECT BIChecked ,CardNo FROM NT_PropCardDetails WHERE ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountCardMain = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountCardMain)
                If ayDataRow("BIChecked") = 0 Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardNo") & ","
                    blnIsBINotChecked = True
                Else
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(14, strObjectionRemark.TrimEnd(","))
        Else
        End If
        strObjectionRemark = ""
        ' Owner step, objection 15; Exit For keeps only the first unchecked owner in the remark.
        strQuery = " SELECT PCO.BIChecked,PCO.OwnerName,PCD.CardNo FROM NT_PrpCrdOwnerDetails PCO, NT_PropCardDetails PCD WHERE PCO.CardID = PCD.CardID AND PCO.CardDetailID = PCD.CardDetailID AND PCO.ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountCardOwnerDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountCardOwnerDetail)
                If ayDataRow("BIChecked") = 0 Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardNo") & " " & ayDataRow("OwnerName") & ","
                    blnIsBINotChecked = True
                    Exit For
                Else
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(15, strObjectionRemark.TrimEnd(","))
        Else
        End If
        strObjectionRemark = ""
        ' lngTempCardDetailIDs starts at 0, so the first row always restarts numbering at 1.
        bytTempCardDetailGroupIDs = 0
        ' Owner group step, objection 16, numbered per CardDetailID. With no ORDER BY the
        ' numbering follows the returned row order, and the step stops at the first unchecked
        ' group.
        strQuery = " SELECT POG.DEChecked, POG.CardDetailID,POG.OwnerIDs, PCD.CardNo FROM NT_PrpCrdOwnerGrpDetails POG, NT_PropCardDetails PCD WHERE POG.CardID = PCD.CardID AND POG.CardDetailID = PCD.CardDetailID AND POG.ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountCardOwnerDetailgroupwise = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountCardOwnerDetailgroupwise)
                If ayDataRow("CardDetailID") <> lngTempCardDetailIDs Then
                    bytTempCardDetailGroupIDs = 1
                    lngTempCardDetailIDs = ayDataRow("CardDetailID")
                End If
                If ayDataRow("DEChecked") = 0 Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardNo") & " Group" & bytTempCardDetailGroupIDs & ","
                    blnIsBINotChecked = True
                    Exit For
                End If
                bytTempCardDetailGroupIDs = bytTempCardDetailGroupIDs + 1
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(16, strObjectionRemark.TrimEnd(","))
        Else
        End If
        strObjectionRemark = ""
        ' Attorney step, objection 17: the holder name is used as stored, not through
        ' getHolderName, and only the first unchecked row is listed.
        strQuery = " SELECT PAD.BIChecked, PAD.HolderName, PCD.CardNo FROM NT_PrpCrdAttorDetails PAD,NT_PropCardDetails PCD WHERE PCD.CardID = PAD.CardID And PCD.CardDetailID = PAD.CardDetailID And PCD.ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountCardAttorDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountCardAttorDetail)
                If ayDataRow("BIChecked") = 0 Then 'if the value of the field is 0 for not selected
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardNo") & " " & ayDataRow("HolderName") & ","
                    blnIsBINotChecked = True
                    Exit For
                Else
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(17, strObjectionRemark.TrimEnd(","))
        Else
        End If
        strObjectionRemark = ""
        bytTempCardGroupDetailGroupIDs = 0
        ' Attorney group step, objection 18, with its own last-detail variable so its numbering is
        ' independent of the owner groups. The remark names the CardDetailID rather than the card
        ' number.
        strQuery = " SELECT PAG.BIChecked, PAG.CardDetailID,PAG.OwnerIDs,PCD.CardNo FROM NT_PrpCrdAttorGrpDetails PAG, NT_PropCardDetails PCD WHERE PCD.CardID = PAG.CardID And PCD.CardDetailID = PAG.CardDetailID And PAG.ProposalID = " & plProposalID
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountCardAttorGroupDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountCardAttorGroupDetail)
                If ayDataRow("CardDetailID") <> lngTempCardDetailIDsForGroup Then
                    bytTempCardGroupDetailGroupIDs = 1
                    lngTempCardDetailIDsForGroup = ayDataRow("CardDetailID")
                End If
                'if the value of the field BIChecked is 0 for not selected
                If ayDataRow("BIChecked") = 0 Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardDetailID") & " Group" & bytTempCardGroupDetailGroupIDs & ","
                    blnIsBINotChecked = True
                    Exit For
                End If
                bytTempCardGroupDetailGroupIDs = bytTempCardGroupDetailGroupIDs + 1
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(18, strObjectionRemark.TrimEnd(","))
        Else
        End If

        strObjectionRemark = ""
        strQuery = " SELECT PCD.CumulativeArea ,PCD.CardNo,PCD.CardDetailID, sum (PCO.IndivisualArea) as  IndivisualArea " & _
                            " FROM NT_PropCardDetails PCD, NT_PrpCrdOwnerDetails PCO  " & _
                            "WHERE  PCD.AreaDivision <> 1 AND PCD.CardID = PCO.CardID and PCD.CardDetailID = PCO.CardDetailID AND  PCD.ProposalID =" & plProposalID & "group by PCD.CumulativeArea,PCD.CardNo,PCD.CardDetailID"
        ' Area step, objection 59, for cards whose AreaDivision is not 1: the owners'
        ' IndivisualArea total must equal CumulativeArea exactly.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraOwnerDetailgroupwise = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraOwnerDetailgroupwise)
                If ayDataRow("CumulativeArea") <> ayDataRow("IndivisualArea") Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardNo") & ","
                    blnIsBINotChecked = True
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(59, strObjectionRemark.TrimEnd(","))
        Else
        End If
        strObjectionRemark = ""
        strQuery = " SELECT PCD.CumulativeArea ,PCD.CardNo, sum (POG.GroupArea) as  GroupArea " & _
                           " FROM NT_PropCardDetails PCD, NT_PrpCrdOwnerGrpDetails POG " & _
                       " WHERE  PCD.AreaDivision <> 1 AND PCD.CardID = POG.CardID and PCD.CardDetailID = POG.CardDetailID AND PCD.ProposalID =" & plProposalID & "group by PCD.CumulativeArea, PCD.CardNo"
        ' Group area step, objection 20. Grouping is by CumulativeArea and CardNo only, so group
        ' areas from two card details with the same card number and cumulative area are added into
        ' one total.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountUtaraOwnerDetailgroupwise = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountUtaraOwnerDetailgroupwise)
                If ayDataRow("CumulativeArea") <> ayDataRow("GroupArea") Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardNo") & ","
                    blnIsBINotChecked = True
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(20, strObjectionRemark.TrimEnd(","))
        Else
        End If

        strObjectionRemark = ""
        strQuery = " SELECT PCO.OwnerSignStatus,PCD.CardNo,PCO.OwnerName FROM NT_PrpCrdOwnerDetails PCO, NT_PropCardDetails PCD   WHERE PCD.CardID = PCO.CardID And PCD.CardDetailID = PCO.CardDetailID  AND PCD.AreaDivision = 1 And PCD.ProposalID =" & plProposalID
        ' Sign status step, objection 21, for cards with AreaDivision 1; every owner with an
        ' OwnerSignStatus of 0 or below is listed.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountCardOwnerGroupDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountCardOwnerGroupDetail)
                If ayDataRow("OwnerSignStatus") <= 0 Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardNo") & " " & ayDataRow("OwnerName") & ","
                    blnIsBINotChecked = True
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(21, strObjectionRemark.TrimEnd(","))
        Else
        End If
        strObjectionRemark = ""
        strQuery = " SELECT PCO.CardDetailID , PCO.IndivisualArea , PAD.Area, PCD.CardNo FROM " & _
         " (SELECT CardID, CardDetailID, sum (IndivisualArea) as IndivisualArea FROM NT_PrpCrdOwnerDetails WHERE OwnerSignStatus = 1 AND ProposalID =" & plProposalID & " group by CardID, CardDetailID) PCO , " & _
         " (SELECT CardID, CardDetailID, sum (Area) as Area FROM NT_PrpCrdAttorDetails group by CardID, CardDetailID) PAD, NT_PropCardDetails PCD " & _
         " WHERE PCO.CardID = PAD.CardID AND PCO.CardDetailID = PAD.CardDetailID AND PCO.CardDetailID = PCD.CardDetailID "
        ' Composite step, objection 22: per card detail, the summed IndivisualArea of owners with
        ' OwnerSignStatus 1 must equal the summed attorney Area. Details missing either side drop
        ' out and pass.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountCardAttorDetailgroupwise = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountCardAttorDetailgroupwise)
                If ayDataRow("Area") <> ayDataRow("IndivisualArea") Then
                    strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardNo") & ","
                    blnIsBINotChecked = True
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(22, strObjectionRemark.TrimEnd(","))
        Else
        End If

        strObjectionRemark = ""
        strQuery = " SELECT PCO.IsProposer,PCO.OwnerName,PCO.OwnerSignStatus,PCO.CardID, PCD.CardNo,PCD.CardDetailID, PCD.ProposalID ,PCD.OwnerCount " & " FROM NT_PrpCrdOwnerDetails PCO, NT_PropCardDetails PCD " & " WHERE PCO.CardID = PCD.CardID AND PCO.CardDetailID = PCD.CardDetailID AND  PCD.ProposalID =" & plProposalID
        ' Proposer step, objection 23: proposers with an OwnerSignStatus of 0 or blank are listed.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountCardOwnerGroupDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountCardOwnerGroupDetail)
                If ayDataRow("IsProposer") = 1 Then
                    If (ayDataRow("OwnerSignStatus") = 0) Or (Len(Trim(ayDataRow("OwnerSignStatus"))) = 0) Then
                        strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardNo") & " " & ayDataRow("OwnerName") & ","
                        blnIsBINotChecked = True
                    End If
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(23, strObjectionRemark.TrimEnd(","))
        Else
        End If

        strObjectionRemark = ""
        strQuery = "SELECT PCD.CardID,PCD.CardDetailID,PCD.CardNo, PCD.PAHGroupCount, PAD.HolderName,PAD.RegNo " & _
                        " FROM NT_PropCardDetails PCD , NT_PrpCrdAttorDetails PAD " & _
                        " WHERE PCD.CardID = PAD.CardID And PAD.CardDetailID = PCD.CardDetailID AND PCD.ProposalID =" & _
                            plProposalID

        ' Registration step, objection 24: for cards whose PAHGroupCount is above 0, attorney rows
        ' with a blank RegNo are listed by holder name.
        ayDataTable = clsDataAccessFunctions.GetData(strQuery).Tables(0)
        If ayDataTable.Rows.Count = 0 Then
            InsertObjectionInTable(101)
        Else
            For intRecCountCardAttorDetail = 0 To ayDataTable.Rows.Count - 1
                ayDataRow = ayDataTable.Rows(intRecCountCardAttorDetail)
                If ayDataRow("PAHGroupCount") > 0 Then
                    If Len(Trim(ayDataRow("RegNo"))) = 0 Then
                        strObjectionRemark = strObjectionRemark & "Extract" & ayDataRow("CardNo") & " " & ayDataRow("HolderName") & ","
                        blnIsBINotChecked = True
                    End If
                End If
            Next
        End If
        If blnIsBINotChecked = True Then
            InsertObjectionInTable(24, strObjectionRemark.TrimEnd(","))
        Else

        End If
    End Sub

#End Region

#Region "Generate Obligation"
    Public Function GenerateObjections(ByVal plProposalID As Long, _
                    ByVal plCreatedByID As Long, _
                    ByVal pyCaseType As NT_Objections.CaseType, _
                    Optional ByVal plCheckDate As Date = #1/1/1900#, _
                    Optional ByVal pbUpdateObjection As Boolean = False, _
                    Optional ByVal plDocumentID As Long = -1, _
                    Optional ByVal mbInsertIntoDataBase As Boolean = True) As Boolean

        Return False
    End Function

    ''' <summary>
    ''' Exposes the table InsertObjectionInTable fills when objections are listed instead of stored.
    ''' </summary>
    Public ReadOnly Property DTObjections() As DataTable
        Get
            Return ayDTObjections
        End Get
    End Property
#End Region

#Region "CheckSend Status "
    ''' <summary>
    ''' Decides whether a proposal may move to the stage given by plType. abRetVal comes back
    ''' True when every check for that stage passes. Each failing check sets it False and adds
    ''' one Description row, so the returned table lists all reasons. If an exception is raised,
    ''' it is logged, abRetVal is set False and Nothing is returned.
    ''' </summary>
    Public Function chkSendStatusOfDocument(ByVal plType As chkSendStatusType, ByVal plProposalID As Long, ByRef abRetVal As Boolean, Optional ByVal piDeptId As Integer = 0) As DataSet
        Dim objPropApdxA As New ProposalAppendixA
        Dim objSiteVisit As New BP_SiteVisitDetails
        Dim dsTCChallan As New DataSet
        Dim objNTDocumentMaster As NT_DocumentMaster

        Dim iDocVerified As Integer
        Dim tblDocs As DataTable


        Dim i As Integer
        Dim objLorretorChallan As New LORRETORChallan
        Try
            ' A fresh table on every call, so reasons from an earlier call never carry over.
            ayDTChkSendStatus = New DataTable

            With ayDTChkSendStatus
                .Columns.Add(New DataColumn("Description", Type.GetType("System.String")))
            End With
            ' Starts True; each failed rule below turns it False and adds its reason, so several
            ' reasons can come back together.
            abRetVal = True


            With objPropApdxA
                ' Loads the proposal; a ProposalID still 0 afterwards means it was not found, and
                ' no stage rule runs.
                .getCALRERAProposalAppendixA(1, plProposalID)

                If .ProposalID = 0 Then
                    abRetVal = False
                    Call AddRowToayDTChkSendDocumentStatus("Proposal Not found !")
                Else

                    Select Case plType
                        Case chkSendStatusType.SingleWinSendToBI
                            ' The BCP number is required only for case types 1, 5, 6, 7, 8, 9 and
                            ' 11; any other case type passes this stage with no reason added.
                            If Not (.CaseType.Trim = "1" Or .CaseType.Trim = "5" Or .CaseType.Trim = "6" Or .CaseType.Trim = "7" Or .CaseType.Trim = "8" Or .CaseType.Trim = "9" Or .CaseType.Trim = "11") Then Exit Select
                            If Not .IsBCPNoGenerated Then
                                abRetVal = False
                                Call AddRowToayDTChkSendDocumentStatus("BCP NO Not Generated ! Without BCP No Proposal can not  be Send ! ")
                            End If

                        Case chkSendStatusType.BILoginSendToAE
                            ' For case type 1 on track RT (compared upper-cased, so rt also
                            ' matches), the site visit checklist must exist and have rows. A null
                            ' table and an empty one give the same failure text.
                            If .CaseType.Trim = "1" Then
                                If UCase(.CaseTrack.Trim) = "RT" Then
                                    Dim ayDTValidate As New DataTable

                                    ayDTValidate = objSiteVisit.getSiteVistCheckList(.ProposalID, -1, -1, -1, -1, -1, 0, 0, "", " SortID ")
                                    If IsNothing(ayDTValidate) Then
                                        abRetVal = False
                                        Call AddRowToayDTChkSendDocumentStatus("Site Visit not generated  ! ")
                                    Else
                                        If ayDTValidate.Rows.Count = 0 Then
                                            abRetVal = False
                                            Call AddRowToayDTChkSendDocumentStatus("Site Visit not generated ! ")
                                        End If
                                    End If
                                    ayDTValidate = Nothing
                                End If
                            End If

                            ' Every case type then needs the attached documents verified for the
                            ' given department; any nonzero iDocVerified after the call is treated
                            ' as failure.
                            objNTDocumentMaster = New NT_DocumentMaster
                            tblDocs = New DataTable
                            tblDocs = objNTDocumentMaster.CheckAllAttachedDocIsVerified(.ProposalID, iDocVerified, False, piDeptId)
                            If iDocVerified <> 0 Then
                                abRetVal = False
                                Call AddRowToayDTChkSendDocumentStatus("All Attached documents are not verified ! ")
                            End If

                            tblDocs = Nothing


                        ' AELogin has no rules, so it passes for any proposal that was found.
                        Case chkSendStatusType.AELogin
                        Case chkSendStatusType.BILoginPrintCC

                            objLorretorChallan = New LORRETORChallan
                            Dim dtTotChallan As New DataTable
                            Dim dtPaidChallan As New DataTable


                            ' Every challan must be paid: the count of all BP challans must equal
                            ' the count of paid ones. Three challans with two paid fails, and zero
                            ' with zero passes.
                            dsTCChallan = objLorretorChallan.GetLORRETORChallan(.ProposalID, "ALL", "ALL", #1/1/1900#, #1/1/1900#, LORRETORChallan.ChallanStatusEnum.AllChallans, "BP")
                            dtTotChallan = dsTCChallan.Tables(0)

                            dsTCChallan = New DataSet

                            dsTCChallan = objLorretorChallan.GetLORRETORChallan(.ProposalID, "ALL", "ALL", #1/1/1900#, #1/1/1900#, LORRETORChallan.ChallanStatusEnum.Paid, "BP")

                            dtPaidChallan = dsTCChallan.Tables(0)
                            If dtTotChallan.Rows.Count <> dtPaidChallan.Rows.Count Then
                                abRetVal = False
                                Call AddRowToayDTChkSendDocumentStatus("All Challan's are not paid !")
                            End If


                            dsTCChallan = Nothing
                            dtTotChallan = Nothing
                            dtPaidChallan = Nothing

                            Dim objDiscretion As New LORRETORDiscretion
                            Dim dsAllDiscretion As DataSet
                            Dim ayDTAllDiscretion As DataTable
                            dsAllDiscretion = New DataSet
                            dsAllDiscretion = objDiscretion.getDiscretionAll(.ProposalID)
                            ayDTAllDiscretion = dsAllDiscretion.Tables(0)
                            ' Any discretion whose Status is not "1" fails the stage. Exit For
                            ' adds the reason once however many are pending, and a proposal with
                            ' no discretions passes.
                            For i = 0 To ayDTAllDiscretion.Rows.Count - 1
                                If ayDTAllDiscretion.Rows(i)("Status") <> "1" Then
                                    abRetVal = False
                                    Call AddRowToayDTChkSendDocumentStatus("All Discretions are not approved !")
                                    Exit For
                                End If
                            Next i
                            ayDTAllDiscretion = Nothing

                            Dim objSanctionDetails As New LORRETORSanctionDetails

                            ' The sanction details and the previous sanction data must both be on
                            ' record; a ProposalID still 0 after each lookup is read as no record.
                            objSanctionDetails.GetSanctionDetailsRecord(1, .ProposalID)
                            If objSanctionDetails.ProposalID = 0 Then
                                abRetVal = False
                                Call AddRowToayDTChkSendDocumentStatus("Sanction details are not enterd !")
                            End If


                            Dim objLORRETORPreviousSanctionData As New LORRETORPreviousSanctionData

                            objLORRETORPreviousSanctionData.GetPreviousSanctionData(.ProposalID)
                            If objLORRETORPreviousSanctionData.ProposalID = 0 Then
                                abRetVal = False
                                Call AddRowToayDTChkSendDocumentStatus("Present sanction details are not enterd !")
                            End If
                            objLORRETORPreviousSanctionData = Nothing

                        Case chkSendStatusType.ArchitectToSingleWin
                            objNTDocumentMaster = New NT_DocumentMaster

                            tblDocs = New DataTable
                            ' Architect submission checks the attached documents with the second
                            ' flag True and no department, and reports failure as not validated.
                            tblDocs = objNTDocumentMaster.CheckAllAttachedDocIsVerified(.ProposalID, iDocVerified, True)
                            If iDocVerified <> 0 Then
                                abRetVal = False
                                Call AddRowToayDTChkSendDocumentStatus("All Attached documents are not Validate ! ")
                            End If
                            tblDocs = Nothing

                    End Select
                End If
            End With

            Dim dsDataSet As New DataSet
            ' The reason table is handed to a new DataSet; clearing the field afterwards leaves
            ' the returned DataSet holding it.
            dsDataSet.Tables.Add(ayDTChkSendStatus)
            chkSendStatusOfDocument = dsDataSet
            dsDataSet = Nothing
            ayDTChkSendStatus = Nothing
        Catch ex As Exception
            ' No Return runs on this path, so the caller gets Nothing along with abRetVal False.
            abRetVal = False
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_Objections", "chkSendStatusOfDocument", ex.Message)
        Finally
            objPropApdxA = Nothing
            dsTCChallan = Nothing
            objLorretorChallan = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds one reason row to ayDTChkSendStatus, which chkSendStatusOfDocument creates with its
    ''' Description column before any call. Errors are swallowed, so a reason that cannot be added
    ''' is lost while abRetVal still reports the failure.
    ''' </summary>
    Private Function AddRowToayDTChkSendDocumentStatus(ByVal msDescreption As String)
        Dim NewDataRow As DataRow
        Try
            With ayDTChkSendStatus
                NewDataRow = ayDTChkSendStatus.NewRow()
                NewDataRow.BeginEdit()
                NewDataRow("Description") = msDescreption
                NewDataRow.EndEdit()
                .Rows.Add(NewDataRow)
                NewDataRow.AcceptChanges()
            End With

        Catch ex As Exception

        Finally
            NewDataRow = Nothing
        End Try
    End Function
#End Region

#Region "Miscellaneous"
    ''' <summary>
    ''' Treats its argument as an attorney group detail ID and returns that group's OwnerIDs. Val
    ''' reads the leading number, so "12" gives 12 and text with no leading digits gives 0. With no
    ''' matching row, or on any error, the result is Nothing, because the return value is set in
    ''' Finally from a variable left unassigned on those paths.
    ''' </summary>
    Public Function getHolderName(ByVal mlID As String) As String
        Dim objNTExtract As New NTExtract
        Dim ayDataTable As New DataTable
        Dim strID As String

        Try
            ayDataTable = objNTExtract.GetNTExtractAttornyGroupDetailsByID(Val(mlID))

            If ayDataTable.Rows.Count > 0 Then
                strID = ayDataTable.Rows(0).Item("OwnerIDs")

            End If
        Catch ex As Exception

        Finally
            objNTExtract = Nothing
            ayDataTable = Nothing
            getHolderName = strID
        End Try
    End Function
    ''' <summary>
    ''' Returns the objections under the proposal's newest header, the one with the highest
    ''' ObjHeadID. The outer joins keep the header even when it has no details; such a row shows
    ''' ObjHeadIDChk as -1 and nulls for the objection columns. A proposal with no header gives no
    ''' rows. On error the failure is logged and Nothing is returned.
    ''' </summary>
    Public Function GetObjectionList(ByVal plProposalID As Long, Optional ByVal plDocumentID As Long = -1) As DataSet
        Dim bldSql As New System.Text.StringBuilder
        Dim dsObjection As DataSet
        Try
            bldSql.Append(" SELECT OBJDETAILS.Remarks as Remarks, OBJMAST.ObjectionDesciption as ObjectionDesciption, " & _
                        " DOCMAST.DocumentName as DocumentName, OBJHEAD.CreatedByID as CreatedByID, " & _
                        " OBJHEAD.ObjHeadID as ObjHeadID , " & _
                        "  OBJHEAD.ProposalID as ProposalID , " & _
                        "  OBJHEAD.ObjectionDate  as ObjectionDate , " & _
                        " isnull(OBJDETAILS.ObjHeadID,-1) as ObjHeadIDChk, " & _
                        " OBJDETAILS.ObjectionID as ObjectionID   " & _
                        " FROM" & vbTab & "NT_Document_Master DOCMAST " & _
                        " RIGHT OUTER JOIN NT_ObjectionHead OBJHEAD " & _
                        " LEFT OUTER JOIN NT_ObjectionDetails OBJDETAILS ON OBJHEAD.ObjHeadID = OBJDETAILS.ObjHeadID " & _
                        " LEFT OUTER JOIN NT_ObjectionMaster OBJMAST ON OBJDETAILS.ObjectionID = OBJMAST.ObjectionID ON DOCMAST.DocumentID =                OBJMAST.DocumentID " & _
                        " WHERE " & _
                        " OBJHEAD.ObjHeadID = (Select max(ObjHeadID) FROM NT_ObjectionHead WHERE Proposalid =" & plProposalID & ") ")

            ' The document filter tests a column from the outer-joined master, so it also removes
            ' the header-only row that marks a header with no objections.
            If plDocumentID <> -1 Then bldSql.Append(" AND DOCMAST.DocumentID = " & plDocumentID)


            dsObjection = clsDataAccessFunctions.GetData(bldSql.ToString)

            Return dsObjection
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_Objections", "GetObjection", ex.Message)
        Finally

        End Try
    End Function
#End Region
End Class
