Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
''' <summary>
''' Maps one row of the B_FirmDetails table onto private fields and exposes each as a property, with
''' methods that insert, update, load and search those rows through the imported data-access
''' helpers. Save writes the fields as a new row and keeps what AddData returns in FirmId, and the
''' full Update then rewrites that row by FirmId, so FirmId must be set, by Save or a loader, before
''' Update is called. GetFirmDetailById and GetFirmDetailByPersonId fill the fields through
''' Ini_Process from the first matching row, while GetAllFirmDetail and GetFirmDetailByDeveloperId
''' return DataTables and leave the fields untouched. The Check methods run lookup queries and
''' return True when a matching row already exists. Every statement is built as SQL text, with
''' single quotes doubled in free-text search values and number lists passed through ToIntegerList.
''' </summary>
Public Class B_FirmDetails

#Region "Declarations"
    ''' <summary>
    ''' Key used by both Update overloads' Where clause; it is set by Save from AddData's result or
    ''' by Ini_Process when a row is loaded.
    ''' </summary>
    Dim miFirmId As Integer
    Dim msFirmName As String
    Dim menFirmType As clsEnums.enFirmType
    Dim msAddress As String
    Dim miPinCode As Integer
    Dim msMobileNo As String
    Dim msContactNo As String
    Dim msEmailId As String
    Dim msPANCardNo As String
    Dim msRegistrationNo As String
    Dim msLicenseNo As String
    Dim msTrustNo As String
    Dim msCertificateNo As String
    Dim mdtCertificateDate As Date
    Dim msTempNo As String
    Dim miNoOfMember As Integer
    Dim msAccountNo As String
    Dim msBankName As String
    Dim msBranchName As String
    Dim miFirmStatus As Short
    Dim mdtCreatedOn As Date
    Dim mdtModifiedOn As Date
    Dim msAAdhaarCardNo As String
    Dim mdtValidUpTo As Date
    Dim miQualification As Integer
    Dim miTotalExperience As Integer
    Dim miPersonId As Integer
    Dim msFPath As String
    ''' <summary>
    ''' Defaults to ByAdmin, and Save writes this value, so a new firm is stored as ByAdmin unless
    ''' EntrySource is set first.
    ''' </summary>
    Dim menEntrySource As clsEnums.enEntrySource = clsEnums.enEntrySource.ByAdmin
    Dim miOrgID As Integer
#End Region

#Region "Properties"
    ''' <summary>
    ''' Chooses how GetAllFirmDetail matches the certificate text: Part finds it anywhere inside
    ''' CertificateNo or TempNo, Full needs an exact match on one of them.
    ''' </summary>
    Public Enum CertificateString As Integer
        Part
        Full
    End Enum
    ''' <summary>
    ''' Tells CheckForUnique whether the value belongs to a new record (any match is a clash) or to
    ''' one being edited (its own single row is allowed).
    ''' </summary>
    Public Enum enConditionType As Integer
        CheckNew = 0
        CheckExsisting = 1
    End Enum
    Public Property FirmId() As Integer
        Get
            Return miFirmId
        End Get
        Set(value As Integer)
            miFirmId = value
        End Set
    End Property
    Public Property FirmName() As String
        Get
            Return msFirmName
        End Get
        Set(value As String)
            msFirmName = value
        End Set
    End Property
    Public Property FirmType() As clsEnums.enFirmType
        Get
            Return menFirmType
        End Get
        Set(value As clsEnums.enFirmType)
            menFirmType = value
        End Set
    End Property
    Public Property EntrySource() As clsEnums.enEntrySource
        Get
            Return menEntrySource
        End Get
        Set(value As clsEnums.enEntrySource)
            menEntrySource = value
        End Set
    End Property
    Public Property Address() As String
        Get
            Return msAddress
        End Get
        Set(value As String)
            msAddress = value
        End Set
    End Property
    Public Property PinCode() As Integer
        Get
            Return miPinCode
        End Get
        Set(value As Integer)
            miPinCode = value
        End Set
    End Property
    Public Property MobileNo() As String
        Get
            Return msMobileNo
        End Get
        Set(value As String)
            msMobileNo = value
        End Set
    End Property
    Public Property ContactNo() As String
        Get
            Return msContactNo
        End Get
        Set(value As String)
            msContactNo = value
        End Set
    End Property
    Public Property EmailId() As String
        Get
            Return msEmailId
        End Get
        Set(value As String)
            msEmailId = value
        End Set
    End Property
    Public Property PANCardNo() As String
        Get
            Return msPANCardNo
        End Get
        Set(value As String)
            msPANCardNo = value
        End Set
    End Property
    Public Property RegistrationNo() As String
        Get
            Return msRegistrationNo
        End Get
        Set(value As String)
            msRegistrationNo = value
        End Set
    End Property
    Public Property LicenseNo() As String
        Get
            Return msLicenseNo
        End Get
        Set(value As String)
            msLicenseNo = value
        End Set
    End Property
    Public Property TrustNo() As String
        Get
            Return msTrustNo
        End Get
        Set(value As String)
            msTrustNo = value
        End Set
    End Property
    Public Property CertificateNo() As String
        Get
            Return msCertificateNo
        End Get
        Set(value As String)
            msCertificateNo = value
        End Set
    End Property
    Public Property CertificateDate() As Date
        Get
            Return mdtCertificateDate
        End Get
        Set(value As Date)
            mdtCertificateDate = value
        End Set
    End Property
    Public Property TempNo() As String
        Get
            Return msTempNo
        End Get
        Set(value As String)
            msTempNo = value
        End Set
    End Property

    Public Property NoOfMember() As Integer
        Get
            Return miNoOfMember
        End Get
        Set(value As Integer)
            miNoOfMember = value
        End Set
    End Property
    Public Property AccountNo() As String
        Get
            Return msAccountNo
        End Get
        Set(value As String)
            msAccountNo = value
        End Set
    End Property
    Public Property BankName() As String
        Get
            Return msBankName
        End Get
        Set(value As String)
            msBankName = value
        End Set
    End Property
    Public Property BranchName() As String
        Get
            Return msBranchName
        End Get
        Set(value As String)
            msBranchName = value
        End Set
    End Property
    Public Property FirmStatus() As Short
        Get
            Return miFirmStatus
        End Get
        Set(value As Short)
            miFirmStatus = value
        End Set
    End Property
    Public Property CreatedOn() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(value As Date)
            mdtCreatedOn = value
        End Set
    End Property
    Public Property ModifiedOn() As Date
        Get
            Return mdtModifiedOn
        End Get
        Set(value As Date)
            mdtModifiedOn = value
        End Set
    End Property
    Public Property AAdhaarCardNo() As String
        Get
            Return msAAdhaarCardNo
        End Get
        Set(value As String)
            msAAdhaarCardNo = value
        End Set
    End Property
    Public Property ValidUpTo() As Date
        Get
            Return mdtValidUpTo
        End Get
        Set(value As Date)
            mdtValidUpTo = value
        End Set
    End Property
    Public Property Qualification() As Integer
        Get
            Return miQualification
        End Get
        Set(value As Integer)
            miQualification = value
        End Set
    End Property
    Public Property TotalExperience() As Integer
        Get
            Return miTotalExperience
        End Get
        Set(value As Integer)
            miTotalExperience = value
        End Set
    End Property
    Public Property PersonId() As Integer
        Get
            Return miPersonId
        End Get
        Set(value As Integer)
            miPersonId = value
        End Set
    End Property
    Public Property FPath() As String
        Get
            Return msFPath
        End Get
        Set(value As String)
            msFPath = value
        End Set
    End Property
    Public Property OrgID() As Integer
        Get
            Return miOrgID
        End Get
        Set(value As Integer)
            miOrgID = value
        End Set
    End Property
#End Region

#Region "Save/Update"
    ''' <summary>
    ''' The insert does not name FirmId, and whatever AddData returns is kept as the new key so a
    ''' later Update targets this row.
    ''' </summary>
    Public Function Save()
        Dim strSQL As String
        Try

            ' CreatedOn is taken from Date.Now at insert time rather than from the CreatedOn
            ' property, while ModifiedOn, ValidUpTo and CertificateDate come from the fields as
            ' they stand; an unset Date field holds the Date type's default value.
            strSQL = "Insert Into B_FirmDetails " & _
                    "(FirmName, " & _
                    "FirmType, " & _
                    "Address, " & _
                    "PinCode, " & _
                    "MobileNo, " & _
                    "EmailId, " & _
                    "PANCardNo, " & _
                    "RegistrationNo, " & _
                    "LicenseNo, " & _
                    "TrustNo, " & _
                    "TempNo, " & _
                    "CertificateNo, " & _
                    "NoOfMember, " & _
                    "AccountNo, " & _
                    "BankName, " & _
                    "BranchName, " & _
                    "FirmStatus, " & _
                    "CreatedOn, " & _
                    "ModifiedOn, " & _
                    "AAdhaarCardNo, " & _
                    "ValidUpTo, " & _
                    "Qualification, " & _
                    "TotalExperience, " & _
                    "CertificateDate, " & _
                    "ContactNo, " & _
                    "PersonId, " & _
                    "FPath," & _
                    "EntrySource," & _
                    "OrgID) " & _
                    " Values (" & _
                    GetQuote(msFirmName, False) & "," & _
                    menFirmType & "," & _
                    GetQuote(msAddress, False) & "," & _
                    miPinCode & "," & _
                    GetQuote(msMobileNo, False) & "," & _
                    GetQuote(msEmailId, False) & "," & _
                    GetQuote(msPANCardNo, False) & "," & _
                    GetQuote(msRegistrationNo, False) & "," & _
                    GetQuote(msLicenseNo, False) & "," & _
                    GetQuote(msTrustNo, False) & "," & _
                    GetQuote(msTempNo, False) & "," & _
                    GetQuote(msCertificateNo, False) & "," & _
                    miNoOfMember & "," & _
                    GetQuote(msAccountNo, False) & "," & _
                    GetQuote(msBankName, False) & "," & _
                    GetQuote(msBranchName, False) & "," & _
                    miFirmStatus & "," & _
                    GetQuote(Date.Now, False) & "," & _
                    GetQuote(mdtModifiedOn, False) & "," & _
                    GetQuote(AAdhaarCardNo, False) & "," & _
                    GetQuote(mdtValidUpTo, False) & "," & _
                    miQualification & "," & _
                    miTotalExperience & "," & _
                    GetQuote(mdtCertificateDate, False) & "," & _
                    GetQuote(msContactNo, False) & "," & _
                    miPersonId & "," & _
                    GetQuote(msFPath, False) & "," & _
                    menEntrySource & "," & _
                    OrgID & _
                    ")"

            ' AddData is given the table name along with the statement; its return value replaces
            ' any FirmId set before the call.
            miFirmId = AddData(strSQL.ToString, "B_FirmDetails", "DataSource", Nothing)

        Catch ex As Exception
            ' The failure is logged first and then raised again through Err.Raise with the number,
            ' source and description of the caught error, so the caller still receives it.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Colony_Plots", "Save", ex.Message)
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try
    End Function
    ''' <summary>
    ''' Rewrites every stored column except CreatedOn, EntrySource and OrgID, so those three keep
    ''' their insert-time values whatever the properties now hold.
    ''' </summary>
    Public Function Update()

        Dim strSQL As String
        Try
            ' ModifiedOn is set to Date.Now here, ignoring the ModifiedOn property.
            strSQL = " Update B_FirmDetails Set" & _
              " FirmName= " & GetQuote(msFirmName, False) & "," & _
              " FirmType=" & CStr(menFirmType) & "" & _
              ", Address=" & GetQuote(msAddress, False) & _
              ", PinCode=" & miPinCode & _
              ", MobileNo=" & GetQuote(msMobileNo, False) & _
              ", EmailId=" & GetQuote(msEmailId, False) & _
              ", PANCardNo=" & GetQuote(msPANCardNo, False) & _
              ", RegistrationNo=" & GetQuote(msRegistrationNo, False) & _
              ", LicenseNo=" & GetQuote(msLicenseNo, False) & _
              ", TrustNo=" & GetQuote(msTrustNo, False) & _
              ", CertificateNo=" & GetQuote(msCertificateNo, False) & _
              ", TempNo=" & GetQuote(msTempNo, False) & _
              ", NoOfMember=" & miNoOfMember & _
              ", AccountNo=" & GetQuote(msAccountNo, False) & _
              ", BankName=" & GetQuote(msBankName, False) & _
              ", BranchName=" & GetQuote(msBranchName, False) & _
              ", FirmStatus=" & miFirmStatus & _
              ", AAdhaarCardNo=" & GetQuote(AAdhaarCardNo, False) & _
              ", ValidUpTo=" & GetQuote(mdtValidUpTo, False) & _
              ", Qualification=" & miQualification & _
              ", TotalExperience=" & miTotalExperience & _
              ", CertificateDate=" & GetQuote(mdtCertificateDate, False) & _
              ", ContactNo=" & GetQuote(msContactNo, False) & _
              ", PersonId=" & miPersonId & _
              ", FPath=" & GetQuote(msFPath, False) & _
              ", ModifiedOn=" & GetQuote(Date.Now, False)

            ' Only the row whose FirmId equals miFirmId is changed; with FirmId left at zero the
            ' statement matches only a row whose key is zero.
            strSQL += " Where FirmId=" & miFirmId

            UpdateData(strSQL.ToString, "DataSource", Nothing)
            ' Exit Function still runs the Finally block before leaving.
            Exit Function
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_FirmDetails", "Update", ex.Message)
            ' Throw ex rethrows the same exception object after logging, so callers see the
            ' failure.
            Throw ex
        Finally
            strSQL = Nothing
        End Try


    End Function
    ''' <summary>
    ''' The parameters share names with the fields and hide them, so this overload changes only the
    ''' stored ValidUpTo of the given firm and leaves this object's own ValidUpTo and FirmId as they
    ''' were.
    ''' </summary>
    Public Function Update(ByVal mdtValidUpTo As Date, miFirmId As Integer)

        Dim strSQL As String
        Try

            strSQL = " Update B_FirmDetails Set" & _
              " ValidUpTo=" & GetQuote(mdtValidUpTo, False)

            strSQL += " Where FirmId=" & miFirmId

            UpdateData(strSQL.ToString, "DataSource", Nothing)
            Exit Function
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_FirmDetails", "Update", ex.Message)
            Throw ex
        Finally
            strSQL = Nothing
        End Try


    End Function
#End Region

#Region "Select"
    ''' <summary>
    ''' Unlike the other queries, this one reads from the data source named by psDataSource, which
    ''' defaults to TCDataSource.
    ''' </summary>
    Public Function GetFirmDetailById(piFirmID As Integer, Optional psDataSource As String = "TCDataSource")
        Dim strSQL As String
        Dim dtrData As DataTable
        Try
            strSQL = "Select FirmId, FirmName, FirmType, Address, PinCode, MobileNo, EmailId, PANCardNo, RegistrationNo, LicenseNo, TrustNo, TempNo, CertificateNo, NoOfMember, AccountNo, BankName, BranchName, FirmStatus, CreatedOn, ModifiedOn, AAdhaarCardNo,ValidUpTo, Qualification,  TotalExperience, CertificateDate, ContactNo, PersonId, FPath, EntrySource,OrgID From B_FirmDetails Where FirmId=" & piFirmID

            ' Only the first table of the returned DataSet is read.
            dtrData = GetData(strSQL, "", Nothing, psDataSource, Nothing).Tables(0)
            ' With no matching row the fields keep whatever values they held before the call.
            If dtrData.Rows.Count() > 0 Then
                Ini_Process(dtrData.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_FirmDetails", "GetFirmDetailById", ex.Message)
            ' A bare Throw rethrows the caught exception after logging.
            Throw
        Finally
            strSQL = Nothing
            dtrData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Fills the fields from the first firm whose PersonId matches; the catch block logs without
    ''' rethrowing, so on a failed query the caller gets no exception and the fields keep their
    ''' earlier values.
    ''' </summary>
    Public Function GetFirmDetailByPersonId(piPersonID As Integer)
        Dim strSQL As String
        Dim dtrData As DataTable
        Try
            strSQL = "Select FirmId, FirmName, FirmType, Address, PinCode, MobileNo, EmailId, PANCardNo, RegistrationNo, LicenseNo, TrustNo, TempNo, CertificateNo, NoOfMember, AccountNo, BankName, BranchName, FirmStatus, CreatedOn, ModifiedOn, AAdhaarCardNo,ValidUpTo, Qualification,  TotalExperience, CertificateDate, ContactNo, PersonId,FPath,OrgID,EntrySource From B_FirmDetails Where PersonId=" & piPersonID
            dtrData = GetData(strSQL, "", Nothing, "DataSource", Nothing).Tables(0)
            If dtrData.Rows.Count() > 0 Then
                Ini_Process(dtrData.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_FirmDetails", "GetFirmDetailByPersonId", ex.Message)
        Finally
            strSQL = Nothing
            dtrData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every matching firm as a DataTable ordered by FirmName; each optional filter left at
    ''' its default adds nothing to the Where clause.
    ''' </summary>
    Public Function GetAllFirmDetail(Optional ByVal psFirmType As String = "", _
         Optional ByVal psFirmStatus As String = "", _
         Optional ByVal psCertificateNo As String = "", _
         Optional ByVal menCertificateNo As CertificateString = CertificateString.Part, _
         Optional ByVal pdtCreatedFromDate As Date = #1/1/1900#, _
         Optional ByVal pdtCreatedToDate As Date = #1/1/1900#, _
         Optional piOrgID As Integer = -1) As DataTable
        Dim strSQL As String
        Dim dtrData As DataTable
        Try
            ' The fixed 1=1 condition lets every later filter be appended with a leading And
            ' whether or not earlier filters were added.
            strSQL = "Select FirmId, FirmName, FirmType, Address, PinCode, MobileNo, EmailId, PANCardNo, RegistrationNo, LicenseNo, TrustNo, TempNo, CertificateNo, NoOfMember, AccountNo, BankName, BranchName, FirmStatus, CreatedOn, ModifiedOn, AAdhaarCardNo,ValidUpTo, Qualification,  TotalExperience, CertificateDate, ContactNo, PersonId, FPath ,EntrySource,OrgID From B_FirmDetails Where 1=1 "

            ' Any OrgID of zero or below, including the default -1, means all organisations.
            If piOrgID > 0 Then
                strSQL += " And OrgID = " & piOrgID
            End If

            ' The firm type and status arguments are comma-separated lists; for example "1, '2',3"
            ' becomes FirmType In (1,2,3) after ToIntegerList, which throws ArgumentException on
            ' any part that is not a whole number.
            If Trim(psFirmType) <> "" Then
                strSQL += " And FirmType In (" + ToIntegerList(psFirmType) + ")"
            End If
            If Trim(psFirmStatus) <> "" Then
                strSQL += " And FirmStatus In (" + ToIntegerList(psFirmStatus) + ")"
            End If
            ' Part mode wraps the search text in percent signs for a substring Like match; single
            ' quotes in it are doubled, so O'B is sent as O''B.
            If menCertificateNo = CertificateString.Part Then
                If Trim(psCertificateNo) <> "" Then
                    strSQL += " AND ( CertificateNo Like '%" + psCertificateNo.Trim.Replace("'", "''") + "%' OR  TEMPNO Like '%" + psCertificateNo.Trim.Replace("'", "''") + "%') "
                End If
            Else
                ' Full mode needs the trimmed text to equal CertificateNo or TempNo exactly.
                If Trim(psCertificateNo) <> "" Then
                    strSQL += " AND ( CertificateNo = '" + psCertificateNo.Trim.Replace("'", "''") + "' OR  TEMPNO = '" + psCertificateNo.Trim.Replace("'", "''") + "') "
                End If
            End If
            ' The date 1/1/1900 is the sentinel for no bound; each bound that is given is
            ' inclusive, so passing the same value for both keeps only rows created at exactly
            ' that moment.
            If pdtCreatedFromDate <> #1/1/1900# Then
                strSQL += " AND CreatedOn >= " + GetQuote(pdtCreatedFromDate, False)
            End If
            If pdtCreatedToDate <> #1/1/1900# Then
                strSQL += " AND CreatedOn <= " + GetQuote(pdtCreatedToDate, False)
            End If
            strSQL += " order by FirmName Asc "
            dtrData = GetData(strSQL, "", Nothing, "DataSource", Nothing).Tables(0)
            ' The result is assigned to the function name before Finally clears the local
            ' variable, so the table is still returned.
            GetAllFirmDetail = dtrData
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_FirmDetails", "GetAllFirmDetail", ex.Message)
            Throw
        Finally
            strSQL = Nothing
            dtrData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns all firms linked to the developer through B_Firm_DeveloperMapping, ordered by
    ''' FirmName, without filling this object's fields.
    ''' </summary>
    Public Function GetFirmDetailByDeveloperId(piDeveloperID As Integer) As DataTable
        Dim strSQL As String
        Dim dtrData As DataTable
        Try
            ' FirmId and OrgID are prefixed with FD so those values are taken from the firm table
            ' in the join.
            strSQL = "Select FD.FirmId as FirmId, FirmName, FirmType, Address, PinCode, MobileNo, EmailId, PANCardNo, RegistrationNo, LicenseNo, TrustNo, TempNo, CertificateNo, NoOfMember, AccountNo, BankName, BranchName, FirmStatus, CreatedOn, ModifiedOn, AAdhaarCardNo,ValidUpTo, Qualification,  TotalExperience, CertificateDate, ContactNo, PersonId, FPath,EntrySource,FD.OrgID From B_FirmDetails FD Inner join  B_Firm_DeveloperMapping DM On DM.FirmId=FD.FirmId Where DM.DeveloperId=" & piDeveloperID
            strSQL += " order by FirmName Asc "
            dtrData = GetData(strSQL, "", Nothing, "DataSource", Nothing).Tables(0)
            Return dtrData
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_FirmDetails", "GetFirmDetailByDeveloperId", ex.Message)
            Throw
        Finally
            strSQL = Nothing
            dtrData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Copies each column of the row into its property by column name, so the order of columns in
    ''' the Select lists does not matter but each named column must be present or Item throws. The
    ''' values go through implicit conversion, so a NULL in a column bound to a String, Integer or
    ''' Date property raises an InvalidCastException.
    ''' </summary>
    Friend Sub Ini_Process(ByVal pyDataRow As System.Data.DataRow)

        FirmId = pyDataRow.Item("FirmId")
        FirmName = pyDataRow.Item("FirmName")
        FirmType = pyDataRow.Item("FirmType")
        Address = pyDataRow.Item("Address")
        PinCode = pyDataRow.Item("PinCode")
        MobileNo = pyDataRow.Item("MobileNo")
        EmailId = pyDataRow.Item("EmailId")
        PANCardNo = pyDataRow.Item("PANCardNo")
        RegistrationNo = pyDataRow.Item("RegistrationNo")
        LicenseNo = pyDataRow.Item("LicenseNo")
        TrustNo = pyDataRow.Item("TrustNo")
        CertificateNo = pyDataRow.Item("CertificateNo")
        NoOfMember = pyDataRow.Item("NoOfMember")
        AccountNo = pyDataRow.Item("AccountNo")
        BankName = pyDataRow.Item("BankName")
        BranchName = pyDataRow.Item("BranchName")
        FirmStatus = pyDataRow.Item("FirmStatus")
        CreatedOn = pyDataRow.Item("CreatedOn")
        ModifiedOn = pyDataRow.Item("ModifiedOn")
        AAdhaarCardNo = pyDataRow.Item("AAdhaarCardNo")
        ValidUpTo = pyDataRow.Item("ValidUpTo")
        Qualification = pyDataRow.Item("Qualification")
        TotalExperience = pyDataRow.Item("TotalExperience")
        TempNo = pyDataRow.Item("TempNo")
        CertificateDate = pyDataRow.Item("CertificateDate")
        ContactNo = pyDataRow.Item("ContactNo")
        PersonId = pyDataRow.Item("PersonId")
        FPath = pyDataRow.Item("FPath")
        EntrySource = pyDataRow.Item("EntrySource")
        OrgID = pyDataRow.Item("OrgID")


    End Sub
#End Region


    ''' <summary>
    ''' Returns True when a firm with this PAN card number already exists, comparing both sides in
    ''' upper case, optionally narrowed to one organisation and firm type. It has no error handling,
    ''' so a failing query reaches the caller.
    ''' </summary>
    Public Function CheckUniqueKey(ByVal psPanCardNo As String, Optional OrgID As Integer = -1, Optional ByVal msFirmType As String = "") As Boolean

        Dim dtrTemp As DataTable
        Dim strSQL As String
        strSQL = " Select PANCardNo From B_FirmDetails Where UPPER(PANCardNo)=UPPER('" & Replace(psPanCardNo, "'", "''") & "')"

        If OrgID > 0 Then
            strSQL += " AND OrgID=" & OrgID
        End If
        ' The firm type goes through ToIntegerList, so a non-numeric value raises
        ' ArgumentException before any query is run.
        If Trim(msFirmType) <> "" Then
            strSQL += " AND FirmType=" & ToIntegerList(msFirmType)
        End If

        dtrTemp = GetData(strSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0)

        strSQL = Nothing
        If dtrTemp.Rows.Count > 0 Then
            CheckUniqueKey = True
        Else
            CheckUniqueKey = False
        End If
    End Function
    ''' <summary>
    ''' Returns True when psValues already appears in the named column of the named table. The table
    ''' and column names are placed into the SQL as given and psColumnNames is also the compared
    ''' column, so it must name a single column; only the value has its quotes doubled.
    ''' </summary>
    Public Function CheckForUnique(ByVal psTableName As String, ByVal psColumnNames As String, ByVal psValues As String, Optional PenConditionCheck As enConditionType = enConditionType.CheckNew) As Boolean
        Dim dtrTemp As DataTable
        Dim strSQL As String
        If PenConditionCheck = enConditionType.CheckNew Then
            strSQL = " Select " & psColumnNames & " From " & psTableName & " Where " & psColumnNames & "='" & Replace(psValues, "'", "''") & "'"
            dtrTemp = GetData(strSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0)
            strSQL = Nothing
            If dtrTemp.Rows.Count > 0 Then
                CheckForUnique = True
            Else
                CheckForUnique = False
            End If
        Else
            ' For an edited record one match is taken to be the record itself: one row gives
            ' False, two or more give True, none gives False.
            strSQL = " Select " & psColumnNames & " From " & psTableName & " Where " & psColumnNames & "='" & Replace(psValues, "'", "''") & "'"
            dtrTemp = GetData(strSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0)
            strSQL = Nothing
            If dtrTemp.Rows.Count > 0 Then
                If dtrTemp.Rows.Count = 1 Then
                    CheckForUnique = False
                Else
                    CheckForUnique = True
                End If
            Else
                CheckForUnique = False
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns True when a developer with this PAN card number, compared in upper case, is already
    ''' mapped to firm piFirmId.
    ''' </summary>
    Public Function CheckFirmDevKey(ByVal psPanCardNo As String, ByVal piFirmId As Integer) As Boolean

        Dim dtrTemp As DataTable
        Dim strSQL As String
        strSQL = " Select FD.DeveloperId From B_DeveloperDetails FD Inner Join B_Firm_DeveloperMapping DM On DM.DeveloperId=FD.DeveloperId Where UPPER(PANCardNo)=UPPER('" & Replace(psPanCardNo, "'", "''") & "') And DM.FirmId=" & piFirmId
        dtrTemp = GetData(strSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0)

        strSQL = Nothing
        If dtrTemp.Rows.Count > 0 Then
            CheckFirmDevKey = True
        Else
            CheckFirmDevKey = False
        End If
    End Function

    ''' <summary>
    ''' Turns a comma-separated list into a list of plain integers so it can be placed in an In
    ''' clause; for example " '12' , 7" becomes "12,7". Each part is trimmed, stripped of single
    ''' quotes and trimmed again, then parsed with the invariant culture.
    ''' </summary>
    Private Function ToIntegerList(ByVal psValues As String) As String
        Dim lstValues As New System.Collections.Generic.List(Of String)
        For Each sPart As String In psValues.Split(","c)
            Dim iValue As Integer
            ' Any part that is not a whole number, including an empty part from "1,,2", throws
            ' ArgumentException, so nothing but digits and an optional sign reaches the query.
            If Not Integer.TryParse(sPart.Trim().Trim("'"c).Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, iValue) Then
                Throw New ArgumentException("Value list must contain whole numbers only.")
            End If
            lstValues.Add(iValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", lstValues)
    End Function

    ''' <summary>
    ''' Returns True only when a firm matches both the name and the PAN card number, each compared
    ''' in upper case with its quotes doubled; a name on its own does not count as a match.
    ''' </summary>
    Public Function CheckForUniqueFirmName(ByVal psFirmName As String, ByVal psPanCard As String) As Boolean
        Dim dtrTemp As DataTable
        Dim strSQL As String
        strSQL = " Select FirmName From B_FirmDetails Where UPPER(FirmName)=UPPER('" + Replace(psFirmName, "'", "''") + "') And UPPER(PANCardNo)=UPPER('" + Replace(psPanCard, "'", "''") + "')"
        dtrTemp = GetData(strSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0)

        strSQL = Nothing
        If dtrTemp.Rows.Count > 0 Then
            CheckForUniqueFirmName = True
        Else
            CheckForUniqueFirmName = False
        End If
    End Function


End Class
