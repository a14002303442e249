Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

''' <summary>
''' Reads and writes site-visit checklist answers in BP_SiteVisitCheckList, joining them to the
''' master question table BPMST_SiteVisitCheckList through CheckListID = SiteVisitID, and does
''' related document-checklist and attachment lookups. Many readers here first query
''' MAX(SiteVisitNo) for the proposal and use it as the default visit round. Inserting a row with a
''' higher SiteVisitNo therefore changes what those readers return. Every statement is built by
''' concatenating the arguments into SQL text.
''' </summary>
Public Class BP_SiteVisitDetails
    ''' <summary>
    ''' Inserts one answer row for a proposal and checklist question. SiteVisitNo defaults to 1, so
    ''' an insert without a visit number belongs to the first round. No return type is declared and
    ''' none is assigned, so callers always get Nothing. Failures are rethrown after logging.
    ''' </summary>
    Public Function SaveSitevistCheckList(ByVal pyProposalID As Long, ByVal pySiteVisitID As Long, ByVal abValue As Short, Optional ByVal plRemarks As String = "", Optional ByVal abVerifiedFlag As Short = 0, Optional ByVal pyValue As String = "", Optional ByVal piSiteRecordId As Integer = 0, Optional ByVal piSiteVisitNo As Integer = 1, Optional ByVal piPMActivityId As Integer = 0, Optional ByVal piViolationArea As Double = 0, Optional ByVal piViolationRate As Double = 0, Optional ByVal piViolationCharges As Double = 0, Optional ByVal psDocPath As String = "")
        Dim IsBeginTrans As Boolean
        Dim lsSqlSbmt As New System.Text.StringBuilder

        Try
            ' The values appended below follow this column list one by one. Adding, removing or
            ' reordering a column here means changing the appends below in the same way, or values
            ' land in the wrong columns.
            lsSqlSbmt.Append(" Insert Into BP_SiteVisitCheckList " & _
                            "(ProposalID,SiteVisitID,Checked,Remarks,VerifiedFlag, Value, SiteRecordId, SiteVisitNo,PMActivityId, ViolationArea, ViolationRate, ViolationCharges, DocPath ) values ")
            lsSqlSbmt.Append("(")
            lsSqlSbmt.Append(pyProposalID)
            lsSqlSbmt.Append(",")
            lsSqlSbmt.Append(pySiteVisitID)
            ' abValue is stored in the Checked column. The other readers treat that column as the
            ' answer code, for example in the "Checked IN (...)" document filters.
            lsSqlSbmt.Append(",").Append(abValue)
            ' Text parameters (Remarks, Value, DocPath) pass through GetQuote, while the numeric
            ' and Double parameters are appended as they are.
            lsSqlSbmt.Append(",").Append(GetQuote(plRemarks))
            lsSqlSbmt.Append(",").Append(abVerifiedFlag)
            lsSqlSbmt.Append(",").Append(GetQuote(pyValue))
            lsSqlSbmt.Append(",").Append(piSiteRecordId)
            lsSqlSbmt.Append(",").Append(piSiteVisitNo)
            lsSqlSbmt.Append(",").Append(piPMActivityId)
            lsSqlSbmt.Append(",").Append(piViolationArea)
            lsSqlSbmt.Append(",").Append(piViolationRate)
            lsSqlSbmt.Append(",").Append(piViolationCharges)
            lsSqlSbmt.Append(",").Append(GetQuote(psDocPath))
            lsSqlSbmt.Append(")")

            ' The transaction is opened only after the statement text is complete. The flag
            ' BeginTrans returns is handed on to CommitTrans, or to RollBackTrans in the Catch
            ' block.
            IsBeginTrans = BeginTrans(DataAccess.DataBaseName)
            AddData(lsSqlSbmt.ToString(), "BP_SiteVisitCheckList",DataAccess.DataBaseName)
            CommitTrans(IsBeginTrans, DataAccess.DataBaseName)
        Catch ex As Exception
            ' If the failure happens before BeginTrans runs, IsBeginTrans still holds its default
            ' False when it reaches RollBackTrans. The bare Throw rethrows the original exception,
            ' so unlike most methods in this class the caller sees the failure.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "SaveSitevistCheckList", ex.Message)
            RollBackTrans(IsBeginTrans, DataAccess.DataBaseName)
            Throw
        Finally
            ' Setting the builder to Nothing only drops the local reference; the method's result
            ' does not depend on it.
            lsSqlSbmt = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Works as an upsert. When no answer exists for the proposal and question, it delegates to
    ''' SaveSitevistCheckList. Otherwise it updates the rows that match proposal, question, PM
    ''' activity, visit round and, optionally, site record. Errors are logged and rolled back but
    ''' not rethrown, so a failed update is invisible to the caller.
    ''' </summary>
    Public Function updateSiteVisitCheckList(ByVal pyProposalID As Long, ByVal pySiteVisitID As Long, ByVal pyChecked As Short, Optional ByVal plRemarks As String = "", Optional ByVal abVerifiedFlag As Short = 0, Optional ByVal pyValue As String = "", Optional ByVal piSiteRecordId As Integer = 0, Optional ByVal piSiteVisitNo As Integer = 0, Optional ByVal piPMActivityId As Integer = 0, Optional ByVal piViolationArea As Double = 0, Optional ByVal piViolationRate As Double = 0, Optional ByVal piViolationCharges As Double = 0, Optional ByVal psDocPath As String = "")


        Dim IsBeginTrans As Boolean
        Dim lsSQL As String
        Dim lbExists As Long
        Dim lsSqlSbmt As New System.Text.StringBuilder

        Try
            ' The existence check filters on ProposalID and SiteVisitID only. It does not look at
            ' SiteVisitNo, PMActivityId or SiteRecordId.
            lsSQL = " Select ProposalID From BP_SiteVisitCheckList where ProposalID = " & pyProposalID & " AND SiteVisitID = " & pySiteVisitID
            ' lbExists receives whatever GetValue returns for the first selected column, here a
            ' ProposalID. A result of 0 is treated as "no row yet".
            lbExists = GetValue(lsSQL, "TCDataSource")

            ' By default the update targets the highest visit round recorded for the proposal (0
            ' if none, through ISNULL), and an explicit positive piSiteVisitNo replaces it.
            ' Example: rows exist for rounds 1 and 2. With piSiteVisitNo = 0 the update hits round
            ' 2; with piSiteVisitNo = 1 it hits round 1.
            Dim lsMaxSiteVisitNoSQL As String = "Select Isnull(Max(SiteVisitNo),0) as SiteVisitNo From BP_SiteVisitCheckList Where ProposalID=" & pyProposalID
            Dim liSiteVisitNo As Integer = GetData(lsMaxSiteVisitNoSQL).Tables(0).Rows(0)("SiteVisitNo")
            If piSiteVisitNo > 0 Then
                liSiteVisitNo = piSiteVisitNo
            End If
            If lbExists = 0 Then
                ' The insert branch does not use the computed maximum. It uses piSiteVisitNo when
                ' it is positive and otherwise 1, so a first answer saved with piSiteVisitNo = 0
                ' is stored as round 1.
                SaveSitevistCheckList(pyProposalID, pySiteVisitID, pyChecked, plRemarks, abVerifiedFlag, pyValue, piSiteRecordId, If(piSiteVisitNo > 0, piSiteVisitNo, 1), piPMActivityId, piViolationArea, piViolationRate, piViolationCharges, psDocPath)
                Exit Function
            End If

            ' The SET list rewrites the answer, remarks, value, violation figures, document path
            ' and verified flag. SiteRecordId, SiteVisitNo and PMActivityId are not changed,
            ' because they serve as the row selectors in the WHERE clause.
            lsSqlSbmt.Append(" Update BP_SiteVisitCheckList set ").Append(" Checked  = ").Append(pyChecked)
            lsSqlSbmt.Append(",").Append(" Remarks  = ").Append(GetQuote(plRemarks))
            lsSqlSbmt.Append(",").Append(" Value  = ").Append(GetQuote(pyValue))

            lsSqlSbmt.Append(",").Append(" ViolationArea  = ").Append(piViolationArea)
            lsSqlSbmt.Append(",").Append(" ViolationRate  = ").Append(piViolationRate)
            lsSqlSbmt.Append(",").Append(" ViolationCharges  = ").Append(piViolationCharges)
            lsSqlSbmt.Append(",").Append(" DocPath  = ").Append(GetQuote(psDocPath))


            lsSqlSbmt.Append(",").Append(" VerifiedFlag  = ").Append(abVerifiedFlag)
            lsSqlSbmt.Append(" where ProposalID =  ").Append(pyProposalID)
            lsSqlSbmt.Append(" AND SiteVisitID = ").Append(pySiteVisitID)
            ' PMActivityId is always part of the filter. With the default of 0, only rows whose
            ' PMActivityId is 0 are updated.
            lsSqlSbmt.Append(" AND PMActivityId = ").Append(piPMActivityId)
            lsSqlSbmt.Append(" AND SiteVisitNo= ").Append(liSiteVisitNo)
            ' The site-record filter applies only for a positive id. With 0, every matching row of
            ' that round is updated whatever its SiteRecordId.
            If piSiteRecordId > 0 Then
                lsSqlSbmt.Append(" AND SiteRecordId= ").Append(piSiteRecordId)
            End If

            IsBeginTrans = BeginTrans(DataAccess.DataBaseName)
            UpdateData(lsSqlSbmt.ToString(), "TCDataSource")
            CommitTrans(IsBeginTrans, DataAccess.DataBaseName)
        Catch ex As Exception
            ' No Throw follows the rollback, so callers cannot tell a failed update from a
            ' successful one.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "updateSiteVisitCheckList", ex.Message)
            RollBackTrans(IsBeginTrans, DataAccess.DataBaseName)
        Finally
            lsSqlSbmt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns answer rows joined with their master question columns for one proposal. Each
    ''' optional argument carries a sentinel (-1, 0, an empty string or enProjectType.NA) that
    ''' leaves its filter out. The visit round is always filtered. On any error the exception is
    ''' logged and swallowed, and the function returns Nothing.
    ''' </summary>
    Public Function getSiteVistCheckList(ByVal pyProposalID As Long, _
                                         Optional ByVal piMainType As Integer = -1, _
                                         Optional ByVal piType As Integer = -1, _
                                         Optional ByVal piChecked As Integer = -1, _
                                         Optional ByVal piSiteVisitID As Integer = -1, _
                                         Optional ByVal piVerifiedFlag As Integer = -1, _
                                         Optional ByVal piSiteRecordId As Integer = 0, _
                                         Optional ByVal piSiteVisitNo As Integer = 0, _
                                         Optional ByVal psSiteVisitId As String = "", _
                                         Optional ByVal psSortBy As String = " SortID ", _
                                         Optional ByVal pbSortAscending As Boolean = False, _
                                         Optional ByVal enProjectType As clsEnums.enProjectType = clsEnums.enProjectType.NA, _
                                         Optional ByVal psParentId As String = "", _
                                         Optional ByVal piOrgID As Integer = -1, _
                                         Optional ByVal piStatusFlag As Integer = -1, _
                                         Optional ByVal sType As Integer = -1, _
                                         Optional ByVal sSubType As Integer = -1, _
                                         Optional ByVal piPMActivityId As Integer = -1, _
                                         Optional ByVal piSysCode As String = "") As DataTable


        Dim lsSQL As New StringBuilder
        Dim lsMaxSiteVisitNoSQL As String
        Dim liSiteVisitNo As Integer

        Try
            ' Unlike the other maximum lookups in this class, this one joins the master table.
            ' When piType is given it also narrows by Type, so the default round is the latest
            ' round that holds answers of that type. Example: type 3 is answered in rounds 1 and 2
            ' and type 5 only in round 1; piType = 5 then defaults to round 1.
            lsMaxSiteVisitNoSQL = " SELECT ISNULL(MAX(BPSV.SiteVisitNo), 0) AS SiteVisitNo " & vbCrLf & _
                                  " FROM BP_SiteVisitCheckList BPSV " & vbCrLf & _
                                  " INNER JOIN BPMST_SiteVisitCheckList BPMSTSV ON BPMSTSV.CheckListID = BPSV.SiteVisitID " & vbCrLf & _
                                  " WHERE ProposalID = " & pyProposalID & " " & vbCrLf
            If piType <> -1 Then
                lsMaxSiteVisitNoSQL = lsMaxSiteVisitNoSQL & " AND Type = " & piType
            End If
            liSiteVisitNo = GetData(lsMaxSiteVisitNoSQL).Tables(0).Rows(0)("SiteVisitNo")


            ' Unqualified columns such as Value, Description and SortID must stay unambiguous
            ' between the two joined tables, or the query fails.
            lsSQL.Append(" Select BPSV.ProposalID,mstDataType,mstOptionValue,Description,BPSV.SiteVisitID,BPSV.Checked,Value, ").Append( _
                                "BPSV.Remarks,MainType,type,ISNULL(ParentID,'') as ParentID,VerifiedFlag, ValidationType, SortID,BPSV.PMActivityId, ").Append( _
                                "OtherRemarks, BPMSTSV.DocumentId, BPMSTSV.SysCode,BPMSTSV.ParentValue,BPMSTSV.ProjectType,BPMSTSV.DataType,").Append( _
                                " BPMSTSV.Code,BPMSTSV.RegExp,BPMSTSV.IsDefaultVisible,BPMSTSV.SpecialProjectType,BPMSTSV.sType,BPMSTSV.sSubType, ").Append( _
                                " BPSV.ViolationArea, BPSV.ViolationRate, BPSV.ViolationCharges, BPSV.DocPath From BP_SiteVisitCheckList BPSV ").Append( _
                                " INNER JOIN BPMST_SiteVisitCheckList BPMSTSV ON BPMSTSV.CheckListID = BPSV.SiteVisitID").Append( _
                                " Where ").Append(" ProposalID = ").Append(pyProposalID)
            If piMainType <> -1 Then
                lsSQL.Append(" AND BPMSTSV.MainType = ").Append(piMainType)
            End If
            If piType <> -1 Then
                lsSQL.Append(" AND BPMSTSV.Type = ").Append(piType)
            End If
            ' The org filter keeps rows with OrgID -1 next to the caller's own org, so shared
            ' master entries stay visible. It applies only for piOrgID > 0, so 0 means no filter
            ' here.
            If piOrgID > 0 Then
                lsSQL.Append(" AND BPMSTSV.OrgID IN (-1,").Append(piOrgID).Append(")")
            End If
            If piStatusFlag > -1 Then
                lsSQL.Append(" AND BPMSTSV.StatusFlag = ").Append(piStatusFlag)
            End If
            ' sType and sSubType use >= 0, so 0 is a real filter value and only negative values
            ' switch the filter off.
            If sType >= 0 Then
                lsSQL.Append(" AND BPMSTSV.sType = ").Append(sType)
            End If
            If sSubType >= 0 Then
                lsSQL.Append(" AND BPMSTSV.sSubType = ").Append(sSubType)
            End If

            ' piChecked filters on the stored answer code from BPSV, not on anything in the master
            ' table.
            If piChecked <> -1 Then
                lsSQL.Append(" AND BPSV.Checked = ").Append(piChecked)
            End If
            If piPMActivityId > -1 Then
                lsSQL.Append(" AND BPSV.PMActivityId=" & piPMActivityId)
            End If
            ' A single piSiteVisitID wins over the list. psSiteVisitId is a comma-separated list
            ' such as "3,7,12" placed as-is inside IN (...).
            If piSiteVisitID <> -1 Then
                lsSQL.Append(" AND SiteVisitID = ").Append(piSiteVisitID)
            ElseIf Trim(psSiteVisitId) <> "" Then
                lsSQL.Append(" AND SiteVisitID IN (").Append(psSiteVisitId).Append(")")
            End If
            If piVerifiedFlag <> -1 Then
                lsSQL.Append(" AND VerifiedFlag = ").Append(piVerifiedFlag)
            End If
            ' The visit-round filter is always added: an explicit positive round, or the maximum
            ' computed above. If the proposal has no answers, that maximum is 0, and the filter
            ' becomes SiteVisitNo = 0.
            If piSiteVisitNo > 0 Then
                lsSQL.Append(" AND SiteVisitNo = ").Append(piSiteVisitNo)
            Else
                lsSQL.Append(" AND SiteVisitNo = ").Append(liSiteVisitNo)
            End If
            
            If piSiteRecordId > 0 Then
                lsSQL.Append(" AND BPSV.SiteRecordId = ").Append(piSiteRecordId)
            End If

            ' psParentId is also a raw comma-separated list placed inside IN (...). The blank
            ' check uses Trim, so an all-space string skips the filter.
            If Trim(psParentId) <> "" Then
                lsSQL.Append(" AND ParentID IN (").Append(psParentId).Append(")")
            End If
            If enProjectType <> clsEnums.enProjectType.NA Then
                ' The enum value is turned into the stored ProjectType number through GetHashCode.
                ' NA leaves the filter out.
                lsSQL.Append(" AND BPMSTSV.ProjectType = ").Append(enProjectType.GetHashCode())
            End If

            ' piSysCode goes into IN (...) unchanged. If SysCode holds text, the caller must
            ' supply the quotes around each item.
            If piSysCode <> "" Then
                lsSQL.Append(" AND BPMSTSV.SysCode IN (").Append(piSysCode).Append(")")
            End If

            ' psSortBy is a raw ORDER BY fragment. Sorting is descending unless pbSortAscending is
            ' True, so the default gives " SortID " descending. A blank value drops ordering
            ' altogether.
            If Trim(psSortBy) <> "" Then
                lsSQL.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    lsSQL.Append(" DESC ")
                End If
            End If

            getSiteVistCheckList = GetData(lsSQL.ToString()).Tables(0)


        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "getSiteVistCheckList", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Report version of the filtered reader. It has no project-type, parent, SysCode or
    ''' PM-activity filters, and it adds a condition on child questions. Its default round is the
    ''' maximum over all of the proposal's answers, with no narrowing by Type. Errors are logged and
    ''' Nothing is returned.
    ''' </summary>
    Public Function getSiteVistCheckListReport(ByVal pyProposalID As Long, _
                                         Optional ByVal piMainType As Integer = -1, _
                                         Optional ByVal piType As Integer = -1, _
                                         Optional ByVal piChecked As Integer = -1, _
                                         Optional ByVal piSiteVisitID As Integer = -1, _
                                         Optional ByVal piVerifiedFlag As Integer = -1, _
                                         Optional ByVal piSiteRecordId As Integer = 0, _
                                         Optional ByVal piSiteVisitNo As Integer = 0, _
                                         Optional ByVal psSiteVisitId As String = "", _
                                         Optional ByVal psSortBy As String = " SortID ", _
                                         Optional ByVal pbSortAscending As Boolean = False, _
                                         Optional ByVal piOrgID As Integer = -1, _
                                         Optional ByVal piStatusFlag As Integer = -1, _
                                         Optional ByVal sType As Integer = -1, _
                                         Optional ByVal sSubType As Integer = -1 _
                                         ) As DataTable


        Dim lsSQL As New StringBuilder
        Dim lsMaxSiteVisitNoSQL As String
        Dim liSiteVisitNo As Integer

        Try
            lsMaxSiteVisitNoSQL = "Select Isnull(Max(SiteVisitNo),0) as SiteVisitNo From BP_SiteVisitCheckList Where ProposalID=" & pyProposalID
            liSiteVisitNo = GetData(lsMaxSiteVisitNoSQL).Tables(0).Rows(0)("SiteVisitNo")


            lsSQL.Append(" Select BPSV.ProposalID,mstDataType,mstOptionValue,Description,BPSV.SiteVisitID,BPSV.Checked,Value, ").Append( _
                                " BPSV.Remarks,MainType,type,ISNULL(ParentID,'') as ParentID,VerifiedFlag, ValidationType, SortID,PMActivityId, OtherRemarks, ").Append( _
                                " BPMSTSV.DocumentId, BPMSTSV.SysCode,BPMSTSV.ParentValue,BPMSTSV.ProjectType,BPMSTSV.sType,BPMSTSV.sSubType,BPMSTSV.SpecialProjectType, ").Append( _
                                " BPSV.ViolationArea, BPSV.ViolationRate, BPSV.ViolationCharges, BPSV.DocPath From BP_SiteVisitCheckList BPSV ").Append( _
                                " INNER JOIN BPMST_SiteVisitCheckList BPMSTSV ON BPMSTSV.CheckListID = BPSV.SiteVisitID").Append( _
                                " Where ").Append(" ProposalID = ").Append(pyProposalID)
            If piMainType <> -1 Then
                lsSQL.Append(" AND BPMSTSV.MainType = ").Append(piMainType)
            End If
            ' The org filter here applies for piOrgID > -1, so 0 gives OrgID IN (-1,0). In the
            ' other overload, 0 leaves the filter out.
            If piOrgID > -1 Then
                lsSQL.Append(" AND BPMSTSV.OrgID IN (-1,").Append(piOrgID).Append(")")
            End If
            If piStatusFlag > -1 Then
                lsSQL.Append(" AND BPMSTSV.StatusFlag = ").Append(piStatusFlag)
            End If
            If piType <> -1 Then
                lsSQL.Append(" AND BPMSTSV.Type = ").Append(piType)
            End If
            If sType >= 0 Then
                lsSQL.Append(" AND BPMSTSV.sType = ").Append(sType)
            End If
            If sSubType >= 0 Then
                lsSQL.Append(" AND BPMSTSV.sSubType = ").Append(sSubType)
            End If
            If piChecked <> -1 Then
                lsSQL.Append(" AND BPSV.Checked = ").Append(piChecked)
            End If
            If piSiteVisitID <> -1 Then
                lsSQL.Append(" AND SiteVisitID = ").Append(piSiteVisitID)
            ElseIf Trim(psSiteVisitId) <> "" Then
                lsSQL.Append(" AND SiteVisitID IN (").Append(psSiteVisitId).Append(")")
            End If
            If piVerifiedFlag <> -1 Then
                lsSQL.Append(" AND VerifiedFlag = ").Append(piVerifiedFlag)
            End If
            If piSiteVisitNo > 0 Then
                lsSQL.Append(" AND SiteVisitNo = ").Append(piSiteVisitNo)
            Else
                lsSQL.Append(" AND SiteVisitNo = ").Append(liSiteVisitNo)
            End If

            If piSiteRecordId > 0 Then
                lsSQL.Append(" AND BPSV.SiteRecordId = ").Append(piSiteRecordId)
            End If
            ' Keeps a row when its master ParentId is 0, or when the database function
            ' dbo.getChildQuestionCount returns more than 0 for this proposal, that ParentId and
            ' the row's ParentValue. The condition is appended before ORDER BY, so it always stays
            ' in the WHERE clause.
            lsSQL.Append(" AND (BPMSTSV.ParentId =0 or dbo.[getChildQuestionCount](" & pyProposalID & ",BPMSTSV.ParentId,BPMSTSV.ParentValue ) >0)")
            If Trim(psSortBy) <> "" Then
                lsSQL.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    lsSQL.Append(" DESC ")
                End If
            End If

            getSiteVistCheckListReport = GetData(lsSQL.ToString()).Tables(0)


        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "getSiteVistCheckList", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the highest SiteVisitNo recorded for the proposal, optionally within one site
    ''' record, and 0 when none exists. Example: record 7 has rounds 1 and 2, record 8 has round 3.
    ''' piSiteRecordId = 7 gives 2; piSiteRecordId = 0 gives 3. On an error the exception is logged
    ''' and the Integer default 0 is returned, the same result as "no rows".
    ''' </summary>
    Public Function GetMaxSiteVisitNo(ByVal pyProposalID As Long, Optional ByVal piSiteRecordId As Integer = 0) As Integer
        Try
            Dim liSiteVisitNo As Integer
            Dim lsMaxSiteVisitNoSQL As String = "Select Isnull(Max(SiteVisitNo),0) as SiteVisitNo From BP_SiteVisitCheckList Where ProposalID=" & pyProposalID
            If piSiteRecordId > 0 Then
                lsMaxSiteVisitNoSQL = lsMaxSiteVisitNoSQL & " And SiteRecordId=" & piSiteRecordId
            End If
            liSiteVisitNo = GetData(lsMaxSiteVisitNoSQL).Tables(0).Rows(0)("SiteVisitNo")
            GetMaxSiteVisitNo = liSiteVisitNo
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "GetMaxSiteVisitNo", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reports whether one question, given by its enum value, carries a nonzero Checked answer in a
    ''' visit round (by default the latest for the proposal). It returns False both when the row is
    ''' missing and when its answer is 0.
    ''' </summary>
    Public Function getSiteVistCheckList(ByVal pyProposalID As Long, ByVal ayEnum As SiteVisiteCheckList, Optional ByVal piSiteRecordId As Integer = 0, Optional ByVal piSiteVisitNo As Integer = 0, Optional ByVal psSortBy As String = " SortID ", Optional ByVal pbSortAscending As Boolean = False, Optional ByVal piPMActivityId As Integer = -1, Optional ByVal piSysCode As String = "") As Boolean


        Dim lsSQL As New StringBuilder
        Dim lbExists As Boolean
        Dim lsMaxSiteVisitNoSQL As String
        Dim liSiteVisitNo As Integer

        Try
            ' This maximum is taken over all of the proposal's answers, whatever the question
            ' type.
            lsMaxSiteVisitNoSQL = "Select Isnull(Max(SiteVisitNo),0) as SiteVisitNo From BP_SiteVisitCheckList Where ProposalID=" & pyProposalID
            liSiteVisitNo = GetData(lsMaxSiteVisitNoSQL).Tables(0).Rows(0)("SiteVisitNo")

            lsSQL.Append(" Select Checked ").Append( _
             " From BP_SiteVisitCheckList ").Append( _
            " where ").Append(" ProposalID = ").Append(pyProposalID).Append( _
            " AND SiteVisitID = ").Append(ayEnum)
            If piSiteVisitNo > 0 Then
                lsSQL.Append(" AND SiteVisitNo = ").Append(piSiteVisitNo)
            Else
                lsSQL.Append(" AND SiteVisitNo = ").Append(liSiteVisitNo)
            End If
            ' The PM-activity filter applies only for values above -1, so 0 is a real filter value
            ' here.
            If piPMActivityId > -1 Then
                lsSQL.Append(" AND PMActivityId=" & piPMActivityId)
            End If
            Dim lyVal As Byte
            ' The result is converted to Byte. A value that does not fit ends in the Catch block,
            ' and the function then returns the Boolean default False.
            lyVal = GetValue(lsSQL.ToString(), "TCDataSource")
            If lyVal = 0 Then
                lbExists = False
            Else
                lbExists = True
            End If

            If Trim(psSortBy) <> "" Then
                lsSQL.Append(" Order By ").Append(psSortBy)
                If pbSortAscending = False Then
                    lsSQL.Append(" DESC ")
                End If
            End If

            getSiteVistCheckList = lbExists

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "getSiteVistCheckList", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns answer rows for one proposal whose master question has the given Type and Code.
    ''' There is no visit-round filter, so rows from every round come back together. ParentId
    ''' defaults to 0 here, while the first overload defaults it to ''. dt starts as Nothing, so a
    ''' failure returns Nothing.
    ''' </summary>
    Public Function getSiteVistCheckList(ByVal proposalId As Long, ByVal typeId As Integer, ByVal code As String, Optional piSysCode As String = "") As DataTable

        Dim dt As DataTable = Nothing
        Dim sql As StringBuilder

        Try

            sql = New StringBuilder()
            sql.Append(" SELECT   SVCL.ProposalID, MST_SVCL.mstDataType, MST_SVCL.mstOptionValue, MST_SVCL.Description, ")
            sql.Append("          SVCL.SiteVisitID, SVCL.Checked, SVCL.Value, SVCL.Remarks, MST_SVCL.MainType, ")
            sql.Append("          MST_SVCL.Type, ISNULL(MST_SVCL.ParentId, 0) AS ParentId, SVCL.VerifiedFlag, ")
            sql.Append("          MST_SVCL.ValidationType, MST_SVCL.SortId, MST_SVCL.OtherRemarks, MST_SVCL.DocumentId,MST_SVCL.SpecialProjectType ")
            sql.Append(" FROM BP_SiteVisitCheckList AS SVCL ")
            ' The proposal and type conditions sit in the ON clause. For an INNER JOIN that
            ' filters rows the same way a WHERE clause would.
            sql.Append(" INNER JOIN BPMST_SiteVisitCheckList AS MST_SVCL ON SVCL.ProposalID = " & proposalId & " AND MST_SVCL.Type = " & typeId & " ")
            ' code passes through getQuotedText before it is wrapped in single quotes.
            sql.Append("      AND SVCL.SiteVisitID = MST_SVCL.CheckListId AND MST_SVCL.Code = '" & getQuotedText(code) & "' ")

            dt = GetData(sql.ToString()).Tables(0)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_SiteVisitDetails", "GetSiteVistCheckList", ex.Message)
        Finally
            sql = Nothing
        End Try

        Return dt

    End Function

    ''' <summary>
    ''' Returns the raw answer columns for one enum question in a visit round, where the round is
    ''' either piSiteVisitNo when positive or the proposal's highest round. The result has no
    ''' master-table columns.
    ''' </summary>
    Public Function getSiteVistCheckListEnum(ByVal pyProposalID As Long, ByVal ayEnum As SiteVisiteCheckList, Optional ByVal piSiteRecordId As Integer = 0, Optional ByVal piSiteVisitNo As Integer = 0) As DataTable
        Dim lsSQL As New StringBuilder
        Dim lsMaxSiteVisitNoSQL As String
        Dim liSiteVisitNo As Integer
        Try
            lsMaxSiteVisitNoSQL = "Select Isnull(Max(SiteVisitNo),0) as SiteVisitNo From BP_SiteVisitCheckList Where ProposalID=" & pyProposalID
            liSiteVisitNo = GetData(lsMaxSiteVisitNoSQL).Tables(0).Rows(0)("SiteVisitNo")

            lsSQL.Append(" Select ProposalID,SiteVisitID,Checked,Remarks,VerifiedFlag, Value ").Append( _
            " From BP_SiteVisitCheckList ").Append( _
            " where ").Append(" ProposalID = ").Append(pyProposalID).Append( _
            " AND SiteVisitID = ").Append(ayEnum)
            If piSiteVisitNo > 0 Then
                lsSQL.Append(" AND SiteVisitNo = ").Append(piSiteVisitNo)
            Else
                lsSQL.Append(" AND SiteVisitNo = ").Append(liSiteVisitNo)
            End If

            getSiteVistCheckListEnum = GetData(lsSQL.ToString()).Tables(0)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "getSiteVistCheckListEnum", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the DocumentId values of questions whose Checked answer is in psChecked, for one
    ''' visit round, joined with commas. Example: psChecked "1,2" matches two rows with DocumentId 4
    ''' and 7, giving "4,7". It returns "" when nothing matches, and Nothing when an exception is
    ''' logged before lsDocList is set.
    ''' </summary>
    Public Function getConditionalDocumentList(ByVal pyProposalID As Long, ByVal psChecked As String, Optional ByVal piSiteRecordId As Integer = 0, Optional ByVal piSiteVisitNo As Integer = 0) As String
        Dim lsSQL As String
        Dim ldt As DataTable
        Dim i As Integer
        Dim lsDocList As String
        Try
            Dim lsMaxSiteVisitNoSQL As String = "Select Isnull(Max(SiteVisitNo),0) as SiteVisitNo From BP_SiteVisitCheckList Where ProposalID=" & pyProposalID
            Dim liSiteVisitNo As Integer = GetData(lsMaxSiteVisitNoSQL).Tables(0).Rows(0)("SiteVisitNo")
            ' psChecked is placed inside IN (...) unchanged, so it must be a valid SQL list such
            ' as "1" or "1,2". Rows with an empty DocumentId are excluded by the query.
            lsSQL = " Select DocumentId From BPMST_SiteVisitCheckList MS Inner Join BP_SiteVisitCheckList" & _
                    " ST On MS.CheckListId=ST.SiteVisitID" & _
                    "  Where ST.ProposalId=" & pyProposalID & " And ST.Checked IN (" & psChecked & _
                    ") And DocumentId <>'' "
            If piSiteVisitNo > 0 Then
                lsSQL = lsSQL & " AND SiteVisitNo = " & piSiteVisitNo
            Else
                lsSQL = lsSQL & " AND SiteVisitNo = " & liSiteVisitNo
            End If
            ldt = GetData(lsSQL).Tables(0)
            If ldt.Rows.Count > 0 Then
                For i = 0 To ldt.Rows.Count - 1
                    ' The first row starts the list and later rows prepend a comma, so the result
                    ' has no leading or trailing separator.
                    If (i = 0) Then
                        lsDocList = ldt.Rows(i).Item("DocumentId")
                    Else
                        lsDocList = lsDocList & "," & ldt.Rows(i).Item("DocumentId")
                    End If
                Next
            Else
                lsDocList = ""
            End If

            getConditionalDocumentList = lsDocList
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "getConditionalDocumentList", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists every non-empty, non-"0" DocumentId defined in the master table for one question type.
    ''' Then, for each backslash-separated entry in psDocList, it replaces exact matches in that
    ''' list with "0". Example: the master gives "3,5,8" and psDocList is "5\8"; the result is
    ''' "3,0,0". Positions are kept, so the list length never changes.
    ''' </summary>
    Public Function getNotReqDocListByChkTyp(ByVal piChkTyp As Integer, ByVal psDocList As String) As String
        Dim lsSQL As String
        Dim ldt As DataTable
        Dim i As Integer
        Dim lsDocList As String
        Try
            lsSQL = "Select DocumentID From BPMST_SiteVisitCheckList Where DocumentId Not IN ('','0') And Type=" & piChkTyp
            ldt = GetData(lsSQL).Tables(0)
            ' A trailing or doubled backslash yields empty entries, and the lsVal <> "" check
            ' skips them.
            Dim lsType() As String = psDocList.Split("\")
            If ldt.Rows.Count > 0 Then
                For i = 0 To ldt.Rows.Count - 1
                    If (i = 0) Then
                        lsDocList = ldt.Rows(i).Item("DocumentId")
                    Else
                        lsDocList = lsDocList & "," & ldt.Rows(i).Item("DocumentId")
                    End If
                Next
            Else
                lsDocList = ""
            End If
            Dim lsVal As String
            For Each lsVal In lsType
                If lsVal <> "" Then
                    Dim lsParts() As String = lsDocList.Split(","c)
                    For j As Integer = 0 To lsParts.Length - 1
                        ' The comparison is on whole items, so "5" replaces "5" but leaves "15"
                        ' alone.
                        If lsParts(j) = lsVal Then lsParts(j) = "0"
                    Next
                    lsDocList = String.Join(",", lsParts)
                End If
            Next
            getNotReqDocListByChkTyp = lsDocList
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "getNotReqDocListByChkTyp", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Decides whether the documents tied to the chosen answers are in place. If no documents are
    ''' required, it returns True. If any required document has AttachedFlag = 0 for the proposal in
    ''' NT_Document_CheckList, it returns False. Otherwise it returns True only when at least one of
    ''' them is marked attached. On an exception the Boolean default False is returned.
    ''' </summary>
    Public Function CheckConditionalsDocument(ByVal pyProposalID As Long, ByVal psChecked As String, Optional ByVal piSiteRecordId As Integer = 0, Optional ByVal piSiteVisitNo As Integer = 0, Optional ByVal piStatusFlag As Integer = -1) As Boolean
        Dim lsSQL As String
        Dim ldt As DataTable
        Dim ldtNotAtt As DataTable
        Dim ldtAttach As DataTable
        Dim lbRetVal As Boolean = False
        Dim i As Integer
        Dim lsDocList As String
        Try
            Dim lsMaxSiteVisitNoSQL As String = "Select Isnull(Max(SiteVisitNo),0) as SiteVisitNo From BP_SiteVisitCheckList Where ProposalID=" & pyProposalID
            Dim liSiteVisitNo As Integer = GetData(lsMaxSiteVisitNoSQL).Tables(0).Rows(0)("SiteVisitNo")
            lsSQL = " Select DocumentId From BPMST_SiteVisitCheckList MS Inner Join BP_SiteVisitCheckList" & _
                    " ST On MS.CheckListId=ST.SiteVisitID" & _
                    "  Where ST.ProposalId=" & pyProposalID & " And ST.Checked IN (" & psChecked & _
                    ") And DocumentId <>'' "
            If piSiteVisitNo > 0 Then
                lsSQL = lsSQL & " AND SiteVisitNo = " & piSiteVisitNo
            Else
                lsSQL = lsSQL & " AND SiteVisitNo = " & liSiteVisitNo
            End If
            ' StatusFlag narrows the master questions only when it is 0 or more.
            If piStatusFlag > -1 Then
                lsSQL = lsSQL & " AND MS.StatusFlag = " & piStatusFlag
            End If
            ldt = GetData(lsSQL).Tables(0)
            If ldt.Rows.Count > 0 Then
                For i = 0 To ldt.Rows.Count - 1
                    If (i = 0) Then
                        lsDocList = ldt.Rows(i).Item("DocumentId")
                    Else
                        lsDocList = lsDocList & "," & ldt.Rows(i).Item("DocumentId")
                    End If
                Next
            Else
                lsDocList = ""
            End If
            ' The "0" test compares the whole list, so a single "0" counts as nothing required,
            ' while a list such as "0,4" goes on to the attachment checks.
            If Trim(lsDocList) <> "" And Trim(lsDocList) <> "0" Then
                lsSQL = " Select DocumentId From NT_Document_CheckList Where DocumentId IN (" & lsDocList & ") And AttachedFlag=0 And ProposalId=" & pyProposalID
                ldtNotAtt = GetData(lsSQL).Tables(0)
                ' Checking "not attached" first means one missing document decides the answer.
                ' Example: documents 4 and 7, with 4 attached and 7 not, give False.
                If ldtNotAtt.Rows.Count > 0 Then
                    'Not Attached Yet
                    lbRetVal = False
                Else
                    lsSQL = " Select DocumentId From NT_Document_CheckList Where DocumentId IN (" & lsDocList & ") And AttachedFlag=1 And ProposalId=" & pyProposalID
                    ldtAttach = GetData(lsSQL).Tables(0)
                    ' This point is reached only when no listed document is marked unattached. If
                    ' none of them has a row in NT_Document_CheckList at all, the result is False,
                    ' not True.
                    If ldtAttach.Rows.Count > 0 Then
                        'Attached Yet
                        lbRetVal = True
                    Else
                        lbRetVal = False
                    End If
                End If
            Else
                lbRetVal = True
            End If
            CheckConditionalsDocument = lbRetVal
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "CheckConditionalsDocument", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Variant of the document list that filters by a comma list of master Types and has no
    ''' visit-round filter, so answers from every round contribute. It has no Catch block, so
    ''' exceptions reach the caller instead of being logged.
    ''' </summary>
    Public Function getConditionalDocumentList(ByVal piProposalID As Long, ByVal psType As String, ByVal psChecked As String, Optional ByVal piStatusFlag As Integer = -1) As String
        Dim lsDocList As String = ""
        Dim lsSQL As String
        Dim ldt As DataTable
        Dim i As Integer
        Try
            lsSQL = " SELECT DocumentId " & vbCrLf & _
                    " FROM BPMST_SiteVisitCheckList MS " & vbCrLf & _
                    " INNER JOIN BP_SiteVisitCheckList ST ON MS.CheckListId = ST.SiteVisitID " & vbCrLf & _
                    " WHERE ST.ProposalId = " & piProposalID & " AND ST.Checked IN (" & psChecked & ") " & vbCrLf & _
                    "     AND MS.Type IN (" & psType & ") AND DocumentId <> ''"
            If piStatusFlag > -1 Then
                lsSQL = lsSQL & " AND MS.StatusFlag = " & piStatusFlag
            End If
            ldt = GetData(lsSQL).Tables(0)

            If Not ldt Is Nothing Then
                If ldt.Rows.Count > 0 Then
                    For i = 0 To ldt.Rows.Count - 1
                        ' Uses the empty accumulator, not the loop index, to spot the first item.
                        ' The string starts as "", so an empty result comes back as "" rather than
                        ' Nothing.
                        If (lsDocList = "") Then
                            lsDocList = ldt.Rows(i).Item("DocumentId")
                        Else
                            lsDocList = lsDocList & "," & ldt.Rows(i).Item("DocumentId")
                        End If
                    Next
                End If
            End If
        Finally
            ldt = Nothing
        End Try
        Return lsDocList
    End Function


    ''' <summary>
    ''' Returns each site-visit record of the proposal together with its attachments, joined on ID =
    ''' ReferenceId within the same proposal. Visits without an attachment do not appear. Rows come
    ''' ordered by newest VisitedOn first, then by Id. On error the exception is logged and Nothing
    ''' is returned.
    ''' </summary>
    Public Function GetSiteVisitAttachments(ByVal piProposalID As Long) As DataTable
        Dim lsSQL As String
        Dim lodt As DataTable
        Try
            lsSQL = " Select SV.Id, SV.ProposalID, SV.ActionId, SV.Remarks, SV.VisitedOn, SV.VisitedBy, " & _
                    "RA.Attachment, RA.AttachedFileName, " & _
                    " RA.VirtualPath, RA.Extension, RecordType ,RecordSubType,RA.AttachedOn, RA.Longitude, RA.Latitude From B_ProjectSiteVisits SV" & _
                    " Inner Join Record_Attachments RA On SV.ID=RA.ReferenceId " & _
                    " And SV.ProposalId=RA.ProposalId" & _
                    " Where SV.ProposalId=" & piProposalID
            lsSQL = lsSQL & " Order By SV.ProposalID, SV.VisitedOn desc,SV.Id "
            lodt = GetData(lsSQL).Tables(0)

            GetSiteVisitAttachments = lodt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "GetSiteVisitAttachments", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets AttachedFlag for one proposal and document in NT_Document_CheckList. That is the flag
    ''' CheckConditionalsDocument reads. Here the transaction opens before the statement is built.
    ''' Errors are logged, rolled back and not rethrown.
    ''' </summary>
    Public Function UpdateNTDocumentChecklistAttachFlag(ByVal miProposaID As Integer, ByVal miDocumentId As Integer, ByVal psIsAttached As Short)
        Dim IsBeginTrans As Boolean
        Dim lsSQL As String
        Dim lsSqlSbmt As New System.Text.StringBuilder

        Try

            IsBeginTrans = BeginTrans(DataAccess.DataBaseName)

            lsSqlSbmt.Append(" Update NT_Document_CheckList set ").Append(" AttachedFlag = ").Append(psIsAttached)
            lsSqlSbmt.Append(" Where ProposalID  =  ").Append(miProposaID)
            lsSqlSbmt.Append(" AND DocumentID = ").Append(miDocumentId)

            UpdateData(lsSqlSbmt.ToString(), "TCDataSource")
            CommitTrans(IsBeginTrans, DataAccess.DataBaseName)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_SiteVisitDetails", "UpdateNTDocumentChecklistAttachFlag", ex.Message)
            RollBackTrans(IsBeginTrans, DataAccess.DataBaseName)
        Finally
            lsSqlSbmt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the proposal's attachments of one record type, narrowed to a subtype only when
    ''' piRecordSubType &gt; 0. The columns are aliased to the names GetSiteVisitAttachments returns
    ''' (ID, Remarks as an empty string, VisitedOn from AttachedOn). No visit fields such as
    ''' ActionId or VisitedBy are included.
    ''' </summary>
    Public Function GetPlotDetailsAttachments(ByVal piProposalID As Long, ByVal piRecordType As Integer, ByVal piRecordSubType As Integer) As DataTable
        Dim lsSQL As String
        Dim lodt As DataTable
        Try
            lsSQL = " SELECT AttachID as ID, '' as Remarks, Attachment, AttachedFileName," & _
                    "VirtualPath, Extension, " & _
                    " RecordType, RecordSubType, AttachedOn as VisitedOn, Longitude, Latitude " & _
                    " FROM Record_Attachments " & _
                    " WHERE ProposalId=" & piProposalID & " and RecordType=" & piRecordType
            If piRecordSubType > 0 Then
                lsSQL = lsSQL & " and RecordSubType=" & piRecordSubType
            End If
            lodt = GetData(lsSQL).Tables(0)

            GetPlotDetailsAttachments = lodt
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "GetPlotDetailsAttachments", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes every answer of the proposal, across all visit rounds and site records, whose master
    ''' question has the given MainType and Type. Errors are logged and rolled back without a
    ''' rethrow.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miProposalId As Integer, ByVal piMainType As Integer, ByVal piType As Integer)
        Dim IsBeginTrans As Boolean
        Dim lsSQL As String

        Try
            IsBeginTrans = BeginTrans("TCDataSource")

            lsSQL = " delete from  BP_SiteVisitCheckList " & _
                    " Where ProposalID = " & miProposalId & _
                    " and SiteVisitID in (Select CheckListID from BPMST_SiteVisitCheckList where " & _
                    " MainType=" & piMainType & _
                    " and Type=" & piType & " )"
            DeleteData(lsSQL.ToString(), "TCDataSource")
            CommitTrans(IsBeginTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_SiteVisitDetails", "DeleteByProposalID", ex.Message)
            RollBackTrans(IsBeginTrans, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes answers to child questions (master ParentId &gt; 0) whose master Type is in the
    ''' comma list miType, for one site record. There is no ProposalID condition, so matching rows
    ''' go for every proposal and every visit round.
    ''' </summary>
    Public Function DeleteSiteVisitCheckListChild(ByVal piRecordIdId As Integer, ByVal miType As String)
        Dim IsBeginTrans As Boolean
        Dim lsSQL As String

        Try
            IsBeginTrans = BeginTrans("TCDataSource")

            lsSQL = " DELETE BP_SiteVisitCheckList WHERE SiteRecordId=" & piRecordIdId & " AND SiteVisitID IN (select CheckListId from " & _
                    "BPMST_SiteVisitCheckList where Type IN (" & miType & ") and ParentId>0) "
            DeleteData(lsSQL.ToString(), "TCDataSource")
            CommitTrans(IsBeginTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_SiteVisitDetails", "DeleteSiteVisitCheckListChild", ex.Message)
            RollBackTrans(IsBeginTrans, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Here each DocumentId value is read as '#'-separated entries of the form answer$document. For
    ''' each answer row, the method collects the document ids whose prefix equals that row's Checked
    ''' value. Example: DocumentId "1$12#0$15" gives "12" when Checked is 1 and "15" when Checked is
    ''' 0. All visit rounds are included, duplicates are kept, and exceptions reach the caller.
    ''' </summary>
    Public Function getAllConditionalDocumentList(ByVal piProposalID As Long, ByVal psType As String, Optional ByVal piStatusFlag As Integer = -1) As String
        Dim lsDocList As String = ""
        Dim lsSQL As String
        Dim ldt As DataTable
        Dim ldrow As DataRow
        Dim lsDocID As String
        Dim i As Integer
        Dim sarrData() As String
        Dim sArrVal() As String
        Try
            lsSQL = " SELECT ST.Checked,DocumentId " & vbCrLf & _
                    " FROM BPMST_SiteVisitCheckList MS " & vbCrLf & _
                    " INNER JOIN BP_SiteVisitCheckList ST ON MS.CheckListId = ST.SiteVisitID " & vbCrLf & _
                    " WHERE ST.ProposalId = " & piProposalID & _
                    "     AND MS.Type IN (" & psType & ") AND DocumentId <> ''"
            If piStatusFlag > -1 Then
                lsSQL = lsSQL & " AND MS.StatusFlag = " & piStatusFlag
            End If
            ldt = GetData(lsSQL).Tables(0)

            If Not ldt Is Nothing Then
                For Each ldrow In ldt.Rows
                    sarrData = ldrow("DocumentId").ToString().Split("#")
                    For Each lsDocID In sarrData
                        sArrVal = lsDocID.Split("$")
                        ' Entries without a '$' produce a single part and are ignored, so a plain
                        ' id such as "12" never matches here.
                        If sArrVal.Length > 1 Then
                            If sArrVal(0) = ldrow("Checked").ToString Then
                                lsDocList = lsDocList & "," & sArrVal(1)
                            End If
                        End If
                    Next
                Next
                ' Each id was appended with a leading comma, so only the first comma has to be
                ' trimmed. Example: ",12,15" becomes "12,15".
                lsDocList = lsDocList.TrimStart(",")
            End If
        Finally
            ldt = Nothing
        End Try
        Return lsDocList
    End Function

    ''' <summary>
    ''' Deletes one question's answers for a proposal across every visit round, site record and PM
    ''' activity. Errors are logged and rolled back without a rethrow.
    ''' </summary>
    Public Function DeleteBySiteVisitID(ByVal miProposalId As Integer, ByVal SiteVisitID As Integer)
        Dim IsBeginTrans As Boolean
        Dim lsSQL As String

        Try
            IsBeginTrans = BeginTrans("TCDataSource")

            lsSQL = " delete from  BP_SiteVisitCheckList " & _
                    " Where ProposalID = " & miProposalId & _
                    " and SiteVisitID =" & SiteVisitID
            DeleteData(lsSQL.ToString(), "TCDataSource")
            CommitTrans(IsBeginTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_SiteVisitDetails", "DeleteBySiteVisitID", ex.Message)
            RollBackTrans(IsBeginTrans, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sums ViolationCharges over all of the proposal's rows, whatever the round, site record or
    ''' activity. Example: rows holding 100, 250.5 and 0 give 350.5. SUM skips NULL charges. On an
    ''' exception the error is logged and the Double default 0 is returned.
    ''' </summary>
    Public Function GetTotalViolationCharges(ByVal miProposalId As Integer) As Double
        Dim lsSQL As String

        Try
            lsSQL = " Select Sum(ViolationCharges) as TotalViolationCharges " & _
                    " From BP_SiteVisitCheckList " & _
                    " Where ProposalID = " & miProposalId
            Dim ldt As DataTable = GetData(lsSQL).Tables(0)
            If ldt.Rows.Count > 0 Then
                Return ldt.Rows(0)("TotalViolationCharges")
            Else
                Return 0
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_SiteVisitDetails", "GetTotalViolationCharges", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' These numbers are the master CheckListID values that the enum-taking readers put into their
    ''' SiteVisitID filters. Changing a value changes which stored question those readers look up.
    ''' The source comments group them as site checks (1–18), plinth checks (20–32) and OC checks
    ''' (40–45).
    ''' </summary>
    Public Enum SiteVisiteCheckList As Integer

        IsSiteInInsanitation = 1
        IsAnyWaterCoursePresent = 2
        IsThereEnoughDrainProvision = 3
        IsSiteIsFilledWithOffensive = 4
        IsThePlotOfTheSiteApprovedForBuilding = 5
        LevelOfThePlot = 6
        IsPlotListedInTheHeritage = 7
        IsSiteWithinTheVicinityOfStructure = 8
        IsPhysicalAccessToSiteIsAvailable = 9
        SiteTopographyLessThan = 10
        ContourDrawingIsSubmitted = 11
        IsThereAnyExistingStructure = 12
        IsItToCeDemolished = 13
        AreThereAnyTrees = 14
        IsTheNonCommercial = 15
        IsDirectAccessProvided = 16
        IsThereAnyWellWaterSourseKajratIrrigation = 17
        HasAnyCareBeenBaken = 18
        'Plinth Chekuplist
        PL_PlinthCaseVerified = 20
        PL_StructuralEngineerCertificateverified = 21
        PL_Structuraldesigndrawingattachedareofsameproposal = 22
        PL_SitePhotographIsOfSameSite = 23
        PL_NAOrderVerified = 24
        PL_ArchitectRequestLetter = 25
        PL_Measurementofbuildingfoundasperplan = 30
        PL_MarginaldistanceAsPerApprovedPlan = 31
        PL_PlinthSketchVerified = 32

        'OC checklist 
        OC_Measurementofbuildingfoundasperplan = 40
        OC_MarginaldistanceAsPerApprovedPlan = 41
        OC_AreaforwhichOCaskedisasperApprovedPlan = 42
        OC_SewagetreatmentplantInstalled = 43
        OC_RainwaterharvestingProvisionmade = 44
        OC_SolarenergyequipmentInstalled = 45
    End Enum


End Class
