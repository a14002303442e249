' Keeps one fee challan row of ELLANO_TemplateChallan in private fields exposed as properties, and
' moves it between those fields and the TCDataSource database. CreateLORRETORChallan inserts the
' fields and stores the returned key in ChallanID. UpdateLORRETORChallan rewrites every column of
' the row with that key, so a challan must be created or loaded first. The Get methods build
' SELECTs and return the rows, and two of them copy the first row into the fields through
' Ini_GetPMChallan. The write and delete methods pair BeginTrans with CommitTrans, call
' RollBackTrans on any exception and log it through clsFunctions.ErrorLog.
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports RALNETEC.DataAccess
Imports System.Text.RegularExpressions

''' <summary>
''' Holds one building-plan fee challan and reads and writes it in ELLANO_TemplateChallan through the
''' TCDataSource connection.
''' </summary>
Public Class LORRETORChallan

    ''' <summary>
    ''' Every string field starts as Nothing, is written through clsFunctions.GetQuote on insert and
    ''' update, and is overwritten by Ini_GetPMChallan when a row is loaded.
    ''' </summary>
    Private msBCP_No As String = Nothing, msArea As String = Nothing, msOwner_Name As String = Nothing, msArchitect_Name As String = Nothing, msAddress As String = Nothing, msDeptType As String = Nothing, msPaymentMode As String = Nothing, msChqDDNo As String = Nothing, msBranchName As String = Nothing, msBankName As String = Nothing
    Private msChallanType As String = Nothing, msChallanNo As String = Nothing
    ''' <summary>
    ''' miChallanStatus has no initializer, so a new object starts as UnPaid, the enum value 0.
    ''' </summary>
    Private miCreatorClsId As Integer = 0, miChallanStatus As ChallanStatusEnum, mlChallanID As Long = 0 'No valid Db ID yet 
    Private mlProposalID As Long = 0, mlCreatorID As Long = 0
    ''' <summary>
    ''' mdtLastModified takes the Date type from the trailing As Date. mdtCreatedOn starts at the
    ''' day the object is built. The other three dates start at Date's default of 1 January of year
    ''' 1 and are written that way unless they are set or loaded.
    ''' </summary>
    Private mdtChallanDate As Date, mdtCreatedOn As Date = Today, mdtLastModified, mdtPaymentDate As Date
    ''' <summary>
    ''' Both amounts are concatenated into the SQL as bare numbers, without quotes.
    ''' </summary>
    Private mdTotalChallanAmount As Double = 0, mdTotalRadaRodaCharges As Double = 0

    ''' <summary>
    ''' Stored in ChallanStatus as its integer: UnPaid 0, Paid 1, AllChallans 2, Reconcilation 3.
    ''' AllChallans is used as the "any status" filter in GetLORRETORChallan.
    ''' </summary>
    Public Enum ChallanStatusEnum
        UnPaid
        Paid
        AllChallans
        Reconcilation
    End Enum
    Public Property ChallanStatus() As ChallanStatusEnum
        Get
            Return miChallanStatus
        End Get
        Set(ByVal Value As ChallanStatusEnum)
            miChallanStatus = Value
        End Set
    End Property
    Public Property TotalRadaRodaCharges() As Double
        Get
            Return mdTotalRadaRodaCharges
        End Get
        Set(ByVal Value As Double)
            mdTotalRadaRodaCharges = Value
        End Set
    End Property
    Public Property TotalChallanAmount() As Double
        Get
            Return mdTotalChallanAmount
        End Get
        Set(ByVal Value As Double)
            mdTotalChallanAmount = Value
        End Set
    End Property
    Public Property PaymentDate() As Date
        Get
            Return mdtPaymentDate
        End Get
        Set(ByVal Value As Date)
            mdtPaymentDate = Value
        End Set
    End Property
    Public Property LastModifiedDate() As Date
        Get
            Return mdtLastModified
        End Get
        Set(ByVal Value As Date)
            mdtLastModified = Value
        End Set
    End Property
    Public Property CreatedOnDate() As Date
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal Value As Date)
            mdtCreatedOn = Value
        End Set
    End Property
    Public Property ChallanDate() As Date
        Get
            Return mdtChallanDate
        End Get
        Set(ByVal Value As Date)
            mdtChallanDate = Value
        End Set
    End Property
    Public Property CreatorID() As Long
        Get
            Return mlCreatorID
        End Get
        Set(ByVal Value As Long)
            mlCreatorID = Value
        End Set
    End Property
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting ChallanID by hand chooses which row UpdateLORRETORChallan rewrites.
    ''' </summary>
    Public Property ChallanID() As Long
        Get
            Return mlChallanID
        End Get
        Set(ByVal Value As Long)
            mlChallanID = Value
        End Set
    End Property
    Public Property CreatorClassID() As Integer
        Get
            Return miCreatorClsId
        End Get
        Set(ByVal Value As Integer)
            miCreatorClsId = Value
        End Set
    End Property
    Public Property ChallanNo() As String
        Get
            Return msChallanNo
        End Get
        Set(ByVal Value As String)
            msChallanNo = Value
        End Set
    End Property
    Public Property ChallanType() As String
        Get
            Return msChallanType
        End Get
        Set(ByVal Value As String)
            msChallanType = Value
        End Set
    End Property
    Public Property ChequeOrDDNo() As String
        Get
            Return msChqDDNo
        End Get
        Set(ByVal Value As String)
            msChqDDNo = Value
        End Set
    End Property
    Public Property BankName() As String
        Get
            Return msBankName
        End Get
        Set(ByVal Value As String)
            msBankName = Value
        End Set
    End Property
    Public Property BranchName() As String
        Get
            Return msBranchName
        End Get
        Set(ByVal Value As String)
            msBranchName = Value
        End Set
    End Property
    Public Property PaymentMode() As String
        Get
            Return msPaymentMode
        End Get
        Set(ByVal Value As String)
            msPaymentMode = Value
        End Set
    End Property
    ''' <summary>
    ''' BPCNo maps to the BCP_No column. Owner and Architech map to Owner_Name and Architect_Name.
    ''' </summary>
    Public Property BPCNo() As String
        Get
            Return msBCP_No
        End Get
        Set(ByVal Value As String)
            msBCP_No = Value
        End Set
    End Property
    Public Property Area() As String
        Get
            Return msArea
        End Get
        Set(ByVal Value As String)
            msArea = Value
        End Set
    End Property
    Public Property Owner() As String
        Get
            Return msOwner_Name
        End Get
        Set(ByVal Value As String)
            msOwner_Name = Value
        End Set
    End Property
    Public Property Architech() As String
        Get
            Return msArchitect_Name
        End Get
        Set(ByVal Value As String)
            msArchitect_Name = Value
        End Set
    End Property
    Public Property Address() As String
        Get
            Return msAddress
        End Get
        Set(ByVal Value As String)
            msAddress = Value
        End Set
    End Property
    Public Property DepartmentType() As String
        Get
            Return msDeptType
        End Get
        Set(ByVal Value As String)
            msDeptType = Value
        End Set
    End Property
#Region "Function To Create A Challan with the values supplied by setting the property"
    ''' <summary>
    ''' Declared without a return type, so it returns Object. It gives the new ChallanID on success
    ''' and 0 after any failure, which is also the field's "no Db ID" value.
    ''' </summary>
    Public Function CreateLORRETORChallan()
        Dim lsSql As String
        Dim lbStartedHere As Boolean
        Try
            ' The flag returned by BeginTrans is handed to CommitTrans or RollBackTrans, so the
            ' commit or rollback matches the transaction this call opened.
            lbStartedHere = BeginTrans()
            'Insert Data Into ELLANO_TemplateChallan
            lsSql = "INSERT INTO ELLANO_TemplateChallan( BCP_No, Area, Owner_Name, Architect_Name, Address, DeptType, " & vbCrLf _
                & " ProposalID, CreatedOn, LastModified, CreatorClsId, " & vbCrLf _
                & " CreatorId, ChallanNo, Challandate, ChallanType, TotalChallanAmount, TotalRadaRodaCharges ," & vbCrLf _
                & " PaymentMode, ChqDDNo, BranchName, BankName, PaymentDate , ChallanStatus "
            ' The VALUES list must follow the column list above one for one. Text and dates go
            ' through GetQuote, while the ids, amounts and status go in as bare numbers.
            ' ChallanStatus is stored as its enum integer, so Paid becomes 1.
            lsSql = lsSql & ")" & vbCrLf & "VALUES(" _
                    & clsFunctions.GetQuote(msBCP_No) & "," & clsFunctions.GetQuote(msArea) & "," & vbCrLf _
                    & clsFunctions.GetQuote(msOwner_Name) & "," & clsFunctions.GetQuote(msArchitect_Name) & "," & vbCrLf _
                    & clsFunctions.GetQuote(msAddress) & "," & clsFunctions.GetQuote(msDeptType) & "," _
                    & mlProposalID & "," & clsFunctions.GetQuote(mdtCreatedOn) & "," & vbCrLf _
                    & clsFunctions.GetQuote(mdtLastModified) & "," & miCreatorClsId & "," _
                    & mlCreatorID & "," & vbCrLf _
                    & clsFunctions.GetQuote(msChallanNo) & "," & clsFunctions.GetQuote(mdtChallanDate) & "," & clsFunctions.GetQuote(msChallanType) & "," & vbCrLf _
                    & mdTotalChallanAmount & "," & mdTotalRadaRodaCharges & "," _
                    & clsFunctions.GetQuote(msPaymentMode) & "," & clsFunctions.GetQuote(msChqDDNo) & "," & vbCrLf _
                    & clsFunctions.GetQuote(msBranchName) & "," & clsFunctions.GetQuote(msBankName) & "," & clsFunctions.GetQuote(mdtPaymentDate) & "," & vbCrLf _
                    & miChallanStatus

            lsSql = lsSql & ")" & vbCrLf
            ' The value returned by AddData becomes ChallanID, which UpdateLORRETORChallan later
            ' uses in its where clause.
            mlChallanID = AddData(lsSql, "ELLANO_TemplateChallan", "TCDataSource")
            CommitTrans(lbStartedHere)
            Return mlChallanID
        Catch ex As Exception
            RollBackTrans(lbStartedHere)
            ' The exception is logged under this method's name and 0 is returned, so the caller
            ' sees no exception.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallan", "CreateLORRETORChallan", ex.Message)
            Return 0
        Finally
        End Try
    End Function
#End Region
#Region "Function to Update Data"
    ''' <summary>
    ''' Returns Object: 1 when no exception occurs and -1 otherwise. Every column is rewritten from
    ''' the fields. An object that was neither loaded nor fully set therefore overwrites the stored
    ''' row with its defaults, for example CreatedOn with the object's creation date.
    ''' </summary>
    Public Function UpdateLORRETORChallan()
        Dim lsSql As String
        Dim lbStartedHere As Boolean
        Try
            lbStartedHere = BeginTrans()
            lsSql = "UPDATE ELLANO_TemplateChallan SET "
            lsSql = lsSql & " ProposalID = " & mlProposalID & "," & vbCrLf _
                    & " CreatedOn = " & clsFunctions.GetQuote(mdtCreatedOn) & "," & vbCrLf _
                    & " LastModified = " & clsFunctions.GetQuote(mdtLastModified) & "," & vbCrLf _
                    & " CreatorClsId = " & miCreatorClsId & "," & vbCrLf _
                    & " CreatorId = " & mlCreatorID & "," & vbCrLf _
                    & " ChallanNo = " & clsFunctions.GetQuote(msChallanNo) & "," & vbCrLf _
                    & " Challandate = " & clsFunctions.GetQuote(mdtChallanDate) & "," & vbCrLf _
                    & " ChallanType = " & clsFunctions.GetQuote(msChallanType) & "," & vbCrLf _
                    & " TotalChallanAmount = " & mdTotalChallanAmount & "," & vbCrLf _
                    & " TotalRadaRodaCharges = " & mdTotalRadaRodaCharges & "," & vbCrLf _
                    & " PaymentMode = " & clsFunctions.GetQuote(msPaymentMode) & "," & vbCrLf _
                    & " ChqDDNo = " & clsFunctions.GetQuote(msChqDDNo) & "," & vbCrLf _
                    & " BranchName = " & clsFunctions.GetQuote(msBranchName) & "," & vbCrLf _
                    & " BankName = " & clsFunctions.GetQuote(msBankName) & "," & vbCrLf _
                    & " PaymentDate = " & clsFunctions.GetQuote(mdtPaymentDate) & "," & vbCrLf _
                    & " BCP_No = " & clsFunctions.GetQuote(msBCP_No) & "," & vbCrLf _
                    & " Area = " & clsFunctions.GetQuote(msArea) & "," & vbCrLf _
                    & " Owner_Name = " & clsFunctions.GetQuote(msOwner_Name) & "," & vbCrLf _
                    & " Architect_Name = " & clsFunctions.GetQuote(msArchitect_Name) & "," & vbCrLf _
                    & " Address = " & clsFunctions.GetQuote(msAddress) & "," & vbCrLf _
                    & " DeptType = " & clsFunctions.GetQuote(msDeptType) & "," & vbCrLf _
                    & " ChallanStatus = " & clsFunctions.GetQuote(miChallanStatus)

            ' ChallanID must already be set, by CreateLORRETORChallan or by a load, before this is
            ' called.
            lsSql = lsSql & " WHERE ChallanId = " & mlChallanID
            ' The result of UpdateData is not inspected, so 1 reports only that no exception was
            ' raised, not that a row changed.
            UpdateData(lsSql, "TCDataSource")
            CommitTrans(lbStartedHere)
            Return 1
        Catch ex As Exception
            RollBackTrans(lbStartedHere)
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallan", "UpdateLORRETORChallan", ex.Message)
            Return -1
        Finally
        End Try
    End Function
#End Region
#Region "Function to Get Data"
    ''' <summary>
    ''' Every filter is optional. "ALL" for type, number or department means no filter, and a comma
    ''' in one of them makes an IN list. The department defaults to "BP", so callers wanting every
    ''' department must pass "ALL". The mlProposalID parameter hides the field of the same name, so
    ''' the filter uses the argument. The method returns Nothing when an exception is logged.
    ''' </summary>
    Public Function GetLORRETORChallan(Optional ByVal mlProposalID As Long = 0, Optional ByVal psChallanType As String = "ALL", Optional ByVal psChallanNo As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miPaymentDue As ChallanStatusEnum = ChallanStatusEnum.AllChallans, Optional ByVal psDeptType As String = "BP", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As System.Windows.Forms.SortOrder = SortOrder.Ascending, Optional ByVal psBCPNo As String = "") As DataSet
        Dim lsSql As String, loDs As DataSet
        Try
            lsSql = "SELECT   BCP_No, Area, Owner_Name, Architect_Name, Address, DeptType, " & vbCrLf _
                & " ChallanId, ProposalID, CreatedOn, LastModified, CreatorClsId, " & vbCrLf _
                & " CreatorId, ChallanNo, Challandate, ChallanType, TotalChallanAmount, TotalRadaRodaCharges," & vbCrLf _
                & " PaymentMode, ChqDDNo, BranchName, BankName, PaymentDate , ChallanStatus"
            ' A nonzero proposal id restricts the rows to that proposal. An id of 0 gives an
            ' always-true condition, so each later filter can be appended with a leading AND.
            If mlProposalID <> 0 Then
                lsSql = lsSql & " FROM ELLANO_TemplateChallan WHERE ProposalID = " & mlProposalID
            ElseIf mlProposalID = 0 Then
                lsSql = lsSql & " FROM ELLANO_TemplateChallan WHERE (ProposalID = " & mlProposalID & " OR 1=1) "
            End If

            If psChallanType <> "ALL" Then
                ' A list such as "A,B" becomes ChallanType in('A','B'). A single value has its
                ' quotes doubled, so O'Neil becomes 'O''Neil'.
                If InStr(1, psChallanType, ",") > 0 Then
                    psChallanType = GetQuotedList(psChallanType)
                    lsSql = lsSql & " AND ChallanType in(" & psChallanType & ")"
                Else
                    lsSql = lsSql & " AND ChallanType =  '" & Replace(psChallanType, "'", "''") & "'"
                End If
            End If
            If psChallanNo <> "ALL" Then
                If InStr(1, psChallanNo, ",") > 0 Then
                    psChallanNo = GetQuotedList(psChallanNo)
                    lsSql = lsSql & " AND ChallanNo in(" & psChallanNo & ")"
                Else
                    lsSql = lsSql & " AND ChallanNo =  '" & Replace(psChallanNo, "'", "''") & "'"
                End If
            End If
            If Len(Trim(CStr(pdtFromDate))) = 0 Then
                pdtFromDate = CDate("01/01/1900")
            End If
            If Len(Trim(CStr(pdtToDate))) = 0 Then pdtFromDate = Today
            ' The " AND " connector and " BETWEEN " operator are passed to
            ' GetDateRangeFilteration, which builds the ChallanDate condition from the two dates.
            lsSql = lsSql & GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            ' AllChallans adds no status filter. Any other value is compared as its integer, so
            ' UnPaid gives ChallanStatus = 0.
            If miPaymentDue <> ChallanStatusEnum.AllChallans Then
                lsSql = lsSql & " AND ChallanStatus =  " & miPaymentDue
            End If

            If psDeptType <> "ALL" Then
                If InStr(1, psDeptType, ",") > 0 Then
                    psDeptType = GetQuotedList(psDeptType)
                    lsSql = lsSql & " AND DeptType in (" & psDeptType & ") "
                Else
                    lsSql = lsSql & " AND DeptType = '" & Replace(psDeptType, "'", "''") & "'  "
                End If
            End If

            ' A non-blank psBCPNo, after trimming, keeps only challans whose proposal has that
            ' value as its BCPNo or its TempNo.
            If psBCPNo.Trim.Length > 0 Then
                lsSql = lsSql & " AND ProposalID in (Select ProposalID From ELLANO_TemplateProposals  Where BCPNo = " & clsFunctions.GetQuote(psBCPNo.Trim, False) & " OR TempNo = " & clsFunctions.GetQuote(psBCPNo.Trim, False) & ")"
            End If

            ' The sort text is used only if it holds nothing but word characters, dots, whitespace
            ' and commas, such as "ChallanDate, ChallanNo". Anything else, such as text with
            ' quotes or parentheses, falls back to ChallanId. SortOrder.None adds no ORDER BY at
            ' all.
            If Len(Trim(psSortOnColumn)) > 0 AndAlso Regex.IsMatch(psSortOnColumn, "^[\w\.\s,]+$") Then
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " ASC "
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by " & psSortOnColumn & " DESC "
                End If
            Else
                If SortBy = SortOrder.Ascending Then
                    lsSql = lsSql & " order by ChallanId ASC"
                ElseIf SortBy = SortOrder.Descending Then
                    lsSql = lsSql & " order by ChallanId DESC"
                End If
            End If
            loDs = GetData(lsSql, "", Nothing, "TCDataSource", Nothing)

            ' Only the first row, in the chosen sort order, is copied into the fields. With no
            ' rows, the fields keep their earlier values. A null in any column makes
            ' Ini_GetPMChallan throw, which lands in the catch and makes the method return
            ' Nothing.
            If loDs.Tables(0).Rows.Count > 0 Then
                Call Ini_GetPMChallan(loDs.Tables(0).Rows(0))
            End If
            Return loDs
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallan", "GetLORRETORChallan", ex.Message)
        Finally
            If Not loDs Is Nothing Then loDs.Dispose()
            loDs = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Splits on commas and quotes each piece with its single quotes doubled, without trimming.
    ''' "A,B'C" gives 'A','B''C', and "A, B" gives 'A',' B' with the space kept.
    ''' </summary>
    Private Function GetQuotedList(ByVal psValues As String) As String
        Dim lsItems() As String = psValues.Split(","c)
        For liIndex As Integer = 0 To lsItems.Length - 1
            lsItems(liIndex) = "'" & Replace(lsItems(liIndex), "'", "''") & "'"
        Next
        Return String.Join(",", lsItems)
    End Function

    ''' <summary>
    ''' Returns the first table of the result as Object, or Nothing on a logged error. When a row is
    ''' found it is loaded into the fields, so the object then stands for that challan and can be
    ''' updated.
    ''' </summary>
    Public Function GetLORRETORChallanByID(ByVal plChallanID As Long)
        Dim lsSql As String, loDt As DataTable
        Try
            lsSql = "SELECT   BCP_NO, Area, Owner_Name, Architect_Name, Address, DeptType, " & vbCrLf _
                & " ChallanId, ProposalID, CreatedOn, LastModified, CreatorClsId, " & vbCrLf _
                & " CreatorId, ChallanNo, Challandate, ChallanType, TotalChallanAmount, TotalRadaRodaCharges," & vbCrLf _
                & " PaymentMode, ChqDDNo, BranchName, BankName, PaymentDate , ChallanStatus from ELLANO_TemplateChallan where "

            lsSql = lsSql & " ChallanID = " & plChallanID
            loDt = GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetLORRETORChallanByID = loDt
            If loDt.Rows.Count > 0 Then
                Ini_GetPMChallan(loDt.Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallan", "GetLORRETORChallanByID", ex.Message)
        Finally
            loDt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns display rows for the challan: owner and PAH names built from the name parts, a
    ''' proposal number, and an address built from the location and plot details. It does not load
    ''' the fields, since its columns differ from those Ini_GetPMChallan reads.
    ''' </summary>
    Public Function GetLORRETORChallanProposalDetail(ByVal plChallanID As Long) As DataTable
        Dim lsSql As String, loDt As DataTable
        Try
            Dim lsSqlFormat As String
            lsSqlFormat = UCase(GetDataSourceType())
            ' The two queries differ only in syntax. The Oracle form joins strings with || and
            ' tests blank parts with Is Null, since Oracle stores an empty string as null. The
            ' other form uses + and compares the trimmed text with ''. The non-Oracle form also
            ' returns PaymentMode.
            If lsSqlFormat = "ORACLE" Then
                ' BCP_NO is the proposal's BCPNo, or its TempNo when BCPNo is blank, while BPNO
                ' keeps the number stored on the challan. Address is LocationName followed by each
                ' non-blank label and value. A location with only a plot number gives the name,
                ' then " Plot NO: " and the number.
                lsSql = "SELECT  BPTP.ProposalID as ProposalID,BPTP.ArchitectTypeName as Architect_Name, BPTP.Casetype, BPTP.RevNo, BPTP.OwnerFname || ' ' || BPTP.OwnerMName || ' ' || BPTP.OwnerLName as Owner_Name," & vbCrLf _
                    & " BPTP.PahFname || ' ' || BPTP.PahMName || ' ' || BPTP.PahLName as PAH_Name,BPTC.DeptType," & vbCrLf _
                    & " Case When rtrim(ltrim(BPTP.BCPNo)) Is Null Then  BPTP.TempNo  Else BPTP.BCPNo end as BCP_NO,BPTC.BCP_NO as BPNO," & vbCrLf _
                    & " RL.LocationName || Case When rtrim(ltrim(BPTP.TikaNo)) Is Null Then  ' '  Else  ' Survey NO: ' || BPTP.TikaNo End " & vbCrLf _
                    & "|| Case When rtrim(ltrim(BPTP.HISSANO)) Is Null Then ' ' Else  ' Hissa NO: ' || BPTP.HISSANO End " & vbCrLf _
                    & "|| Case When rtrim(ltrim(BPTP.PlotNo)) Is Null Then ' ' Else + ' Plot NO: ' || BPTP.PlotNo  End " & vbCrLf _
                    & "|| Case When rtrim(ltrim(BPTP.FinalPlotNo)) Is Null Then ' ' Else  ' Final Plot NO: ' || BPTP.FinalPlotNo End " & vbCrLf _
                    & "|| Case When rtrim(ltrim(BPTP.CTSNo)) Is Null Then ' ' Else  ' CTS NO: ' || BPTP.CTSNo End as Address," & vbCrLf _
                    & " TotalChallanAmount,TotalRadaRodaCharges,BPTC.ChallanNo as ChallanNo,BPTC.Area as Area from ELLANO_TemplateChallan BPTC" & vbCrLf _
                    & " INNER JOIN ELLANO_TemplateProposals BPTP ON BPTP.ProposalId = BPTC.ProposalId  " & vbCrLf _
                    & " INNER JOIN " & clsFunctions.GetDatabaseName("DataSource") & "." & DBUser & "Record" & "$location RL ON RL.LocationId = BPTP.Areacode " _
                    & " where "
            Else
                lsSql = "SELECT  BPTP.ProposalID as ProposalID,BPTP.ArchitectTypeName as Architect_Name, BPTP.Casetype, BPTP.RevNo, BPTP.OwnerFname + ' ' + BPTP.OwnerMName + ' ' + BPTP.OwnerLName as Owner_Name," & vbCrLf _
                    & " BPTP.PahFname + ' ' + BPTP.PahMName + ' ' + BPTP.PahLName as PAH_Name,BPTC.DeptType," & vbCrLf _
                    & " Case rtrim(ltrim(BPTP.BCPNo))  When '' Then  BPTP.TempNo  Else BPTP.BCPNo end as BCP_NO,BPTC.BCP_NO as BPNO," & vbCrLf _
                    & " RL.LocationName + Case rtrim(ltrim(BPTP.TikaNo)) When '' Then  ''  Else + ' Survey NO: ' + BPTP.TikaNo End " & vbCrLf _
                    & "+ Case rtrim(ltrim(BPTP.HISSANO)) When '' Then '' Else + ' Hissa NO: '+ BPTP.HISSANO End " & vbCrLf _
                    & "+ Case rtrim(ltrim(BPTP.PlotNo)) When '' Then '' Else + ' Plot NO: '+ BPTP.PlotNo  End " & vbCrLf _
                    & "+ Case rtrim(ltrim(BPTP.FinalPlotNo)) When '' Then '' Else + ' Final Plot NO: '+ BPTP.FinalPlotNo End " & vbCrLf _
                    & "+ Case rtrim(ltrim(BPTP.CTSNo)) When '' Then '' Else + ' CTS NO: '+ BPTP.CTSNo End as Address," & vbCrLf _
                    & " TotalChallanAmount,TotalRadaRodaCharges,BPTC.ChallanNo as ChallanNo,BPTC.Area as Area,PaymentMode from ELLANO_TemplateChallan BPTC" & vbCrLf _
                    & " INNER JOIN ELLANO_TemplateProposals BPTP ON BPTP.ProposalId = BPTC.ProposalId  " & vbCrLf _
                    & " INNER JOIN " & clsFunctions.GetDatabaseName("DataSource") & "." & DBUser & "Record" & "$location RL ON RL.LocationId = BPTP.Areacode " _
                    & " where "
            End If
            lsSql = lsSql & " BPTC.ChallanID = " & plChallanID
            ' Both forms join a location table whose name is composed at run time from
            ' GetDatabaseName("DataSource"), DBUser and "Record$location", matched on the
            ' proposal's Areacode. Being inner joins, they return no row for a challan whose
            ' proposal or location row is absent.
            loDt = GetData(lsSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetLORRETORChallanProposalDetail = loDt
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallan", "GetLORRETORChallanProposalDetail", ex.Message)
        Finally
            loDt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies every column of a challan row into the fields, so the row must contain all of these
    ''' columns, as the rows from GetLORRETORChallan and GetLORRETORChallanByID do. CStr, CInt,
    ''' CLng, CDate and CDbl throw on DBNull. A null in any column therefore stops the load partway,
    ''' leaving the earlier fields already overwritten.
    ''' </summary>
    Friend Sub Ini_GetPMChallan(ByVal ayDatarow As DataRow)
        msBCP_No = CStr(ayDatarow.Item("BCP_NO"))
        msArea = CStr(ayDatarow.Item("Area"))
        msOwner_Name = CStr(ayDatarow.Item("Owner_Name"))
        msArchitect_Name = CStr(ayDatarow.Item("Architect_Name"))
        msAddress = CStr(ayDatarow.Item("Address"))
        msDeptType = CStr(ayDatarow.Item("DeptType"))
        msPaymentMode = CStr(ayDatarow.Item("PaymentMode"))
        msChqDDNo = CStr(ayDatarow.Item("ChqDDNo"))
        msBranchName = CStr(ayDatarow.Item("BranchName"))
        msBankName = CStr(ayDatarow.Item("BankName"))
        msChallanType = CStr(ayDatarow.Item("ChallanType"))
        msChallanNo = CStr(ayDatarow.Item("ChallanNo"))
        miCreatorClsId = CInt(ayDatarow.Item("CreatorClsId"))
        mlChallanID = CLng(ayDatarow.Item("ChallanId"))
        mlProposalID = CLng(ayDatarow.Item("ProposalID"))
        mlCreatorID = CLng(ayDatarow.Item("CreatorId"))
        mdtChallanDate = CDate(ayDatarow.Item("Challandate"))
        mdtCreatedOn = CDate(ayDatarow.Item("CreatedOn"))
        mdtLastModified = CDate(ayDatarow.Item("LastModified"))
        mdtPaymentDate = CDate(ayDatarow.Item("PaymentDate"))
        mdTotalChallanAmount = CDbl(ayDatarow.Item("TotalChallanAmount"))
        mdTotalRadaRodaCharges = CDbl(ayDatarow.Item("TotalRadaRodaCharges"))
        ' The stored integer is cast to the enum without a range check, so a value outside 0 to 3
        ' is kept as it is.
        miChallanStatus = CType(CInt(ayDatarow.Item("ChallanStatus")), ChallanStatusEnum)
    End Sub
#End Region

#Region " Delete Challan "

    ''' <summary>
    ''' Takes one id or a comma list such as "12, 15". It returns Object: 1 when both deletes run
    ''' and -1 after any exception.
    ''' </summary>
    Public Function DeleteChallan(ByVal plChallanID As String)
        Dim lsSql As String, lbStartedHere As Object, lsWhereClause As String
        Try
            lbStartedHere = BeginTrans()
            ' The check runs after BeginTrans, so a rejected list such as "12;13" or "12,,15" goes
            ' through the catch, which rolls back, logs and returns -1.
            If Not Regex.IsMatch(plChallanID, "^\s*\d+(\s*,\s*\d+)*\s*$") Then
                Throw New ArgumentException("Invalid challan id list.")
            End If
            ' The validated text is inserted unchanged, so "12, 15" becomes where ChallanID In
            ' (12, 15).
            If InStr(1, plChallanID, ",") > 0 Then
                lsWhereClause = " where ChallanID In (" & plChallanID & ")"
            Else
                lsWhereClause = " where ChallanID = " & plChallanID
            End If
            'Delete from ELLANO_CHALLANBUDGETDETAIL
            lsSql = "Delete From ELLANO_CHALLANBUDGETDETAIL " & lsWhereClause
            ' Rows for the same ids in ELLANO_CHALLANBUDGETDETAIL are removed before the challan
            ' rows. Both deletes run inside the one transaction, so a failure in either reaches
            ' RollBackTrans.
            DeleteData(lsSql, "TCDataSource")
            'Delete from ELLANO_TemplateChallan
            lsSql = "Delete From ELLANO_TemplateChallan " & lsWhereClause
            DeleteData(lsSql, "TCDataSource")
            CommitTrans(lbStartedHere)
            Return 1
        Catch ex As Exception
            RollBackTrans(lbStartedHere)
            DeleteChallan = -1
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORChallan", "GetLORRETORChallan", ex.Message)
        End Try
    End Function

#End Region

End Class
