' Holds one row of the B_ConsultantDetails table in private fields exposed through properties, and
' moves it to and from the "TCDataSource" data source with SQL text built in StringBuilders. The
' lookup methods run a select and hand the first returned row to Ini_ConsultantDetails, which
' fills every property; when nothing matches they set the proposal id field to 0, which callers
' can test afterwards. Save inserts the current field values, Update writes them back to the row
' keyed by Id, and UpdateByConsultantId and DeleteByProposalID act on rows matched by their
' arguments without touching this object's fields. Every method logs failures through ErrorLog;
' only Update rethrows, while the others swallow the error and return -1 (Save), Nothing, or leave
' the fields unchanged.
#Region "Namespaces"

Option Strict Off
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Text
Imports System.Data
Imports System.Data.OracleClient
Imports CSMsgFlow

#End Region

#Region "B_ConsultantDetails Class "

#Region "Introduction"
Public Class B_ConsultantDetails

#End Region

#Region "Private Variables"
    ''' <summary>
    ''' Database key of the row; Save sets it from the value AddData returns, Ini_ConsultantDetails
    ''' sets it from the Id column, and Update uses it in its WHERE clause.
    ''' </summary>
    Private miId As Integer
    Private miProposalId As Integer
    ''' <summary>
    ''' Integer field behind the ConsultantId property; it is appended unquoted to the SQL text in
    ''' Save and Update.
    ''' </summary>
    Private msConsultantId As Integer
    Private msConsultantName As String
    Private msAddress As String
    Private msEmail As String
    Private msMobileNumber As String
    Private mdtExpirydate As Date
    Private msResidentialAddress As String
    Private msRegistrationNumber As String
    Private mdtLicenseDate As Date
    Private mdtValidUpTo As Date
    Private msPANCardNo As String
    Private msAadharCardNo As String
    Private miConsultantType As Integer
    '''Remarks Page Report On Appoint of Technical Consultant ''14/Aug/2006
    Private miLocalBodyType As Integer
    Private msLocalBodyName As String
    ''' Response Page 
    Private miMessageID As Integer
    ''' <summary>
    ''' Backs ConsIdnCode; it is stored and read as a plain string column.
    ''' </summary>
    Private msConsIdnCode As String
#End Region

#Region "Public Properties"
    Public Property Id() As Integer
        Get
            Return miId
        End Get

        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get

        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Public Property ConsultantId() As Integer
        Get
            Return msConsultantId
        End Get

        Set(ByVal Value As Integer)
            msConsultantId = Value
        End Set
    End Property
    Public Property ConsultantName() As String
        Get
            Return msConsultantName
        End Get

        Set(ByVal Value As String)
            msConsultantName = Value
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
    Public Property Email() As String
        Get
            Return msEmail
        End Get

        Set(ByVal Value As String)
            msEmail = Value
        End Set
    End Property
    Public Property MobileNumber() As String
        Get
            Return msMobileNumber
        End Get

        Set(ByVal Value As String)
            msMobileNumber = Value
        End Set
    End Property
    Public Property Expirydate() As Date
        Get
            Return mdtExpirydate
        End Get

        Set(ByVal Value As Date)
            mdtExpirydate = Value
        End Set
    End Property
    Public Property ResidentialAddress() As String
        Get
            Return msResidentialAddress
        End Get

        Set(ByVal Value As String)
            msResidentialAddress = Value
        End Set
    End Property
    Public Property RegistrationNumber() As String
        Get
            Return msRegistrationNumber
        End Get

        Set(ByVal Value As String)
            msRegistrationNumber = Value
        End Set
    End Property
    Public Property LicenseDate() As Date
        Get
            Return mdtLicenseDate
        End Get

        Set(ByVal Value As Date)
            mdtLicenseDate = Value
        End Set
    End Property
    Public Property ValidUpTo() As Date
        Get
            Return mdtValidUpTo
        End Get

        Set(ByVal Value As Date)
            mdtValidUpTo = Value
        End Set
    End Property
    Public Property PANCardNo() As String
        Get
            Return msPANCardNo
        End Get

        Set(ByVal Value As String)
            msPANCardNo = Value
        End Set
    End Property
    Public Property AadharCardNo() As String
        Get
            Return msAadharCardNo
        End Get

        Set(ByVal Value As String)
            msAadharCardNo = Value
        End Set
    End Property
    Public Property ConsultantType() As Integer
        Get
            Return miConsultantType
        End Get

        Set(ByVal Value As Integer)
            miConsultantType = Value
        End Set
    End Property

    Public Property LocalBodyType() As Integer
        Get
            Return miLocalBodyType
        End Get

        Set(ByVal Value As Integer)
            miLocalBodyType = Value
        End Set
    End Property
    Public Property LocalBodyName() As String
        Get
            Return msLocalBodyName
        End Get

        Set(ByVal Value As String)
            msLocalBodyName = Value
        End Set
    End Property

    '''Response Page 16/Sep/2006
    Public Property MessageId() As String
        Get
            ' Exposes the integer as text, so a stored 12 reads back as "12"; the setter's CInt
            ' throws on text that is not numeric, including an empty string.
            Return CStr(miMessageID)
        End Get
        Set(ByVal Value As String)
            miMessageID = CInt(Value)
        End Set
    End Property
    Public Property ConsIdnCode() As String
        Get
            Return msConsIdnCode
        End Get
        Set(ByVal Value As String)
            msConsIdnCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns Object because no type is declared: the proposal id on success or -1 on any failure.
    ''' Numbers are appended as raw digits, while strings and dates pass through GetQuote before
    ''' being placed in the VALUES list.
    ''' </summary>
    Public Function Save()

        Dim lsSQL As StringBuilder = New StringBuilder
        Dim lbStartedTrans As Boolean
        Try


            ' The column list order must match the order in which values are appended below;
            ' adding a column means appending its value at the same position.
            lsSQL = lsSQL.Append(" Insert Into B_ConsultantDetails ").Append(" ( ProposalId,ConsultantId,ConsultantName,Address,Email,MobileNumber,Expirydate, ResidentialAddress, RegistrationNumber, LicenseDate, ValidUpTo, PANCardNo, AadharCardNo, ConsultantType, LocalBodyType, LocalBodyName, MessageId, ConsIdnCode  ) ").Append(" Values (")
            lsSQL.Append(miProposalId).Append(",")
            lsSQL.Append(msConsultantId).Append(",")
            lsSQL.Append(GetQuote(msConsultantName, False)).Append(",")
            lsSQL.Append(GetQuote(msAddress, False)).Append(",")
            lsSQL.Append(GetQuote(msEmail, False)).Append(",")
            lsSQL.Append(GetQuote(msMobileNumber, False)).Append(",")
            lsSQL.Append(GetQuote(mdtExpirydate, False)).Append(",")
            lsSQL.Append(GetQuote(msResidentialAddress, False)).Append(",")
            lsSQL.Append(GetQuote(msRegistrationNumber, False)).Append(",")
            lsSQL.Append(GetQuote(mdtLicenseDate, False)).Append(",")
            lsSQL.Append(GetQuote(mdtValidUpTo, False)).Append(",")
            lsSQL.Append(GetQuote(msPANCardNo, False)).Append(",")
            lsSQL.Append(GetQuote(msAadharCardNo, False)).Append(",")
            lsSQL.Append(miConsultantType).Append(",")
            lsSQL.Append(miLocalBodyType).Append(",")
            lsSQL.Append(GetQuote(msLocalBodyName, False)).Append(",")
            lsSQL.Append(miMessageID).Append(",")
            lsSQL.Append(GetQuote(ConsIdnCode, False)).Append(")")
            ' The returned flag is handed to CommitTrans or RollBackTrans; it is declared before
            ' Try so the Catch can use it, and stays False if the failure happens before this
            ' call.
            lbStartedTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' AddData's result is converted with CInt and kept as the new row's key, readable
            ' afterwards through the Id property.
            miId = CInt(clsDataAccessFunctions.AddData(lsSQL.ToString(), "B_ConsultantDetails", "TCDataSource", Nothing))
            clsDataAccessFunctions.CommitTrans(lbStartedTrans, "TCDataSource")
            ' The return value is the proposal id, not the new key; callers that need the key read
            ' Id.
            Return miProposalId
        Catch exc As Exception
            ' The log entry names the method "SaveSiteInformation", so search the log for that
            ' text when tracing insert failures.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ConsultantDetails", "SaveSiteInformation", exc.Message)
            clsDataAccessFunctions.RollBackTrans(lbStartedTrans, "TCDataSource")
            Return -1
        Finally
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' The first parameter shadows the field of the same name, which is why the not-found branch
    ''' writes Me.miProposalId. The optional type filter is a comma-separated list such as "1,'3'".
    ''' </summary>
    Public Function GetConsultantDetailsById(ByVal miProposalId As Integer, Optional ByVal msConsultantType As String = "")

        Dim lsSQL As StringBuilder = New StringBuilder
        Dim lodsDataSet As DataSet
        Try
            lsSQL.Append(" Select Id, ProposalId,ConsultantId,ConsultantName,Address,Email,MobileNumber,Expirydate, ResidentialAddress, RegistrationNumber, LicenseDate, ValidUpTo, PANCardNo, AadharCardNo, ConsultantType, LocalBodyType, LocalBodyName,MessageId, ConsIdnCode From B_ConsultantDetails").Append(" Where ProposalId = ").Append(miProposalId)
            If Trim(msConsultantType) <> "" Then
                Dim lsTypes As New List(Of String)
                ' Each piece is trimmed, stripped of single quotes and kept only if it parses as
                ' an integer, so "1, '3', x" becomes the list 1,3 and the x is dropped.
                For Each lsType As String In Split(msConsultantType, ",")
                    Dim liType As Integer
                    If Integer.TryParse(Trim(lsType).Trim("'"c), liType) Then
                        lsTypes.Add(CStr(liType))
                    End If
                Next
                ' When nothing parses, the clause becomes IN (NULL), which matches no rows, so the
                ' lookup reports not found instead of ignoring the filter.
                lsSQL = lsSQL.Append(" AND ConsultantType IN (").Append(If(lsTypes.Count > 0, String.Join(",", lsTypes), "NULL")).Append(")")
            End If
            lodsDataSet = clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            ' Under Option Strict Off the row count is used as a Boolean: any nonzero count is
            ' True. Only the first row is loaded; extra rows are ignored.
            If lodsDataSet.Tables(0).Rows.Count Then
                Call Ini_ConsultantDetails(lodsDataSet.Tables(0).Rows(0))
            Else
                ' Zero in the proposal id signals that no row matched; all other fields keep
                ' whatever values they held before the call.
                Me.miProposalId = 0
            End If

        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ConsultantDetails", "GetConsultantDetailsById", exc.Message)
        Finally
            If Not lodsDataSet Is Nothing Then lodsDataSet.Dispose()
            lodsDataSet = Nothing
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Loads the row matching both the proposal and the consultant; the pi-prefixed parameters do
    ''' not shadow fields, so the else branch writes the field directly.
    ''' </summary>
    Public Function GetDetailByConsultantId(ByVal piProposalId As Integer, ByVal piConsultantId As Integer)

        Dim lsSQL As StringBuilder = New StringBuilder
        Dim lodsDataSet As DataSet
        Try
            lsSQL.Append(" Select Id, ProposalId,ConsultantId,ConsultantName,Address,Email,MobileNumber,Expirydate, ResidentialAddress, RegistrationNumber, LicenseDate, ValidUpTo, PANCardNo, AadharCardNo, ConsultantType, LocalBodyType, LocalBodyName, MessageId, ConsIdnCode From B_ConsultantDetails").Append(" Where ProposalId = ").Append(piProposalId).Append(" And ConsultantId =").Append(piConsultantId)
            lodsDataSet = clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            If lodsDataSet.Tables(0).Rows.Count Then
                Call Ini_ConsultantDetails(lodsDataSet.Tables(0).Rows(0))
            Else
                miProposalId = 0
            End If

        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ConsultantDetails", "GetDetailByConsultantId", exc.Message)
        Finally
            If Not lodsDataSet Is Nothing Then lodsDataSet.Dispose()
            lodsDataSet = Nothing
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Loads by the row key alone; unlike the two lookups above, it compares the count with &gt; 0
    ''' explicitly.
    ''' </summary>
    Public Function GetMyDetails(ByVal piId As Integer)

        Dim lsSQL As StringBuilder = New StringBuilder
        Dim lodsDataSet As DataSet
        Try
            lsSQL.Append(" Select Id, ProposalId,ConsultantId,ConsultantName,Address,Email,MobileNumber,Expirydate, ResidentialAddress, RegistrationNumber, LicenseDate, ValidUpTo, PANCardNo, AadharCardNo, ConsultantType, LocalBodyType, LocalBodyName, MessageId, ConsIdnCode From B_ConsultantDetails").Append(" Where Id = ").Append(piId)
            lodsDataSet = clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            If lodsDataSet.Tables(0).Rows.Count > 0 Then
                Call Ini_ConsultantDetails(lodsDataSet.Tables(0).Rows(0))
            Else
                miProposalId = 0
            End If

        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ConsultantDetails", "GetMyDetails", exc.Message)
        Finally
            If Not lodsDataSet Is Nothing Then lodsDataSet.Dispose()
            lodsDataSet = Nothing
            lsSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Either argument left at -1 is not filtered on, and "Where 1 = 1" lets each optional clause
    ''' begin with AND. For example (5, -1) gives "Where 1 = 1 AND ProposalId = 5", and (-1, -1)
    ''' selects the whole table. On an exception the function returns Nothing.
    ''' </summary>
    Public Function GetConsultantDetailsByProposalID(Optional ByVal miProposalId As Integer = -1, Optional ByVal miConsultantId As Integer = -1) As DataSet
        Dim lsSQL As StringBuilder = New StringBuilder
        Dim lodsDataSet As DataSet
        Try
            lsSQL.Append(" Select Id, ProposalId,ConsultantId,ConsultantName,Address,Email,MobileNumber,Expirydate, ResidentialAddress, RegistrationNumber, LicenseDate, ValidUpTo, PANCardNo, AadharCardNo, ConsultantType, LocalBodyType, LocalBodyName, MessageId, ConsIdnCode From B_ConsultantDetails ").Append(" Where 1 = 1 ")
            If Not miProposalId = -1 Then
                lsSQL = lsSQL.Append(" AND ProposalId = ").Append(miProposalId)
            End If
            If Not miConsultantId = -1 Then
                lsSQL = lsSQL.Append(" AND ConsultantId = ").Append(miConsultantId)
            End If
            lodsDataSet = clsDataAccessFunctions.GetData(lsSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            Return lodsDataSet
        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ConsultantDetails", "GetConsultantDetailsByProposalID", exc.Message)
        Finally
            If Not lodsDataSet Is Nothing Then lodsDataSet.Dispose()
            lodsDataSet = Nothing
            lsSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Copies each column by name through the public properties, in the order listed. CInt, CStr
    ''' and CDate throw on a DBNull column, so a null value stops the copy part way, leaving earlier
    ''' properties updated; the caller's Catch then logs it.
    ''' </summary>
    Friend Sub Ini_ConsultantDetails(ByVal pyDataRow As DataRow)
        Id = CInt(pyDataRow("Id"))
        ProposalId = CInt(pyDataRow("ProposalId"))
        ConsultantId = CInt(pyDataRow("ConsultantId"))
        ConsultantName = CStr(pyDataRow("ConsultantName"))
        Email = CStr(pyDataRow("Email"))
        MobileNumber = CStr(pyDataRow("MobileNumber"))
        Address = CStr(pyDataRow("Address"))
        Expirydate = CDate(pyDataRow("Expirydate"))
        ResidentialAddress = CStr(pyDataRow("ResidentialAddress"))
        RegistrationNumber = CStr(pyDataRow("RegistrationNumber"))
        LicenseDate = CDate(pyDataRow("LicenseDate"))
        ValidUpTo = CDate(pyDataRow("ValidUpTo"))
        PANCardNo = CStr(pyDataRow("PANCardNo"))
        AadharCardNo = CStr(pyDataRow("AadharCardNo"))
        ConsultantType = CInt(pyDataRow("ConsultantType"))
        LocalBodyType = CInt(pyDataRow("LocalBodyType"))
        LocalBodyName = CStr(pyDataRow("LocalBodyName"))
        ' This assignment goes through the MessageId setter, which converts the text back to an
        ' integer.
        MessageId = CStr(pyDataRow("MessageId"))
        ConsIdnCode = CStr(pyDataRow("ConsIdnCode"))
    End Sub

    ''' <summary>
    ''' Writes every field except the proposal id back to the row whose key equals Id, so Id must be
    ''' loaded or set first; with Id left at 0 the WHERE clause targets key 0.
    ''' </summary>
    Public Function Update()
        Dim lbStartedTrans As Boolean
        Dim lsSQL As StringBuilder = New StringBuilder
        Try

            ' The vbTab after "MobileNumber =" only adds whitespace to the SQL text; it does not
            ' end up in the stored value.
            lsSQL.Append(" Update B_ConsultantDetails set  ").Append(" ConsultantId = ").Append(ConsultantId).Append(",").Append(" ConsultantName =").Append(GetQuote(ConsultantName, False)).Append(",").Append(" Email = ").Append(GetQuote(Email, False)).Append(",").Append(" Expirydate = ").Append(GetQuote(Expirydate, False)).Append(",").Append(" Address = ").Append(GetQuote(Address, False)).Append(",").Append(" ResidentialAddress = ").Append(GetQuote(ResidentialAddress, False)).Append(",").Append(" RegistrationNumber = ").Append(GetQuote(RegistrationNumber, False)).Append(",").Append(" LicenseDate = ").Append(GetQuote(LicenseDate, False)).Append(",").Append(" ValidUpTo = ").Append(GetQuote(ValidUpTo, False)).Append(",").Append(" PANCardNo = ").Append(GetQuote(PANCardNo, False)).Append(",").Append(" ConsultantType = ").Append(miConsultantType).Append(",").Append(" LocalBodyType = ").Append(miLocalBodyType).Append(",").Append(" LocalBodyName = ").Append(GetQuote(msLocalBodyName, False)).Append(",").Append(" AadharCardNo = ").Append(GetQuote(msAadharCardNo, False)).Append(",").Append(" MessageID = ").Append(GetQuote(CStr(miMessageID), False)).Append(",").Append(" ConsIdnCode = ").Append(GetQuote(ConsIdnCode, False)).Append(",").Append(" MobileNumber =" & vbTab & " ").Append(GetQuote(MobileNumber, False))
            lsSQL.Append(" where Id= ").Append(Id)

            lbStartedTrans = clsDataAccessFunctions.BeginTrans("DataSource")

            clsDataAccessFunctions.UpdateData(lsSQL.ToString(), "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbStartedTrans, "DataSource")
        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ConsultantDetails", "Update", exc.Message)
            clsDataAccessFunctions.RollBackTrans(lbStartedTrans, "DataSource")
            ' Unlike the other methods here, a failure reaches the caller after it has been logged
            ' and rolled back.
            Throw exc
        Finally
            lsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' The parameters shadow the fields of the same names, so this object's state is neither read
    ''' nor changed. Every row carrying that consultant id is updated, across all proposals.
    ''' </summary>
    Public Function UpdateByConsultantId(ByVal miConsultantId As Integer, ByVal msConsultantName As String, ByVal msEmail As String, ByVal msMobileNumber As String, ByVal msAddress As String)
        Dim lbStartedTrans As Boolean
        Dim lsSQL As StringBuilder = New StringBuilder
        Try

            lsSQL.Append(" Update B_ConsultantDetails set  ").Append(" ConsultantName = ").Append(GetQuote(msConsultantName, False)).Append(",").Append(" Email = ").Append(GetQuote(msEmail, False)).Append(",").Append(" MobileNumber =" & vbTab & " ").Append(GetQuote(msMobileNumber, False)).Append(",").Append(" Address =" & vbTab & " ").Append(GetQuote(msAddress, False))
            lsSQL.Append(" where ConsultantId= ").Append(miConsultantId)

            lbStartedTrans = clsDataAccessFunctions.BeginTrans("DataSource")

            clsDataAccessFunctions.UpdateData(lsSQL.ToString(), "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbStartedTrans, "DataSource")
        Catch exc As Exception
            ' Logged under the name "UpdateConsultantDetails" rather than this method's name.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ConsultantDetails", "UpdateConsultantDetails", exc.Message)
            clsDataAccessFunctions.RollBackTrans(lbStartedTrans, "DataSource")
        Finally
            lsSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' A consultant id of 0 deletes every row of the proposal: (7, 0) runs "where ProposalId = 7",
    ''' while (7, 3) appends "And ConsultantId = 3". This object's fields are not reset.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miPoposalId As Integer, Optional ByVal miConsultantId As Integer = 0)
        Dim lbStartedTrans As Boolean
        Dim lsSQL As String
        Try
            lbStartedTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSQL = " Delete From B_ConsultantDetails where ProposalId = " & miPoposalId
            If miConsultantId <> 0 Then
                lsSQL = lsSQL & " And  ConsultantId = " & miConsultantId
            End If
            ' lsSQL is already a String here, so ToString returns the same text.
            clsDataAccessFunctions.DeleteData(lsSQL.ToString(), "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbStartedTrans, "TCDataSource")
        Catch exc As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ConsultantDetails", "DeleteByProposalID", exc.Message)
            clsDataAccessFunctions.RollBackTrans(lbStartedTrans, "TCDataSource")
        Finally
            lsSQL = Nothing
        End Try
    End Function

End Class
#End Region

#Region ""

#End Region

#Region ""

#End Region
#End Region
