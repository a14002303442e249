Option Explicit On
Imports System.Text
Imports System.Data.OracleClient
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports System
Imports System.Data
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess

Public Class NT_DocumentMaster

#Region " Constructor "
    Private ayDataRow As DataRow
    ''' <summary>
    ''' Id through AppCaseType mirror one NT_Document_CheckList row. Ini_DocChecklistDetails fills
    ''' them from the row read by GetDocCheckListById, and UpdateDocChecklist writes them back to
    ''' the row whose key equals Id.
    ''' </summary>
    Public Id As Integer
    Public ProposalID As Int32
    Public MessageId As Int32
    Public DocumentID As Int32
    ''' <summary>
    ''' The flag and page fields are Int16 and are filled by implicit conversion. A stored value
    ''' outside the Int16 range, or a DBNull, makes Ini_DocChecklistDetails throw at that column.
    ''' </summary>
    Public AttachedFlag As Int16
    Public VerifiedFlag As Int16
    Public DocumentProcessID As Int32
    Public PageNo As Int16
    Public ValidateFlag As Int16
    Public DeptID As Int32
    Public PageToNo As Int16
    ''' <summary>
    ''' UpdateDocChecklist sends the two remark fields with an N prefix, so they are Unicode
    ''' literals. ATTACHMENT and ATTACHMENTFILENAME are sent without that prefix.
    ''' </summary>
    Public VerifiedRemarks As String
    Public ValidateRemarks As String
    Public ATTACHMENT As String
    Public ATTACHMENTFILENAME As String
    Public Version As Int32
    Public AEStatus As Int32
    Public ObjectionRequire As Int16
    Public IsApplied As Int16
    Public IsAttached As Int16
    Public IsActivated As Int16
    Public ReferanceNo As String
    ''' <summary>
    ''' ReferanceDate is held as text even though SaveDocmentCheckList writes a Date into the same
    ''' column. The value read from the row is turned into text by implicit conversion and sent back
    ''' as that text by UpdateDocChecklist.
    ''' </summary>
    Public ReferanceDate As String
    ''' <summary>
    ''' MultiRefDate is a Date here. SaveDocmentCheckList takes the same column as a String, and the
    ''' template branch of GetDocumentCheckList1 selects it as an empty string.
    ''' </summary>
    Public MultiRefDate As Date
    ''' <summary>
    ''' AppCaseType is written on update by SaveDocmentCheckList only when above 0. The template
    ''' queries report it as the constant 0.
    ''' </summary>
    Public AppCaseType As Int32

    ''' <summary>
    ''' Builds and runs one SELECT that returns a document checklist. When neither a proposal nor a
    ''' message is given, it lists the configured documents from NT_Document_Master joined to
    ''' NT_Document_Process and fills the per-proposal columns with constants. Otherwise it reads
    ''' the saved NT_Document_CheckList rows of that proposal. Each optional argument adds a
    ''' condition only when it differs from its default (-1, 0, an empty string or the All enum
    ''' member). On any exception the error is logged and the function reaches its end without a
    ''' Return, so the caller gets Nothing rather than an empty DataSet.
    ''' </summary>
    Public Function GetDocumentCheckList(ByVal pyCaseType As CaseType, Optional ByVal pyDocumentType As DocumentType = DocumentType.All, Optional ByVal plProposalID As Long = -1, Optional ByVal pbChild As Boolean = False, Optional ByVal pyParentID As Long = 0, Optional ByVal pyDocumentGroup As DocumentGroup = DocumentGroup.All, Optional ByVal plDocumentID As Long = -1, Optional ByVal SortOrder As String = "  NTDM.DocumentID, DocumentGroupID, SortID ", Optional ByVal Orderby As System.Windows.Forms.SortOrder = Windows.Forms.SortOrder.Ascending, Optional ByVal pbCheckForAttached As Boolean = False, Optional ByVal pbAttached As Boolean = True, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbCheckForValidate As Boolean = False, Optional ByVal pbValidate As Boolean = True, Optional ByVal pbCheckForVerified As Boolean = False, Optional ByVal pbVerified As Boolean = True, Optional ByVal piVersion As Short = 0, Optional ByVal psDocumentID As String = "", Optional ByVal IsPropIdCheckReq As Boolean = False, Optional ByVal IsDeptCheckReq As Boolean = False, Optional ByVal IsDocTypeReq As Boolean = False, Optional ByVal piObjectionRequire As Int32 = -1, Optional ByVal piStatus As Int32 = -1, Optional ByVal piProposalCaseType As Int32 = -1, Optional ByVal psDeptId As String = "", Optional ByVal piPlotUse As Int32 = -1, Optional ByVal psType As String = "", Optional ByVal psSubType As String = "", Optional ByVal psBuildingUse As String = "", Optional ByVal psDocGrpType As String = "", Optional ByVal psVerificationAuthority As String = "", Optional ByVal pdPlotAreaMin As Integer = 0, Optional ByVal pdPlotAreaMax As Integer = 0, Optional ByVal piCaseType As Int32 = -1, Optional ByVal piMsgId As Int32 = -1, Optional ByVal piOrgId As Integer = -1, Optional ByVal piSpecialProjectType As Int32 = -1, Optional ByVal piInitiator As Int32 = -1, Optional ByVal piIOMODE As Int32 = -1) As DataSet
        Dim ldsDocumentCheckList As DataSet
        Dim lsbSql As New StringBuilder
        Dim IsFromProposal As Boolean
        Try
            ' With IsPropIdCheckReq set, a count first checks whether the proposal has checklist
            ' rows under the given filters. A count of zero sets plProposalID to 0, which sends
            ' the call to the template branch instead of returning an empty saved checklist.
            If IsPropIdCheckReq Then
                Dim sSql As String = ""
                ' The count joins checklist and process rows on DocumentId alone. A document
                ' configured for several processes or departments therefore adds one to Total for
                ' each matching process row. Only zero versus non-zero matters below.
                sSql = "Select Count (*) as Total From NT_Document_CheckList NTDC " & _
                                " INNER JOIN NT_Document_Process NTDP on NTDC.DocumentId=NTDP.DocumentId " & _
                                " Where ProposalID=" & plProposalID
                ' The department condition depends on IsDeptCheckReq, not on plDepartmentID being
                ' set. Passing IsDeptCheckReq with the default -1 counts only process rows whose
                ' DeptID is -1.
                If IsDeptCheckReq = True Then
                    sSql = sSql + " And NTDP.DeptID=" & plDepartmentID
                End If
                ' Process rows with OrgID -1 apply to every organisation, and a given piOrgId adds
                ' its own rows. For example, piOrgId 5 keeps rows with OrgID -1 and OrgID 5 and
                ' drops OrgID 7.
                If piOrgId > -1 Then
                    sSql = sSql + " AND (NTDP.OrgID = -1 OR NTDP.OrgID=" & piOrgId & ")"
                End If
                If IsDocTypeReq = True Then
                    sSql = sSql + " And NTDP.DocumentType=" & pyDocumentType
                End If
                If piPlotUse <> -1 Then
                    sSql = sSql + " And NTDP.PlotUse=" & piPlotUse
                End If
                ' psType, psSubType and psBuildingUse are placed inside IN (...) exactly as
                ' passed, so callers hand over a ready comma-separated list such as 1,2,3. Trim
                ' makes a blank or whitespace-only string skip the condition.
                If Trim(psType) <> "" Then
                    sSql = sSql & " AND NTDP.Type IN (" & psType & ")"
                End If
                If Trim(psSubType) <> "" Then
                    sSql = sSql & " AND NTDP.SubType IN (" & psSubType & ")"
                End If
                If piCaseType <> -1 Then
                    sSql = sSql & " And NTDP.CaseType=" & piCaseType
                End If
                If Trim(psBuildingUse) <> "" Then
                    sSql = sSql & "  AND NTDP.BuildingUse IN (" & psBuildingUse & ")"
                End If
                ' The plot area limits are compared for equality with the PlotAreaMin and
                ' PlotAreaMax columns, not as a range. The value 0 means no condition, so a limit
                ' of exactly 0 cannot be matched this way.
                If pdPlotAreaMin <> 0 Then
                    sSql = sSql & " And NTDP.PlotAreaMin=" & pdPlotAreaMin
                End If
                If pdPlotAreaMax <> 0 Then
                    sSql = sSql & " And NTDP.PlotAreaMax=" & pdPlotAreaMax
                End If
                If piCaseType <> -1 Then
                    sSql = sSql & " And NTDP.CaseType=" & piCaseType
                End If
                If piSpecialProjectType <> -1 Then
                    sSql = sSql & " And NTDP.SpecialProjectType=" & piSpecialProjectType
                End If
                If piInitiator <> -1 Then
                    sSql = sSql & " And NTDP.Initiator=" & piInitiator
                End If


                ' COUNT(*) without GROUP BY always yields one row, so Rows(0) exists even when
                ' nothing matches and Total is then 0. This lookup passes no data source name,
                ' unlike the final query.
                Dim iCount As Integer = GetData(sSql).Tables(0).Rows(0).Item("Total")
                If iCount = 0 Then
                    plProposalID = 0
                End If
            End If

            ' Handles not present document
            If (plProposalID = -1 Or plProposalID = 0) And (piMsgId = 0 Or piMsgId = -1) Then
                'Now considering if its for Proposal Or Non Proposal.
                'now bring data from NT_Document_Process
                lsbSql.Append(" Select NTDM.documentId, Status, NTDM.documentName, NTDM.OtherLang_Name, NTDM.documentGroupId, NTDM.docdescription, NTDM.Identifier, NTDM.Alias,")
                lsbSql.Append(" isnull(NTDM.ParentId,0) as ParentID, NTDM.SortId,NTDP.documentType,NTDP.DeptId, NTDP.SpecialProjectType, NTDP.IOMODE,")
                ' The template branch returns 0 or '' for the checklist-only columns
                ' (AttachedFlag, VerifiedFlag, PageNo, ATTACHMENT, ID and others). Callers can
                ' then read the same column names as from a saved checklist.
                lsbSql.Append(" 0 as AttachedFlag, 0 as VerifiedFlag,0 as ObjectionRequire, 0 as PageNo,0 as PageToNo, '' as ATTACHMENT, 0 as ID, 0 as IsActivated, ")
                ' ChildCount counts master rows whose ParentID points at this document. Callers
                ' can use it to tell whether a follow-up call with pbChild and this document as
                ' parent will return anything.
                lsbSql.Append(" (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount, ")
                lsbSql.Append(" NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath,NTDP.DocumentProcessID, ")
                lsbSql.Append(" NTDP.Type, NTDP.SubType, NTDP.CaseType, NTDP.PlotUse, NTDP.BuildingUse, Isnull(NTDM.VerificationAuthority,'') as VerificationAuthority,  ")
                lsbSql.Append(" NTDP.PlotAreaMin,NTDP.PlotAreaMax, NTDP.FormType, NTDP.IOMode,NTDP.OrgID,NTDM.IsDocDetailsReq,NTDM.DeptCode,NTDM.IntegrationID, NTDP.Initiator, NTDP.IntitiatedByDesgID, 0 as AppCaseType ")
                lsbSql.Append(" From NT_Document_Master  NTDM")
                lsbSql.Append(" INNER JOIN NT_Document_Process NTDP ON NTDP.DocumentId = NTDM.DocumentId ")

                ' In this branch the CaseType argument must equal NTDP.DocumentProcessID. In the
                ' checklist branch the same test is applied only when the value is above 0.
                lsbSql.Append("").Append(" WHERE ").Append(" NTDP.DocumentProcessID = ").Append(pyCaseType)
                ' pbChild selects the children of pyParentID. Otherwise only top-level documents
                ' are kept, where isnull(ParentID,-1) = -1 accepts both a NULL ParentID and an
                ' explicit -1. Because children also need ParentID <> -1, a pyParentID of -1
                ' returns no rows.
                If pbChild Then
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ")
                    lsbSql.Append(" AND NTDM.ParentID = ").Append(pyParentID)
                Else
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If

                ' DocumentType.All (3) means no type filter. Any other member is compared with
                ' NTDP.DocumentType.
                If pyDocumentType <> DocumentType.All Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentType = ").Append(pyDocumentType)
                End If
                If piOrgId > -1 Then
                    lsbSql.Append(" AND (NTDP.OrgID =-1 OR NTDP.OrgID=" & piOrgId & ")")
                End If
                ' piProposalCaseType and piCaseType both filter NTDP.CaseType further down. When
                ' both are set to different values, the two ANDed conditions match nothing.
                If piProposalCaseType <> -1 Then
                    lsbSql.Append(" AND NTDP.CaseType = ").Append(piProposalCaseType)
                End If
                ' A single plDepartmentID takes precedence over the psDeptId list. The list is
                ' applied only while plDepartmentID is -1, so passing both keeps just the single
                ' department.
                If plDepartmentID <> -1 Then
                    lsbSql.Append(" AND NTDP.DeptID = ").Append(plDepartmentID)
                End If
                If Trim(psDeptId) <> "" Then
                    If plDepartmentID = -1 Then
                        lsbSql.Append(" AND NTDP.DeptID IN (").Append(psDeptId).Append(")")
                    End If
                End If
                ' psDocumentID is a comma-separated id list: "4,7" keeps documents 4 and 7, and an
                ' empty string keeps all. It is not trimmed, so a string of spaces still produces
                ' an IN clause.
                If psDocumentID <> "" Then
                    lsbSql.Append(" AND NTDP.DocumentID IN (").Append(psDocumentID).Append(") ")
                End If
                ' The DocumentGroup argument wins over psDocGrpType. The free-text group list is
                ' used only when the enum argument is All.
                If pyDocumentGroup <> DocumentGroup.All Then
                    lsbSql.Append(" AND  NTDM.DocumentGroupID IN ( ").Append(pyDocumentGroup).Append(")")
                Else
                    If Trim(psDocGrpType) <> "" Then
                        lsbSql.Append(" AND  NTDM.DocumentGroupID IN ( ").Append(psDocGrpType).Append(")")
                    End If
                End If
                ' piStatus filters the master row's Status column. With the default -1, documents
                ' of every status are listed.
                If piStatus <> -1 Then
                    lsbSql.Append(" AND  NTDM.Status = ").Append(piStatus)
                End If
                If piPlotUse <> -1 Then
                    lsbSql.Append(" AND  NTDP.PlotUse = ").Append(piPlotUse)
                End If

                If Trim(psType) <> "" Then
                    lsbSql.Append(" AND NTDP.Type IN (").Append(psType).Append(") ")
                End If
                If Trim(psSubType) <> "" Then
                    lsbSql.Append(" AND NTDP.SubType IN (").Append(psSubType).Append(") ")
                End If
                If piCaseType <> -1 Then
                    lsbSql.Append(" And NTDP.CaseType=" & piCaseType)
                End If
                If Trim(psBuildingUse) <> "" Then
                    lsbSql.Append(" AND NTDP.BuildingUse IN (").Append(psBuildingUse).Append(") ")
                End If
                If pdPlotAreaMin <> 0 Then
                    lsbSql.Append(" And NTDP.PlotAreaMin=" & pdPlotAreaMin)
                End If
                If pdPlotAreaMax <> 0 Then
                    lsbSql.Append(" And NTDP.PlotAreaMax=" & pdPlotAreaMax)
                End If
                ' A verification authority containing a comma is turned into an IN list by
                ' GetComma. A single value becomes a quoted literal with each apostrophe doubled,
                ' so A'B is written as 'A''B'.
                If Trim(psVerificationAuthority) <> "" Then
                    If InStr(1, psVerificationAuthority, ",") > 0 Then
                        psVerificationAuthority = GetComma(psVerificationAuthority)
                        lsbSql.Append(" AND NTDM.VerificationAuthority IN (").Append(psVerificationAuthority).Append(")")
                    Else
                        lsbSql.Append(" AND NTDM.VerificationAuthority  ='").Append(Replace(psVerificationAuthority, "'", "''")).Append("'")
                    End If
                End If
                ' piSpecialProjectType and piInitiator are equality filters on the process row,
                ' each skipped at -1.
                If piSpecialProjectType <> -1 Then
                    lsbSql.Append(" And NTDP.SpecialProjectType=" & piSpecialProjectType)
                End If
                If piInitiator <> -1 Then
                    lsbSql.Append(" And NTDP.Initiator=" & piInitiator)
                End If
                ' piIOMODE is one integer placed inside IN (...), so it acts as an equality test
                ' on NTDP.IOMODE.
                If piIOMODE <> -1 Then
                    lsbSql.Append(" AND NTDP.IOMODE IN (").Append(piIOMODE).Append(") ")
                End If

                ' In the template branch SortOrder is appended without ASC or DESC. Orderby
                ' therefore has no effect here, and the database default ascending order applies.
                lsbSql.Append(" order by ").Append(SortOrder).Append(" ")

            Else
                ' The checklist branch joins process, master and checklist rows on DocumentID,
                ' DocumentProcessID and DeptID. A saved row is returned only while a process row
                ' exists for the same document, process and department.
                lsbSql.Append(" Select ").Append(" NTDM.DocumentID, Status, isnull(NTDC.ProposalID,0) as ProposalID, NTDM.DocumentName, NTDM.OtherLang_Name, ").Append(" NTDP.DocumentType,NTDP.SpecialProjectType,NTDC.Id,").Append(" NTDC.VerifiedRemarks,NTDC.ValidateRemarks, NTDC.AEStatus, NTDM.Identifier, NTDM.Alias,").Append(" isnull(NTDC.AttachedFlag,0) as AttachedFlag, isnull(NTDC.VerifiedFlag,0) as VerifiedFlag, isnull(NTDC.PageNo,0) as PageNo, isnull(NTDC.PageToNo,0) as PageToNo , ").Append(" NTDC.ATTACHMENT,NTDC.ATTACHMENTFILENAME,isnull(NTDC.Version,0) as Version, ObjectionRequire, ").Append(" (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount ").Append(" , NTDM.DocDescription, isNull(NTDC.ValidateFlag,0) as ValidateFlag,NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath,NTDP.DocumentProcessID, ").Append(" NTDP.Type, NTDP.SubType, NTDP.CaseType, NTDP.PlotUse, NTDP.BuildingUse,NTDP.PlotAreaMin,NTDP.PlotAreaMax , NTDP.DeptID, NTDC.IsApplied , NTDP.IOMODE,").Append(" NTDC.IsAttached, NTDC.IsActivated, NTDC.ReferanceNo, NTDC.ReferanceDate , NTDC.MultiRefDate, ").Append(" Isnull(NTDM.VerificationAuthority,'') as VerificationAuthority, NTDP.FormType, NTDP.IOMode,NTDP.OrgID,NTDM.IsDocDetailsReq,NTDM.DeptCode,NTDM.IntegrationID, NTDP.Initiator, NTDP.IntitiatedByDesgID, NTDC.AppCaseType  FROM ").Append(" NT_Document_Process NTDP INNER JOIN ").Append(" NT_Document_Master NTDM ON NTDP.DocumentID = NTDM.DocumentID INNER JOIN ").Append(" NT_Document_CheckList NTDC ON NTDP.DocumentID = NTDC.DocumentID AND NTDP.DocumentProcessID = NTDC.DocumentProcessID AND NTDP.DeptID = NTDC.DeptID ")
                ' ProposalID is placed in the INNER JOIN's ON clause rather than in WHERE. For an
                ' inner join this still keeps only that proposal's rows, including the -1 or 0
                ' used when only a message id was given.
                lsbSql.Append("").Append(" AND NTDC.ProposalID =").Append(plProposalID)
                ' WHERE 1=1 lets every optional condition that follows start with AND, whichever
                ' of them are present.
                lsbSql.Append("").Append(" WHERE 1=1 ")

                ' Here the CaseType argument is optional. A value of 0 or below returns the
                ' proposal's rows for every process.
                If pyCaseType > 0 Then
                    lsbSql.Append(" And NTDP.DocumentProcessID = ").Append(pyCaseType)
                End If
                If piOrgId > -1 Then
                    lsbSql.Append(" AND (NTDP.OrgID =-1 OR NTDP.OrgID=" & piOrgId & ")")
                End If
                If plDepartmentID <> -1 Then
                    lsbSql.Append(" AND NTDP.DeptID = ").Append(plDepartmentID)
                End If
                If Trim(psDeptId) <> "" Then
                    If plDepartmentID = -1 Then
                        lsbSql.Append(" AND NTDP.DeptID IN (").Append(psDeptId).Append(")")
                    End If
                End If
                If piProposalCaseType <> -1 Then
                    lsbSql.Append(" AND NTDP.CaseType = ").Append(piProposalCaseType)
                End If

                If pbChild Then
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ")
                    lsbSql.Append(" AND NTDM.ParentID = ").Append(pyParentID)
                Else
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If

                ' The conditions from here mirror the template branch, plus the checklist-only
                ' columns such as the flags, Version and MessageId.
                If pyDocumentType <> DocumentType.All Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentType = ").Append(pyDocumentType)
                End If
                ' plDocumentID selects one document by id and is independent of the psDocumentID
                ' list. When both are given, a document must satisfy both.
                If plDocumentID <> -1 Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentID = ").Append(plDocumentID)
                End If
                ' Each flag pair works the same way. The pbCheckFor switch decides whether the
                ' column is filtered at all, and the companion Boolean chooses 1 or 0. For
                ' example, pbCheckForAttached True with pbAttached False returns only rows not yet
                ' attached.
                If pbCheckForAttached Then
                    If pbAttached Then
                        lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 0 ")
                    End If
                End If
                If pbCheckForValidate Then
                    If pbValidate Then
                        lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 0 ")
                    End If
                End If
                If pbCheckForVerified Then
                    If pbVerified Then
                        lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 0 ")
                    End If
                End If
                ' piVersion 0 means any version. Version and ObjectionRequire are written without
                ' a table alias.
                If piVersion <> 0 Then
                    lsbSql.Append("").Append(" AND Version = ").Append(piVersion)
                End If

                ' piObjectionRequire -1 means no filter. 0 and 1 are both usable filter values.
                If piObjectionRequire <> -1 Then
                    lsbSql.Append("").Append(" AND ObjectionRequire = ").Append(piObjectionRequire)
                End If
                If psDocumentID <> "" Then
                    lsbSql.Append(" AND NTDP.DocumentID IN (").Append(psDocumentID).Append(") ")
                End If
                If piPlotUse <> -1 Then
                    lsbSql.Append(" AND  NTDP.PlotUse = ").Append(piPlotUse)
                End If
                If Trim(psType) <> "" Then
                    lsbSql.Append(" AND NTDP.Type IN (").Append(psType).Append(") ")
                End If
                If Trim(psSubType) <> "" Then
                    lsbSql.Append(" AND NTDP.SubType IN (").Append(psSubType).Append(") ")
                End If

                If piCaseType <> -1 Then
                    lsbSql.Append(" And NTDP.CaseType=" & piCaseType)
                End If

                ' A positive piMsgId limits the saved rows to that message. This is the only place
                ' a message id narrows the checklist branch.
                If piMsgId > 0 Then
                    lsbSql.Append(" And NTDC.MessageId=" & piMsgId)
                End If

                If Trim(psBuildingUse) <> "" Then
                    lsbSql.Append(" AND NTDP.BuildingUse IN (").Append(psBuildingUse).Append(") ")
                End If
                If pdPlotAreaMin <> 0 Then
                    lsbSql.Append(" And NTDP.PlotAreaMin=" & pdPlotAreaMin)
                End If
                If pdPlotAreaMax <> 0 Then
                    lsbSql.Append(" And NTDP.PlotAreaMax=" & pdPlotAreaMax)
                End If
                ' The verification authority handling is the same as in the template branch: a
                ' comma means an IN list built by GetComma, otherwise one quoted literal.
                If Trim(psVerificationAuthority) <> "" Then
                    If InStr(1, psVerificationAuthority, ",") > 0 Then
                        psVerificationAuthority = GetComma(psVerificationAuthority)
                        lsbSql.Append(" AND NTDM.VerificationAuthority IN (").Append(psVerificationAuthority).Append(")")
                    Else
                        lsbSql.Append(" AND NTDM.VerificationAuthority  ='").Append(Replace(psVerificationAuthority, "'", "''")).Append("'")
                    End If
                End If
                If piSpecialProjectType <> -1 Then
                    lsbSql.Append(" And NTDP.SpecialProjectType=" & piSpecialProjectType)
                End If
                If piInitiator <> -1 Then
                    lsbSql.Append(" And NTDP.Initiator=" & piInitiator)
                End If

                If piIOMODE <> -1 Then
                    lsbSql.Append(" AND NTDP.IOMODE IN (").Append(piIOMODE).Append(") ")
                End If

                ' With a specific group, the order is fixed to SortID and both SortOrder and
                ' Orderby are ignored. Otherwise SortOrder is appended and Orderby adds ASC, DESC,
                ' or nothing for SortOrder.None.
                If pyDocumentGroup <> DocumentGroup.All Then
                    lsbSql.Append(" AND  NTDM.DocumentGroupID IN ( ").Append(pyDocumentGroup).Append(")")
                    lsbSql.Append(" order by SortID")
                Else
                    If Trim(psDocGrpType) <> "" Then
                        lsbSql.Append(" AND  NTDM.DocumentGroupID IN ( ").Append(psDocGrpType).Append(")")
                    End If

                    lsbSql.Append(" order by ").Append(SortOrder).Append(" ")

                    Select Case Orderby
                        Case Windows.Forms.SortOrder.None
                        Case Windows.Forms.SortOrder.Ascending
                            lsbSql.Append(" ASC ")
                        Case Windows.Forms.SortOrder.Descending
                            lsbSql.Append(" DESC ")
                    End Select
                End If
            End If

            ' GetData receives the TCDataSource name as its fourth argument. The DataSet it
            ' returns goes straight to the caller.
            ldsDocumentCheckList = clsDataAccessFunctions.GetData(lsbSql.ToString, , , "TCDataSource")
            Return ldsDocumentCheckList

        Catch ex As Exception
            ' The exception is logged and not rethrown, so execution falls to the end of the
            ' function and the caller receives Nothing.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "GetDocumentCheckList", ex.Message())
        Finally
            lsbSql = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Variant of GetDocumentCheckList that chooses between the template query and the saved
    ''' checklist through an IsFromProposal flag, matches plot area as an inclusive range, and gives
    ''' both branches the same column list. The flag starts True for any positive plProposalID. When
    ''' IsPropIdCheckReq is set, the flag is replaced by whether the count query finds rows. It has
    ''' no piInitiator or piIOMODE arguments, and errors are logged and leave the caller with
    ''' Nothing.
    ''' </summary>
    Public Function GetDocumentCheckList1(ByVal pyCaseType As CaseType, Optional ByVal pyDocumentType As DocumentType = DocumentType.All, Optional ByVal plProposalID As Long = -1, Optional ByVal pbChild As Boolean = False, Optional ByVal pyParentID As Long = 0, Optional ByVal pyDocumentGroup As DocumentGroup = DocumentGroup.All, Optional ByVal plDocumentID As Long = -1, Optional ByVal SortOrder As String = "  NTDM.DocumentID, DocumentGroupID, SortID ", Optional ByVal Orderby As System.Windows.Forms.SortOrder = Windows.Forms.SortOrder.Ascending, Optional ByVal pbCheckForAttached As Boolean = False, Optional ByVal pbAttached As Boolean = True, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbCheckForValidate As Boolean = False, Optional ByVal pbValidate As Boolean = True, Optional ByVal pbCheckForVerified As Boolean = False, Optional ByVal pbVerified As Boolean = True, Optional ByVal piVersion As Short = 0, Optional ByVal psDocumentID As String = "", Optional ByVal IsPropIdCheckReq As Boolean = False, Optional ByVal IsDeptCheckReq As Boolean = False, Optional ByVal IsDocTypeReq As Boolean = False, Optional ByVal piObjectionRequire As Int32 = -1, Optional ByVal piStatus As Int32 = -1, Optional ByVal piProposalCaseType As Int32 = -1, Optional ByVal psDeptId As String = "", Optional ByVal piPlotUse As Int32 = -1, Optional ByVal psType As String = "", Optional ByVal psSubType As String = "", Optional ByVal psBuildingUse As String = "", Optional ByVal psDocGrpType As String = "", Optional ByVal psVerificationAuthority As String = "", Optional ByVal pdPlotArea As Double = -1, Optional ByVal piCaseType As Int32 = -1, Optional ByVal piMsgId As Int32 = -1, Optional ByVal piOrgId As Integer = -1, Optional ByVal piSpecialProjectType As Int32 = -1) As DataSet
        Dim ldsDocumentCheckList As DataSet
        Dim lsbSql As New StringBuilder
        Dim IsFromProposal As Boolean = False
        ' Without the count check, the flag comes from the id alone, so a positive proposal id
        ' always reads the saved checklist.
        If plProposalID > 0 Then
            IsFromProposal = True
        End If
        Try
            If IsPropIdCheckReq Then
                Dim sSql As String = ""
                sSql = "Select Count (*) as Total From NT_Document_CheckList NTDC " & _
                                " INNER JOIN NT_Document_Process NTDP on NTDC.DocumentId=NTDP.DocumentId " & _
                                " Where ProposalID=" & plProposalID
                ' The count conditions match those of GetDocumentCheckList. The exception is plot
                ' area, tested as a range here.
                If IsDeptCheckReq = True Then
                    sSql = sSql + " And NTDP.DeptID=" & plDepartmentID
                End If
                If piOrgId > -1 Then
                    sSql = sSql + " AND (NTDP.OrgID = -1 OR NTDP.OrgID=" & piOrgId & ")"
                End If
                If IsDocTypeReq = True Then
                    sSql = sSql + " And NTDP.DocumentType=" & pyDocumentType
                End If
                If piPlotUse <> -1 Then
                    sSql = sSql + " And NTDP.PlotUse=" & piPlotUse
                End If
                If Trim(psType) <> "" Then
                    sSql = sSql & " AND NTDP.Type IN (" & psType & ")"
                End If
                If Trim(psSubType) <> "" Then
                    sSql = sSql & " AND NTDP.SubType IN (" & psSubType & ")"
                End If
                If piCaseType <> -1 Then
                    sSql = sSql & " And NTDP.CaseType=" & piCaseType
                End If
                If Trim(psBuildingUse) <> "" Then
                    sSql = sSql & "  AND NTDP.BuildingUse IN (" & psBuildingUse & ")"
                End If
                ' A positive pdPlotArea keeps process rows whose range contains it, inclusive at
                ' both ends. For example, 250 matches a row with PlotAreaMin 200 and PlotAreaMax
                ' 300, and also one with 250 and 250. The default -1, or 0, disables the filter.
                If pdPlotArea > 0 Then
                    sSql = sSql & " AND " & pdPlotArea & " BETWEEN NTDP.PlotAreaMin AND NTDP.PlotAreaMax"
                End If
                If piCaseType <> -1 Then
                    sSql = sSql & " And NTDP.CaseType=" & piCaseType
                End If
                If piSpecialProjectType <> -1 Then
                    sSql = sSql & " And NTDP.SpecialProjectType=" & piSpecialProjectType
                End If

                Dim iCount As Integer = GetData(sSql).Tables(0).Rows(0).Item("Total")
                ' Unlike GetDocumentCheckList, plProposalID itself is kept and only the flag
                ' changes. The template branch can then report the real proposal id in its
                ' ProposalID column.
                If iCount > 0 Then
                    IsFromProposal = True
                Else
                    IsFromProposal = False
                End If


            End If
            ' The template branch runs when the proposal has no matching rows or no valid id, and
            ' no message id is given. A positive message id forces the checklist branch even for a
            ' proposal without rows.
            If ((Not IsFromProposal) Or (plProposalID <= 0)) And (piMsgId = 0 Or piMsgId = -1) Then
                'Now considering if its for Proposal Or Non Proposal.
                'now bring data from NT_Document_Process
                lsbSql.Append(" Select NTDM.documentId, Status, " & plProposalID & " as ProposalID, NTDM.documentName, NTDM.OtherLang_Name, NTDM.documentGroupId,").Append(" NTDP.documentType,NTDP.SpecialProjectType,0 as Id,NTDM.docdescription, ").Append(" '' as VerifiedRemarks,'' as ValidateRemarks,0 as AEStatus,").Append(" Convert(tinyint,0) as AttachedFlag, Convert(tinyint,0) as VerifiedFlag, 0 as PageNo,0 as PageToNo,  ").Append(" '' as ATTACHMENT,'' as ATTACHMENTFILENAME,Convert(smallint,0) as Version,Convert(tinyint,0) as ObjectionRequire, ").Append(" (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount, ").Append(" Convert(tinyint,0) as ValidateFlag,NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath,NTDP.DocumentProcessID,").Append(" NTDP.Type, NTDP.SubType, NTDP.CaseType, NTDP.PlotUse, NTDP.BuildingUse,NTDP.PlotAreaMin,NTDP.PlotAreaMax,NTDP.DeptId,Convert(tinyint,0)  as IsApplied,").Append(" Convert(tinyint,0) as IsAttached,'' as ReferanceNo,Convert(datetime,'1900-01-01') as ReferanceDate,'' as MultiRefDate,").Append(" ISNULL(NTDM.ParentId,0) as ParentID, NTDM.SortId,  ").Append(" Isnull(NTDM.VerificationAuthority,'') as VerificationAuthority,  ").Append("  NTDP.FormType, NTDP.IOMode,NTDP.OrgID,NTDM.IsDocDetailsReq,NTDM.DeptCode, NTDM.Identifier, NTDM.Alias,NTDM.IntegrationID, 0 as AppCaseType ")
                ' The template select above uses typed constants (tinyint, smallint and a
                ' 1900-01-01 datetime) and echoes plProposalID as ProposalID. Its column names
                ' line up with the checklist select below, so callers can bind either result the
                ' same way. For example, proposal 15 without saved rows still shows 15.
                lsbSql.Append(" From NT_Document_Master  NTDM")
                lsbSql.Append(" INNER JOIN NT_Document_Process NTDP ON NTDP.DocumentId = NTDM.DocumentId ")
                ' This branch requires DocumentProcessID to equal the CaseType value.
                lsbSql.Append("").Append(" WHERE ").Append(" NTDP.DocumentProcessID = ").Append(pyCaseType)
                ' The parent and child handling is the same as in GetDocumentCheckList: a
                ' pyParentID of -1 with pbChild returns no rows.
                If pbChild Then
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ")
                    lsbSql.Append(" AND NTDM.ParentID = ").Append(pyParentID)
                Else
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If

                If pyDocumentType <> DocumentType.All Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentType = ").Append(pyDocumentType)
                End If
                If piOrgId > -1 Then
                    lsbSql.Append(" AND (NTDP.OrgID =-1 OR NTDP.OrgID=" & piOrgId & ")")
                End If
                If piProposalCaseType <> -1 Then
                    lsbSql.Append(" AND NTDP.CaseType = ").Append(piProposalCaseType)
                End If
                ' As before, a single plDepartmentID overrides the psDeptId list.
                If plDepartmentID <> -1 Then
                    lsbSql.Append(" AND NTDP.DeptID = ").Append(plDepartmentID)
                End If
                If Trim(psDeptId) <> "" Then
                    If plDepartmentID = -1 Then
                        lsbSql.Append(" AND NTDP.DeptID IN (").Append(psDeptId).Append(")")
                    End If
                End If
                If psDocumentID <> "" Then
                    lsbSql.Append(" AND NTDP.DocumentID IN (").Append(psDocumentID).Append(") ")
                End If

                ' The DocumentGroup enum overrides the psDocGrpType list, which is used only for
                ' All.
                If pyDocumentGroup <> DocumentGroup.All Then
                    lsbSql.Append(" AND  NTDM.DocumentGroupID IN ( ").Append(pyDocumentGroup).Append(")")
                Else
                    If Trim(psDocGrpType) <> "" Then
                        lsbSql.Append(" AND  NTDM.DocumentGroupID IN ( ").Append(psDocGrpType).Append(")")
                    End If
                End If
                If piStatus <> -1 Then
                    lsbSql.Append(" AND  NTDM.Status = ").Append(piStatus)
                End If
                If piPlotUse <> -1 Then
                    lsbSql.Append(" AND  NTDP.PlotUse = ").Append(piPlotUse)
                End If
                If Trim(psType) <> "" Then
                    lsbSql.Append(" AND NTDP.Type IN (").Append(psType).Append(") ")
                End If
                If Trim(psSubType) <> "" Then
                    lsbSql.Append(" AND NTDP.SubType IN (").Append(psSubType).Append(") ")
                End If
                If piCaseType <> -1 Then
                    lsbSql.Append(" And NTDP.CaseType=" & piCaseType)
                End If
                If Trim(psBuildingUse) <> "" Then
                    lsbSql.Append(" AND NTDP.BuildingUse IN (").Append(psBuildingUse).Append(") ")
                End If
                ' This is the same inclusive range test as in the count query. 0 or -1 leaves plot
                ' area unfiltered.
                If pdPlotArea > 0 Then
                    lsbSql.Append(" AND " & pdPlotArea & " BETWEEN NTDP.PlotAreaMin AND NTDP.PlotAreaMax")
                End If
                If Trim(psVerificationAuthority) <> "" Then
                    If InStr(1, psVerificationAuthority, ",") > 0 Then
                        psVerificationAuthority = GetComma(psVerificationAuthority)
                        lsbSql.Append(" AND NTDM.VerificationAuthority IN (").Append(psVerificationAuthority).Append(")")
                    Else
                        lsbSql.Append(" AND NTDM.VerificationAuthority  ='").Append(Replace(psVerificationAuthority, "'", "''")).Append("'")
                    End If
                End If
                If piSpecialProjectType <> -1 Then
                    lsbSql.Append(" And NTDP.SpecialProjectType=" & piSpecialProjectType)
                End If
                ' No ASC or DESC is added here, so Orderby only affects the checklist branch.
                lsbSql.Append(" order by ").Append(SortOrder).Append(" ")

            Else
                ' The checklist select lists the same column names as the template select, with
                ' real values from NT_Document_CheckList in place of the constants.
                lsbSql.Append(" Select ").Append(" NTDM.DocumentID, Status, isnull(NTDC.ProposalID,0) as ProposalID, NTDM.DocumentName, NTDM.OtherLang_Name,NTDM.DocumentGroupId, ").Append(" NTDP.DocumentType,NTDP.SpecialProjectType, NTDC.Id,NTDM.DocDescription,").Append(" NTDC.VerifiedRemarks,NTDC.ValidateRemarks, NTDC.AEStatus, ").Append(" isnull(NTDC.AttachedFlag,0) as AttachedFlag, isnull(NTDC.VerifiedFlag,0) as VerifiedFlag, isnull(NTDC.PageNo,0) as PageNo, isnull(NTDC.PageToNo,0) as PageToNo , ").Append(" NTDC.ATTACHMENT,NTDC.ATTACHMENTFILENAME,isnull(NTDC.Version,0) as Version, ObjectionRequire, ").Append(" (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount ").Append(" ,isNull(NTDC.ValidateFlag,0) as ValidateFlag,NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath,NTDP.DocumentProcessID, ").Append(" NTDP.Type, NTDP.SubType, NTDP.CaseType, NTDP.PlotUse, NTDP.BuildingUse,NTDP.PlotAreaMin,NTDP.PlotAreaMax , NTDP.DeptID, NTDC.IsApplied , ").Append(" NTDC.IsAttached, NTDC.IsActivated, NTDC.ReferanceNo, NTDC.ReferanceDate , NTDC.MultiRefDate, ").Append(" ISNULL(NTDM.ParentId,0) as ParentID, NTDM.SortId,  ").Append(" Isnull(NTDM.VerificationAuthority,'') as VerificationAuthority,").Append(" NTDP.FormType, NTDP.IOMode,NTDP.OrgID,NTDM.IsDocDetailsReq,NTDM.DeptCode, NTDM.Identifier, NTDM.Alias,NTDM.IntegrationID, NTDC.AppCaseType  FROM ").Append(" NT_Document_Process NTDP INNER JOIN ").Append(" NT_Document_Master NTDM ON NTDP.DocumentID = NTDM.DocumentID INNER JOIN ").Append(" NT_Document_CheckList NTDC ON NTDP.DocumentID = NTDC.DocumentID AND NTDP.DocumentProcessID = NTDC.DocumentProcessID AND NTDP.DeptID = NTDC.DeptID ")
                ' The ProposalID condition sits in the ON clause of the inner join and so limits
                ' rows to this proposal.
                lsbSql.Append("").Append(" AND NTDC.ProposalID =").Append(plProposalID)
                lsbSql.Append("").Append(" WHERE 1=1 ")

                ' CaseType is optional in this branch and skipped when 0 or below.
                If pyCaseType > 0 Then
                    lsbSql.Append(" And NTDP.DocumentProcessID = ").Append(pyCaseType)
                End If
                If piOrgId > -1 Then
                    lsbSql.Append(" AND (NTDP.OrgID =-1 OR NTDP.OrgID=" & piOrgId & ")")
                End If
                If plDepartmentID <> -1 Then
                    lsbSql.Append(" AND NTDP.DeptID = ").Append(plDepartmentID)
                End If
                If Trim(psDeptId) <> "" Then
                    If plDepartmentID = -1 Then
                        lsbSql.Append(" AND NTDP.DeptID IN (").Append(psDeptId).Append(")")
                    End If
                End If
                If piProposalCaseType <> -1 Then
                    lsbSql.Append(" AND NTDP.CaseType = ").Append(piProposalCaseType)
                End If

                If pbChild Then
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ")
                    lsbSql.Append(" AND NTDM.ParentID = ").Append(pyParentID)
                Else
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If

                If pyDocumentType <> DocumentType.All Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentType = ").Append(pyDocumentType)
                End If
                If plDocumentID <> -1 Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentID = ").Append(plDocumentID)
                End If
                ' The attached, validated and verified filters apply only when their pbCheckFor
                ' switch is True. The paired Boolean picks 1 or 0.
                If pbCheckForAttached Then
                    If pbAttached Then
                        lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 0 ")
                    End If
                End If
                If pbCheckForValidate Then
                    If pbValidate Then
                        lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 0 ")
                    End If
                End If
                If pbCheckForVerified Then
                    If pbVerified Then
                        lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 0 ")
                    End If
                End If
                If piVersion <> 0 Then
                    lsbSql.Append("").Append(" AND Version = ").Append(piVersion)
                End If

                If piObjectionRequire <> -1 Then
                    lsbSql.Append("").Append(" AND ObjectionRequire = ").Append(piObjectionRequire)
                End If
                If psDocumentID <> "" Then
                    lsbSql.Append(" AND NTDP.DocumentID IN (").Append(psDocumentID).Append(") ")
                End If
                If piPlotUse <> -1 Then
                    lsbSql.Append(" AND  NTDP.PlotUse = ").Append(piPlotUse)
                End If
                If Trim(psType) <> "" Then
                    lsbSql.Append(" AND NTDP.Type IN (").Append(psType).Append(") ")
                End If
                If Trim(psSubType) <> "" Then
                    lsbSql.Append(" AND NTDP.SubType IN (").Append(psSubType).Append(") ")
                End If

                If piCaseType <> -1 Then
                    lsbSql.Append(" And NTDP.CaseType=" & piCaseType)
                End If

                ' A positive message id narrows the saved rows to that message.
                If piMsgId > 0 Then
                    lsbSql.Append(" And NTDC.MessageId=" & piMsgId)
                End If

                If Trim(psBuildingUse) <> "" Then
                    lsbSql.Append(" AND NTDP.BuildingUse IN (").Append(psBuildingUse).Append(") ")
                End If
                ' Here the plot area range test is applied to the process rows joined to the saved
                ' checklist.
                If pdPlotArea > 0 Then
                    lsbSql.Append(" AND " & pdPlotArea & " BETWEEN NTDP.PlotAreaMin AND NTDP.PlotAreaMax")
                End If
                If Trim(psVerificationAuthority) <> "" Then
                    If InStr(1, psVerificationAuthority, ",") > 0 Then
                        psVerificationAuthority = GetComma(psVerificationAuthority)
                        lsbSql.Append(" AND NTDM.VerificationAuthority IN (").Append(psVerificationAuthority).Append(")")
                    Else
                        lsbSql.Append(" AND NTDM.VerificationAuthority  ='").Append(Replace(psVerificationAuthority, "'", "''")).Append("'")
                    End If
                End If
                If piSpecialProjectType <> -1 Then
                    lsbSql.Append(" And NTDP.SpecialProjectType=" & piSpecialProjectType)
                End If
                ' With a specific group, ordering is by SortID only. Otherwise SortOrder is used,
                ' with Orderby deciding ASC, DESC or neither.
                If pyDocumentGroup <> DocumentGroup.All Then
                    lsbSql.Append(" AND  NTDM.DocumentGroupID IN ( ").Append(pyDocumentGroup).Append(")")
                    lsbSql.Append(" order by SortID")
                Else
                    If Trim(psDocGrpType) <> "" Then
                        lsbSql.Append(" AND  NTDM.DocumentGroupID IN ( ").Append(psDocGrpType).Append(")")
                    End If

                    lsbSql.Append(" order by ").Append(SortOrder).Append(" ")

                    Select Case Orderby
                        Case Windows.Forms.SortOrder.None
                        Case Windows.Forms.SortOrder.Ascending
                            lsbSql.Append(" ASC ")
                        Case Windows.Forms.SortOrder.Descending
                            lsbSql.Append(" DESC ")
                    End Select
                End If
            End If

            ' The query runs on TCDataSource, and the resulting DataSet is returned unchanged.
            ldsDocumentCheckList = clsDataAccessFunctions.GetData(lsbSql.ToString, , , "TCDataSource")
            Return ldsDocumentCheckList

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "GetDocumentCheckList", ex.Message())
        Finally
            lsbSql = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns checklist documents selected by id lists, either from the template configuration or
    ''' from a proposal's saved rows. plDocumentID is a comma-separated string used as an IN list in
    ''' the checklist branch only, while psDocumentID filters both branches. CaseType, plot use and
    ''' building use are also lists here. The branch depends on the proposal id alone.
    ''' piIsDocDetailsReq defaults to 0, which filters IsDocDetailsReq = 0 unless the caller passes
    ''' -1.
    ''' </summary>
    Public Function GetAttachedDocumentCheckListById(ByVal pyCaseType As CaseType, Optional ByVal pyDocumentType As DocumentType = DocumentType.All, Optional ByVal plProposalID As Long = -1, Optional ByVal pbChild As Boolean = False, Optional ByVal pyParentID As Long = 0, Optional ByVal pyDocumentGroup As DocumentGroup = DocumentGroup.All, Optional ByVal plDocumentID As String = "", Optional ByVal SortOrder As String = "  NTDM.DocumentID, DocumentGroupID, SortID ", Optional ByVal Orderby As System.Windows.Forms.SortOrder = Windows.Forms.SortOrder.Ascending, Optional ByVal pbCheckForAttached As Boolean = False, Optional ByVal pbAttached As Boolean = True, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbCheckForValidate As Boolean = False, Optional ByVal pbValidate As Boolean = True, Optional ByVal pbCheckForVerified As Boolean = False, Optional ByVal pbVerified As Boolean = True, Optional ByVal piVersion As Short = 0, Optional ByVal psDocumentID As String = "", Optional ByVal IsPropIdCheckReq As Boolean = False, Optional ByVal IsDeptCheckReq As Boolean = False, Optional ByVal IsDocTypeReq As Boolean = False, Optional ByVal piObjectionRequire As Int32 = -1, Optional ByVal psType As String = "", Optional ByVal psSubType As String = "", Optional ByVal piProposalCaseType As String = "", Optional ByVal psPlotUse As String = "", Optional ByVal psBuildingUse As String = "", Optional ByVal piMsgId As Int32 = -1, Optional ByVal piOrgId As Integer = -1, Optional ByVal piSpecialProjectType As Integer = -1, Optional ByVal piIsDocDetailsReq As Int32 = 0, Optional ByVal DeptCode As String = "", Optional ByVal IntegrationID As String = "") As DataSet
        Dim ldsDocumentCheckList As DataSet
        Dim lsbSql As New StringBuilder
        Dim IsFromProposal As Boolean
        Try
            ' The count check here considers department, organisation, special project type and
            ' document type only. A zero count resets plProposalID to 0.
            If IsPropIdCheckReq Then
                Dim sSql As String = ""
                sSql = "Select Count (*) as Total From NT_Document_CheckList NTDC " & _
                                " INNER JOIN NT_Document_Process NTDP on NTDC.DocumentId=NTDP.DocumentId " & _
                                " Where ProposalID=" & plProposalID
                If IsDeptCheckReq = True Then
                    sSql = sSql + " And NTDP.DeptID=" & plDepartmentID
                End If
                If piOrgId > -1 Then
                    sSql = sSql & " AND (NTDP.OrgID =-1 or NTDP.OrgID=" & piOrgId & ")"
                End If
                If piSpecialProjectType <> -1 Then
                    sSql = sSql & " And NTDP.SpecialProjectType=" & piSpecialProjectType
                End If
                If IsDocTypeReq = True Then
                    sSql = sSql + " And NTDP.DocumentType=" & pyDocumentType
                End If

                ' A zero count moves the call to the template branch through the reset proposal
                ' id.
                Dim iCount As Integer = GetData(sSql).Tables(0).Rows(0).Item("Total")
                If iCount = 0 Then
                    plProposalID = 0
                End If
            End If
            ' There is no message id test in this condition. The template branch runs whenever the
            ' proposal id is -1 or 0, including after the count check reset it.
            If plProposalID = -1 Or plProposalID = 0 Then
                'Now considering if its for Proposal Or Non Proposal.
                'now bring data from NT_Document_Process
                lsbSql.Append(" Select NTDM.documentId, Status, NTDM.documentName, NTDM.OtherLang_Name, NTDM.documentGroupId, NTDM.docdescription, ").Append(" isnull(NTDM.ParentId,0) as ParentID, NTDM.SortId,NTDP.documentType, NTDP.SpecialProjectType,").Append(" 0 as AttachedFlag, 0 as PageNo,0 as PageToNo, 0 as Id, ").Append(" (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount, ").Append(" NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath,NTDP.DocumentProcessID, ").Append(" NTDP.Type, NTDP.SubType, NTDP.CaseType, NTDP.PlotUse, NTDP.BuildingUse,NTDP.PlotAreaMin,NTDP.PlotAreaMax,NTDP.OrgID,NTDM.IsDocDetailsReq,NTDM.DeptCode, NTDM.Identifier, NTDM.Alias,NTDM.IntegrationID, 0 as AppCaseType  ").Append(" from NT_Document_Master  NTDM").Append(" INNER JOIN NT_Document_Process NTDP ON NTDP.DocumentId = NTDM.DocumentId ")
                ' The template columns built above carry fewer placeholders than the checklist
                ' branch (no VerifiedFlag, ATTACHMENT or Version). Code reading those columns gets
                ' them only from the checklist branch.
                lsbSql.Append("").Append(" WHERE ").Append(" NTDP.DocumentProcessID = ").Append(pyCaseType)
                If pbChild Then
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ")
                    lsbSql.Append(" AND NTDM.ParentID = ").Append(pyParentID)
                Else
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If
                ' OrgID -1 rows are shared by all organisations and are kept alongside the
                ' requested organisation's rows.
                If piOrgId > -1 Then
                    lsbSql.Append(" AND (NTDP.OrgID =-1 or NTDP.OrgID=" & piOrgId & ")")
                End If
                If pyDocumentType <> DocumentType.All Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentType = ").Append(pyDocumentType)
                End If
                If plDepartmentID <> -1 Then
                    lsbSql.Append(" AND NTDP.DeptID = ").Append(plDepartmentID)
                End If
                If psDocumentID <> "" Then
                    lsbSql.Append(" AND NTDP.DocumentID IN (").Append(psDocumentID).Append(") ")
                End If

                ' The group filter here is an equality on the single enum value. This method has
                ' no free-text group list.
                If pyDocumentGroup <> DocumentGroup.All Then
                    lsbSql.Append(" AND  NTDM.DocumentGroupID = ").Append(pyDocumentGroup)
                End If

                If Trim(psType) <> "" Then
                    lsbSql.Append(" AND NTDP.Type IN (").Append(psType).Append(") ")
                End If
                If Trim(psSubType) <> "" Then
                    lsbSql.Append(" AND NTDP.SubType IN (").Append(psSubType).Append(") ")
                End If
                ' piProposalCaseType is a String here, placed into IN (...) like psType and
                ' psPlotUse. For example, "1,2" keeps CaseType 1 and 2.
                If Trim(piProposalCaseType) <> "" Then
                    lsbSql.Append(" AND NTDP.CaseType IN (").Append(piProposalCaseType).Append(") ")
                End If
                If Trim(psPlotUse) <> "" Then
                    lsbSql.Append(" AND NTDP.PlotUse IN (").Append(psPlotUse).Append(") ")
                End If
                If Trim(psBuildingUse) <> "" Then
                    lsbSql.Append(" AND NTDP.BuildingUse IN (").Append(psBuildingUse).Append(") ")
                End If

                If piSpecialProjectType <> -1 Then
                    lsbSql.Append(" And NTDP.SpecialProjectType=" & piSpecialProjectType)
                End If

                ' With the default 0, only documents whose IsDocDetailsReq is 0 are returned. Pass
                ' -1 to include every document.
                If piIsDocDetailsReq <> -1 Then
                    lsbSql.Append("").Append(" AND IsDocDetailsReq = ").Append(piIsDocDetailsReq)
                End If

                ' DeptCode and IntegrationID go into IN lists on the master row exactly as passed.
                ' The caller supplies the list as it should appear in SQL, including any quotes
                ' the column needs.
                If DeptCode <> "" Then
                    lsbSql.Append(" AND  NTDM.DeptCode IN (").Append(DeptCode).Append(") ")
                End If

                If IntegrationID <> "" Then
                    lsbSql.Append(" AND  NTDM.IntegrationID IN (").Append(IntegrationID).Append(") ")
                End If

                ' The template branch sorts by group and then SortID, ignoring SortOrder and
                ' Orderby.
                lsbSql.Append(" order by NTDM.DocumentGroupID, SortID")
            Else
                lsbSql.Append(" Select ").Append(" NTDM.DocumentID, Status, isnull(NTDC.ProposalID,0) as ProposalID, NTDM.DocumentName, NTDM.OtherLang_Name, ").Append(" NTDP.DocumentType, NTDP.SpecialProjectType, NTDC.Id, ").Append(" NTDC.VerifiedRemarks,NTDC.ValidateRemarks, NTDC.AEStatus, ").Append(" isnull(NTDC.AttachedFlag,0) as AttachedFlag, isnull(NTDC.VerifiedFlag,0) as VerifiedFlag, isnull(NTDC.PageNo,0) as PageNo, isnull(NTDC.PageToNo,0) as PageToNo , ").Append(" NTDC.ATTACHMENT,NTDC.ATTACHMENTFILENAME,isnull(NTDC.Version,0) as Version, ObjectionRequire, ").Append(" (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount ").Append(" , NTDM.DocDescription, isNull(NTDC.ValidateFlag,0) as ValidateFlag,NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath,NTDP.DocumentProcessID, ").Append(" NTDP.Type, NTDP.SubType, NTDP.CaseType, NTDP.PlotUse, NTDP.BuildingUse,NTDP.PlotAreaMin,NTDP.PlotAreaMax, NTDC.ReferanceNo, NTDC.ReferanceDate, NTDC.MultiRefDate,NTDP.OrgID,NTDM.IsDocDetailsReq,NTDM.DeptCode, NTDM.Identifier, NTDM.Alias,NTDM.IntegrationID, NTDC.AppCaseType FROM ").Append(" NT_Document_Process NTDP INNER JOIN ").Append(" NT_Document_Master NTDM ON NTDP.DocumentID = NTDM.DocumentID INNER JOIN ").Append(" NT_Document_CheckList NTDC ON NTDP.DocumentID = NTDC.DocumentID AND NTDP.DocumentProcessID = NTDC.DocumentProcessID AND NTDP.DeptID = NTDC.DeptID ")
                ' The proposal id is matched in the join's ON clause, which for an inner join
                ' keeps only that proposal's saved rows.
                lsbSql.Append("").Append(" AND NTDC.ProposalID =").Append(plProposalID)
                lsbSql.Append("").Append(" WHERE 1=1 ")

                ' CaseType is optional here and skipped when 0 or below.
                If pyCaseType > 0 Then
                    lsbSql.Append(" And NTDP.DocumentProcessID = ").Append(pyCaseType)
                End If
                If piOrgId > -1 Then
                    lsbSql.Append(" AND (NTDP.OrgID =-1 or NTDP.OrgID=" & piOrgId & ")")
                End If
                If plDepartmentID <> -1 Then
                    lsbSql.Append(" AND NTDP.DeptID = ").Append(plDepartmentID)
                End If
                If pbChild Then
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ")
                    lsbSql.Append(" AND NTDM.ParentID = ").Append(pyParentID)
                Else
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If

                If pyDocumentType <> DocumentType.All Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentType = ").Append(pyDocumentType)
                End If
                ' plDocumentID is applied as an IN list: "4,7" keeps documents 4 and 7. An empty
                ' or blank string skips it.
                If Trim(plDocumentID) <> "" Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentID IN( ").Append(plDocumentID).Append(")")
                End If
                If pbCheckForAttached Then
                    If pbAttached Then
                        lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 0 ")
                    End If
                End If
                If pbCheckForValidate Then
                    If pbValidate Then
                        lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 0 ")
                    End If
                End If
                If pbCheckForVerified Then
                    If pbVerified Then
                        lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 0 ")
                    End If
                End If
                If piVersion <> 0 Then
                    lsbSql.Append("").Append(" AND Version = ").Append(piVersion)
                End If
                If piObjectionRequire <> -1 Then
                    lsbSql.Append("").Append(" AND ObjectionRequire = ").Append(piObjectionRequire)
                End If

                ' The same IsDocDetailsReq default of 0 applies to saved rows, so pass -1 to keep
                ' documents that require details.
                If piIsDocDetailsReq <> -1 Then
                    lsbSql.Append("").Append(" AND IsDocDetailsReq = ").Append(piIsDocDetailsReq)
                End If

                ' A positive piMsgId narrows the rows to that message.
                If piMsgId > 0 Then
                    lsbSql.Append(" And NTDC.MessageId=" & piMsgId)
                End If

                If psDocumentID <> "" Then
                    lsbSql.Append(" AND NTDP.DocumentID IN (").Append(psDocumentID).Append(") ")
                End If

                If Trim(psType) <> "" Then
                    lsbSql.Append(" AND NTDP.Type IN (").Append(psType).Append(") ")
                End If
                If Trim(psSubType) <> "" Then
                    lsbSql.Append(" AND NTDP.SubType IN (").Append(psSubType).Append(") ")
                End If
                If Trim(piProposalCaseType) <> "" Then
                    lsbSql.Append(" AND NTDP.CaseType IN (").Append(piProposalCaseType).Append(") ")
                End If
                If Trim(psPlotUse) <> "" Then
                    lsbSql.Append(" AND NTDP.PlotUse IN (").Append(psPlotUse).Append(") ")
                End If
                If Trim(psBuildingUse) <> "" Then
                    lsbSql.Append(" AND NTDP.BuildingUse IN (").Append(psBuildingUse).Append(") ")
                End If

                If piSpecialProjectType <> -1 Then
                    lsbSql.Append(" And NTDP.SpecialProjectType=" & piSpecialProjectType)
                End If

                ' The DeptCode and IntegrationID lists work as in the template branch.
                If DeptCode <> "" Then
                    lsbSql.Append(" AND  NTDM.DeptCode IN (").Append(DeptCode).Append(") ")
                End If

                If IntegrationID <> "" Then
                    lsbSql.Append(" AND  NTDM.IntegrationID IN (").Append(IntegrationID).Append(") ")
                End If

                ' A specific group fixes the order to SortID. With All, SortOrder and Orderby
                ' decide the order.
                If pyDocumentGroup <> DocumentGroup.All Then
                    lsbSql.Append(" AND  NTDM.DocumentGroupID = ").Append(pyDocumentGroup)
                    lsbSql.Append(" order by SortID")
                Else
                    lsbSql.Append(" order by ").Append(SortOrder).Append(" ")

                    Select Case Orderby
                        Case Windows.Forms.SortOrder.None
                        Case Windows.Forms.SortOrder.Ascending
                            lsbSql.Append(" ASC ")
                        Case Windows.Forms.SortOrder.Descending
                            lsbSql.Append(" DESC ")
                    End Select
                End If
            End If

            ' The finished statement runs on TCDataSource, and its DataSet is returned.
            ldsDocumentCheckList = clsDataAccessFunctions.GetData(lsbSql.ToString, , , "TCDataSource")
            Return ldsDocumentCheckList

        Catch ex As Exception
            ' Errors are logged under this method's name and the caller receives Nothing.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "GetAttachedDocumentCheckListById", ex.Message())
        Finally
            lsbSql = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Mirrors GetAttachedDocumentCheckListById but excludes the listed documents instead of
    ''' selecting them. In the template branch psDocumentID is the exclusion list and plDocumentID
    ''' is ignored. In the checklist branch plDocumentID is the exclusion list and psDocumentID is
    ''' ignored, so the list must go in the argument that matches the branch taken. There are no
    ''' organisation, message, IsDocDetailsReq, DeptCode or IntegrationID filters.
    ''' </summary>
    Public Function GetAttachedDocumentNotINById(ByVal pyCaseType As CaseType, Optional ByVal pyDocumentType As DocumentType = DocumentType.All, Optional ByVal plProposalID As Long = -1, Optional ByVal pbChild As Boolean = False, Optional ByVal pyParentID As Long = 0, Optional ByVal pyDocumentGroup As DocumentGroup = DocumentGroup.All, Optional ByVal plDocumentID As String = "", Optional ByVal SortOrder As String = "  NTDM.DocumentID, DocumentGroupID, SortID ", Optional ByVal Orderby As System.Windows.Forms.SortOrder = Windows.Forms.SortOrder.Ascending, Optional ByVal pbCheckForAttached As Boolean = False, Optional ByVal pbAttached As Boolean = True, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbCheckForValidate As Boolean = False, Optional ByVal pbValidate As Boolean = True, Optional ByVal pbCheckForVerified As Boolean = False, Optional ByVal pbVerified As Boolean = True, Optional ByVal piVersion As Short = 0, Optional ByVal psDocumentID As String = "", Optional ByVal IsPropIdCheckReq As Boolean = False, Optional ByVal IsDeptCheckReq As Boolean = False, Optional ByVal IsDocTypeReq As Boolean = False, Optional ByVal piObjectionRequire As Int32 = -1, Optional ByVal psType As String = "", Optional ByVal psSubType As String = "", Optional ByVal piProposalCaseType As String = "", Optional ByVal psPlotUse As String = "", Optional ByVal psBuildingUse As String = "", Optional ByVal piSpecialProjectType As Int32 = -1) As DataSet
        Dim ldsDocumentCheckList As DataSet
        Dim lsbSql As New StringBuilder
        Try

            ' The count check considers department, document type and special project type. A zero
            ' count resets plProposalID to 0 so the template branch is used.
            If IsPropIdCheckReq Then
                Dim sSql As String = ""
                sSql = "Select Count (*) as Total From NT_Document_CheckList NTDC " & _
                                " INNER JOIN NT_Document_Process NTDP on NTDC.DocumentId=NTDP.DocumentId " & _
                                " Where ProposalID=" & plProposalID
                If IsDeptCheckReq = True Then
                    sSql = sSql + " And NTDP.DeptID=" & plDepartmentID
                End If
                If IsDocTypeReq = True Then
                    sSql = sSql + " And NTDP.DocumentType=" & pyDocumentType
                End If
                If piSpecialProjectType <> -1 Then
                    sSql = sSql & " And NTDP.SpecialProjectType=" & piSpecialProjectType
                End If

                Dim iCount As Integer = GetData(sSql).Tables(0).Rows(0).Item("Total")
                If iCount = 0 Then
                    plProposalID = 0
                End If
            End If
            ' The proposal id alone picks the branch, as in GetAttachedDocumentCheckListById.
            If plProposalID = -1 Or plProposalID = 0 Then
                'Now considering if its for Proposal Or Non Proposal.
                'now bring data from NT_Document_Process
                lsbSql.Append(" Select NTDM.documentId, Status, NTDM.documentName, NTDM.OtherLang_Name, NTDM.documentGroupId, NTDM.docdescription, ").Append(" isnull(NTDM.ParentId,0) as ParentID, NTDM.SortId,NTDP.documentType,NTDP.SpecialProjectType,").Append(" 0 as AttachedFlag, 0 as PageNo,0 as PageToNo, 0 as Id,").Append(" (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount, ").Append(" NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath,NTDP.DocumentProcessID, ").Append(" NTDP.Type, NTDP.SubType, NTDP.CaseType, NTDP.PlotUse, NTDP.BuildingUse,NTDP.PlotAreaMin,NTDP.PlotAreaMax,NTDP.OrgID ,NTDM.IsDocDetailsReq,NTDM.DeptCode, NTDM.Identifier, NTDM.Alias,NTDM.IntegrationID, 0 as AppCaseType  ").Append(" from NT_Document_Master  NTDM").Append(" INNER JOIN NT_Document_Process NTDP ON NTDP.DocumentId = NTDM.DocumentId ")
                lsbSql.Append("").Append(" WHERE ").Append(" NTDP.DocumentProcessID = ").Append(pyCaseType)
                If pbChild Then
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ")
                    lsbSql.Append(" AND NTDM.ParentID = ").Append(pyParentID)
                Else
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If

                If pyDocumentType <> DocumentType.All Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentType = ").Append(pyDocumentType)
                End If
                If plDepartmentID <> -1 Then
                    lsbSql.Append(" AND NTDP.DeptID = ").Append(plDepartmentID)
                End If
                ' NOT IN reverses the id list: "4,7" returns every otherwise matching document
                ' except 4 and 7, and an empty string excludes nothing.
                If psDocumentID <> "" Then
                    lsbSql.Append(" AND NTDP.DocumentID Not IN (").Append(psDocumentID).Append(") ")
                End If

                ' The group filter is an equality on the enum value and is skipped for All.
                If pyDocumentGroup <> DocumentGroup.All Then
                    lsbSql.Append(" AND  NTDM.DocumentGroupID = ").Append(pyDocumentGroup)
                End If

                If Trim(psType) <> "" Then
                    lsbSql.Append(" AND NTDP.Type IN (").Append(psType).Append(") ")
                End If
                If Trim(psSubType) <> "" Then
                    lsbSql.Append(" AND NTDP.SubType IN (").Append(psSubType).Append(") ")
                End If
                ' The case type, plot use and building use arguments are comma-separated lists
                ' placed in IN clauses.
                If Trim(piProposalCaseType) <> "" Then
                    lsbSql.Append(" AND NTDP.CaseType IN (").Append(piProposalCaseType).Append(") ")
                End If
                If Trim(psPlotUse) <> "" Then
                    lsbSql.Append(" AND NTDP.PlotUse IN (").Append(psPlotUse).Append(") ")
                End If
                If Trim(psBuildingUse) <> "" Then
                    lsbSql.Append(" AND NTDP.BuildingUse IN (").Append(psBuildingUse).Append(") ")
                End If
                If piSpecialProjectType <> -1 Then
                    lsbSql.Append(" And NTDP.SpecialProjectType=" & piSpecialProjectType)
                End If

                ' Template results are ordered by group and SortID, regardless of SortOrder and
                ' Orderby.
                lsbSql.Append(" order by NTDM.DocumentGroupID, SortID")
            Else
                lsbSql.Append(" Select ").Append(" NTDM.DocumentID, Status, isnull(NTDC.ProposalID,0) as ProposalID, NTDM.DocumentName, NTDM.OtherLang_Name, ").Append(" NTDP.DocumentType,NTDP.SpecialProjectType, NTDC.Id, ").Append(" NTDC.VerifiedRemarks,NTDC.ValidateRemarks, NTDC.AEStatus, ").Append(" isnull(NTDC.AttachedFlag,0) as AttachedFlag, isnull(NTDC.VerifiedFlag,0) as VerifiedFlag, isnull(NTDC.PageNo,0) as PageNo, isnull(NTDC.PageToNo,0) as PageToNo , ").Append(" NTDC.ATTACHMENT,NTDC.ATTACHMENTFILENAME,isnull(NTDC.Version,0) as Version, ObjectionRequire, ").Append(" (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount ").Append(" , NTDM.DocDescription, isNull(NTDC.ValidateFlag,0) as ValidateFlag,NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath,NTDP.DocumentProcessID,  ").Append(" NTDP.Type, NTDP.SubType, NTDP.CaseType, NTDP.PlotUse, NTDP.BuildingUse,NTDP.PlotAreaMin,NTDP.PlotAreaMax , NTDC.ReferanceNo, NTDC.ReferanceDate, NTDC.MultiRefDate,NTDP.OrgID,NTDM.IsDocDetailsReq,NTDM.DeptCode, NTDM.Identifier, NTDM.Alias,NTDM.IntegrationID, NTDC.AppCaseType  FROM ").Append(" NT_Document_Process NTDP INNER JOIN ").Append(" NT_Document_Master NTDM ON NTDP.DocumentID = NTDM.DocumentID INNER JOIN ").Append(" NT_Document_CheckList NTDC ON NTDP.DocumentID = NTDC.DocumentID AND NTDP.DocumentProcessID = NTDC.DocumentProcessID AND NTDP.DeptID = NTDC.DeptID ")
                ' The proposal id is matched inside the inner join's ON clause.
                lsbSql.Append("").Append(" AND NTDC.ProposalID =").Append(plProposalID)
                lsbSql.Append("").Append(" WHERE 1=1 ")

                ' CaseType is optional in this branch and skipped when 0 or below.
                If pyCaseType > 0 Then
                    lsbSql.Append(" And NTDP.DocumentProcessID = ").Append(pyCaseType)
                End If
                If plDepartmentID <> -1 Then
                    lsbSql.Append(" AND NTDP.DeptID = ").Append(plDepartmentID)
                End If
                If pbChild Then
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ")
                    lsbSql.Append(" AND NTDM.ParentID = ").Append(pyParentID)
                Else
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If

                If pyDocumentType <> DocumentType.All Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentType = ").Append(pyDocumentType)
                End If
                ' In this branch the exclusion list comes from plDocumentID: "5" drops document 5
                ' from the proposal's saved rows.
                If Trim(plDocumentID) <> "" Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentID Not IN( ").Append(plDocumentID).Append(")")
                End If
                ' Each flag filter applies only when its pbCheckFor switch is set. The paired
                ' Boolean chooses 1 or 0.
                If pbCheckForAttached Then
                    If pbAttached Then
                        lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 0 ")
                    End If
                End If
                If pbCheckForValidate Then
                    If pbValidate Then
                        lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 0 ")
                    End If
                End If
                If pbCheckForVerified Then
                    If pbVerified Then
                        lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 0 ")
                    End If
                End If
                If piVersion <> 0 Then
                    lsbSql.Append("").Append(" AND Version = ").Append(piVersion)
                End If
                If piObjectionRequire <> -1 Then
                    lsbSql.Append("").Append(" AND ObjectionRequire = ").Append(piObjectionRequire)
                End If

                If Trim(psType) <> "" Then
                    lsbSql.Append(" AND NTDP.Type IN (").Append(psType).Append(") ")
                End If
                If Trim(psSubType) <> "" Then
                    lsbSql.Append(" AND NTDP.SubType IN (").Append(psSubType).Append(") ")
                End If
                If Trim(piProposalCaseType) <> "" Then
                    lsbSql.Append(" AND NTDP.CaseType IN (").Append(piProposalCaseType).Append(") ")
                End If
                If Trim(psPlotUse) <> "" Then
                    lsbSql.Append(" AND NTDP.PlotUse IN (").Append(psPlotUse).Append(") ")
                End If
                If Trim(psBuildingUse) <> "" Then
                    lsbSql.Append(" AND NTDP.BuildingUse IN (").Append(psBuildingUse).Append(") ")
                End If
                If piSpecialProjectType <> -1 Then
                    lsbSql.Append(" And NTDP.SpecialProjectType=" & piSpecialProjectType)
                End If

                ' A specific group orders by SortID. Otherwise SortOrder is used with Orderby
                ' choosing ASC, DESC or neither.
                If pyDocumentGroup <> DocumentGroup.All Then
                    lsbSql.Append(" AND  NTDM.DocumentGroupID = ").Append(pyDocumentGroup)
                    lsbSql.Append(" order by SortID")
                Else
                    lsbSql.Append(" order by ").Append(SortOrder).Append(" ")

                    Select Case Orderby
                        Case Windows.Forms.SortOrder.None
                        Case Windows.Forms.SortOrder.Ascending
                            lsbSql.Append(" ASC ")
                        Case Windows.Forms.SortOrder.Descending
                            lsbSql.Append(" DESC ")
                    End Select
                End If
            End If

            ' The statement runs on TCDataSource. On an exception the function logs and returns
            ' Nothing.
            ldsDocumentCheckList = clsDataAccessFunctions.GetData(lsbSql.ToString, , , "TCDataSource")
            Return ldsDocumentCheckList

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "GetAttachedDocumentNotINById", ex.Message())
        Finally
            lsbSql = Nothing
        End Try

    End Function

    'This function is to find check list of all Departments for full view of checklist and Transfer case
    'All Dept
    Public Function GetAllDeptDocumentCheckList(ByVal pyCaseType As CaseType, Optional ByVal pyDocumentType As DocumentType = DocumentType.All, Optional ByVal plProposalID As Long = -1, Optional ByVal pbChild As Boolean = False, Optional ByVal pyParentID As Long = 0, Optional ByVal pyDocumentGroup As DocumentGroup = DocumentGroup.All, Optional ByVal plDocumentID As Long = -1, Optional ByVal SortOrder As String = "  NTDM.DocumentID, DocumentGroupID, SortID ", Optional ByVal Orderby As System.Windows.Forms.SortOrder = Windows.Forms.SortOrder.Ascending, Optional ByVal pbCheckForAttached As Boolean = False, Optional ByVal pbAttached As Boolean = True, Optional ByVal psDepartmentID As String = "", Optional ByVal pbCheckForValidate As Boolean = False, Optional ByVal pbValidate As Boolean = True, Optional ByVal pbCheckForVerified As Boolean = False, Optional ByVal pbVerified As Boolean = True, Optional ByVal piVersion As Short = 0, Optional ByVal psDocumentID As String = "", Optional ByVal piObjectionRequire As Int32 = -1, Optional ByVal piIsApplied As Int16 = -1, Optional ByVal piIsAttached As Int16 = -1, Optional ByVal psType As String = "", Optional ByVal psSubType As String = "", Optional ByVal piProposalCaseType As String = "", Optional ByVal psPlotUse As String = "", Optional ByVal psBuildingUse As String = "", Optional ByVal piMsgId As Int32 = -1, Optional ByVal piOrgId As Integer = -1, Optional ByVal piSpecialProjectType As Int32 = -1) As DataSet
        ' Unlike the other checklist readers, this one has no count check and takes departments as
        ' the list psDepartmentID. An empty list returns rows of every department, and only the
        ' proposal id chooses the branch.
        Dim ldsDocumentCheckList As DataSet
        Dim lsbSql As New StringBuilder
        Try
            'This is to find checklist from Process Table for full checklist view and Transfer Case
            If plProposalID = -1 Or plProposalID = 0 Then
                'Now considering if its for Proposal Or Non Proposal.
                'we are bringing data from NT_Document_Process
                lsbSql.Append(" Select NTDM.documentId, DeptID, NTDM.documentName, NTDM.OtherLang_Name, NTDM.documentGroupId, NTDM.docdescription, ").Append(" isnull(NTDM.ParentId,0) as ParentID, NTDM.DocumentGroupId, NTDM.SortId,NTDP.documentType,NTDP.SpecialProjectType,").Append(" 0 as AttachedFlag, 0 as PageNo,0 as PageToNo, 0 as Id, ").Append(" (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount,NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath, ").Append(" NTDP.Type, NTDP.SubType, NTDP.CaseType, NTDP.PlotUse, NTDP.BuildingUse,NTDP.PlotAreaMin,NTDP.PlotAreaMax,NTDP.OrgID,NTDM.IsDocDetailsReq,NTDM.DeptCode,NTDM.IntegrationID, 0 as AppCaseType   FROM ").Append(" NT_Document_Master  NTDM").Append(" INNER JOIN NT_Document_Process NTDP ON NTDP.DocumentId = NTDM.DocumentId")
                ' The template branch requires DocumentProcessID to equal the CaseType value and
                ' returns DeptID so rows of different departments can be told apart.
                lsbSql.Append("").Append(" WHERE ").Append(" NTDP.DocumentProcessID = ").Append(pyCaseType)


                ' pbChild keeps the children of pyParentID. Otherwise only documents with a NULL
                ' or -1 ParentID are kept.
                If pbChild Then
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ")
                    lsbSql.Append(" AND NTDM.ParentID = ").Append(pyParentID)
                Else
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If


                If pyDocumentType <> DocumentType.All Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentType = ").Append(pyDocumentType)
                End If
                If piOrgId > -1 Then
                    lsbSql.Append(" AND (NTDP.OrgID =-1 or NTDP.OrgID = ").Append(piOrgId).Append(")")
                End If
                ' psDepartmentID is a comma-separated list such as "2,5". Blank means all
                ' departments.
                If Trim(psDepartmentID) <> "" Then
                    lsbSql.Append(" AND NTDP.DeptID IN (").Append(psDepartmentID).Append(") ")
                End If
                If Trim(psDocumentID) <> "" Then
                    lsbSql.Append(" AND NTDP.DocumentID IN (").Append(psDocumentID).Append(") ")
                End If

                If Trim(psType) <> "" Then
                    lsbSql.Append(" AND NTDP.Type IN (").Append(psType).Append(") ")
                End If
                If Trim(psSubType) <> "" Then
                    lsbSql.Append(" AND NTDP.SubType IN (").Append(psSubType).Append(") ")
                End If
                If Trim(piProposalCaseType) <> "" Then
                    lsbSql.Append(" AND NTDP.CaseType IN (").Append(piProposalCaseType).Append(") ")
                End If
                If Trim(psPlotUse) <> "" Then
                    lsbSql.Append(" AND NTDP.PlotUse IN (").Append(psPlotUse).Append(") ")
                End If
                If Trim(psBuildingUse) <> "" Then
                    lsbSql.Append(" AND NTDP.BuildingUse IN (").Append(psBuildingUse).Append(") ")
                End If
                If piSpecialProjectType <> -1 Then
                    lsbSql.Append(" And NTDP.SpecialProjectType=" & piSpecialProjectType)
                End If

                ' Ordering by SortID alone means documents of different groups interleave by their
                ' SortID values.
                lsbSql.Append(" order by SortID")
            Else
                'If Proposal ID is valid then we are fetching the data from NT_Document_CheckList.

                lsbSql.Append(" Select ").Append(" NTDM.DocumentID,NTDP.DeptID, isnull(NTDC.ProposalID,0) as ProposalID, NTDM.DocumentName, NTDM.OtherLang_Name, ").Append(" NTDP.DocumentType,NTDP.SpecialProjectType, NTDC.Id, ").Append(" NTDC.VerifiedRemarks,NTDC.ValidateRemarks, NTDC.AEStatus, ").Append(" isnull(NTDC.AttachedFlag,0) as AttachedFlag, isnull(NTDC.VerifiedFlag,0) as VerifiedFlag, isnull(NTDC.PageNo,0) as PageNo, isnull(NTDC.PageToNo,0) as PageToNo , ").Append(" NTDC.ATTACHMENT,NTDC.ATTACHMENTFILENAME,isnull(NTDC.Version,0) as Version, ObjectionRequire, ").Append(" (SELECT COUNT(DocumentID) FROM NT_Document_Master WHERE ParentID = NTDM.DocumentID) AS ChildCount ").Append(" , NTDM.DocDescription, isNull(NTDC.ValidateFlag,0) as ValidateFlag,NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath, NTDC.IsApplied, NTDC.IsAttached, NTDC.IsActivated, ").Append(" NTDP.Type, NTDP.SubType, NTDP.CaseType, NTDP.PlotUse, NTDP.BuildingUse,NTDP.PlotAreaMin,NTDP.PlotAreaMax , NTDC.ReferanceNo, NTDC.ReferanceDate, NTDC.MultiRefDate,NTDP.OrgID,NTDM.IsDocDetailsReq,NTDM.DeptCode, NTDM.Identifier, NTDM.Alias,NTDM.IntegrationID, NTDC.AppCaseType  FROM ").Append(" NT_Document_Process NTDP INNER JOIN ").Append(" NT_Document_Master NTDM ON NTDP.DocumentID = NTDM.DocumentID INNER JOIN ").Append(" NT_Document_CheckList NTDC ON NTDP.DocumentID = NTDC.DocumentID AND NTDP.DocumentProcessID = NTDC.DocumentProcessID AND NTDP.DeptID = NTDC.DeptID ")
                ' The proposal id is matched in the join's ON clause, so only that proposal's
                ' saved rows take part.
                lsbSql.Append("").Append(" AND NTDC.ProposalID =").Append(plProposalID)
                ' Unlike the other checklist branches, DocumentProcessID is always required here,
                ' even when the CaseType value is 0.
                lsbSql.Append("").Append(" WHERE ").Append(" NTDP.DocumentProcessID = ").Append(pyCaseType)
                If Trim(psDepartmentID) <> "" Then
                    lsbSql.Append(" AND NTDP.DeptID IN (").Append(psDepartmentID).Append(") ")
                End If
                If pbChild Then
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ")
                    lsbSql.Append(" AND NTDM.ParentID = ").Append(pyParentID)
                Else
                    lsbSql.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
                End If
                If pyDocumentType <> DocumentType.All Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentType = ").Append(pyDocumentType)
                End If
                If piOrgId > -1 Then
                    lsbSql.Append(" AND (NTDP.OrgID = -1 OR NTDP.OrgID = ").Append(piOrgId).Append(")")
                End If

                If plDocumentID <> -1 Then
                    lsbSql.Append("").Append(" AND NTDP.DocumentID = ").Append(plDocumentID)
                End If
                ' A positive piMsgId limits the saved rows to one message.
                If piMsgId > 0 Then
                    lsbSql.Append(" And NTDC.MessageId=" & piMsgId)
                End If
                If pbCheckForAttached Then
                    If pbAttached Then
                        lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 0 ")
                    End If
                End If
                If pbCheckForValidate Then
                    If pbValidate Then
                        lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 0 ")
                    End If
                End If
                If pbCheckForVerified Then
                    If pbVerified Then
                        lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 1 ")
                    Else
                        lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 0 ")
                    End If
                End If
                If piVersion <> 0 Then
                    lsbSql.Append("").Append(" AND Version = ").Append(piVersion)
                End If
                If piObjectionRequire <> -1 Then
                    lsbSql.Append("").Append(" AND ObjectionRequire = ").Append(piObjectionRequire)
                End If
                ' piIsApplied and piIsAttached filter the checklist columns of the same names when
                ' not -1. They are written without a table alias.
                If piIsApplied <> -1 Then
                    lsbSql.Append("").Append(" AND IsApplied = ").Append(piIsApplied)
                End If
                If piIsAttached <> -1 Then
                    lsbSql.Append("").Append(" AND IsAttached = ").Append(piIsAttached)
                End If

                ' psDocumentID narrows the saved rows to the listed documents. It can be combined
                ' with the single plDocumentID.
                If psDocumentID <> "" Then
                    lsbSql.Append(" AND NTDP.DocumentID IN (").Append(psDocumentID).Append(") ")
                End If

                If Trim(psType) <> "" Then
                    lsbSql.Append(" AND NTDP.Type IN (").Append(psType).Append(") ")
                End If
                If Trim(psSubType) <> "" Then
                    lsbSql.Append(" AND NTDP.SubType IN (").Append(psSubType).Append(") ")
                End If
                If Trim(piProposalCaseType) <> "" Then
                    lsbSql.Append(" AND NTDP.CaseType IN (").Append(piProposalCaseType).Append(") ")
                End If
                If Trim(psPlotUse) <> "" Then
                    lsbSql.Append(" AND NTDP.PlotUse IN (").Append(psPlotUse).Append(") ")
                End If
                If Trim(psBuildingUse) <> "" Then
                    lsbSql.Append(" AND NTDP.BuildingUse IN (").Append(psBuildingUse).Append(") ")
                End If
                If piSpecialProjectType <> -1 Then
                    lsbSql.Append(" And NTDP.SpecialProjectType=" & piSpecialProjectType)
                End If
                ' With a specific group the order is SortID. Otherwise SortOrder is used, and
                ' Orderby adds ASC, DESC or nothing.
                If pyDocumentGroup <> DocumentGroup.All Then
                    lsbSql.Append(" AND  NTDM.DocumentGroupID = ").Append(pyDocumentGroup)
                    lsbSql.Append(" order by SortID")
                Else
                    lsbSql.Append(" order by ").Append(SortOrder).Append(" ")

                    Select Case Orderby
                        Case Windows.Forms.SortOrder.None
                        Case Windows.Forms.SortOrder.Ascending
                            lsbSql.Append(" ASC ")
                        Case Windows.Forms.SortOrder.Descending
                            lsbSql.Append(" DESC ")
                    End Select
                End If
            End If

            ' The query runs on TCDataSource. On an exception the caller gets Nothing after the
            ' error is logged.
            ldsDocumentCheckList = clsDataAccessFunctions.GetData(lsbSql.ToString, , , "TCDataSource")
            Return ldsDocumentCheckList

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "GetAllDeptDocumentCheckList", ex.Message())
        Finally
            lsbSql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates the NT_Document_CheckList rows of one proposal and document. A COUNT
    ''' using the same key as the later UPDATE's WHERE decides the path: proposal and document, plus
    ''' message id when positive and version when not -1. On update, an argument left at its skip
    ''' value leaves its column unchanged; on insert, every column is written. Each write runs in
    ''' its own transaction on psDatasource, and failures are rolled back, logged and rethrown.
    ''' </summary>
    Public Function SaveDocmentCheckList(ByVal plProposalID As Long, ByVal plDocumentID As Long, ByVal piAttachedFlag As Integer, ByVal piVerifiedFlag As Integer, ByVal piPageNo As Integer, ByVal plDocumentProcessID As Long, Optional ByVal piValidateFlag As Integer = 0, Optional ByVal plDepartmentID As Integer = -1, Optional ByVal piPageToNo As Integer = 0, Optional ByVal psVerifiedRemarks As String = "", Optional ByVal psValidateRemarks As String = "", Optional ByVal psAttachment As String = "", Optional ByVal psAttachFileName As String = "", Optional ByVal piVersion As Integer = -1, Optional ByVal piAEStatus As Integer = 0, Optional ByVal piObjectionRequire As Integer = 0, Optional ByVal piIsApplied As Int16 = -1, Optional ByVal piIsAttached As Int16 = -1, Optional ByVal piIsActivated As Int16 = -1, Optional ByVal psReferanceNo As String = "", Optional ByVal mdtReferanceDate As Date = #1/1/1900#, Optional ByVal psMultiRefDate As String = "", Optional ByVal piMsgId As Integer = 0, Optional ByVal piSpecialProjectType As Integer = -1, Optional ByVal piAppCaseType As Int32 = 0, Optional ByVal psDatasource As String = "TCDataSource")
        Dim lblnIsTrans As Boolean
        Dim lsbSql As New StringBuilder
        Try

            Dim liCheckVersion As Integer
            ' The existence check and the UPDATE WHERE must use the same key. With piVersion -1
            ' the version is ignored, so every version of that document in the proposal is counted
            ' and later updated together.
            lsbSql.Append(" SELECT COUNT(ProposalID) FROM NT_Document_CheckList where ").Append(" ProposalID = ").Append(plProposalID).Append(" AND ").Append(" DocumentID = ").Append(plDocumentID)
            If piMsgId > 0 Then
                lsbSql.Append(" AND MessageId = ").Append(piMsgId)
            End If
            If piVersion <> -1 Then
                lsbSql.Append(" AND Version = ").Append(piVersion)
            End If
            ' GetValue returns the count on the given data source. Any value above 0 selects the
            ' update path.
            liCheckVersion = GetValue(lsbSql.ToString, psDatasource)

            ' A fresh builder keeps the count query text out of the write statement.
            lsbSql = New StringBuilder

            If liCheckVersion > 0 Then
                'we need to perform edit
                lsbSql.Append(" Update NT_Document_CheckList set ")
                ' Each optional SET clause ends with a comma. DocumentProcessID is always set last
                ' without one, which keeps the SET list valid whichever clauses were skipped.
                If piAttachedFlag <> -1 Then
                    lsbSql.Append(" AttachedFlag = ").Append(piAttachedFlag).Append(",")
                End If
                If piVerifiedFlag <> -1 Then
                    lsbSql.Append(" VerifiedFlag = ").Append(piVerifiedFlag).Append(",")
                End If
                If piPageNo <> -1 Then
                    lsbSql.Append(" PageNo = ").Append(piPageNo).Append(",")
                End If
                ' PageToNo and AEStatus use 0 as their skip value rather than -1. An update cannot
                ' set them back to 0; only an insert writes 0.
                If piPageToNo <> 0 Then
                    lsbSql.Append(" PageToNo = ").Append(piPageToNo).Append(",")
                End If
                If piValidateFlag <> -1 Then
                    lsbSql.Append(" ValidateFlag = ").Append(piValidateFlag).Append(",")
                End If
                If psVerifiedRemarks <> "" Then
                    ' Remarks, the reference number and MultiRefDate get an N prefix so they are
                    ' sent as Unicode literals. ATTACHMENT and ATTACHMENTFILENAME are not.
                    lsbSql.Append(" VerifiedRemarks = N").Append(GetQuote(psVerifiedRemarks)).Append(",")
                End If
                If psValidateRemarks <> "" Then
                    lsbSql.Append(" ValidateRemarks = N").Append(GetQuote(psValidateRemarks)).Append(",")
                End If
                If psAttachment <> "" Then
                    lsbSql.Append(" ATTACHMENT = ").Append(GetQuote(psAttachment)).Append(",")
                End If
                If psAttachFileName <> "" Then
                    lsbSql.Append(" ATTACHMENTFILENAME = ").Append(GetQuote(psAttachFileName)).Append(",")
                End If
                ' A version other than -1 is both part of the WHERE key and written back, so it
                ' stays the same on the matched rows.
                If piVersion <> -1 Then
                    lsbSql.Append(" Version = ").Append(piVersion).Append(",")
                End If
                If piAEStatus <> 0 Then
                    lsbSql.Append(" AEStatus = ").Append(piAEStatus).Append(",")
                End If
                If piObjectionRequire <> -1 Then
                    lsbSql.Append(" ObjectionRequire = ").Append(piObjectionRequire).Append(",")
                End If
                If piIsApplied <> -1 Then
                    lsbSql.Append(" IsApplied = ").Append(piIsApplied).Append(",")
                End If
                If piIsAttached <> -1 Then
                    lsbSql.Append(" IsAttached = ").Append(piIsAttached).Append(",")
                End If
                If piIsActivated <> -1 Then
                    lsbSql.Append(" IsActivated = ").Append(piIsActivated).Append(",")
                End If
                If psReferanceNo <> "" Then
                    lsbSql.Append(" ReferanceNo = N").Append(GetQuote(psReferanceNo)).Append(",")
                End If

                ' The default #1/1/1900# has year 1900 and is skipped, and so is any other date in
                ' 1900 such as 31 December 1900. Only later years are written.
                If mdtReferanceDate.Year > 1900 Then
                    lsbSql.Append(" ReferanceDate = ").Append(GetQuote(mdtReferanceDate)).Append(",")
                End If

                If psMultiRefDate <> "" Then
                    lsbSql.Append(" MultiRefDate = N").Append(GetQuote(psMultiRefDate)).Append(",")
                End If
                ' A positive message id is part of the WHERE key and is also written back, which
                ' leaves it unchanged on the matched rows.
                If piMsgId > 0 Then
                    lsbSql.Append(" MessageId = ").Append(piMsgId).Append(",")
                End If
                If piSpecialProjectType <> -1 Then
                    lsbSql.Append(" SpecialProjectType = ").Append(piSpecialProjectType).Append(",")
                End If
                ' AppCaseType is written only when above 0, so its default of 0 leaves the stored
                ' value alone.
                If piAppCaseType > 0 Then
                    lsbSql.Append(" AppCaseType = ").Append(piAppCaseType).Append(",")
                End If

                ' DocumentProcessID is written on every update, so passing a different process id
                ' moves the matched rows to that process.
                lsbSql.Append(" DocumentProcessID = ").Append(plDocumentProcessID).Append(" where ProposalID = ").Append(plProposalID).Append(" AND ").Append(" DocumentID = ").Append(plDocumentID)
                If piMsgId > 0 Then
                    lsbSql.Append(" AND MessageId = ").Append(piMsgId)
                End If

                If piVersion <> -1 Then
                    lsbSql.Append(" AND Version = ").Append(piVersion)
                End If

                ' The Boolean returned by BeginTrans is passed to CommitTrans, or to RollBackTrans
                ' in the Catch, pairing the three calls on the same data source.
                lblnIsTrans = clsDataAccessFunctions.BeginTrans(psDatasource)
                UpdateData(lsbSql.ToString, psDatasource)
                clsDataAccessFunctions.CommitTrans(lblnIsTrans, psDatasource)

            Else

                'we need to add record
                If piIsApplied = -1 Then
                    ' For an insert, -1 (leave unchanged) has no meaning, so the three state flags
                    ' default to 0. Other defaults such as piVersion -1, plDepartmentID -1 and
                    ' piSpecialProjectType -1 are inserted as they are.
                    piIsApplied = 0
                End If
                If piIsAttached = -1 Then
                    piIsAttached = 0
                End If
                If piIsActivated = -1 Then
                    piIsActivated = 0
                End If

                ' The column list and the value list are in the same order. ReferanceDate is
                ' always written, so the 1/1/1900 default is stored when no date is given, and
                ' MultiRefDate is written here without the N prefix used on update.
                lsbSql.Append(" Insert Into NT_Document_CheckList (ProposalID, DocumentID, AttachedFlag, VerifiedFlag, DocumentProcessID,PageNo,").Append(" ValidateFlag, DeptID,PageToNo,AEStatus, VerifiedRemarks,ValidateRemarks,ATTACHMENT,ATTACHMENTFILENAME,Version,").Append(" ObjectionRequire, IsApplied, IsAttached, IsActivated, ReferanceNo, ReferanceDate, MultiRefDate, MessageId, SpecialProjectType, AppCaseType ) values(").Append(plProposalID).Append(",").Append(plDocumentID).Append(",").Append(piAttachedFlag).Append(",").Append(piVerifiedFlag).Append(",").Append(plDocumentProcessID).Append(",").Append(piPageNo).Append(",").Append(piValidateFlag).Append(",").Append(plDepartmentID).Append(",").Append(piPageToNo).Append(",").Append(piAEStatus).Append(", N").Append(GetQuote(psVerifiedRemarks)).Append(", N").Append(GetQuote(psValidateRemarks)).Append(",").Append(GetQuote(psAttachment)).Append(",").Append(GetQuote(psAttachFileName)).Append(",").Append(piVersion).Append(",").Append(piObjectionRequire).Append(",").Append(piIsApplied).Append(",").Append(piIsAttached).Append(",").Append(piIsActivated).Append(",").Append("N").Append(GetQuote(psReferanceNo)).Append(",").Append(GetQuote(mdtReferanceDate)).Append(",").Append(GetQuote(psMultiRefDate)).Append(",").Append(piMsgId).Append(",").Append(piSpecialProjectType).Append(",").Append(piAppCaseType).Append(")")

                lblnIsTrans = clsDataAccessFunctions.BeginTrans(psDatasource)
                ' AddData receives the target table name along with the INSERT statement.
                clsDataAccessFunctions.AddData(lsbSql.ToString, "NT_Document_CheckList", psDatasource)
                clsDataAccessFunctions.CommitTrans(lblnIsTrans, psDatasource)
            End If


        Catch ex As Exception
            ' lblnIsTrans is still False if the failure happened before BeginTrans, for example in
            ' the count query. The exception is rethrown after logging so callers such as Save see
            ' the failure.
            clsDataAccessFunctions.RollBackTrans(lblnIsTrans, psDatasource)
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "SaveDocmentCheckList", ex.Message())
            Throw ex
        Finally
            lsbSql = Nothing
        End Try
    End Function

    'To Save DocumentCheckList
    Private Function Save(ByVal ayDataTable As DataTable)
        ' Saves each row of the table by calling SaveDocmentCheckList with the row's columns
        ' looked up by name, so the table must contain all 25 columns used below. Each row gets
        ' its own transaction, so when a row fails and the exception is rethrown, earlier rows
        ' stay saved and later rows are not attempted. No data source is passed, so the
        ' TCDataSource default applies.
        Dim liCounter As Integer
        Dim lsbSql As New StringBuilder
        Try
            For liCounter = 0 To ayDataTable.Rows.Count - 1
                ' Column values are converted implicitly to the parameter types. A DBNull in any
                ' of these columns fails the conversion, which ends the loop through the Catch
                ' below.
                SaveDocmentCheckList(ayDataTable.Rows(liCounter).Item("ProposalID"), ayDataTable.Rows(liCounter).Item("DocumentID"), ayDataTable.Rows(liCounter).Item("AttachedFlag"), ayDataTable.Rows(liCounter).Item("VerifiedFlag"), ayDataTable.Rows(liCounter).Item("PageNo"), ayDataTable.Rows(liCounter).Item("DocumentProcessID"), ayDataTable.Rows(liCounter).Item("ValidateFlag"), ayDataTable.Rows(liCounter).Item("DeptID"), ayDataTable.Rows(liCounter).Item("PageToNo"), ayDataTable.Rows(liCounter).Item("VerifiedRemarks"), ayDataTable.Rows(liCounter).Item("ValidateRemarks"), ayDataTable.Rows(liCounter).Item("ATTACHMENT"), ayDataTable.Rows(liCounter).Item("ATTACHMENTFILENAME"), ayDataTable.Rows(liCounter).Item("Version"), ayDataTable.Rows(liCounter).Item("AEStatus"), ayDataTable.Rows(liCounter).Item("ObjectionRequire"), ayDataTable.Rows(liCounter).Item("IsApplied"), ayDataTable.Rows(liCounter).Item("IsAttached"), ayDataTable.Rows(liCounter).Item("IsActivated"), ayDataTable.Rows(liCounter).Item("ReferanceNo"), ayDataTable.Rows(liCounter).Item("ReferanceDate"), ayDataTable.Rows(liCounter).Item("MultiRefDate"), ayDataTable.Rows(liCounter).Item("MessageId"), ayDataTable.Rows(liCounter).Item("SpecialProjectType"), ayDataTable.Rows(liCounter).Item("AppCaseType"))
            Next
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "Save", ex.Message())
            Throw ex
        Finally
            lsbSql = Nothing
        End Try
    End Function
    ' To Get the Verified Document Count
    Public Function CheckAllAttachedDocIsVerified(ByVal plProposalID As Long, ByRef miDocumentCount As Integer, Optional ByVal pbCheckForValidate As Boolean = False, Optional ByVal piDeptId As Integer = 0, Optional ByVal piMessageID As Integer = -1, Optional ByVal piDocChkID As Integer = -1) As DataTable

        ' Returns the attached checklist rows that still await verification, or validation when
        ' pbCheckForValidate is set, and stores their number in miDocumentCount. A count of 0
        ' means every attached document matching the filters has been checked. DeptId narrows the
        ' rows when above 0, and MessageID and DocChkID when not -1.
        Dim lsbSql As New StringBuilder
        Dim lytable As DataTable
        Try

            ' AttachedFlag = 1 is required in both cases. Documents that were never attached are
            ' not counted as pending.
            If pbCheckForValidate Then
                lsbSql.Append(" select * from NT_Document_CheckList where AttachedFlag = 1 AND ValidateFlag = 0 AND ProposalID = ").Append(plProposalID)
            Else
                lsbSql.Append(" select * from NT_Document_CheckList where AttachedFlag = 1 AND VerifiedFlag = 0 AND ProposalID = ").Append(plProposalID)
            End If
            If piDeptId > 0 Then
                lsbSql.Append(" And DeptId=").Append(piDeptId)
            End If
            If piMessageID <> -1 Then
                lsbSql.Append(" AND MessageID = ").Append(piMessageID)
            End If
            If piDocChkID <> -1 Then
                lsbSql.Append(" AND DocChkID = ").Append(piDocChkID)
            End If

            ' GetData receives the table name NT_Document_CheckList and the TCDataSource
            ' connection, and the first table holds the pending rows.
            lytable = GetData(lsbSql.ToString, "NT_Document_CheckList", , "TCDataSource").Tables(0)

            If Not IsNothing(lytable) Then
                ' The ByRef count gives callers the number without inspecting the table. For
                ' example, 3 pending rows set miDocumentCount to 3.
                miDocumentCount = lytable.Rows.Count
            Else
                miDocumentCount = 0
            End If

            Return lytable
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "CheckAllAttachedDocIsVerified", ex.Message())
        Finally
            lsbSql = Nothing
            ' Clearing lytable here does not affect the caller, because the Return has already
            ' taken the table reference. On an exception, miDocumentCount keeps whatever it held
            ' before and the function returns Nothing.
            lytable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reports whether a message has at least one row in Message_Flow_Attachments. With a proposal
    ''' id, the message id is read as DocID from ELLANO_TemplateProposals and replaces plDocumentID.
    ''' Without one, plDocumentID is used as the message id directly.
    ''' </summary>
    Public Function CheckDCRAttached(Optional ByVal plProposalID As Long = 0, Optional ByVal plDocumentID As Long = 0) As Boolean

        Dim lsbSql As New StringBuilder
        Dim lsbSqlAppproposal As New StringBuilder
        Dim lytable As DataTable
        Dim bFound As Boolean
        Try

            If plProposalID <> 0 Then
                lsbSqlAppproposal.Append(" Select DocID from ELLANO_TemplateProposals where ProposalID = ").Append(plProposalID)
                plDocumentID = GetValue(lsbSqlAppproposal.ToString, "TCDataSource")
            End If
            ' The comma join with M.MsgID = MFA.MsgID behaves as an inner join. A message without
            ' attachment rows yields an empty table and the result False.
            lsbSql.Append(" SELECT  M.MsgID, MFA.MsgID ").Append(" FROM	Message M, Message_Flow_Attachments MFA ").Append(" WHERE M.MsgID = MFA.MsgID ").Append(" AND M.MsgID = ").Append(plDocumentID)
            lytable = GetData(lsbSql.ToString).Tables(0)
            If IsNothing(lytable) Then
                Return False
            End If
            If lytable.Rows.Count > 0 Then
                bFound = True
            Else
                bFound = False

            End If
            Return bFound
        Catch ex As Exception
            ' Errors are logged and the function returns the Boolean default, False.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "CheckDCRAttached", ex.Message())
        Finally
            lsbSql = Nothing
            lsbSqlAppproposal = Nothing
        End Try
    End Function
    Public Function getChildDocument(ByVal pyParentID As Long) As DataTable
        Dim lsbSql As New StringBuilder
        Try

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "getChildDocument", ex.Message())
        Finally
            lsbSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes every checklist row of the proposal on TCDataSource and returns DeleteData's result.
    ''' On an exception it logs and returns False, the Boolean default.
    ''' </summary>
    Public Function DeleteDocuments(ByVal plProposalID As Long) As Boolean
        Dim lsbSql As New StringBuilder
        Try
            lsbSql.Append(" DELETE FROM NT_Document_CheckList WHERE Proposalid = ").Append(plProposalID)
            DeleteDocuments = DeleteData(lsbSql.ToString, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_Document_CheckList", "DeleteDocuments", ex.Message())
            Exit Function
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads only saved checklist rows of a proposal, with no template branch, using a reduced
    ''' column list under SELECT DISTINCT. Rows that differ only in columns left out, such as DeptID
    ''' or Version, collapse into one. For example, a document saved for two departments with equal
    ''' flags appears once, while different AttachedFlag values give two rows.
    ''' </summary>
    Public Function GetDistinctDocumentCheckList(ByVal pyCaseType As CaseType, Optional ByVal pyDocumentType As DocumentType = DocumentType.All, Optional ByVal plProposalID As Long = -1, Optional ByVal pbChild As Boolean = False, Optional ByVal pyParentID As Long = 0, Optional ByVal pyDocumentGroup As DocumentGroup = DocumentGroup.All, Optional ByVal plDocumentID As Long = -1, Optional ByVal SortOrder As String = "  NTDM.DocumentID ", Optional ByVal Orderby As System.Windows.Forms.SortOrder = Windows.Forms.SortOrder.Ascending, Optional ByVal pbCheckForAttached As Boolean = False, Optional ByVal pbAttached As Boolean = True, Optional ByVal plDepartmentID As Long = -1, Optional ByVal pbCheckForValidate As Boolean = False, Optional ByVal pbValidate As Boolean = True, Optional ByVal pbCheckForVerified As Boolean = False, Optional ByVal pbVerified As Boolean = True, Optional ByVal piVersion As Short = 0, Optional ByVal psDocumentID As String = "", Optional ByVal piObjectionRequire As Int32 = -1) As DataSet
        Dim ldsDocumentCheckList As DataSet
        Dim lsbSql As New StringBuilder
        Try

            'Now considering if its for Proposal Or Non Proposal.
            'now bring data from NT_Document_Process
            lsbSql.Append(" Select Distinct ").Append(" NTDM.DocumentID, Status, isnull(NTDC.ProposalID,0) as ProposalID, NTDM.DocumentName, NTDM.OtherLang_Name,").Append(" NTDP.DocumentType,").Append(" isnull(NTDC.AttachedFlag,0) as AttachedFlag, isnull(NTDC.VerifiedFlag,0) as VerifiedFlag,NTDM.TypeOfForm,NTDM.IsFomAttached,NTDM.FormPath,NTDP.OrgID,NTDM.IsDocDetailsReq,NTDM.DeptCode FROM ").Append(" NT_Document_Process NTDP INNER JOIN ").Append(" NT_Document_Master NTDM ON NTDP.DocumentID = NTDM.DocumentID INNER JOIN ").Append(" NT_Document_CheckList NTDC ON NTDP.DocumentID = NTDC.DocumentID AND NTDP.DocumentProcessID = NTDC.DocumentProcessID AND NTDP.DeptID = NTDC.DeptID ")
            ' The proposal id is matched in the ON clause of the inner join to
            ' NT_Document_CheckList.
            lsbSql.Append("").Append(" AND NTDC.ProposalID =").Append(plProposalID)
            ' DocumentProcessID must equal the CaseType value, so only one process of the proposal
            ' is read.
            lsbSql.Append("").Append(" WHERE ").Append(" NTDP.DocumentProcessID = ").Append(pyCaseType)
            If plDepartmentID <> -1 Then
                lsbSql.Append(" AND NTDP.DeptID = ").Append(plDepartmentID)
            End If
            If pbChild Then
                lsbSql.Append(" AND isnull(NTDM.ParentID,-1) <> -1 ")
                lsbSql.Append(" AND NTDM.ParentID = ").Append(pyParentID)
            Else
                lsbSql.Append(" AND isnull(NTDM.ParentID,-1) = -1 ")
            End If

            If pyDocumentType <> DocumentType.All Then
                lsbSql.Append("").Append(" AND NTDP.DocumentType = ").Append(pyDocumentType)
            End If
            If plDocumentID <> -1 Then
                lsbSql.Append("").Append(" AND NTDP.DocumentID = ").Append(plDocumentID)
            End If
            ' Each flag filter applies only when its pbCheckFor switch is True, with the companion
            ' Boolean choosing 1 or 0.
            If pbCheckForAttached Then
                If pbAttached Then
                    lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 1 ")
                Else
                    lsbSql.Append("").Append(" AND NTDC.AttachedFlag = 0 ")
                End If
            End If
            If pbCheckForValidate Then
                If pbValidate Then
                    lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 1 ")
                Else
                    lsbSql.Append("").Append(" AND NTDC.ValidateFlag = 0 ")
                End If
            End If
            If pbCheckForVerified Then
                If pbVerified Then
                    lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 1 ")
                Else
                    lsbSql.Append("").Append(" AND NTDC.VerifiedFlag = 0 ")
                End If
            End If
            If piVersion <> 0 Then
                lsbSql.Append("").Append(" AND Version = ").Append(piVersion)
            End If

            If piObjectionRequire <> -1 Then
                lsbSql.Append("").Append(" AND ObjectionRequire = ").Append(piObjectionRequire)
            End If
            If psDocumentID <> "" Then
                lsbSql.Append(" AND NTDP.DocumentID IN (").Append(psDocumentID).Append(") ")
            End If
            If pyDocumentGroup <> DocumentGroup.All Then
                lsbSql.Append(" AND  NTDM.DocumentGroupID = ").Append(pyDocumentGroup)
                lsbSql.Append(" order by SortID")
            Else
                ' With no specific group, SortOrder (default NTDM.DocumentID) is used and Orderby
                ' adds ASC, DESC or nothing.
                lsbSql.Append(" order by ").Append(SortOrder).Append(" ")

                Select Case Orderby
                    Case Windows.Forms.SortOrder.None
                    Case Windows.Forms.SortOrder.Ascending
                        lsbSql.Append(" ASC ")
                    Case Windows.Forms.SortOrder.Descending
                        lsbSql.Append(" DESC ")
                End Select
            End If

            ' The query runs on TCDataSource. Errors are logged and leave the caller with Nothing.
            ldsDocumentCheckList = clsDataAccessFunctions.GetData(lsbSql.ToString, , , "TCDataSource")
            Return ldsDocumentCheckList

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "GetDistinctDocumentCheckList", ex.Message())
        Finally
            lsbSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every row of NT_Document_Master with no filter, mapping a NULL ParentID to 0. Errors
    ''' are logged and the caller gets Nothing.
    ''' </summary>
    Public Function GetDocumentList() As DataSet
        Dim lsbSql As String
        Dim ldsChanges As DataSet
        Try
            lsbSql = "Select DocumentID, DocumentName, Isnull(ParentID,0) as ParentID, DocumentGroupID, SortID, DocDescription, Status, TypeOfForm, IsFomAttached, FormPath, OtherLang_Name,IsDocDetailsReq,DeptCode From NT_Document_Master "
            ldsChanges = clsDataAccessFunctions.GetData(lsbSql, , , "TCDataSource")
            Return ldsChanges
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "GetDocumentList", ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per NT_Document_Process entry of the given document, each joined with its
    ''' master data. A document configured for three process or department combinations gives three
    ''' rows.
    ''' </summary>
    Public Function GetDocumentProcessList(ByVal piDocumentId As Int32) As DataSet
        Dim lsbSql As String
        Dim ldsData As DataSet
        Try
            lsbSql = "Select DM.DocumentID, DocumentName, Isnull(ParentID,0) as ParentID, DocumentGroupID, SortID, DocDescription, Status, TypeOfForm, DocumentProcessID, DocumentType, DeptID,DP.OrgID,DM.IsDocDetailsReq,DM.DeptCode From NT_Document_Master DM Inner Join NT_Document_Process DP On DP.DocumentID=DM.DocumentID "
            lsbSql = lsbSql & " Where DM.DocumentId=" & piDocumentId
            ldsData = clsDataAccessFunctions.GetData(lsbSql, , , "TCDataSource")
            Return ldsData
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "GetDocumentProcessList", ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Deletes the proposal's checklist rows whose document is configured with DocumentType 2 for
    ''' the given process. In the DocumentType enum, 2 is OptionalDocuements. DeleteData gets no
    ''' data source name here, and errors are logged with False returned.
    ''' </summary>
    Public Function DeleteDocumentCheckList(ByVal piProposalID As Int32, ByVal piDocumentProcessID As Int32) As Boolean
        Dim lsbSQL As String
        Dim lblnDeleted As Boolean
        Try
            lsbSQL = "DELETE NT_Document_CheckList   " & _
                " WHERE ProposalID=" & piProposalID & "" & _
                " AND DocumentID IN (SELECT DocumentID FROM NT_Document_Process WHERE DocumentType=2 AND DocumentProcessID=" & piDocumentProcessID & ")"
            lblnDeleted = clsDataAccessFunctions.DeleteData(lsbSQL)
            Return lblnDeleted
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "GetDocumentProcessList", ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Sets one column, named by msColumnName, on the proposal's rows for one document. The name
    ''' goes into the statement verbatim, so it must be an exact column of NT_Document_CheckList,
    ''' and the value is always passed through GetQuote. Errors are logged and False is returned.
    ''' </summary>
    Public Function UpdateChecklist(ByVal piProposalID As Int32, ByVal piDocumentID As Int32, ByVal msColumnName As String, ByVal msColumnValues As String) As Boolean
        Dim lsbSQL As String
        Dim lblnUpdated As Boolean
        Try
            lsbSQL = "Update NT_Document_CheckList" & _
                    " Set " & msColumnName & "=" & GetQuote(msColumnValues) & _
                    " WHERE ProposalID=" & piProposalID & _
                    " AND DocumentID =" & piDocumentID
            lblnUpdated = clsDataAccessFunctions.UpdateData(lsbSQL.ToString, "TCDataSource")
            Return lblnUpdated
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "UpdateChecklist", ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Sets ObjectionRequire on all checklist rows of the proposal, or on one document when
    ''' piDocumentId is positive. For example, -1 or 0 updates every document of the proposal. There
    ''' is no Catch, so database errors reach the caller.
    ''' </summary>
    Public Function ChangeDocumentShortfallStatus(ByVal piProposalID As Int32, ByVal piObjectionRequire As Int32, Optional ByVal piDocumentId As Int32 = -1) As Boolean
        Dim lsbSql As String
        Dim blnStatus As Boolean = False
        Try
            lsbSql = " Update NT_Document_CheckList " & vbCrLf & _
                    " SET ObjectionRequire = " & piObjectionRequire & vbCrLf & _
                    " WHERE ProposalID = " & piProposalID
            If piDocumentId > 0 Then
                lsbSql = lsbSql + " AND DocumentID = " & piDocumentId
            End If
            blnStatus = clsDataAccessFunctions.UpdateData(lsbSql.ToString, "TCDataSource")
            Return blnStatus
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Removes the proposal's DocumentType 2 rows for a process, except the ids kept in
    ''' psDocumentIds. It then removes NT_DocumentAttachment rows whose document no longer has any
    ''' checklist row for the proposal. It commits only when both deletes report success.
    ''' </summary>
    Public Function DeleteDocumentCheckList(ByVal piProposalId As Int32, ByVal piDocumentProcessID As Int32, ByVal psDocumentIds As String) As Boolean
        Dim lsbSql As String
        Dim lblnStatus As Boolean = False
        Dim lblnIsTrans As Boolean = False
        Try
            ' The transaction is opened before either statement, with no data source name, so both
            ' deletes are committed or rolled back together.
            lblnIsTrans = clsDataAccessFunctions.BeginTrans()
            lsbSql = " DELETE FROM NT_Document_CheckList " & vbCrLf & _
                     " WHERE ProposalID = " & piProposalId & vbCrLf & _
                     "     AND DocumentID IN (SELECT DocumentID FROM NT_Document_Process" & _
                     " WHERE DocumentType = 2 AND DocumentProcessID = " & piDocumentProcessID & ") "

            ' psDocumentIds such as "3,9" keeps documents 3 and 9. An empty or blank list deletes
            ' every DocumentType 2 row of the process for the proposal.
            If psDocumentIds.Trim <> "" Then
                lsbSql = lsbSql + vbCrLf & "     AND DocumentID NOT IN (" & psDocumentIds & ") "
            End If
            lblnStatus = clsDataAccessFunctions.DeleteData(lsbSql.ToString)

            ' The attachment cleanup must follow the checklist delete, because it keeps only
            ' attachments whose DocumentId still appears in NT_Document_CheckList for the
            ' proposal. The proposal column of NT_DocumentAttachment is named ProposaID.
            If lblnStatus = True Then
                lsbSql = " DELETE FROM NT_DocumentAttachment " & vbCrLf & _
                         " WHERE ProposaID = " & piProposalId & vbCrLf & _
                         "     AND DocumentId NOT IN (SELECT DocumentId FROM NT_Document_CheckList WHERE ProposalID = " & piProposalId & ") "
                lblnStatus = clsDataAccessFunctions.DeleteData(lsbSql.ToString)
            End If

            ' A False from either delete rolls back both. The attachment delete is not attempted
            ' when the first one returns False.
            If lblnStatus = True Then
                clsDataAccessFunctions.CommitTrans(lblnIsTrans)
            Else
                clsDataAccessFunctions.RollBackTrans(lblnIsTrans)
            End If
        Catch ex As Exception
            ' Exceptions roll back the transaction and are rethrown unchanged.
            clsDataAccessFunctions.RollBackTrans(lblnIsTrans)
            Throw ex
        Finally

        End Try
        Return lblnStatus
    End Function

    ''' <summary>
    ''' Loads one checklist row by Id into the public fields. When no row exists, Id is set to 0,
    ''' and that is the value callers should test, because the other fields keep their previous
    ''' values. The function returns no value, and errors are only logged.
    ''' </summary>
    Public Function GetDocCheckListById(ByVal miId As Integer)
        Dim ldsTemp As DataSet
        Dim lsbSql As New StringBuilder
        Try
            lsbSql.Append(" Select Id, ProposalID, MessageId, DocumentID, AttachedFlag, VerifiedFlag, DocumentProcessID, PageNo, ValidateFlag,").Append("DeptID, PageToNo,VerifiedRemarks,ValidateRemarks,ATTACHMENT,ATTACHMENTFILENAME,Version,AEStatus, ").Append("ObjectionRequire,IsApplied,IsAttached,IsActivated,ReferanceNo,ReferanceDate,MultiRefDate,AppCaseType ").Append("From NT_Document_Checklist ").Append(" Where Id = ").Append(miId)

            ldsTemp = clsDataAccessFunctions.GetData(lsbSql.ToString, , , "TCDataSource")

            ' Rows.Count is used directly as the condition, so any non-zero count counts as True.
            If ldsTemp.Tables(0).Rows.Count Then
                Ini_DocChecklistDetails(ldsTemp.Tables(0).Rows(0))
            Else
                Id = 0
            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "GetDocCheckListById", ex.Message())
        Finally
            ' The DataSet is disposed after the fields have been filled. The fields already hold
            ' their own values.
            If Not ldsTemp Is Nothing Then
                ldsTemp.Dispose()
            End If
            ldsTemp = Nothing
            lsbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies each column of the row into the field of the same name through implicit conversion.
    ''' Every listed column must exist. A DBNull in any of them throws, leaving the fields before
    ''' that column updated and the rest unchanged.
    ''' </summary>
    Friend Sub Ini_DocChecklistDetails(ByVal pyDataRow As DataRow)
        Me.Id = pyDataRow("Id")
        ProposalID = pyDataRow("ProposalId")
        MessageId = pyDataRow("MessageId")
        DocumentID = pyDataRow("DocumentID")
        AttachedFlag = pyDataRow("AttachedFlag")
        VerifiedFlag = pyDataRow("VerifiedFlag")
        DocumentProcessID = pyDataRow("DocumentProcessID")
        PageNo = pyDataRow("PageNo")
        ValidateFlag = pyDataRow("ValidateFlag")
        DeptID = pyDataRow("DeptID")
        PageToNo = pyDataRow("PageToNo")
        VerifiedRemarks = pyDataRow("VerifiedRemarks")
        ValidateRemarks = pyDataRow("ValidateRemarks")
        ATTACHMENT = pyDataRow("ATTACHMENT")
        ATTACHMENTFILENAME = pyDataRow("ATTACHMENTFILENAME")
        Version = pyDataRow("Version")
        AEStatus = pyDataRow("AEStatus")
        ObjectionRequire = pyDataRow("ObjectionRequire")
        IsApplied = pyDataRow("IsApplied")
        IsAttached = pyDataRow("IsAttached")
        IsActivated = pyDataRow("IsActivated")
        ReferanceNo = pyDataRow("ReferanceNo")
        ReferanceDate = pyDataRow("ReferanceDate")
        MultiRefDate = pyDataRow("MultiRefDate")
        AppCaseType = pyDataRow("AppCaseType")

    End Sub

    ''' <summary>
    ''' Writes the public fields back to the row whose Id matches, in one transaction. The usual
    ''' order is GetDocCheckListById, then changes to the fields, then this call. ValidateFlag,
    ''' DeptID and PageToNo are not in the SET list and keep their stored values. Failures are
    ''' rolled back, logged and rethrown.
    ''' </summary>
    Public Function UpdateDocChecklist()
        Dim lsbSql As New StringBuilder
        Dim lblnIsTrans As Boolean
        Try
            ' AEStatus and Version go through GetQuote like the text fields. ReferanceDate is sent
            ' as the text held in the field. The remarks, ReferanceNo and MultiRefDate get the N
            ' prefix for Unicode.
            lsbSql.Append(" Update NT_Document_Checklist set  ").Append(" ProposalID = ").Append(ProposalID).Append(",").Append(" MessageId =").Append(MessageId).Append(",").Append(" DocumentID = ").Append(DocumentID).Append(",").Append(" AttachedFlag = ").Append(AttachedFlag).Append(",").Append(" VerifiedFlag = ").Append(VerifiedFlag).Append(",").Append(" DocumentProcessID = ").Append(DocumentProcessID).Append(",").Append(" PageNo = ").Append(PageNo).Append(",").Append(" VerifiedRemarks = N").Append(GetQuote(VerifiedRemarks)).Append(",").Append(" ValidateRemarks = N").Append(GetQuote(ValidateRemarks)).Append(",").Append(" ATTACHMENT = ").Append(GetQuote(ATTACHMENT)).Append(",").Append(" ATTACHMENTFILENAME = ").Append(GetQuote(ATTACHMENTFILENAME)).Append(",").Append(" AEStatus = ").Append(GetQuote(AEStatus)).Append(",").Append(" ObjectionRequire = ").Append(ObjectionRequire).Append(",").Append(" IsApplied = ").Append(IsApplied).Append(",").Append(" IsAttached = ").Append(IsAttached).Append(",").Append(" IsActivated = ").Append(IsActivated).Append(",").Append(" ReferanceNo = N").Append(GetQuote(ReferanceNo)).Append(",").Append(" ReferanceDate = ").Append(GetQuote(ReferanceDate)).Append(",").Append(" MultiRefDate = N").Append(GetQuote(MultiRefDate)).Append(",").Append(" AppCaseType = ").Append(AppCaseType).Append(",").Append(" Version =	 ").Append(GetQuote(Version))

            lsbSql.Append(" where Id= ").Append(Id)

            ' No data source name is passed to BeginTrans, UpdateData or CommitTrans, unlike
            ' SaveDocmentCheckList, which uses psDatasource.
            lblnIsTrans = clsDataAccessFunctions.BeginTrans()
            UpdateData(lsbSql.ToString)
            clsDataAccessFunctions.CommitTrans(lblnIsTrans)

        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnIsTrans)
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "UpdateDocChecklist", ex.Message())
            Throw ex
        Finally
            lsbSql = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Deletes all checklist rows of the proposal on TCDataSource, the same statement as
    ''' DeleteDocuments. Errors are logged under this method's name and return False.
    ''' </summary>
    Public Function DeleteDocumentsChecklist(ByVal plProposalID As Long) As Boolean
        Dim lsbSql As New StringBuilder
        Try
            lsbSql.Append(" DELETE FROM NT_Document_CheckList WHERE Proposalid = ").Append(plProposalID)
            DeleteDocumentsChecklist = DeleteData(lsbSql.ToString, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "DeleteDocumentsChecklist", ex.Message())
            Exit Function
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Deletes the proposal's checklist rows whose document has any process row with the given
    ''' CaseType, Type and SubType. The subquery does not look at DocumentProcessID or DeptID, so a
    ''' match in any process is enough.
    ''' </summary>
    Public Function DeleteDocumentsChecklistByType(ByVal plProposalID As Long, ByVal piCaseType As Int32, ByVal piType As Int32, ByVal piSubType As Int32) As Boolean
        Dim lsbSql As New StringBuilder
        Try
            lsbSql.Append(" DELETE NT_Document_CheckList WHERE Proposalid = ").Append(plProposalID)
            lsbSql.Append(" AND DocumentID IN (SELECT DocumentID from NT_Document_Process DP WHERE DP.CaseType=" & piCaseType & " AND DP.Type=" & piType & " and DP.SubType=" & piSubType & ") ")
            DeleteDocumentsChecklistByType = DeleteData(lsbSql.ToString, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "DeleteDocumentsChecklistByType", ex.Message())
            Exit Function
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Clears AttachedFlag and ATTACHMENT for the same set of documents as
    ''' DeleteDocumentsChecklistByType, keeping the rows themselves. The UPDATE is executed through
    ''' DeleteData, whose Boolean result is returned.
    ''' </summary>
    Public Function UpdateDocumentsChecklistByType(ByVal plProposalID As Long, ByVal piCaseType As Int32, ByVal piType As Int32, ByVal piSubType As Int32) As Boolean
        Dim lsbSql As New StringBuilder
        Try
            lsbSql.Append(" UPDATE NT_Document_CheckList SET AttachedFlag=0,ATTACHMENT='' WHERE Proposalid = ").Append(plProposalID)
            lsbSql.Append(" AND DocumentID IN (SELECT DocumentID from NT_Document_Process DP WHERE DP.CaseType=" & piCaseType & " AND DP.Type=" & piType & " and DP.SubType=" & piSubType & ") ")
            UpdateDocumentsChecklistByType = DeleteData(lsbSql.ToString, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "NT_DocumentMaster", "DeleteDocumentsChecklistByType", ex.Message())
            Exit Function
        Finally

        End Try
    End Function
#End Region

    ''' <summary>
    ''' The checklist readers compare CaseType values with NT_Document_Process.DocumentProcessID, so
    ''' each member's number must match a DocumentProcessID in that table.
    ''' </summary>
    Public Enum CaseType
        NewCase = 1
        Revised = 2
        Revalidation = 3
        RecordPlan = 4
        Repairs = 5
        ChangeofUse = 6
        Temporary = 7
        Extention = 8
        CompoundWall = 9
        Renewal = 10
        Alteration_Addition_Existing = 11
        Reconstruction = 12
    End Enum
    Public Enum DocumentType
        'Dont change types , to save the checklists properly
        MandatoryDocuments = 1
        OptionalDocuements = 2
        ''' <summary>
        ''' All (3) is the no-filter value the readers test against, so it is never sent as a
        ''' DocumentType condition.
        ''' </summary>
        All = 3
        NOC = 4
        Affidavit = 5
        Certificates = 6
    End Enum
    ''' <summary>
    ''' DocumentGroup.All is 0, the value the readers treat as no group filter. The other members
    ''' are DocumentGroupID values written into the SQL.
    ''' </summary>
    Public Enum DocumentGroup
        All = 0
        OwnershipDocuments = 1
        OpinionsFromOtherDepartmentsDocuments = 2
        NoObjectionCertificates = 3
        RegistrationDocuments = 4
        LayoutSubdivisionAmalgamationDocuments = 5
        ProjectFeasibility = 6
        WaterSuitability = 7
    End Enum
End Class
