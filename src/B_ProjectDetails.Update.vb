Option Strict Off
Option Explicit On
Imports System.Data.SqlDbType
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.DBParameter
Imports CoreUtility.WorkFlow
Imports CoreUtility.DataAccessFunctions
Imports CoreUtility.Common
Imports seMsgFlow

Partial Public Class B_ProjectDetails

#Region " Declarations "
#End Region

#Region "Update"
    ''' <summary>
    ''' Writes this proposal's current property values back to its existing row in B_ProjectDetails.
    ''' It never inserts a new row.
    ''' </summary>
    Public Function Update()
        ' The statement is built piece by piece, and every appended piece begins with a space, so
        ' two pieces never run together into one word.
        Dim strSQL As New System.Text.StringBuilder
        ' Parameters are keyed by name. Adding the same name twice throws, so each parameter may
        ' appear only once.
        Dim sqlparam As New SortedList
        ' Starts empty so that, when no approver is set, the name parameter added further down
        ' still gets a value instead of Nothing.
        Dim strApprByName As String
        strApprByName = ""
        ' The name lookup, every parameter build and the update itself all run inside this block.
        ' If any step throws, the UPDATE is never sent and control goes to the Catch below.
        Try
            ' DocId is written back like any other column. It plays no part in choosing which row
            ' is updated.
            sqlparam.Add("@DocId", New RALNETEC.DataAccess.DBParameter("@DocId", DbType.Int32, Me.DocId))
            ' IIf always evaluates both branches, and Or does not short-circuit. With Option
            ' Strict Off, comparing a string to Nothing is also true for an empty string. A
            ' missing value and an empty one are therefore both stored as an empty string, never
            ' as a database null. The same rule applies to every text field below.
            sqlparam.Add("@Title", New RALNETEC.DataAccess.DBParameter("@Title", DbType.String, IIf(IsDBNull(Me.Title) Or Me.Title = Nothing, "", Me.Title)))
            sqlparam.Add("@FormNo", New RALNETEC.DataAccess.DBParameter("@FormNo", DbType.String, IIf(IsDBNull(Me.FormNo) Or Me.FormNo = Nothing, "", Me.FormNo)))
            sqlparam.Add("@FileNo", New RALNETEC.DataAccess.DBParameter("@FileNo", DbType.String, IIf(IsDBNull(Me.FileNo) Or Me.FileNo = Nothing, "", Me.FileNo)))
            sqlparam.Add("@Tempno", New RALNETEC.DataAccess.DBParameter("@Tempno", DbType.String, IIf(IsDBNull(Me.TempNo) Or Me.TempNo = Nothing, "", Me.TempNo)))
            sqlparam.Add("@PreviouseFileNo", New RALNETEC.DataAccess.DBParameter("@PreviouseFileNo", DbType.String, IIf(IsDBNull(Me.PreviouseFileNo) Or Me.PreviouseFileNo = Nothing, "", Me.PreviouseFileNo)))
            sqlparam.Add("@FolderPath", New RALNETEC.DataAccess.DBParameter("@FolderPath", DbType.String, IIf(IsDBNull(Me.FolderPath) Or Me.FolderPath = Nothing, "", Me.FolderPath)))
            ' Integer fields are passed as they stand, with no null or zero check, so a zero on
            ' the object becomes a zero in the column.
            sqlparam.Add("@RevisionNo", New RALNETEC.DataAccess.DBParameter("@RevisionNo", DbType.Int32, Me.RevisionNo))
            sqlparam.Add("@NoofSubmissionAllowed", New RALNETEC.DataAccess.DBParameter("@NoofSubmissionAllowed", DbType.Int32, Me.NoofSubmissionAllowed))
            ' ParentProposalId is only stored here. Nothing in this method reads or checks the
            ' parent row it points to.
            sqlparam.Add("@ParentProposalId", New RALNETEC.DataAccess.DBParameter("@ParentProposalId", DbType.Int32, Me.ParentProposalId))
            sqlparam.Add("@CreatedOfficeId", New RALNETEC.DataAccess.DBParameter("@CreatedOfficeId", DbType.Int32, Me.CreatedOfficeId))
            sqlparam.Add("@ApplicantId", New RALNETEC.DataAccess.DBParameter("@ApplicantId", DbType.Int32, Me.ApplicantId))

            ' Owner details are stored as flat text on this row. Nothing here ties them to
            ' ApplicantId, which is saved as a separate integer.
            sqlparam.Add("@OwnerName", New RALNETEC.DataAccess.DBParameter("@OwnerName", DbType.String, IIf(IsDBNull(Me.OwnerName) Or Me.OwnerName = Nothing, "", Me.OwnerName)))
            sqlparam.Add("@OwnerAddress", New RALNETEC.DataAccess.DBParameter("@OwnerAddress", DbType.String, IIf(IsDBNull(Me.OwnerAddress) Or Me.OwnerAddress = Nothing, "", Me.OwnerAddress)))
            sqlparam.Add("@Owner_ContactNo", New RALNETEC.DataAccess.DBParameter("@Owner_ContactNo", DbType.String, IIf(IsDBNull(Me.Owner_ContactNo) Or Me.Owner_ContactNo = Nothing, "", Me.Owner_ContactNo)))
            sqlparam.Add("@Owner_EmailId", New RALNETEC.DataAccess.DBParameter("@Owner_EmailId", DbType.String, IIf(IsDBNull(Me.Owner_EmailId) Or Me.Owner_EmailId = Nothing, "", Me.Owner_EmailId)))
            ' Self_Selluse and ConsultantType are sent as 16-bit integers, so their values must
            ' fit that range.
            sqlparam.Add("@Self_Selluse", New RALNETEC.DataAccess.DBParameter("@Self_Selluse", DbType.Int16, Me.Self_Selluse))
            ' Developer text fields are saved next to DeveloperID further down. This method does
            ' not check that the name, address or licence belong to that id.
            sqlparam.Add("@DeveloperName", New RALNETEC.DataAccess.DBParameter("@DeveloperName", DbType.String, IIf(IsDBNull(Me.DeveloperName) Or Me.DeveloperName = Nothing, "", Me.DeveloperName)))
            sqlparam.Add("@DeveloperAddress", New RALNETEC.DataAccess.DBParameter("@DeveloperAddress", DbType.String, IIf(IsDBNull(Me.DeveloperAddress) Or Me.DeveloperAddress = Nothing, "", Me.DeveloperAddress)))
            sqlparam.Add("@Developer_ContactNo", New RALNETEC.DataAccess.DBParameter("@Developer_ContactNo", DbType.String, IIf(IsDBNull(Me.Developer_ContactNo) Or Me.Developer_ContactNo = Nothing, "", Me.Developer_ContactNo)))
            sqlparam.Add("@Developer_EmailId", New RALNETEC.DataAccess.DBParameter("@Developer_EmailId", DbType.String, IIf(IsDBNull(Me.Developer_EmailId) Or Me.Developer_EmailId = Nothing, "", Me.Developer_EmailId)))
            sqlparam.Add("@Developer_LicenceNo", New RALNETEC.DataAccess.DBParameter("@Developer_LicenceNo", DbType.String, IIf(IsDBNull(Me.Developer_LicenceNo) Or Me.Developer_LicenceNo = Nothing, "", Me.Developer_LicenceNo)))

            ' CaseType, Category, ProjectType and ApplicationType are bound as raw integers, and
            ' no range or lookup check happens before the save.
            sqlparam.Add("@CaseType", New RALNETEC.DataAccess.DBParameter("@CaseType", DbType.Int32, Me.CaseType))
            sqlparam.Add("@Category", New RALNETEC.DataAccess.DBParameter("@Category", DbType.Int32, Me.Category))
            sqlparam.Add("@ProjectType", New RALNETEC.DataAccess.DBParameter("@ProjectType", DbType.Int32, Me.ProjectType))
            sqlparam.Add("@ApplicationType", New RALNETEC.DataAccess.DBParameter("@ApplicationType", DbType.Int32, Me.ApplicationType))

            ' Unlike ApprovedOn below, ProposalDate goes straight through with no year-1 check. An
            ' unset date is therefore sent as that default value rather than being replaced.
            sqlparam.Add("@ProposalDate", New RALNETEC.DataAccess.DBParameter("@ProposalDate", DbType.Date, Me.ProposalDate))
            sqlparam.Add("@OwnerPincode", New RALNETEC.DataAccess.DBParameter("@OwnerPincode", DbType.String, IIf(IsDBNull(Me.OwnerPincode) Or Me.OwnerPincode = Nothing, "", Me.OwnerPincode)))
            sqlparam.Add("@CaseDept", New RALNETEC.DataAccess.DBParameter("@CaseDept", DbType.String, IIf(IsDBNull(Me.CaseDept) Or Me.CaseDept = Nothing, "", Me.CaseDept)))
            ' Year 1 means the date was never set, and it is saved as 1900-01-01 instead. Any
            ' other date is sent as a date value with the time fixed at midnight, so the
            ' time of day is always dropped.
            sqlparam.Add("@ApprovedOn", New RALNETEC.DataAccess.DBParameter("@ApprovedOn", DbType.Date, IIf(IsDBNull(Me.mdtApprovedOn) Or Me.mdtApprovedOn = Nothing Or Me.mdtApprovedOn.Year = 1, New Date(1900, 1, 1), Me.mdtApprovedOn.Date)))
            ' NoofSubmission is written back exactly as held on the object. This method neither
            ' increments it nor compares it with NoofSubmissionAllowed.
            sqlparam.Add("@NoofSubmission", New RALNETEC.DataAccess.DBParameter("@NoofSubmission", DbType.Int32, Me.NoofSubmission))
            sqlparam.Add("@CaseTrack", New RALNETEC.DataAccess.DBParameter("@CaseTrack", DbType.String, IIf(IsDBNull(Me.CaseTrack) Or Me.CaseTrack = Nothing, "", Me.CaseTrack)))

            sqlparam.Add("@DependentName", New RALNETEC.DataAccess.DBParameter("@DependentName", DbType.String, IIf(IsDBNull(Me.DependentName) Or Me.DependentName = Nothing, "", Me.DependentName)))
            sqlparam.Add("@SpecialProjectType", New RALNETEC.DataAccess.DBParameter("@SpecialProjectType", DbType.Int32, Me.SpecialProjectType))

            ' ApprovedByID is saved as given, and the same value drives the name lookup further
            ' down, so ApprovedByID and ApprByName always change together in one save.
            sqlparam.Add("@ApprovedByID", New RALNETEC.DataAccess.DBParameter("@ApprovedByID", DbType.Int32, Me.ApprovedByID))

            sqlparam.Add("@DeveloperID", New RALNETEC.DataAccess.DBParameter("@DeveloperID", DbType.Int32, Me.DeveloperID))
            sqlparam.Add("@Address1", New RALNETEC.DataAccess.DBParameter("@Address1", DbType.String, IIf(IsDBNull(Me.Address1) Or Me.Address1 = Nothing, "", Me.Address1)))
            sqlparam.Add("@Address2", New RALNETEC.DataAccess.DBParameter("@Address2", DbType.String, IIf(IsDBNull(Me.Address2) Or Me.Address2 = Nothing, "", Me.Address2)))
            sqlparam.Add("@City", New RALNETEC.DataAccess.DBParameter("@City", DbType.String, IIf(IsDBNull(Me.City) Or Me.City = Nothing, "", Me.City)))

            sqlparam.Add("@LandlineNumber", New RALNETEC.DataAccess.DBParameter("@LandlineNumber", DbType.String, IIf(IsDBNull(Me.LandlineNumber) Or Me.LandlineNumber = Nothing, "", Me.LandlineNumber)))
            sqlparam.Add("@LocationID", New RALNETEC.DataAccess.DBParameter("@LocationID", DbType.Int32, Me.LocationID))
            sqlparam.Add("@DwgSrcId", New RALNETEC.DataAccess.DBParameter("@DwgSrcId", DbType.Int32, Me.DwgSrcId))
            sqlparam.Add("@OrgID", New RALNETEC.DataAccess.DBParameter("@OrgID", DbType.Int32, Me.OrgID))

            ' ThreadId and ConsultantID are written as plain integers, with no check that the ids
            ' they hold exist.
            sqlparam.Add("@ThreadId", New RALNETEC.DataAccess.DBParameter("@ThreadId", DbType.Int32, Me.ThreadId))
            sqlparam.Add("@ConsultantID", New RALNETEC.DataAccess.DBParameter("@ConsultantID", DbType.Int32, Me.ConsultantID))
            ' For an Int32-based enum, GetHashCode returns the member's numeric value, so the
            ' column holds that number. The same applies to the other enum fields passed this way.
            sqlparam.Add("@InitiatorType", New RALNETEC.DataAccess.DBParameter("@InitiatorType", DbType.Int32, Me.InitiatorType.GetHashCode))
            sqlparam.Add("@ProjectRiskLavel", New RALNETEC.DataAccess.DBParameter("@ProjectRiskLavel", DbType.Int32, Me.ProjectRiskLavel.GetHashCode))

            sqlparam.Add("@OwnerAadhar", New RALNETEC.DataAccess.DBParameter("@OwnerAadhar", DbType.String, IIf(IsDBNull(Me.OwnerAadhar) Or Me.OwnerAadhar = Nothing, "", Me.OwnerAadhar)))
            sqlparam.Add("@Ref_File_No", New RALNETEC.DataAccess.DBParameter("@Ref_File_No", DbType.String, IIf(IsDBNull(Me.Ref_File_No) Or Me.Ref_File_No = Nothing, "", Me.Ref_File_No)))

            ' CertifyingOrgID is stored next to OrgID, but the two are independent parameters and
            ' neither is derived from the other.
            sqlparam.Add("@CertifyingOrgID", New RALNETEC.DataAccess.DBParameter("@CertifyingOrgID", DbType.Int32, Me.CertifyingOrgID))

            sqlparam.Add("@ProjofFlowVer", New RALNETEC.DataAccess.DBParameter("@ProjofFlowVer", DbType.Int32, Me.ProjofFlowVer))
            sqlparam.Add("@ConsultantType", New RALNETEC.DataAccess.DBParameter("@ConsultantType", DbType.Int16, Me.ConsultantType))
            sqlparam.Add("@DCRVersion", New RALNETEC.DataAccess.DBParameter("@DCRVersion", DbType.String, IIf(IsDBNull(Me.DCRVersion) Or Me.DCRVersion = Nothing, "", Me.DCRVersion)))
            ' ProjectID is an ordinary column here and is overwritten like the rest, while
            ' ProposalId alone identifies the row.
            sqlparam.Add("@ProjectID", New RALNETEC.DataAccess.DBParameter("@ProjectID", DbType.Int32, Me.ProjectID))
            sqlparam.Add("@ProjectSource", New RALNETEC.DataAccess.DBParameter("@ProjectSource", DbType.Int32, Me.ProjectSource.GetHashCode))
            sqlparam.Add("@OwnerParentName", New RALNETEC.DataAccess.DBParameter("@OwnerParentName", DbType.String, IIf(IsDBNull(Me.OwnerParentName) Or Me.OwnerParentName = Nothing, "", Me.OwnerParentName)))
            sqlparam.Add("@ProjectNature", New RALNETEC.DataAccess.DBParameter("@ProjectNature", DbType.Int32, Me.ProjectNature.GetHashCode))
            sqlparam.Add("@UniqueProjNum", New RALNETEC.DataAccess.DBParameter("@UniqueProjNum", DbType.String, IIf(IsDBNull(Me.UniqueProjNum) Or Me.UniqueProjNum = Nothing, "", Me.UniqueProjNum)))


            sqlparam.Add("@DevelopmentArea", New RALNETEC.DataAccess.DBParameter("@DevelopmentArea", DbType.String, IIf(IsDBNull(Me.DevelopmentArea) Or Me.DevelopmentArea = Nothing, "", Me.DevelopmentArea)))
            sqlparam.Add("@SubDevelopmentArea", New RALNETEC.DataAccess.DBParameter("@SubDevelopmentArea", DbType.String, IIf(IsDBNull(Me.SubDevelopmentArea) Or Me.SubDevelopmentArea = Nothing, "", Me.SubDevelopmentArea)))
            ' AreaSubZone is bound as an integer, whereas DevelopmentArea and SubDevelopmentArea
            ' above are text and follow the empty-string rule.
            sqlparam.Add("@AreaSubZone", New RALNETEC.DataAccess.DBParameter("@AreaSubZone", DbType.Int32, Me.AreaSubZone))

            sqlparam.Add("@PlanScrutinyType", New RALNETEC.DataAccess.DBParameter("@PlanScrutinyType", DbType.Int32, Me.PlanScrutinyType.GetHashCode))


            ' The approver's name is only fetched when an approver id is set. Otherwise it stays
            ' empty, so clearing ApprovedByID also clears the stored name. This lookup reads from
            ' the "DataSource" connection, while the update itself goes through "TCDataSource".
            If Me.ApprovedByID > 0 Then
                ' The approver id is an integer property, so only a number is placed into this
                ' query text.
                strApprByName = GetValue("SELECT Name FROM Person WHERE PersonID=" & Me.ApprovedByID, "DataSource", Nothing)
            End If
            ' ApprByName is a copy of the approver's name, refreshed on every save so it matches
            ' ApprovedByID.
            sqlparam.Add("@PersonName", New RALNETEC.DataAccess.DBParameter("@PersonName", DbType.String, strApprByName))

            ' ProposalId is bound for the WHERE clause only and never appears in the SET list, so
            ' this method cannot move a proposal to another key.
            sqlparam.Add("@ProposalId", New RALNETEC.DataAccess.DBParameter("@ProposalId", DbType.Int32, Me.ProposalId))

            ' Every column listed here is overwritten on each call. The object must be fully
            ' loaded first, or any property still at its default replaces the stored value with a
            ' blank or zero.
            strSQL.Append(" UPDATE B_ProjectDetails SET ")
            ' The first SET entry has no leading comma and every later entry starts with one. A
            ' new column added anywhere after this line must begin with a comma.
            strSQL.Append(" DocId = @DocId")
            strSQL.Append(" ,Title = @Title")
            strSQL.Append(" ,FormNo = @FormNo")
            strSQL.Append(" ,Tempno = @Tempno")
            strSQL.Append(" ,FileNo = @FileNo")
            ' The tab before the equals sign is ordinary whitespace to SQL and does not affect the
            ' statement.
            strSQL.Append(" ,PreviouseFileNo	= @PreviouseFileNo")
            strSQL.Append(" ,FolderPath	= @FolderPath")
            strSQL.Append(" ,RevisionNo = @RevisionNo")
            strSQL.Append(" ,NoofSubmissionAllowed = @NoofSubmissionAllowed")
            strSQL.Append(" ,ParentProposalId = @ParentProposalId")
            strSQL.Append(" ,CreatedOfficeId = @CreatedOfficeId")


            strSQL.Append(" ,ApplicantId	= @ApplicantId")
            strSQL.Append(" ,OwnerName = @OwnerName")
            ' The order in which parameters were added does not matter. A SortedList keeps its
            ' entries sorted by key, and each value reaches its placeholder by name, so the SET
            ' list may name columns in any order, as it does here for OwnerParentName.
            strSQL.Append(" ,OwnerParentName = @OwnerParentName")
            strSQL.Append(" ,OwnerAddress = @OwnerAddress")
            strSQL.Append(" ,Owner_ContactNo = @Owner_ContactNo")
            strSQL.Append(" ,Owner_EmailId = @Owner_EmailId")
            strSQL.Append(" ,Self_Selluse = @Self_Selluse")
            strSQL.Append(" ,DeveloperName = @DeveloperName")
            strSQL.Append(" ,DeveloperAddress = @DeveloperAddress")
            strSQL.Append(" ,Developer_ContactNo = @Developer_ContactNo")
            strSQL.Append(" ,Developer_EmailId = @Developer_EmailId")
            strSQL.Append(" ,Developer_LicenceNo	= @Developer_LicenceNo")
            strSQL.Append(" ,CaseType = @CaseType")
            strSQL.Append(" ,Category = @Category")
            strSQL.Append(" ,ProjectType	= @ProjectType")
            strSQL.Append(" ,ApplicationType	= @ApplicationType")
            strSQL.Append(" ,ProposalDate = @ProposalDate")
            strSQL.Append(" ,OwnerPincode = @OwnerPincode")
            strSQL.Append(" ,NoofSubmission = @NoofSubmission")
            strSQL.Append(" ,ApprovedOn = @ApprovedOn")
            strSQL.Append(" ,DependentName = @DependentName")
            strSQL.Append(" ,SpecialProjectType = @SpecialProjectType")
            strSQL.Append(" ,ApprovedByID = @ApprovedByID")
            ' The column and its parameter have different names here: ApprByName takes
            ' @PersonName, which holds the name looked up above.
            strSQL.Append(" ,ApprByName	= @PersonName")
            strSQL.Append(" ,DeveloperID	= @DeveloperID")
            strSQL.Append(" ,Address1 = @Address1")
            strSQL.Append(" ,Address2 = @Address2")
            strSQL.Append(" ,City = @City")
            strSQL.Append(" ,LandlineNumber	= @LandlineNumber")
            strSQL.Append(" ,LocationID = @LocationID")
            strSQL.Append(" ,DwgSrcId = @DwgSrcId")
            strSQL.Append(" ,ThreadId = @ThreadId")
            strSQL.Append(" ,ConsultantID = @ConsultantID")
            strSQL.Append(" ,InitiatorType = @InitiatorType")
            strSQL.Append(" ,ProjectRiskLavel = @ProjectRiskLavel")
            strSQL.Append(" ,OwnerAadhar	= @OwnerAadhar")
            strSQL.Append(" ,Ref_File_No	= @Ref_File_No")
            strSQL.Append(" ,CertifyingOrgID	= @CertifyingOrgID")
            strSQL.Append(" ,ProjofFlowVer = @ProjofFlowVer")
            strSQL.Append(" ,ConsultantType = @ConsultantType")
            strSQL.Append(" ,DCRVersion = @DCRVersion")
            strSQL.Append(" ,ProjectID = @ProjectID")
            strSQL.Append(" ,ProjectSource = @ProjectSource")
            strSQL.Append(" ,ProjectNature = @ProjectNature")
            strSQL.Append(" ,UniqueProjNum = @UniqueProjNum")
            strSQL.Append(" ,DevelopmentArea	= @DevelopmentArea")
            strSQL.Append(" ,SubDevelopmentArea = @SubDevelopmentArea")
            strSQL.Append(" ,AreaSubZone	= @AreaSubZone")
            strSQL.Append(" ,PlanScrutinyType = @PlanScrutinyType")
            strSQL.Append(" ,CaseTrack = @CaseTrack")
            strSQL.Append(" ,CaseDept = @CaseDept")
            ' This is the last SET entry and must not end with a comma, because the WHERE clause
            ' is appended directly after it.
            strSQL.Append(" ,OrgID = @OrgID")

            ' ProposalId alone selects the row. If no row matches, the statement changes nothing
            ' and raises no error here.
            strSQL.Append(" WHERE ProposalId = @ProposalId")

            ' Runs the statement on the "TCDataSource" connection with the keyed parameters. The
            ' function declares no return type and never assigns a result, so callers receive
            ' Nothing whether or not a row was changed.
            UpdateData(strSQL.ToString, "TCDataSource", sqlparam)
        Catch Ex As Exception
            ' A failure is logged and then passed back to the caller, so a failed save never goes
            ' unnoticed by the code that called Update.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Ex)
            Throw Ex
        Finally
            ' Runs on success and on failure alike, and only drops the two local references.
            strSQL = Nothing
            sqlparam = Nothing
        End Try
    End Function
#End Region

End Class
