' Keeps one row of the BP_SanctionDetails table in memory as properties and moves it to and from
' the database on the "TCDataSource" connection. GetSanctionDetailsRecord copies the first
' matching row into the properties through Ini_CALRERASanctionDetails. CreateSanctionDetails
' inserts the current property values, and UpdateSanctionDetails writes them back over existing
' rows. GetListOfSanctionRecords returns a DataSet of all rows for a proposal without touching the
' properties. Because both writers send every column from the properties, a caller must fill all
' of them, usually by loading a record first, before creating or updating.
Imports System
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports CoUtility.CitizenDetails


Public Class CALRERASanctionDetails

    Private mlProposalID As Long
    Private mdFSIResidential As Double
    Private mdFSINonResidential As Double
    Private mdResiTenaments As Double
    Private mdResiProffOffices As Double
    Private mdNonResiShops As Double
    Private mdNonResiOffices As Double
    Private mdNonResiUnits As Double
    Private mdTotalResi_NonResi As Double
    Private msCCNO As String
    ''' <summary>
    ''' Unset CCDate and ValidUpto hold 1/1/1900 instead of Date's default of 1/1/0001, so a row
    ''' written without setting them stores that date.
    ''' </summary>
    Private mdtCCDate As Date = #1/1/1900#
    Private mdPlinthArea As Double
    Private mlCertificateId As Long
    Private mlCertificateType As Integer
    Private mdtValidUpto As Date = #1/1/1900#
    Private msRemarks As String
    Private mICCPermitFlag As Integer
    Private msSanctionBy As String
    Private mdXCoordinate As String
    Private mdYCoordinate As String
    Private mdtLastSignedOn As Date
    Private mdXCoordinate1 As String
    Private mdYCoordinate1 As String
    Private mdtLastSignedOn1 As Date
    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property FSIResidential() As Double
        Get
            Return mdFSIResidential
        End Get
        Set(ByVal Value As Double)
            mdFSIResidential = Value
        End Set
    End Property

    Public Property FSINonResidential() As Double
        Get
            Return mdFSINonResidential
        End Get
        Set(ByVal Value As Double)
            mdFSINonResidential = Value
        End Set
    End Property

    Public Property ResiTenaments() As Double
        Get
            Return mdResiTenaments
        End Get
        Set(ByVal Value As Double)
            mdResiTenaments = Value
        End Set
    End Property


    Public Property ResiProffOffices() As Double
        Get
            Return mdResiProffOffices
        End Get
        Set(ByVal Value As Double)
            mdResiProffOffices = Value
        End Set
    End Property

    Public Property NonResiShops() As Double
        Get
            Return mdNonResiShops
        End Get
        Set(ByVal Value As Double)
            mdNonResiShops = Value
        End Set
    End Property

    Public Property NonResiOffices() As Double
        Get
            Return mdNonResiOffices
        End Get
        Set(ByVal Value As Double)
            mdNonResiOffices = Value
        End Set
    End Property

    Public Property NonResiUnits() As Double
        Get
            Return mdNonResiUnits
        End Get
        Set(ByVal Value As Double)
            mdNonResiUnits = Value
        End Set
    End Property

    Public Property TotalResi_NonResi() As Double
        Get
            Return mdTotalResi_NonResi
        End Get
        Set(ByVal Value As Double)
            mdTotalResi_NonResi = Value
        End Set
    End Property


    Public Property CCNO() As String
        Get
            Return msCCNO
        End Get
        Set(ByVal Value As String)
            msCCNO = Value
        End Set
    End Property

    Public Property CCDate() As Date
        Get
            Return mdtCCDate
        End Get
        Set(ByVal Value As Date)
            mdtCCDate = Value
        End Set
    End Property

    Public Property PlinthArea() As Double
        Get
            Return mdPlinthArea
        End Get
        Set(ByVal Value As Double)
            mdPlinthArea = Value
        End Set
    End Property

    Public Property CertificateID() As Long
        Get
            Return mlCertificateId
        End Get
        Set(ByVal Value As Long)
            mlCertificateId = Value
        End Set
    End Property

    Public Property CertificateType() As Integer
        Get
            Return mlCertificateType
        End Get
        Set(ByVal Value As Integer)
            mlCertificateType = Value
        End Set
    End Property

    Public Property ValidUpto() As Date
        Get
            Return mdtValidUpto
        End Get
        Set(ByVal Value As Date)
            mdtValidUpto = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal Value As String)
            msRemarks = Value
        End Set
    End Property

    Public Property CCPemitFlag() As Integer
        Get
            Return mICCPermitFlag
        End Get
        Set(ByVal Value As Integer)
            mICCPermitFlag = Value
        End Set
    End Property

    Public Property SanctionBy() As String
        Get
            Return msSanctionBy
        End Get
        Set(ByVal Value As String)
            msSanctionBy = Value
        End Set
    End Property

    Public Property XCoordinate() As Double
        Get
            Return mdXCoordinate
        End Get
        Set(ByVal Value As Double)
            mdXCoordinate = Value
        End Set
    End Property

    Public Property YCoordinate() As Double
        Get
            Return mdYCoordinate
        End Get
        Set(ByVal Value As Double)
            mdYCoordinate = Value
        End Set
    End Property

    Public Property LastSignedOn() As Date
        Get
            Return mdtLastSignedOn
        End Get
        Set(ByVal Value As Date)
            mdtLastSignedOn = Value
        End Set
    End Property

    Public Property XCoordinate1() As Double
        Get
            Return mdXCoordinate1
        End Get
        Set(ByVal Value As Double)
            mdXCoordinate1 = Value
        End Set
    End Property

    Public Property YCoordinate1() As Double
        Get
            Return mdYCoordinate1
        End Get
        Set(ByVal Value As Double)
            mdYCoordinate1 = Value
        End Set
    End Property

    Public Property LastSignedOn1() As Date
        Get
            Return mdtLastSignedOn1
        End Get
        Set(ByVal Value As Date)
            mdtLastSignedOn1 = Value
        End Set
    End Property


    ''' <summary>
    ''' Inserts one BP_SanctionDetails row inside its own transaction. Column values come straight
    ''' from the properties. CertificateID is not in the column list and is never read back from the
    ''' table. On success it returns mlCertificateId as it stood before the call, and on any
    ''' exception it returns -1.
    ''' </summary>
    Public Function CreateSanctionDetails()
        Dim lbStartTranx As Boolean
        Dim lsSQL As String
        Try
            ' The flag returned here is passed to both CommitTrans and RollBackTrans, so either
            ' one acts on the same transaction state that BeginTrans reported.
            lbStartTranx = BeginTrans("TCDataSource")
            ' The 23 column names here must stay in the same order as the 23 values appended
            ' below. Adding or moving a column means changing both lists together.
            lsSQL = "INSERT INTO BP_SanctionDetails( ProposalID,FSIResidential,FSINonResidential,ResiTenaments,ResiProffOffices, " & vbCrLf & _
                    " NonResiShops,NonResiOffices,NonResiUnits,TotalResi_NonResi, " & vbCrLf & _
                    " CCNO,CCDate,PlinthArea,CertificateType,ValidUpto,Remarks,CC_Pemit_Flag, SanctionBy, XCoordinate, YCoordinate, LastSignedOn,  XCoordinate1, YCoordinate1, LastSignedOn1 " & _
                    ")" & vbCrLf & _
                    "VALUES("

            ' Numeric properties are joined into the SQL as their string form, with no quoting, so
            ' these nine values fill the first nine columns in order.
            lsSQL = lsSQL & mlProposalID & "," & FSIResidential & "," & _
                            FSINonResidential & "," & vbCrLf & _
                            ResiTenaments & "," & ResiProffOffices & "," & vbCrLf & _
                            NonResiShops & "," & NonResiOffices & "," & vbCrLf & _
                            NonResiUnits & "," & TotalResi_NonResi & ","

            ' Text and date values go through clsFunctions.GetQuote, while numbers are appended
            ' bare.
            lsSQL &= clsFunctions.GetQuote(CCNO) & ","
            lsSQL &= clsFunctions.GetQuote(CCDate) & ","
            lsSQL &= mdPlinthArea & ","
            lsSQL &= CertificateType & ","
            ' The N is placed right before the quoted Remarks value, so the database reads Remarks
            ' as a national (Unicode) string literal.
            lsSQL &= clsFunctions.GetQuote(ValidUpto) & ", N"
            lsSQL &= clsFunctions.GetQuote(Remarks) & ","
            lsSQL &= CCPemitFlag & ","
            lsSQL &= clsFunctions.GetQuote(msSanctionBy) & ","
            lsSQL &= XCoordinate & ","
            lsSQL &= YCoordinate & ","
            lsSQL &= clsFunctions.GetQuote(mdtLastSignedOn) & ","
            lsSQL &= XCoordinate1 & ","
            lsSQL &= YCoordinate1 & ","
            lsSQL &= clsFunctions.GetQuote(mdtLastSignedOn1)
            lsSQL &= ")"

            Call AddData(lsSQL, "BP_SanctionDetails", "TCDataSource")

            Call CommitTrans(lbStartTranx, "TCDataSource")

            ' Reached only after the commit, so callers can treat -1 as failure and any other
            ' value as success.
            Return mlCertificateId

        Catch expError As Exception
            ' The failure is logged rather than rethrown, so callers learn of it only through the
            ' -1 result.
            Call RollBackTrans(lbStartTranx, "TCDataSource")

            CreateSanctionDetails = -1
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERASanctionDetails", _
                                "CreateSanctionDetails", expError.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Loads the first matching row into this object's properties. Every filter is optional, and a
    ''' filter is skipped when its argument is -1 or blank. With no filters, the query covers the
    ''' whole table, and only its first row is used. The function returns no value. If nothing
    ''' matches, the properties keep whatever values they held before.
    ''' </summary>
    Public Function GetSanctionDetailsRecord(Optional ByVal plProposalID As Long = -1, _
    Optional ByVal plCCPermitFlag As Long = -1, _
    Optional ByVal plCertificateID As Long = -1, _
    Optional ByVal psCertificateNo As String = "", _
    Optional ByVal piCertificateType As Short = -1)

        Dim lsSQL As String
        Dim lDataSet As New Data.DataSet
        Try
            lsSQL = "SELECT  ProposalID,FSIResidential,FSINonResidential,ResiTenaments,ResiProffOffices, " & vbCrLf & _
                    " NonResiShops,NonResiOffices,NonResiUnits,TotalResi_NonResi,CCNO,CCDate," & vbCrLf & _
                    " PlinthArea,CERTIFICATEID,CertificateType,ValidUpto,Remarks,CC_Pemit_Flag, SanctionBy, XCoordinate, YCoordinate, LastSignedOn,   XCoordinate1, YCoordinate1, LastSignedOn1 "
            ' The constant 1 = 1 condition lets each optional filter below start with " And ",
            ' whichever filters are used.
            lsSQL &= " FROM BP_SanctionDetails WHERE 1 = 1 "

            If plProposalID <> -1 Then
                lsSQL = lsSQL & " And ProposalID = " & plProposalID
            End If

            ' Matches the CC_Pemit_Flag column, which is the same value the CCPemitFlag property
            ' reads and writes.
            If plCCPermitFlag <> -1 Then
                lsSQL = lsSQL & " And CC_Pemit_Flag = " & plCCPermitFlag
            End If

            If piCertificateType <> -1 Then
                lsSQL = lsSQL & " And CertificateType = " & piCertificateType
            End If

            If plCertificateID <> -1 Then
                lsSQL = lsSQL & " And CERTIFICATEID = " & plCertificateID
            End If

            If Trim(psCertificateNo) <> "" Then
                ' This is a prefix match on the certificate number, and each apostrophe is doubled
                ' to stay inside the literal. For example, AB'1 becomes CCNO Like 'AB''1%', which
                ' matches AB'1, AB'10 and so on.
                lsSQL = lsSQL & " And  CCNO Like '" & Replace(psCertificateNo, "'", "''") & "%'"
            End If

            lDataSet = GetData(lsSQL, , , "TCDataSource")
            ' Only row 0 is copied. When several rows match, the others are ignored, and their
            ' order is whatever the database returns without an ORDER BY.
            If lDataSet.Tables(0).Rows.Count > 0 Then
                Call Ini_CALRERASanctionDetails(lDataSet.Tables(0).Rows(0))
            End If

        Catch excError As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERASanctionDetails", _
                                "GetSanctionDetailsRecord", excError.Message)
        Finally
            ' Runs on success and failure alike. The properties were already copied out of the
            ' row, so disposing the DataSet loses nothing.
            lDataSet.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Returns every sanction row for one proposal as a DataSet and leaves the object's properties
    ''' unchanged. Its optional arguments narrow and order the rows. On an exception it logs the
    ''' error and returns Nothing, so callers must check for that before using Tables(0).
    ''' </summary>
    Public Function GetListOfSanctionRecords(ByVal plProposalID As Long, _
    Optional ByVal piCertificateType As Short = -1, Optional ByVal psSortBy As Boolean = False, Optional ByVal piCType As String = "-1", Optional ByVal psSortByValues As String = "CertificateType") As System.Data.DataSet

        Dim lsSQL As String
        Try
            lsSQL = "SELECT  ProposalID,FSIResidential,FSINonResidential,ResiTenaments,ResiProffOffices, " & vbCrLf & _
                                            " NonResiShops,NonResiOffices,NonResiUnits,TotalResi_NonResi,CCNO,CCDate," & vbCrLf & _
                                            " PlinthArea,CERTIFICATEID,CertificateType,ValidUpto,Remarks,CC_Pemit_Flag, SanctionBy, XCoordinate, YCoordinate, LastSignedOn,   XCoordinate1, YCoordinate1, LastSignedOn1 "
            lsSQL &= " FROM BP_SanctionDetails WHERE ProposalID = " & plProposalID
            ' Although the parameter is named piCertificateType, it filters on the CC_Pemit_Flag
            ' column. CertificateType is filtered through piCType below.
            If piCertificateType <> -1 Then
                lsSQL = lsSQL & " And CC_Pemit_Flag = " & piCertificateType
            End If

            ' piCType is a comma-separated list of certificate types. Entries that are not numeric
            ' are dropped, and each kept entry is rebuilt with CLng, so only whole numbers reach
            ' the SQL. For example, "1, 3,x" becomes IN (1,3).
            If Trim(piCType) <> "-1" Then
                Dim lsTypes As String = ""
                For Each lsType As String In Split(piCType, ",")
                    If IsNumeric(lsType) Then
                        If lsTypes <> "" Then lsTypes &= ","
                        lsTypes &= CLng(lsType)
                    End If
                Next
                If lsTypes <> "" Then
                    lsSQL = lsSQL & " And CertificateType IN (" & lsTypes & ")"
                Else
                    ' The list was given but no entry was numeric, such as "x,y". The always-false
                    ' condition then returns an empty table instead of dropping the filter.
                    lsSQL = lsSQL & " And 1 = 0"
                End If
            End If

            ' The sort text is pasted into ORDER BY. It may contain only letters, digits,
            ' underscore, comma, space and dot, which allows values such as "CCDate, CCNO". Text
            ' with any other character, such as "CCDate)", is replaced by CertificateType.
            If psSortByValues Like "*[!A-Za-z0-9_, .]*" Then
                psSortByValues = "CertificateType"
            End If

            ' A Boolean is always True or False, so every query gets an ORDER BY. The default of
            ' False sorts in descending order.
            If psSortBy = True Then
                lsSQL = lsSQL & " Order By " & psSortByValues & " ASC "
            ElseIf psSortBy = False Then
                lsSQL = lsSQL & " Order By " & psSortByValues & " DESC "
            End If

            Dim lData As DataSet = GetData(lsSQL, , , "TCDataSource")

            Return lData

        Catch excError As Exception
            ' The error is logged under the name GetSanctionDetailsRecord, so log entries from the
            ' two read methods are not told apart by that field.
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERASanctionDetails", _
                                "GetSanctionDetailsRecord", excError.Message)
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Copies each column of a BP_SanctionDetails row into the matching property by name. The row
    ''' must contain every column listed, including CertificateID. A missing column or a DBNull
    ''' value that cannot convert throws an exception partway through, and the properties copied
    ''' before that point stay overwritten.
    ''' </summary>
    Friend Sub Ini_CALRERASanctionDetails(ByVal pyDataRow As System.Data.DataRow)

        ProposalID = pyDataRow("ProposalID")
        FSIResidential = pyDataRow("FSIResidential")
        FSINonResidential = pyDataRow("FSINonResidential")
        ResiTenaments = pyDataRow("ResiTenaments")
        ResiProffOffices = pyDataRow("ResiProffOffices")
        NonResiShops = pyDataRow("NonResiShops")
        NonResiOffices = pyDataRow("NonResiOffices")
        NonResiUnits = pyDataRow("NonResiUnits")
        TotalResi_NonResi = pyDataRow("TotalResi_NonResi")
        CCNO = pyDataRow("CCNO")
        CCDate = pyDataRow("CCDate")
        PlinthArea = pyDataRow("PlinthArea")
        CertificateID = pyDataRow("CertificateID")
        CertificateType = pyDataRow("CertificateType")
        ValidUpto = pyDataRow("ValidUpto")
        Remarks = pyDataRow("Remarks")
        CCPemitFlag = pyDataRow("CC_Pemit_Flag")
        SanctionBy = pyDataRow("SanctionBy")
        XCoordinate = pyDataRow("XCoordinate")
        YCoordinate = pyDataRow("YCoordinate")
        LastSignedOn = pyDataRow("LastSignedOn")
        XCoordinate1 = pyDataRow("XCoordinate1")
        YCoordinate1 = pyDataRow("YCoordinate1")
        LastSignedOn1 = pyDataRow("LastSignedOn1")


    End Sub

    ''' <summary>
    ''' Overwrites every column except ProposalID and CertificateID on all rows with the current
    ''' ProposalID, inside one transaction. Fields left at their defaults are written too, so the
    ''' record is normally loaded first. The optional arguments narrow the rows by CC_Pemit_Flag and
    ''' by exact CCNO. The function returns no value, and errors are only logged.
    ''' </summary>
    Public Function UpdateSanctionDetails(Optional ByVal plCertificateType As Long = -1, _
    Optional ByVal psCCNO As String = "")

        Dim lbStartTranx As Boolean
        Dim lsSQL As String

        Try
            lbStartTranx = BeginTrans("TCDataSource")

            lsSQL = "UPDATE BP_SanctionDetails SET "
            lsSQL = lsSQL & " FSIResidential =  " & FSIResidential & _
                "," & vbCrLf & " FSINonResidential =  " & FSINonResidential & _
                "," & vbCrLf & " ResiTenaments =  " & ResiTenaments & _
                "," & vbCrLf & " ResiProffOffices =  " & ResiProffOffices & _
                "," & vbCrLf & " NonResiShops =  " & NonResiShops & _
                "," & vbCrLf & " NonResiOffices =  " & NonResiOffices & _
                "," & vbCrLf & " NonResiUnits =  " & NonResiUnits & _
                "," & vbCrLf & " TotalResi_NonResi =  " & TotalResi_NonResi & _
                "," & vbCrLf & " CCNO  =  " & clsFunctions.GetQuote(CCNO) & _
                "," & vbCrLf & " CCDate =  " & clsFunctions.GetQuote(CCDate) & _
                "," & vbCrLf & " PlinthArea = " & mdPlinthArea & _
                "," & vbCrLf & " Certificatetype  =  " & CertificateType & _
                "," & vbCrLf & " ValidUpto  =  " & clsFunctions.GetQuote(ValidUpto) & _
                "," & vbCrLf & " Remarks =  N" & clsFunctions.GetQuote(Remarks) & _
                "," & vbCrLf & " CC_Pemit_Flag = " & CCPemitFlag & _
                "," & vbCrLf & " XCoordinate = " & XCoordinate & _
                "," & vbCrLf & " YCoordinate = " & YCoordinate & _
                "," & vbCrLf & " LastSignedOn =  " & clsFunctions.GetQuote(mdtLastSignedOn) & _
                "," & vbCrLf & " XCoordinate1 = " & XCoordinate1 & _
                "," & vbCrLf & " YCoordinate1 = " & YCoordinate1 & _
                "," & vbCrLf & " LastSignedOn1 =  " & clsFunctions.GetQuote(mdtLastSignedOn1) & _
                "," & vbCrLf & " SanctionBy= " & clsFunctions.GetQuote(msSanctionBy)
            ' Without the optional filters, every row for the proposal gets the same values. This
            ' matters when a proposal has several certificate rows.
            lsSQL = lsSQL & " WHERE ProposalID = " & ProposalID

            ' plCertificateType is matched against CC_Pemit_Flag, the same column that
            ' GetListOfSanctionRecords filters with its piCertificateType argument.
            If plCertificateType <> -1 Then
                lsSQL = lsSQL & " And CC_Pemit_Flag = " & plCertificateType
            End If

            If Trim(psCCNO) <> "" Then
                ' Unlike the Like filter in GetSanctionDetailsRecord, this is an exact match, and
                ' apostrophes are doubled in the same way.
                lsSQL = lsSQL & " And CCNO = '" & Replace(psCCNO, "'", "''") & "'"
            End If

            Call UpdateData(lsSQL, "TCDataSource")

            Call CommitTrans(lbStartTranx, "TCDataSource")

        Catch expError As Exception
            ' The transaction is rolled back with the flag from BeginTrans, and the exception is
            ' logged rather than rethrown, so a failed update gives the caller no signal.
            Call RollBackTrans(lbStartTranx, "TCDataSource")

            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERASanctionDetails", _
                                "UpdateSanctionDetails", expError.Message)
        Finally

        End Try

    End Function
End Class
