' Holds one project record from the B_ProjectDetails table as a partial class: private fields hold
' the values, and public properties read and write them. Clear puts the descriptive, owner,
' developer and address fields back to empty strings or fixed defaults. It leaves identifiers such
' as ProposalId, DocId, FileNo and ApplicantId as they are. GetProposalID runs its own
' parameterised query on B_ProjectDetails and does not read or change any field of the object. The
' query finds a row by owner contact number and file number and returns three ids joined by '#'.
Imports System.Collections
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Imports System.Text
Imports System.Data
Imports RALNETEC.DataAccess
Imports System.Data.OracleClient
Partial Public Class B_ProjectDetails

    ''' <summary>
    ''' Clear does not reset this, so the object keeps its proposal identity after a Clear.
    ''' GetProposalID reads the ProposalId column as the first '#'-separated part of its result, but
    ''' does not store it here.
    ''' </summary>
    Private miProposalId As Integer

    ''' <summary>
    ''' Clear leaves this as is. The DocID column supplies the second part of the string
    ''' GetProposalID returns.
    ''' </summary>
    Private miDocId As Integer

    ''' <summary>
    ''' Like every string field here, this holds Nothing until it is assigned. Clear sets it to an
    ''' empty string, not back to Nothing, so code that runs after Clear can call string methods on
    ''' it without a null check.
    ''' </summary>
    Private msTitle As String

    Private msFormNo As String

    Private msTempNo As String

    ''' <summary>
    ''' Clear resets TempNo and PreviouseFileNo but not this one. GetProposalID takes its own FileNo
    ''' argument, which hides this property inside that function, and matches the argument against
    ''' both the Tempno and FileNo columns.
    ''' </summary>
    Private msFileNo As String

    Private msPreviouseFileNo As String

    Private msFolderPath As String


    ''' <summary>
    ''' Clear sets this to 0, the same value an Integer field has before it is first assigned.
    ''' </summary>
    Private miRevisionNo As Integer

    Private miNoofSubmissionAllowed As Integer

    Private miParentProposalId As Integer

    Private miCreatedOfficeId As Integer

    ''' <summary>
    ''' Not reset by Clear. GetProposalID returns the ApplicantID column as the third part of its
    ''' result.
    ''' </summary>
    Private miApplicantId As Integer

    Private msOwnerName As String

    Private msOwnerParentName As String

    Private msOwnerAddress As String

    ''' <summary>
    ''' GetProposalID compares its MobileNo argument with the Owner_ContactNo column. A record is
    ''' found by that method only when the stored contact number matches the argument exactly.
    ''' </summary>
    Private msOwner_ContactNo As String

    Private msOwner_EmailId As String

    ''' <summary>
    ''' Declared as Int16 rather than Integer, so values outside -32768 to 32767 cannot be assigned.
    ''' Clear does not touch it.
    ''' </summary>
    Private miSelf_Selluse As Int16

    Private msDeveloperName As String

    Private msDeveloperAddress As String

    Private msDeveloper_ContactNo As String

    Private msDeveloper_EmailId As String

    Private msDeveloper_LicenceNo As String

    Private miCaseType As Integer

    Private miCategory As Integer

    Private miProjectType As Integer

    Private miApplicationType As Integer

    ''' <summary>
    ''' As a DateTime value type this holds DateTime.MinValue until assigned. After Clear it holds
    ''' the fixed year-1900 value built in Clear, so code that checks for an unset date must test
    ''' for the value the object was actually given.
    ''' </summary>
    Private mdtProposalDate As DateTime

    ''' <summary>
    ''' Typed as the enGetByID enumeration. Clear leaves it unchanged, so a value chosen before
    ''' Clear survives it.
    ''' </summary>
    Private miGetById As enGetByID


    Private msOwnerPincode As String

    Private msCaseDept As String


    Private mdtApprovedOn As DateTime

    Private miNoofSubmission As Integer

    Private msCaseTrack As String

    Private msDependentName As String

    Private miSpecialProjectType As Integer

    Private miApprovedByID As Integer


    Private miDeveloperID As Integer

    Private msAddress1 As String

    Private msAddress2 As String

    Private msCity As String

    Private msLandlineNumber As String

    Private miLocationID As Integer

    Private miDwgSrcId As Integer

    Private miOrgID As Integer

    Private miThreadId As Integer

    Private miConsultantID As Integer
    ''' <summary>
    ''' Uses the PersonType enumeration from HRMS.Person. Clear does not reset it.
    ''' </summary>
    Private miInitiatorType As HRMS.Person.PersonType
    ''' <summary>
    ''' Exposed only through the read-only ApprByName property. Outside callers cannot set it, so
    ''' only code inside the class can give it a value.
    ''' </summary>
    Private msApprByName As String

    Private menProjectRiskLavel As clsEnums.ProjectRiskLavel

    Private msOwnerAadhar As String

    Private msRef_File_No As String
    Private miCertifyingOrgID As Integer
    ''' <summary>
    ''' Clear sets this to 1 rather than 0. A cleared object therefore reports 1 here, while a new
    ''' object that was never cleared reports 0.
    ''' </summary>
    Private miProjofFlowVer As Integer

    Private miConsultantType As Int16

    Private msDCRVersion As String

    Private miProjectID As Integer
    ''' <summary>
    ''' Clear sets this to the NA member of enProjectNature. Before that it holds whichever member
    ''' has the underlying value 0.
    ''' </summary>
    Private menProjectNature As clsEnums.enProjectNature
    ''' <summary>
    ''' Holds an enProjectSource value despite the mi prefix. Clear sets it to From_AutoDCR.
    ''' </summary>
    Private miProjectSource As clsEnums.enProjectSource

    Private msUniqueProjNum As String

    Private msDevelopmentArea As String
    Private msSubDevelopmentArea As String
    Private miAreaSubZone As Integer
    ''' <summary>
    ''' Clear does not reset this enumeration field, nor AreaSubZone or DevelopmentArea, although it
    ''' does reset SubDevelopmentArea.
    ''' </summary>
    Private menPlanScrutinyType As clsEnums.enPlanScrutinyType


    ''' <summary>
    ''' Reads and writes miGetById with no checks, so any enGetByID value, or any integer cast to
    ''' that enumeration, is accepted.
    ''' </summary>
    Public Property GetById() As enGetByID
        Get
            Return miGetById
        End Get
        Set(ByVal Value As enGetByID)
            miGetById = Value
        End Set
    End Property


    ''' <summary>
    ''' Plain pass-through to miProposalId. Setting it does not load or check a matching row;
    ''' GetProposalID is the only database access shown here, and it ignores this value.
    ''' </summary>
    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property


    Public Property DocId() As Integer
        Get
            Return miDocId
        End Get
        Set(ByVal Value As Integer)
            miDocId = Value
        End Set
    End Property


    Public Property Title() As String
        Get
            Return msTitle
        End Get
        Set(ByVal Value As String)
            msTitle = Value
        End Set
    End Property


    Public Property FormNo() As String
        Get
            Return msFormNo
        End Get
        Set(ByVal Value As String)
            msFormNo = Value
        End Set
    End Property
    Public Property TempNo() As String
        Get
            Return msTempNo
        End Get
        Set(ByVal Value As String)
            msTempNo = Value
        End Set
    End Property

    Public Property FileNo() As String
        Get
            Return msFileNo
        End Get
        Set(ByVal Value As String)
            msFileNo = Value
        End Set
    End Property

    Public Property PreviouseFileNo() As String
        Get
            Return msPreviouseFileNo
        End Get
        Set(ByVal Value As String)
            msPreviouseFileNo = Value
        End Set
    End Property

    Public Property FolderPath() As String
        Get
            Return msFolderPath
        End Get
        Set(ByVal Value As String)
            msFolderPath = Value
        End Set
    End Property

    ''' <summary>
    ''' RevisionNo Property
    ''' </summary>
    Public Property RevisionNo() As Integer
        Get
            Return miRevisionNo
        End Get
        Set(ByVal Value As Integer)
            miRevisionNo = Value
        End Set
    End Property


    ''' <summary>
    ''' NoofSubmissionAllowed Property
    ''' </summary>
    Public Property NoofSubmissionAllowed() As Integer
        Get
            Return miNoofSubmissionAllowed
        End Get
        Set(ByVal Value As Integer)
            miNoofSubmissionAllowed = Value
        End Set
    End Property


    ''' <summary>
    ''' ParentProposalId Property
    ''' </summary>
    Public Property ParentProposalId() As Integer
        Get
            Return miParentProposalId
        End Get
        Set(ByVal Value As Integer)
            miParentProposalId = Value
        End Set
    End Property


    ''' <summary>
    ''' CreatedOfficeId Property
    ''' </summary>
    Public Property CreatedOfficeId() As Integer
        Get
            Return miCreatedOfficeId
        End Get
        Set(ByVal Value As Integer)
            miCreatedOfficeId = Value
        End Set
    End Property


    ''' <summary>
    ''' ApplicantId Property
    ''' </summary>
    Public Property ApplicantId() As Integer
        Get
            Return miApplicantId
        End Get
        Set(ByVal Value As Integer)
            miApplicantId = Value
        End Set
    End Property


    ''' <summary>
    ''' OwnerName Property
    ''' </summary>
    Public Property OwnerName() As String
        Get
            Return msOwnerName
        End Get
        Set(ByVal Value As String)
            msOwnerName = Value
        End Set
    End Property


    ''' <summary>
    ''' OwnerParentName Property
    ''' </summary>
    Public Property OwnerParentName() As String
        Get
            Return msOwnerParentName
        End Get
        Set(ByVal Value As String)
            msOwnerParentName = Value
        End Set
    End Property


    ''' <summary>
    ''' OwnerAddress Property
    ''' </summary>
    Public Property OwnerAddress() As String
        Get
            Return msOwnerAddress
        End Get
        Set(ByVal Value As String)
            msOwnerAddress = Value
        End Set
    End Property


    ''' <summary>
    ''' Owner_ContactNo Property
    ''' </summary>
    Public Property Owner_ContactNo() As String
        Get
            Return msOwner_ContactNo
        End Get
        Set(ByVal Value As String)
            msOwner_ContactNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Owner_EmailId Property
    ''' </summary>
    Public Property Owner_EmailId() As String
        Get
            Return msOwner_EmailId
        End Get
        Set(ByVal Value As String)
            msOwner_EmailId = Value
        End Set
    End Property

    Public Property Self_Selluse() As Int16
        Get
            Return miSelf_Selluse
        End Get
        Set(ByVal Value As Int16)
            miSelf_Selluse = Value
        End Set
    End Property


    ''' <summary>
    ''' DeveloperName Property
    ''' </summary>
    Public Property DeveloperName() As String
        Get
            Return msDeveloperName
        End Get
        Set(ByVal Value As String)
            msDeveloperName = Value
        End Set
    End Property


    ''' <summary>
    ''' DeveloperAddress Property
    ''' </summary>
    Public Property DeveloperAddress() As String
        Get
            Return msDeveloperAddress
        End Get
        Set(ByVal Value As String)
            msDeveloperAddress = Value
        End Set
    End Property


    ''' <summary>
    ''' Developer_ContactNo Property
    ''' </summary>
    Public Property Developer_ContactNo() As String
        Get
            Return msDeveloper_ContactNo
        End Get
        Set(ByVal Value As String)
            msDeveloper_ContactNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Developer_EmailId Property
    ''' </summary>
    Public Property Developer_EmailId() As String
        Get
            Return msDeveloper_EmailId
        End Get
        Set(ByVal Value As String)
            msDeveloper_EmailId = Value
        End Set
    End Property


    ''' <summary>
    ''' Developer_LicenceNo Property
    ''' </summary>
    Public Property Developer_LicenceNo() As String
        Get
            Return msDeveloper_LicenceNo
        End Get
        Set(ByVal Value As String)
            msDeveloper_LicenceNo = Value
        End Set
    End Property


    ''' <summary>
    ''' CaseType Property
    ''' </summary>
    Public Property CaseType() As Integer
        Get
            Return miCaseType
        End Get
        Set(ByVal Value As Integer)
            miCaseType = Value
        End Set
    End Property

    Public Property Category() As Integer
        Get
            Return miCategory
        End Get
        Set(ByVal Value As Integer)
            miCategory = Value
        End Set
    End Property

    ''' <summary>
    ''' ProjectType Property
    ''' </summary>
    Public Property ProjectType() As Integer
        Get
            Return miProjectType
        End Get
        Set(ByVal Value As Integer)
            miProjectType = Value
        End Set
    End Property


    ''' <summary>
    ''' ApplicationType Property
    ''' </summary>
    Public Property ApplicationType() As Integer
        Get
            Return miApplicationType
        End Get
        Set(ByVal Value As Integer)
            miApplicationType = Value
        End Set
    End Property


    ''' <summary>
    ''' ProposalDate Property
    ''' </summary>
    Public Property ProposalDate() As DateTime
        Get
            Return mdtProposalDate
        End Get
        Set(ByVal Value As DateTime)
            mdtProposalDate = Value
        End Set
    End Property

    ''' <summary>
    ''' OwnerPincode Property
    ''' </summary>
    Public Property OwnerPincode() As String
        Get
            Return msOwnerPincode
        End Get
        Set(ByVal Value As String)
            msOwnerPincode = Value
        End Set
    End Property


    ''' <summary>
    ''' CaseDept Property
    ''' </summary>
    Public Property CaseDept() As String
        Get
            Return msCaseDept
        End Get
        Set(ByVal Value As String)
            msCaseDept = Value
        End Set
    End Property

    ''' <summary>
    ''' ApprovedOn Property
    ''' </summary>
    Public Property ApprovedOn() As DateTime
        Get
            Return mdtApprovedOn
        End Get
        Set(ByVal Value As DateTime)
            mdtApprovedOn = Value
        End Set
    End Property


    ''' <summary>
    ''' NoofSubmission Property
    ''' </summary>
    Public Property NoofSubmission() As Integer
        Get
            Return miNoofSubmission
        End Get
        Set(ByVal Value As Integer)
            miNoofSubmission = Value
        End Set
    End Property


    ''' <summary>
    ''' CaseTrack Property
    ''' </summary>
    Public Property CaseTrack() As String
        Get
            Return msCaseTrack
        End Get
        Set(ByVal Value As String)
            msCaseTrack = Value
        End Set
    End Property


    ''' <summary>
    ''' DependentName Property
    ''' </summary>
    Public Property DependentName() As String
        Get
            Return msDependentName
        End Get
        Set(ByVal Value As String)
            msDependentName = Value
        End Set
    End Property


    ''' <summary>
    ''' SpecialProjectType Property
    ''' </summary>
    Public Property SpecialProjectType() As Integer
        Get
            Return miSpecialProjectType
        End Get
        Set(ByVal Value As Integer)
            miSpecialProjectType = Value
        End Set
    End Property


    ''' <summary>
    ''' ApprovedByID Property
    ''' </summary>
    Public Property ApprovedByID() As Integer
        Get
            Return miApprovedByID
        End Get
        Set(ByVal Value As Integer)
            miApprovedByID = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter, so callers cannot assign this. It reflects whatever miApprByName holds,
    ''' which stays Nothing unless code inside the class assigns the field.
    ''' </summary>
    Public ReadOnly Property ApprByName() As String
        Get
            Return msApprByName
        End Get
    End Property

    Public Property DeveloperID() As Integer
        Get
            Return miDeveloperID
        End Get
        Set(ByVal Value As Integer)
            miDeveloperID = Value
        End Set
    End Property


    ''' <summary>
    ''' Address1 Property
    ''' </summary>
    Public Property Address1() As String
        Get
            Return msAddress1
        End Get
        Set(ByVal Value As String)
            msAddress1 = Value
        End Set
    End Property


    ''' <summary>
    ''' Address2 Property
    ''' </summary>
    Public Property Address2() As String
        Get
            Return msAddress2
        End Get
        Set(ByVal Value As String)
            msAddress2 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            Return msCity
        End Get
        Set(ByVal Value As String)
            msCity = Value
        End Set
    End Property


    Public Property LandlineNumber() As String
        Get
            Return msLandlineNumber
        End Get
        Set(ByVal Value As String)
            msLandlineNumber = Value
        End Set
    End Property

    Public Property LocationID() As Integer
        Get
            Return miLocationID
        End Get
        Set(ByVal Value As Integer)
            miLocationID = Value
        End Set
    End Property


    ''' <summary>
    ''' DwgSrcId  Property
    ''' </summary>
    Public Property DwgSrcId() As Integer
        Get
            Return miDwgSrcId
        End Get
        Set(ByVal Value As Integer)
            miDwgSrcId = Value
        End Set
    End Property

    ''' <summary>
    ''' OrgID  Property
    ''' </summary>
    Public Property OrgID() As Integer
        Get
            Return miOrgID
        End Get
        Set(ByVal Value As Integer)
            miOrgID = Value
        End Set
    End Property

    Public Property ThreadId() As Integer
        Get
            Return miThreadId
        End Get
        Set(ByVal Value As Integer)
            miThreadId = Value
        End Set
    End Property

    ''' <summary>
    ''' ConsultantID  Property
    ''' </summary>
    Public Property ConsultantID() As Integer
        Get
            Return miConsultantID
        End Get
        Set(ByVal Value As Integer)
            miConsultantID = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes through Me, which has the same effect as the unqualified field access used
    ''' by the other properties.
    ''' </summary>
    Public Property InitiatorType() As HRMS.Person.PersonType
        Get
            Return Me.miInitiatorType
        End Get
        Set(ByVal value As HRMS.Person.PersonType)
            Me.miInitiatorType = value
        End Set
    End Property

    Public Property ProjectRiskLavel() As clsEnums.ProjectRiskLavel
        Get
            Return menProjectRiskLavel
        End Get
        Set(ByVal value As clsEnums.ProjectRiskLavel)
            menProjectRiskLavel = value
        End Set
    End Property

    Public Property OwnerAadhar() As String
        Get
            Return Me.msOwnerAadhar
        End Get
        Set(ByVal value As String)
            Me.msOwnerAadhar = value
        End Set
    End Property

    Public Property Ref_File_No() As String
        Get
            Return Me.msRef_File_No
        End Get
        Set(ByVal value As String)
            Me.msRef_File_No = value
        End Set
    End Property


    ''' <summary>
    ''' CertifyingOrgID Property
    ''' </summary>
    Public Property CertifyingOrgID() As Integer
        Get
            Return miCertifyingOrgID
        End Get
        Set(ByVal Value As Integer)
            miCertifyingOrgID = Value
        End Set
    End Property


    Public Property ProjofFlowVer() As Integer
        Get
            Return miProjofFlowVer
        End Get
        Set(ByVal Value As Integer)
            miProjofFlowVer = Value
        End Set
    End Property
    Public Property ConsultantType() As Int16
        Get
            Return miConsultantType
        End Get
        Set(ByVal Value As Int16)
            miConsultantType = Value
        End Set
    End Property

    Public Property DCRVersion() As String
        Get
            Return msDCRVersion
        End Get
        Set(ByVal Value As String)
            msDCRVersion = Value
        End Set
    End Property

    Public Property ProjectID() As Integer
        Get
            Return miProjectID
        End Get
        Set(ByVal Value As Integer)
            miProjectID = Value
        End Set
    End Property
    Public Property ProjectNature() As clsEnums.enProjectNature
        Get
            Return menProjectNature
        End Get
        Set(ByVal Value As clsEnums.enProjectNature)
            menProjectNature = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the miProjectSource field. Its enProjectSource type matches the property even though
    ''' the prefix suggests an Integer.
    ''' </summary>
    Public Property ProjectSource() As clsEnums.enProjectSource
        Get
            Return miProjectSource
        End Get
        Set(ByVal Value As clsEnums.enProjectSource)
            miProjectSource = Value
        End Set
    End Property
    Public Property UniqueProjNum() As String
        Get
            Return msUniqueProjNum
        End Get
        Set(ByVal Value As String)
            msUniqueProjNum = Value
        End Set
    End Property

    Public Property DevelopmentArea() As String
        Get
            Return msDevelopmentArea
        End Get
        Set(ByVal Value As String)
            msDevelopmentArea = Value
        End Set
    End Property
    Public Property SubDevelopmentArea() As String
        Get
            Return msSubDevelopmentArea
        End Get
        Set(ByVal Value As String)
            msSubDevelopmentArea = Value
        End Set
    End Property
    Public Property AreaSubZone() As Integer
        Get
            Return miAreaSubZone
        End Get
        Set(ByVal Value As Integer)
            miAreaSubZone = Value
        End Set
    End Property
    Public Property PlanScrutinyType() As clsEnums.enPlanScrutinyType
        Get
            Return menPlanScrutinyType
        End Get
        Set(ByVal Value As clsEnums.enPlanScrutinyType)
            menPlanScrutinyType = Value
        End Set
    End Property
    ''' <summary>
    ''' Resets the text fields to empty strings and a few numeric and enumeration fields to fixed
    ''' defaults. It leaves every id, FileNo, City, LandlineNumber, Category, ProjectType,
    ''' ApplicationType and several other fields unchanged. Call it before reusing an object for a
    ''' new entry, and assign the ids separately.
    ''' </summary>
    Public Sub Clear()


        Title = ""
        FormNo = ""
        TempNo = ""
        PreviouseFileNo = ""
        FolderPath = ""
        ' Only RevisionNo and CaseType among the integer counters are set back to 0 here.
        ' NoofSubmission and NoofSubmissionAllowed keep their old values.
        RevisionNo = 0
        OwnerName = ""
        OwnerAddress = ""
        Owner_ContactNo = ""
        Owner_EmailId = ""
        OwnerPincode = ""
        OwnerAadhar = ""
        OwnerParentName = ""
        DeveloperName = ""
        Developer_ContactNo = ""
        Developer_EmailId = ""
        Developer_LicenceNo = ""
        DeveloperAddress = ""
        CaseType = 0
        Address1 = ""
        Address2 = ""
        ' Sets the default of 1 described at the miProjofFlowVer field, rather than 0.
        ProjofFlowVer = 1
        DCRVersion = ""
        SubDevelopmentArea = ""
        UniqueProjNum = ""
        DCRVersion = ""
        ' Sets From_AutoDCR and NA as the starting source and nature for a cleared record.
        ProjectSource = clsEnums.enProjectSource.From_AutoDCR
        ProjectNature = clsEnums.enProjectNature.NA
        ThreadId = 0
        ' Both dates get the same fixed year-1900 value through New DateTime. Comparing either
        ' date with that value tells whether it was set after Clear.
        ProposalDate = New DateTime(1900, 1, 1)
        ApprovedOn = New DateTime(1900, 1, 1)
    End Sub


    ''' <summary>
    ''' Looks up one project row by owner contact number and file number. It returns
    ''' "ProposalId#DocID#ApplicantID" as a string, or "0" when no row matches. For example,
    ''' ProposalId 125, DocID 4 and ApplicantID 9 give "125#4#9", which the caller must split on '#'
    ''' to use.
    ''' </summary>
    Public Function GetProposalID(ByVal MobileNo As String, ByVal FileNo As String) As String
        ' Left unassigned until GetData returns. If GetData throws, it stays Nothing, which the
        ' Finally block allows for.
        Dim dsTemp As DataSet
        Dim strSQL As New System.Text.StringBuilder
        Dim RetProposalID As String
        ' Maps each parameter name to its DBParameter for GetData. SortedList.Add throws if the
        ' same key is added twice, so each name must appear only once.
        Dim htIn As New SortedList


        Try

            ' Both values go in as bound parameters rather than being written into the SQL text,
            ' so quotes or other characters in the inputs do not change the query.
            htIn.Add("@MobileNo", New DBParameter("@MobileNo", DbType.String, MobileNo))
            htIn.Add("@FileNo", New DBParameter("@FileNo", DbType.String, FileNo))
            ' CONVERT(varchar(11)) gives each id up to eleven characters, enough for any int value,
            ' sign included.
            strSQL.Append("SELECT CONVERT(varchar(11),ProposalId)+'#'+CONVERT(varchar(11),DocID)+'#'+CONVERT(varchar(11),ApplicantID)")
            ' The same @FileNo value is tested against both Tempno and FileNo, so a record can be
            ' found by either number. Both tests sit under the one Owner_ContactNo condition.
            strSQL.Append("  FROM B_ProjectDetails WHERE Owner_ContactNo=@MobileNo AND (Tempno=@FileNo OR FileNo=@FileNo)")
            ' Sends the SQL and the parameter list to GetData from the imported
            ' clsDataAccessFunctions module. Only the first table of the returned DataSet is read.
            dsTemp = GetData(strSQL.ToString(), "", Nothing, "DataSource", htIn)
            ' If several rows match, only the first is used. The SQL has no ORDER BY, so which row
            ' comes first is up to the database.
            If dsTemp.Tables(0).Rows.Count > 0 Then
                ' Reads the single concatenated column. If any of the three id columns is NULL,
                ' the + concatenation usually yields NULL, and Convert.ToString of a DBNull gives
                ' an empty string rather than "0".
                RetProposalID = Convert.ToString(dsTemp.Tables(0).Rows(0)(0))
            Else
                ' "0" marks no match. It has no '#', so a caller that splits the result gets one
                ' part and should test for "0" first.
                RetProposalID = "0"
            End If
            Return RetProposalID
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProjectDetails", "GetDetailById", ex.Message)
        Finally
            ' Disposes the DataSet on success and failure alike. The IsNot Nothing test covers the
            ' case where GetData threw before dsTemp was assigned.
            If dsTemp IsNot Nothing Then dsTemp.Dispose()
            dsTemp = Nothing
            strSQL = Nothing
            htIn = Nothing
        End Try
    End Function


End Class
