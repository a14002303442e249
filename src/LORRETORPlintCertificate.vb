Imports RALNETEC.DataAccess
Public Class LORRETORPlintCertificate
    ''' <summary>
    ''' Key of the loaded or updated row. UpdatePllinthDetails uses it in its WHERE clause, and the
    ''' two Get methods reset it to 0 when their query finds no row. Callers can test it for 0 after
    ''' a lookup.
    ''' </summary>
    Dim mlPlinthCertificateID As Long = 0
    Dim mlProposalID As Long = 0
    ''' <summary>
    ''' These dates start at 1 Jan 1900, so an insert or update made before they are set writes that
    ''' date. The two Date fields declared without an initializer (CFOCertDate, CCPermitDate) start
    ''' at the Date type's default instead.
    ''' </summary>
    Dim mdtCreatedOn As Date = #1/1/1900#
    Dim mdtLastModifiedOn As Date = #1/1/1900#
    ''' <summary>
    ''' String fields without an initializer start as Nothing and are passed to GetQuote in that
    ''' state unless a caller or a loaded row sets them.
    ''' </summary>
    Dim msInwardNo As String
    Dim mdtApplicationDate As Date = #1/1/1900#
    Dim miApplicationType As Integer = 0
    Dim msPartNo As String
    Dim msPartDescription As String
    ''' <summary>
    ''' Although numeric, PlinthArea goes through GetQuote in the insert and update statements, not
    ''' straight into the SQL text like the integer fields.
    ''' </summary>
    Dim mdPlinthArea As Double = 0.00
    Dim msPCCNo As String
    Dim mdtPCCDate As Date = #1/1/1900#
    ''' <summary>
    ''' With no initializer this starts at 0, which is CertificateTypeEnum.None.
    ''' </summary>
    Dim miCertificateType As CertificateTypeEnum
    Dim miStructEngrID As Integer
    Dim miApplicantID As Integer
    Dim miApplicantType As Int16
    Dim msNumOfFloors As String
    Dim msCFOCertNum As String
    Dim mdtCFOCertDate As Date
    Dim msMemberName As String
    Dim msMemLicenseNo As String
    Dim miMessageId As Integer
    Dim msCCPermitNum As String
    Dim mdtCCPermitDate As Date

    ''' <summary>
    ''' The numeric values are what the CertificateType column holds. The insert and update
    ''' statements append the property directly, and the queries use GetHashCode, which for these
    ''' enum values yields the same integer. For example, Occupancy filters as CertificateType = 2.
    ''' Renumbering a member would mismatch rows already stored.
    ''' </summary>
    Public Enum CertificateTypeEnum
        None = 0
        Plinth = 1
        Occupancy = 2
        CommencementOfWork = 3
        CC_Extension = 4
        Completion = 5
    End Enum

    Public Property PlinthCertificateID() As Long
        Get
            Return mlPlinthCertificateID
        End Get
        Set(ByVal lID As Long)
            mlPlinthCertificateID = lID
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal lID As Long)
            mlProposalID = lID
        End Set
    End Property

    Public Property CreatedOn() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal lID As Date)
            mdtCreatedOn = lID
        End Set
    End Property

    Public Property LastModifiedOn() As Date
        Get
            Return mdtLastModifiedOn
        End Get
        Set(ByVal lID As Date)
            mdtLastModifiedOn = lID
        End Set
    End Property

    Public Property InwardNo() As String
        Get
            Return msInwardNo
        End Get
        Set(ByVal lID As String)
            msInwardNo = lID
        End Set
    End Property

    Public Property ApplicationDate() As Date
        Get
            Return mdtApplicationDate
        End Get
        Set(ByVal lID As Date)
            mdtApplicationDate = lID
        End Set
    End Property

    Public Property ApplicationType() As Integer
        Get
            Return miApplicationType
        End Get
        Set(ByVal lID As Integer)
            miApplicationType = lID
        End Set
    End Property

    Public Property PartNo() As String
        Get
            Return msPartNo
        End Get
        Set(ByVal lID As String)
            msPartNo = lID
        End Set
    End Property

    Public Property PartDescription() As String
        Get
            Return msPartDescription
        End Get
        Set(ByVal lID As String)
            msPartDescription = lID
        End Set
    End Property

    Public Property PlinthArea() As Double
        Get
            Return mdPlinthArea
        End Get
        Set(ByVal lID As Double)
            mdPlinthArea = lID
        End Set
    End Property

    Public Property PCCNo() As String
        Get
            Return msPCCNo
        End Get
        Set(ByVal lID As String)
            msPCCNo = lID
        End Set
    End Property

    Public Property PCCDate() As Date
        Get
            Return mdtPCCDate
        End Get
        Set(ByVal lID As Date)
            mdtPCCDate = lID
        End Set
    End Property

    Public Property CertificateType() As CertificateTypeEnum
        Get
            Return miCertificateType
        End Get
        Set(ByVal lID As CertificateTypeEnum)
            miCertificateType = lID
        End Set
    End Property

    Public Property StructEngrID() As Integer
        Get
            Return miStructEngrID
        End Get
        Set(ByVal lID As Integer)
            miStructEngrID = lID
        End Set
    End Property

    Public Property ApplicantID() As Integer
        Get
            Return miApplicantID
        End Get
        Set(ByVal lID As Integer)
            miApplicantID = lID
        End Set
    End Property

    Public Property ApplicantType() As Int16
        Get
            Return miApplicantType
        End Get
        Set(ByVal lID As Int16)
            miApplicantType = lID
        End Set
    End Property

    Public Property NumOfFloors() As String
        Get
            Return msNumOfFloors
        End Get
        Set(ByVal lID As String)
            msNumOfFloors = lID
        End Set
    End Property

    Public Property CFOCertNum() As String
        Get
            Return msCFOCertNum
        End Get
        Set(ByVal lID As String)
            msCFOCertNum = lID
        End Set
    End Property

    Public Property CFOCertDate() As Date
        Get
            Return mdtCFOCertDate
        End Get
        Set(ByVal lID As Date)
            mdtCFOCertDate = lID
        End Set
    End Property

    Public Property MemberName() As String
        Get
            Return msMemberName
        End Get
        Set(ByVal lID As String)
            msMemberName = lID
        End Set
    End Property

    Public Property MemLicenseNo() As String
        Get
            Return msMemLicenseNo
        End Get
        Set(ByVal lID As String)
            msMemLicenseNo = lID
        End Set
    End Property

    ''' <summary>
    ''' MessageId is both a stored column and the row selector for UpdatePllinthByMsgId. It is also
    ''' an optional filter in GetProposalDetails.
    ''' </summary>
    Public Property MessageId() As Integer
        Get
            Return miMessageId
        End Get
        Set(ByVal value As Integer)
            miMessageId = value
        End Set
    End Property

    Public Property CCPermitNum() As String
        Get
            Return msCCPermitNum
        End Get
        Set(ByVal lID As String)
            msCCPermitNum = lID
        End Set
    End Property

    ''' <summary>
    ''' DateTime and Date are the same type in Visual Basic, so this matches the Date field behind
    ''' it.
    ''' </summary>
    Public Property CCPermitDate() As DateTime
        Get
            Return mdtCCPermitDate
        End Get
        Set(ByVal lID As DateTime)
            mdtCCPermitDate = lID
        End Set
    End Property

    ''' <summary>
    ''' Inserts one row built from the current field values and returns AddData's result, or 0 if
    ''' any step throws. PlinthCertificateID is not in the column list, so its value is not supplied
    ''' here. With no declared return type the function returns Object.
    ''' </summary>
    Public Function CreatePlinthDetails()
        Dim bTrans As Boolean
        Dim sSQL As String
        Try
            ' The flag from BeginTrans is kept so that CommitTrans or RollBackTrans receives the
            ' same value for this transaction.
            bTrans = BeginTrans("DataSource")

            ' The column names here and the values at the VALUES step must stay in the same order
            ' and the same count. Adding a column means adding it at the same position in both
            ' lists.
            sSQL = "INSERT INTO ELLANO_PlintCertificate ( ProposalID, CreatedOn, LastModifiedOn, " _
            & "InwardNo, ApplicationDate, ApplicationType, PartNo,PartDesc, PlinthArea, CertificateType , " _
            & "PCCNo, PCCDate, " _
            & " StructEngrID, ApplicantID,ApplicantType, NumOfFloors, CFOCertNum , CFOCertDate, MemberName, MemLicenseNo," _
            & " MessageId, CCPermitNum , CCPermitDate "

            sSQL = sSQL & ")" & vbCrLf _
            & " VALUES ( "

            ' Integer and enum fields are appended as bare numbers, while strings, dates and
            ' PlinthArea pass through GetQuote. With ProposalID 42 the text so far reads "VALUES (
            ' 42, ".
            sSQL = sSQL & mlProposalID & ", " _
            & GetQuote(CreatedOn) & "," & vbCrLf _
            & GetQuote(LastModifiedOn) & "," _
            & GetQuote(InwardNo) & "," & vbCrLf _
            & GetQuote(ApplicationDate) & "," _
            & ApplicationType & "," & vbCrLf _
            & GetQuote(PartNo) & "," _
            & GetQuote(PartDescription) & "," & vbCrLf _
            & GetQuote(PlinthArea) & "," _
            & CertificateType & "," _
            & GetQuote(PCCNo) & "," _
            & GetQuote(PCCDate) & "," & vbCrLf _
            & StructEngrID & "," _
            & ApplicantID & "," _
            & ApplicantType & "," _
            & GetQuote(NumOfFloors) & "," & vbCrLf _
            & GetQuote(CFOCertNum) & "," _
            & GetQuote(CFOCertDate) & "," _
            & GetQuote(msMemberName) & "," _
            & GetQuote(msMemLicenseNo) & "," _
            & MessageId & "," _
            & GetQuote(CCPermitNum) & "," _
            & GetQuote(CCPermitDate)

            sSQL = sSQL & " ) " & vbCrLf

            CreatePlinthDetails = AddData(sSQL, "ELLANO_PlintCertificate", "TCDataSource")

            CommitTrans(bTrans, "DataSource")
        Catch ex As Exception
            RollBackTrans(bTrans, "DataSource")
            CreatePlinthDetails = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "ELLANO_PlintCertificate", "CreatePlinthDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads into this instance the first row matching the proposal and certificate type. There is
    ''' no ORDER BY, so if several rows match, which one is first depends on the database. When none
    ''' match, only PlinthCertificateID is reset to 0 and the other properties keep their earlier
    ''' values. No return value is assigned, so the function returns Nothing.
    ''' </summary>
    Public Function GetPlotDetailsRecord(ByVal plProposalID As Long, _
    Optional ByVal piCertificateType As CertificateTypeEnum = CertificateTypeEnum.Plinth)
        Dim oDs As DataSet
        Dim sSQL As String
        Try

            sSQL = "SELECT    PlinthCertificateID, ProposalID, CreatedOn, LastModifiedOn, " _
            & " InwardNo, ApplicationDate, ApplicationType, PartNo, PartDesc, PlinthArea, PCCNo," _
            & " PCCDate,CertificateType, " _
                & " StructEngrID, ApplicantID,ApplicantType, NumOfFloors, CFOCertNum , CFOCertDate, MemberName, MemLicenseNo,MessageId, CCPermitNum , CCPermitDate "

            sSQL = sSQL & " FROM ELLANO_PlintCertificate" _
            & " WHERE" _
            & " ProposalID =  " & plProposalID
            ' Example: GetPlotDetailsRecord(42) uses the default Plinth and produces "WHERE
            ' ProposalID = 42 AND CertificateType = 1".
            sSQL = sSQL & " AND CertificateType =  " & piCertificateType.GetHashCode

            oDs = GetData(sSQL, , , "TCDataSource")

            If oDs.Tables(0).Rows.Count <> 0 Then
                ' Only row 0 is read. The instance's properties become that row's values,
                ' replacing whatever was set before.
                Ini_LORRETORPlinthDetails(oDs.Tables(0).Rows(0))
            Else
                PlinthCertificateID = 0
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORPlotDetails", "GetPlotDetailsRecord", ex.Message)
        Finally
            ' oDs is Nothing when GetData itself threw, which is why the check comes before
            ' Dispose.
            If Not oDs Is Nothing Then oDs.Dispose()
            oDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies one row into the properties through their setters, relying on implicit conversion
    ''' from the column's Object value. A DBNull in a column that feeds a String, Date or numeric
    ''' property raises an InvalidCastException, and the assignments above it remain in effect. The
    ''' row must contain every column named here, as both Get queries select.
    ''' </summary>
    Friend Sub Ini_LORRETORPlinthDetails(ByVal pyDataRow As DataRow)
        ProposalID = pyDataRow("ProposalID")
        PlinthCertificateID = pyDataRow("PlinthCertificateID")
        CreatedOn = pyDataRow("CreatedOn")
        LastModifiedOn = pyDataRow("LastModifiedOn")
        InwardNo = pyDataRow("InwardNo")
        ApplicationDate = pyDataRow("ApplicationDate")
        ApplicationType = pyDataRow("ApplicationType")
        PartNo = pyDataRow("PartNo")
        ' The column is PartDesc in the table, while the property is PartDescription.
        PartDescription = pyDataRow("PartDesc")
        PlinthArea = pyDataRow("PlinthArea")
        ' DataRow column lookup by name is case-insensitive, so "pccno" finds the PCCNo column the
        ' query selects.
        PCCNo = pyDataRow("pccno")
        PCCDate = pyDataRow("pccdate")
        ' The stored integer is converted to the enum. A number with no matching member is kept as
        ' that raw value.
        CertificateType = pyDataRow("CertificateType")
        StructEngrID = pyDataRow("StructEngrID")
        ApplicantID = pyDataRow("ApplicantID")
        ApplicantType = pyDataRow("ApplicantType")
        NumOfFloors = pyDataRow("NumOfFloors")
        CFOCertNum = pyDataRow("CFOCertNum")
        CFOCertDate = pyDataRow("CFOCertDate")
        MemberName = pyDataRow("MemberName")
        MemLicenseNo = pyDataRow("MemLicenseNo")
        MessageId = pyDataRow("MessageId")
        CCPermitNum = pyDataRow("CCPermitNum")
        CCPermitDate = pyDataRow("CCPermitDate")
    End Sub

    ''' <summary>
    ''' Overwrites every column except PlinthCertificateID and CreatedOn for the row whose key
    ''' equals mlPlinthCertificateID. The key must therefore be set, for example by one of the Get
    ''' methods, before calling. On failure the transaction is rolled back, the error is logged and
    ''' the exception is rethrown to the caller.
    ''' </summary>
    Public Function UpdatePllinthDetails()
        Dim bTrans As Boolean
        Dim sSQL As String
        Dim lsSQL As String
        Try
            bTrans = BeginTrans("DataSource")
            lsSQL = "UPDATE ELLANO_PlintCertificate SET "
            ' Each assignment ends with a comma except the last, CertificateType, because the
            ' WHERE clause follows it directly. Keep that shape when adding or removing a column.
            lsSQL = lsSQL & " ProposalID  =  " & mlProposalID & "," & vbCrLf _
            & " LastModifiedOn =  " & GetQuote(LastModifiedOn) & "," & vbCrLf _
            & " InwardNo =  " & GetQuote(InwardNo) & "," & vbCrLf _
            & " ApplicationDate =  " & GetQuote(ApplicationDate) & "," & vbCrLf _
            & " ApplicationType =  " & ApplicationType & "," & vbCrLf _
            & " PartNo =  " & GetQuote(PartNo) & "," & vbCrLf _
            & " PartDesc =  " & GetQuote(PartDescription) & "," & vbCrLf _
            & " PlinthArea =  " & GetQuote(PlinthArea) & "," & vbCrLf _
            & " PccNo =  " & GetQuote(PCCNo) & "," & vbCrLf _
            & " PccDate =  " & GetQuote(PCCDate) & "," & vbCrLf _
            & " StructEngrID =  " & StructEngrID & "," & vbCrLf _
            & " ApplicantID =  " & ApplicantID & "," & vbCrLf _
            & " ApplicantType =  " & ApplicantType & "," & vbCrLf _
            & " NumOfFloors =  " & GetQuote(NumOfFloors) & "," & vbCrLf _
            & " CFOCertNum =  " & GetQuote(CFOCertNum) & "," & vbCrLf _
            & " CFOCertDate =  " & GetQuote(CFOCertDate) & "," & vbCrLf _
            & " MemberName =  " & GetQuote(msMemberName) & "," & vbCrLf _
            & " MemLicenseNo =  " & GetQuote(msMemLicenseNo) & "," & vbCrLf _
            & " CCPermitNum =  " & GetQuote(CCPermitNum) & "," & vbCrLf _
            & " CCPermitDate =  " & GetQuote(CCPermitDate) & "," & vbCrLf _
            & " MessageId =  " & MessageId & "," & vbCrLf _
            & " CertificateType =  " & CertificateType

            sSQL = lsSQL
            ' Example: with key 15, the statement ends "CertificateType = 2 WHERE
            ' PlinthCertificateID = 15" for an Occupancy row.
            sSQL = sSQL & " WHERE PlinthCertificateID  = " & mlPlinthCertificateID

            UpdateData(sSQL, "TCDataSource")

            CommitTrans(bTrans, "DataSource")
        Catch ex As Exception
            RollBackTrans(bTrans, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORPlotDetails", "UpdatePlotDetails", ex.Message)
            ' A bare Throw rethrows the same exception with its original stack trace after the
            ' rollback and log.
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Same SET list as UpdatePllinthDetails, but it selects rows by the piMessageId argument
    ''' rather than by this instance's key. It leaves MessageId, CCPermitNum and CCPermitDate
    ''' untouched. Every row carrying that message id receives the same values, including
    ''' ProposalID.
    ''' </summary>
    Public Function UpdatePllinthByMsgId(ByVal piMessageId As Integer)
        Dim bTrans As Boolean
        Dim sSQL As String
        Dim lsSQL As String
        Try
            bTrans = BeginTrans("DataSource")
            lsSQL = "UPDATE ELLANO_PlintCertificate SET "
            lsSQL = lsSQL & " ProposalID  =  " & mlProposalID & "," & vbCrLf _
            & " LastModifiedOn =  " & GetQuote(LastModifiedOn) & "," & vbCrLf _
            & " InwardNo =  " & GetQuote(InwardNo) & "," & vbCrLf _
            & " ApplicationDate =  " & GetQuote(ApplicationDate) & "," & vbCrLf _
            & " ApplicationType =  " & ApplicationType & "," & vbCrLf _
            & " PartNo =  " & GetQuote(PartNo) & "," & vbCrLf _
            & " PartDesc =  " & GetQuote(PartDescription) & "," & vbCrLf _
            & " PlinthArea =  " & GetQuote(PlinthArea) & "," & vbCrLf _
            & " PccNo =  " & GetQuote(PCCNo) & "," & vbCrLf _
            & " PccDate =  " & GetQuote(PCCDate) & "," & vbCrLf _
            & " StructEngrID =  " & StructEngrID & "," & vbCrLf _
            & " ApplicantID =  " & ApplicantID & "," & vbCrLf _
            & " ApplicantType =  " & ApplicantType & "," & vbCrLf _
            & " NumOfFloors =  " & GetQuote(NumOfFloors) & "," & vbCrLf _
            & " CFOCertNum =  " & GetQuote(CFOCertNum) & "," & vbCrLf _
            & " CFOCertDate =  " & GetQuote(CFOCertDate) & "," & vbCrLf _
            & " MemberName =  " & GetQuote(msMemberName) & "," & vbCrLf _
            & " MemLicenseNo =  " & GetQuote(msMemLicenseNo) & "," & vbCrLf _
            & " CertificateType =  " & CertificateType

            sSQL = lsSQL

            ' piMessageId is a separate argument, not this instance's MessageId property, so the
            ' two can differ.
            sSQL = sSQL & " WHERE MessageId  = " & piMessageId

            UpdateData(sSQL, "TCDataSource")

            CommitTrans(bTrans, "DataSource")
        Catch ex As Exception
            RollBackTrans(bTrans, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORPlotDetails", "UpdatePlotDetails", ex.Message)
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Works like GetPlotDetailsRecord, with an optional MessageId filter. A piMessageId of 0 or
    ''' less adds no filter. For example, (42, Occupancy) gives "ProposalID = 42 AND CertificateType
    ''' = 2", and adding 7 inserts "AND MessageId = 7" before the type test.
    ''' </summary>
    Public Function GetProposalDetails(ByVal plProposalID As Long, _
    Optional ByVal piCertificateType As CertificateTypeEnum = CertificateTypeEnum.Plinth, _
    Optional ByVal piMessageId As Integer = 0)
        Dim oDs As DataSet
        Dim sSQL As String
        Try

            sSQL = "SELECT   PlinthCertificateID, ProposalID, CreatedOn, LastModifiedOn, " _
            & " InwardNo, ApplicationDate, ApplicationType, PartNo, PartDesc, PlinthArea, PCCNo," _
            & " PCCDate,CertificateType, " _
                & " StructEngrID, ApplicantID,ApplicantType, NumOfFloors, CFOCertNum , CFOCertDate, " _
                & " MemberName, MemLicenseNo, MessageId , CCPermitNum , CCPermitDate"
            sSQL = sSQL & " FROM ELLANO_PlintCertificate" _
            & " WHERE" _
            & " ProposalID =  " & plProposalID
            If piMessageId > 0 Then
                sSQL = sSQL & " AND MessageId =  " & piMessageId
            End If
            sSQL = sSQL & " AND CertificateType =  " & piCertificateType.GetHashCode

            oDs = GetData(sSQL, , , "TCDataSource")

            If oDs.Tables(0).Rows.Count <> 0 Then
                Ini_LORRETORPlinthDetails(oDs.Tables(0).Rows(0))
            Else
                PlinthCertificateID = 0
            End If

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORPlotDetails", "GetPlotDetailsRecord", ex.Message)
        Finally
            If Not oDs Is Nothing Then oDs.Dispose()
            oDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a DataSet of certificates joined to their proposals, matched on the start of
    ''' PROP.TempNo and on one certificate type. On any exception it logs and returns Nothing, which
    ''' includes a psBCPNo of Nothing failing at Trim.
    ''' </summary>
    Public Function GetListofCertificates(ByVal psBCPNo As String, _
    Optional ByVal piCertificateType As CertificateTypeEnum = CertificateTypeEnum.Plinth, _
                Optional ByVal psSortBy As String = "PROP.ProposalID", _
                Optional ByVal pbSortAscending As Boolean = False) As DataSet
        Dim oDs As DataSet
        Dim sSQL As String
        Try
            sSQL = "SELECT   PlinthCertificateID, BPPC.ProposalID, CreatedOn, LastModifiedOn, " _
            & " InwardNo, ApplicationDate, ApplicationType, PartNo, PartDesc, " _
            & " PlinthArea, PCCNo, PCCDate, CertificateType,Prop.BCPNO,Prop.DocId, " _
            & " StructEngrID, ApplicantID,ApplicantType, NumOfFloors, CFOCertNum , CFOCertDate, " _
                & " MemberName, MemLicenseNo, MessageId, CCPermitNum , CCPermitDate "

            sSQL &= " FROM ELLANO_PlintCertificate BPPC INNER JOIN ELLANO_TemplateProposals PROP ON PROP.ProposalID = BPPC.ProposalID"
            ' The input is trimmed and single quotes are doubled so it stays inside the literal,
            ' then % makes it a prefix match. For example, " AB'1 " becomes 'AB''1%'.
            sSQL &= "  WHERE PROP.TempNo Like '" & psBCPNo.Trim.Replace("'", "''") & "%'"
            sSQL = sSQL & " AND CertificateType =  " & piCertificateType.GetHashCode

            ' A sort text containing any character outside letters, digits, underscore, dot, comma
            ' and space is replaced by PROP.ProposalID. For example, "BPPC.CreatedOn" is kept and
            ' "CreatedOn;x" is replaced.
            If psSortBy <> "" AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(psSortBy, "^[A-Za-z0-9_., ]+$") Then
                psSortBy = "PROP.ProposalID"
            End If

            ' The direction comes from pbSortAscending, which defaults to False and so gives DESC.
            ' An empty sort text skips this branch and orders by PROP.ProposalID DESC whatever
            ' pbSortAscending says.
            If psSortBy <> "" Then
                sSQL &= " Order By " & psSortBy
                If pbSortAscending <> True Then
                    sSQL &= " DESC "
                Else
                    sSQL &= " ASC "
                End If

            Else
                sSQL = sSQL & " Order By  PROP.ProposalID  DESC "
            End If

            oDs = GetData(sSQL, , , "TCDataSource")

            Return oDs

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORPlotDetails", "GetListofCertificates", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same columns and join as GetListofCertificates, but the prefix is matched against PROP.BCPNO
    ''' and no ORDER BY is added. Row order is therefore left to the database. Returns Nothing after
    ''' logging on any exception.
    ''' </summary>
    Public Function GetListofCertificatesMCGM(ByVal psBCPNo As String, _
            Optional ByVal piCertificateType As CertificateTypeEnum = CertificateTypeEnum.Plinth) As DataSet
        Dim oDs As DataSet
        Dim sSQL As String
        Try
            sSQL = "SELECT   PlinthCertificateID, BPPC.ProposalID, CreatedOn, LastModifiedOn, " _
            & " InwardNo, ApplicationDate, ApplicationType, PartNo, PartDesc, " _
            & " PlinthArea, PCCNo, PCCDate, CertificateType,Prop.BCPNO,Prop.DocId, " _
            & " StructEngrID, ApplicantID,ApplicantType, NumOfFloors, CFOCertNum , CFOCertDate, " _
            & " MemberName, MemLicenseNo, MessageId, CCPermitNum , CCPermitDate "

            sSQL &= " FROM ELLANO_PlintCertificate BPPC INNER JOIN ELLANO_TemplateProposals PROP ON PROP.ProposalID = BPPC.ProposalID"
            sSQL &= "  WHERE PROP.BCPNO Like '" & psBCPNo.Trim.Replace("'", "''") & "%'"
            sSQL = sSQL & " AND CertificateType =  " & piCertificateType.GetHashCode


            oDs = GetData(sSQL, , , "TCDataSource")

            Return oDs

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORPlotDetails", "GetListofCertificatesMCGM", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Joins a different proposal table, B_ProjectDetails, and adds its FileNo column, matching on
    ''' the start of Tempno. Both filters are optional. The default None skips the certificate-type
    ''' test, and an application type of -1 skips that test. For example, ("T1", , 3) selects every
    ''' certificate type with ApplicationType = 3.
    ''' </summary>
    Public Function GetListofCertificatesSMC(ByVal psTempno As String, _
                   Optional ByVal piCertificateType As CertificateTypeEnum = CertificateTypeEnum.None, _
                   Optional ByVal piApplicationType As Integer = -1) As DataSet
        Dim oDs As DataSet
        Dim sSQL As String
        Try
            ' ProposalID, ApplicationType and ApplicantID carry the BPC prefix; the other columns
            ' are selected without a table prefix.
            sSQL = "SELECT   PlinthCertificateID, BPC.ProposalID, CreatedOn, LastModifiedOn," _
            & "InwardNo, ApplicationDate, BPC.ApplicationType, PartNo, PartDesc," _
            & "PlinthArea, PCCNo, PCCDate,CertificateType ,FileNo,DocId, " _
            & " StructEngrID, BPC.ApplicantID,ApplicantType, NumOfFloors, CFOCertNum , CFOCertDate, " _
            & " MemberName, MemLicenseNo, MessageId , CCPermitNum , CCPermitDate"

            sSQL &= " FROM ELLANO_PlintCertificate BPC INNER JOIN B_ProjectDetails PROP ON BPC.ProposalId = PROP.ProposalId "
            sSQL &= " WHERE PROP.Tempno Like '" & psTempno.Trim.Replace("'", "''") & "%'"
            ' The test is greater than zero, so None, or any value at or below zero, means all
            ' types rather than a filter on 0.
            If piCertificateType > 0 Then
                sSQL = sSQL & " AND BPC.CertificateType =  " & piCertificateType.GetHashCode
            End If
            If piApplicationType <> -1 Then
                sSQL = sSQL & " AND BPC.ApplicationType =  " & piApplicationType
            End If
            oDs = GetData(sSQL, , , "TCDataSource")

            Return oDs

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "GetListofCertificatesSMC", "GetListofCertificatesSMC", ex.Message)
        Finally
            ' Clearing sSQL in Finally does not affect the result, because the DataSet reference
            ' has already been taken for the Return.
            sSQL = Nothing
        End Try
    End Function
End Class
