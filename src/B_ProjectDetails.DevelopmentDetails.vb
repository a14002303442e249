' Loads and queries development proposal data for the B_ProjectDetails class.
' Ini_DevelopmentDetails copies one data row into the object's members. GetProposalSQLCondition
' turns a lookup kind into a WHERE fragment that uses the @FlagValue parameter. The two query
' functions build SQL text, run it through GetData and log any exception through ErrorLog instead
' of rethrowing it. Their catch blocks return no value, so after an error the caller receives
' Nothing.
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Partial Public Class B_ProjectDetails

#Region "Variable Declarations"


#End Region

#Region " Private Functions "

    Private Function GetProposalSQLCondition(ByVal menGetByID As enGetByID) As String
        Select Case menGetByID
            Case Is = enGetByID.ProposalID
                Return "ProposalID = @FlagValue"
            Case Is = enGetByID.DocID
                Return "DocID = @FlagValue"
            Case Is = enGetByID.TempNo
                Return "TempNo = @FlagValue"
            Case Is = enGetByID.FileNo
                Return "FileNo = @FlagValue"
        End Select
    End Function

#End Region

#Region " Functions "

    ''' <summary>
    ''' Each listed column must exist in the row, or the indexer throws. Each value is assigned
    ''' straight to its member, so a DBNull or a mismatched type can fail at the assignment.
    ''' </summary>
    Friend Sub Ini_DevelopmentDetails(ByVal pyDataRow As DataRow)
        ProposalId = pyDataRow("ProposalId")
        DocId = pyDataRow("DocId")
        Title = pyDataRow("Title")
        FormNo = pyDataRow("FormNo")
        TempNo = pyDataRow("Tempno")
        FileNo = pyDataRow("FileNo")
        PreviouseFileNo = pyDataRow("PreviouseFileNo")
        FolderPath = pyDataRow("FolderPath")
        RevisionNo = pyDataRow("RevisionNo")
        NoofSubmissionAllowed = pyDataRow("NoofSubmissionAllowed")
        ParentProposalId = pyDataRow("ParentProposalId")
        CreatedOfficeId = pyDataRow("CreatedOfficeId")
        ApplicantId = pyDataRow("ApplicantId")
        OwnerName = pyDataRow("OwnerName")
        OwnerAddress = pyDataRow("OwnerAddress")
        Owner_ContactNo = pyDataRow("Owner_ContactNo")
        Owner_EmailId = pyDataRow("Owner_EmailId")
        Self_Selluse = pyDataRow("Self_Selluse")
        DeveloperName = pyDataRow("DeveloperName")
        DeveloperAddress = pyDataRow("DeveloperAddress")
        Developer_ContactNo = pyDataRow("Developer_ContactNo")
        Developer_EmailId = pyDataRow("Developer_EmailId")
        Developer_LicenceNo = pyDataRow("Developer_LicenceNo")
        CaseType = pyDataRow("CaseType")
        Category = pyDataRow("Category")
        ProjectType = pyDataRow("ProjectType")
        ApplicationType = pyDataRow("ApplicationType")
        ProposalDate = pyDataRow("ProposalDate")
        OwnerPincode = pyDataRow("OwnerPincode")
        CaseDept = pyDataRow("CaseDept")
        ApprovedOn = pyDataRow("ApprovedOn")
        NoofSubmission = pyDataRow("NoofSubmission")
        CaseTrack = pyDataRow("CaseTrack")
        DependentName = pyDataRow("DependentName")
        SpecialProjectType = pyDataRow("SpecialProjectType")
        ApprovedByID = pyDataRow("ApprovedByID")
        ' The approver name goes into the msApprByName field directly, not through a property.
        msApprByName = pyDataRow("ApprByName")
        DeveloperID = pyDataRow("DeveloperID")
        Address1 = pyDataRow("Address1")
        Address2 = pyDataRow("Address2")
        City = pyDataRow("City")
        LandlineNumber = pyDataRow("LandlineNumber")
        LocationID = pyDataRow("LocationID")
        DwgSrcId = pyDataRow("DwgSrcId")
        OrgID = pyDataRow("OrgID")
        ThreadId = pyDataRow("ThreadId")
        ConsultantID = pyDataRow("ConsultantID")
        InitiatorType = pyDataRow("InitiatorType")
        ProjectRiskLavel = pyDataRow("ProjectRiskLavel")
        OwnerAadhar = pyDataRow("OwnerAadhar")
        Ref_File_No = pyDataRow("Ref_File_No")
        CertifyingOrgID = pyDataRow("CertifyingOrgID")
        ProjofFlowVer = pyDataRow("ProjofFlowVer")
        ConsultantType = pyDataRow("ConsultantType")
        DCRVersion = pyDataRow("DCRVersion")
        ProjectID = pyDataRow("ProjectID")
        ProjectSource = pyDataRow("ProjectSource")
        OwnerParentName = pyDataRow("OwnerParentName")
        ProjectNature = pyDataRow("ProjectNature")
        UniqueProjNum = pyDataRow("UniqueProjNum")
        DevelopmentArea = pyDataRow("DevelopmentArea")
        SubDevelopmentArea = pyDataRow("SubDevelopmentArea")
        AreaSubZone = pyDataRow("AreaSubZone")
        PlanScrutinyType = pyDataRow("PlanScrutinyType")
    End Sub

    ''' <summary>
    ''' The message id is appended to the SQL as a number. When no Message row matches, the result
    ''' is "0". When a row matches, the State value of the first row is returned as a string.
    ''' </summary>
    Public Function GetMessageState(ByVal miDocID As Integer) As String
        Dim lsSql As New StringBuilder
        Dim lodata As DataSet
        Dim DefaultValue As String = "0"
        Try
            lsSql.Append(" Select State from Message ").Append(" Where MsgId = ").Append(miDocID)
            lodata = GetData(lsSql.ToString())
            If (lodata.Tables(0).Rows.Count > 0) Then
                Return GetData(lsSql.ToString()).Tables(0).Rows(0).Item("State")
            Else
                Return DefaultValue
            End If

        Catch ex As Exception
            ErrorLog(Today, "Message", "Message", "GetMessageState", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns proposals for one organisation that have a site visit by the given visitor with the
    ''' given status. Each proposal comes with its applicant name and the name of its creating
    ''' office.
    ''' </summary>
    Public Shared Function GetSiteVistCompletedProposalList(ByVal VisitedBy As Integer, ByVal OrgID As Integer, ByVal Status As Int16, Optional ByVal MsgTypId As Integer = -1, Optional ByVal MsgSubTypId As Integer = -1) As DataTable
        Dim lsqlBuilder As New StringBuilder
        Try
            lsqlBuilder.Append("SELECT  PD.ProposalID,PD.FileNo,PD.DocId AS MsgID,PD.CaseType,PD.ProposalDate,PD.OwnerName,IsNull(RL.LocationName,'') AS LocationName,PD.ApprovedOn,PD.ProjectType,P.Name,PD.NoofSubmission")
            lsqlBuilder.Append("    FROM Message M")
            lsqlBuilder.Append("        INNER JOIN B_ProjectDetails PD ON PD.DocId=M.MsgId AND PD.OrgID=" & OrgID)
            ' A message type filter is added only for values above zero, so the default of -1 and
            ' zero both leave message types unfiltered.
            If MsgTypId > 0 Then
                lsqlBuilder.Append(" AND M.MsgTypId=" & MsgTypId)
            End If
            ' The subtype test is >= 0, unlike the type test, so a subtype of 0 is filtered on and
            ' only the default -1 skips the filter.
            If MsgSubTypId >= 0 Then
                lsqlBuilder.Append(" AND M.MsgSubTypId=" & MsgSubTypId)
            End If
            lsqlBuilder.Append("        INNER JOIN Person P ON P.PersonID=PD.ApplicantID")
            lsqlBuilder.Append("        INNER JOIN B_ProjectSiteVisits PSV ON PSV.ProposalID=PD.ProposalId AND PSV.VisitedBy=" & VisitedBy & " AND PSV.Status=" & Status)
            ' The left join keeps proposals that have no matching location, and IsNull in the
            ' select list turns their LocationName into an empty string.
            lsqlBuilder.Append("        LEFT OUTER JOIN Record$Location RL On RL.LocationID= PD.CreatedOfficeId")
            ' Status picks the sort order. For example, Status 0 sorts pending visits by DueDate
            ' and Status 2 sorts by VisitedOn. A negative status adds no ORDER BY, so the row
            ' order is not fixed.
            If Status = 0 Then
                lsqlBuilder.Append(" ORDER BY DueDate")
            ElseIf Status > 0 Then
                lsqlBuilder.Append(" ORDER BY VisitedOn")
            End If

            Return GetData(lsqlBuilder.ToString).Tables(0)
        Catch ex As Exception
            ErrorLog(Today, "Message", "Message", "GetSiteVistCompletedProposalList", ex.Message)
        Finally
            lsqlBuilder = Nothing
        End Try
    End Function

#End Region

End Class
