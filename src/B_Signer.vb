' Keeps one signer box record (certificate type, box geometry, position, signing flags and links
' to a proposal, design, message, document and record) and moves it to and from the B_Signer
' table. Each statement is built as SQL text and run through clsDataAccessFunctions against the
' "TCDataSource" source, except CheckCertiPriview, which reads from "DataSource". Save inserts the
' current properties, SetAllDataFromMaster copies rows from Mst_Signer, GetB_SignerByID fills the
' properties through Ini_B_Signer, and Update writes them back by ID. The remaining methods query
' or change single columns across every row matching their filters, without touching the
' instance's properties.
Option Strict Off
Option Explicit On
Imports RALNETEC.DataAccess
Imports System.Text
Imports System.Data.OleDb
''' <summary>
''' With Option Strict Off, the implicit conversions used here compile: enums concatenated into SQL
''' and DataRow values assigned to typed properties.
''' </summary>
Public Class B_Signer

    ''' <summary>
    ''' Stored in the CertificateType column as its number; concatenating an enum into a string in
    ''' VB gives that number, not the member name.
    ''' </summary>
    Enum enCertificateType
        FinalCertificate = 1
        Drawing = 2
        ProvisionalCertificate = 3
        RejectionLetter = 4
        Acknowledgement = 5
    End Enum
    ''' <summary>
    ''' Stored in the BoxType column as its number; Update writes it through CInt.
    ''' </summary>
    Enum enBoxType
        Field = 1
        Image = 2
        Text = 3
    End Enum

    ''' <summary>
    ''' Key of the B_Signer row; Save and SetAllDataFromMaster set it from AddData, Update and the
    ''' ID lookup use it as the filter.
    ''' </summary>
    Private m_ID As Integer
    Private m_ProposalID As Integer
    Private m_CertificateType As enCertificateType
    Private m_ConditionID As Integer
    Private m_BoxType As enBoxType
    Private m_BoxHeight As Decimal
    Private m_BoxWidth As Decimal
    Private m_XPosition As Decimal
    Private m_YPosition As Decimal
    Private m_AuthorityID As Integer

    Private m_Name As String
    Private m_DesignName As String
    Private m_DesignID As Integer
    Private m_ImageName As String
    Private m_FieldName As String
    ''' <summary>
    ''' Kept as a Short flag; Save writes it, but Update, GetB_SignerByID and Ini_B_Signer neither
    ''' write nor read it, so a loaded instance keeps whatever value it had before.
    ''' </summary>
    Private m_IsMultiple As Short
    Private m_Location As String
    Private m_ValidFrom As Date
    Private m_ValidTo As Date
    Private m_Text As String
    ''' <summary>
    ''' Short flag for the signed state; UpdateStatus and UpdateIsSigned change it in the table
    ''' without updating this field.
    ''' </summary>
    Private m_IsSigned As Short
    Private m_DocumentId As Integer
    Private m_MessageId As Integer
    Private m_RecordId As Integer
    Private m_PageNo As Integer
    ''' <summary>
    ''' Short flag that CheckCertiPriview treats as verified when it is greater than zero.
    ''' </summary>
    Private m_IsPosVerified As Short

    Public Property ID() As Integer
        Get
            ID = m_ID
        End Get
        Set(ByVal Value As Integer)
            m_ID = Value
        End Set
    End Property


    
    Public Property ProposalID() As Integer
        Get
            ProposalID = m_ProposalID
        End Get
        Set(ByVal Value As Integer)
            m_ProposalID = Value
        End Set
    End Property
    Public Property CertificateType() As enCertificateType
        Get
            CertificateType = m_CertificateType
        End Get
        Set(ByVal Value As enCertificateType)
            m_CertificateType = Value
        End Set
    End Property
    Public Property ConditionID() As Integer
        Get
            ConditionID = m_ConditionID
        End Get
        Set(ByVal Value As Integer)
            m_ConditionID = Value
        End Set
    End Property
    Public Property BoxType() As enBoxType
        Get
            BoxType = m_BoxType
        End Get
        Set(ByVal Value As enBoxType)
            m_BoxType = Value
        End Set
    End Property
    Public Property BoxHeight() As Decimal
        Get
            BoxHeight = m_BoxHeight
        End Get
        Set(ByVal Value As Decimal)
            m_BoxHeight = Value
        End Set
    End Property
    Public Property BoxWidth() As Decimal
        Get
            BoxWidth = m_BoxWidth
        End Get
        Set(ByVal Value As Decimal)
            m_BoxWidth = Value
        End Set
    End Property
    Public Property XPosition() As Decimal
        Get
            XPosition = m_XPosition
        End Get
        Set(ByVal Value As Decimal)
            m_XPosition = Value
        End Set
    End Property
    Public Property YPosition() As Decimal
        Get
            YPosition = m_YPosition
        End Get
        Set(ByVal Value As Decimal)
            m_YPosition = Value
        End Set
    End Property
    Public Property AuthorityID() As Integer
        Get
            AuthorityID = m_AuthorityID
        End Get
        Set(ByVal Value As Integer)
            m_AuthorityID = Value
        End Set
    End Property
    Public Property Name() As String
        Get

            Name = m_Name

        End Get
        Set(ByVal Value As String)

            m_Name = Value

        End Set
    End Property

    Public Property DesignName() As String
        Get

            DesignName = m_DesignName

        End Get
        Set(ByVal Value As String)

            m_DesignName = Value

        End Set
    End Property
    Public Property DesignID() As Integer
        Get

            DesignID = m_DesignID

        End Get
        Set(ByVal Value As Integer)

            m_DesignID = Value

        End Set
    End Property

    Public Property ImageName() As String
        Get

            ImageName = m_ImageName

        End Get
        Set(ByVal Value As String)

            m_ImageName = Value

        End Set
    End Property
    Public Property FieldName() As String
        Get

            FieldName = m_FieldName

        End Get
        Set(ByVal Value As String)

            m_FieldName = Value

        End Set
    End Property
    Public Property IsMultiple() As Short
        Get

            IsMultiple = m_IsMultiple

        End Get
        Set(ByVal Value As Short)

            m_IsMultiple = Value

        End Set
    End Property
    Public Property Location() As String
        Get

            Location = m_Location

        End Get
        Set(ByVal Value As String)

            m_Location = Value

        End Set
    End Property
    Public Property ValidFrom() As Date
        Get

            ValidFrom = m_ValidFrom

        End Get
        Set(ByVal Value As Date)

            m_ValidFrom = Value

        End Set
    End Property
    Public Property ValidTo() As Date
        Get

            ValidTo = m_ValidTo

        End Get
        Set(ByVal Value As Date)

            m_ValidTo = Value

        End Set
    End Property
    Public Property Text() As String
        Get

            Text = m_Text

        End Get
        Set(ByVal Value As String)

            m_Text = Value

        End Set
    End Property
    Public Property IsSigned() As Short
        Get

            IsSigned = m_IsSigned

        End Get
        Set(ByVal Value As Short)

            m_IsSigned = Value

        End Set
    End Property
    Public Property DocumentId() As Integer
        Get

            DocumentId = m_DocumentId

        End Get
        Set(ByVal Value As Integer)

            m_DocumentId = Value

        End Set
    End Property
    Public Property MessageId() As Integer
        Get

            MessageId = m_MessageId

        End Get
        Set(ByVal Value As Integer)

            m_MessageId = Value

        End Set
    End Property
    Public Property RecordId() As Integer
        Get

            RecordId = m_RecordId

        End Get
        Set(ByVal Value As Integer)

            m_RecordId = Value

        End Set
    End Property
    Public Property PageNo() As Integer
        Get

            PageNo = m_PageNo

        End Get
        Set(ByVal Value As Integer)

            m_PageNo = Value

        End Set
    End Property
    Public Property IsPosVerified() As Short
        Get

            IsPosVerified = m_IsPosVerified

        End Get
        Set(ByVal Value As Short)

            m_IsPosVerified = Value

        End Set
    End Property
    ''' <summary>
    ''' Declared without a return type, so it returns Object and always yields Nothing; the result
    ''' is reported only through Me.ID. On any exception the error is logged and swallowed, and ID
    ''' keeps the value it had before the call.
    ''' </summary>
    Public Function Save()

        Try
            Dim lsSQL As String
            ' Numbers, enums and Short flags are concatenated as they are, and text and dates go
            ' through clsFunctions.GetQuote. The column list and the VALUES list must stay in the
            ' same order, 25 entries each, with ID left to the table.
            lsSQL = "INSERT INTO B_Signer(ProposalID, CertificateType, ConditionID, BoxType, " _
                    & "BoxHeight, BoxWidth, XPosition, YPosition, AuthorityID, " _
                    & "Name, DesignName, DesignID, ImageName, FieldName, " _
                    & "IsMultiple, Location, ValidFrom, ValidTo, Text, IsSigned, DocumentId, MessageId, RecordId,PageNo, IsPosVerified )" & vbCrLf _
                    & "VALUES (" _
                    & Me.ProposalID & "," _
                    & Me.CertificateType & "," _
                    & Me.ConditionID & "," _
                    & Me.BoxType & "," _
                    & Me.BoxHeight & "," _
                    & Me.BoxWidth & "," _
                    & Me.XPosition & "," _
                    & Me.YPosition & "," _
                    & Me.AuthorityID & "," _
                    & clsFunctions.GetQuote(Me.Name, False) & "," _
                    & clsFunctions.GetQuote(Me.DesignName, False) & "," _
                    & Me.DesignID & "," _
                    & clsFunctions.GetQuote(Me.ImageName, False) & "," _
                    & clsFunctions.GetQuote(Me.FieldName, False) & "," _
                    & Me.IsMultiple & "," _
                    & clsFunctions.GetQuote(Me.Location, False) & "," _
                    & clsFunctions.GetQuote(Me.ValidFrom, False) & "," _
                    & clsFunctions.GetQuote(Me.ValidTo, False) & "," _
                    & clsFunctions.GetQuote(Me.Text, False) & "," _
                    & Me.IsSigned & "," _
                    & Me.DocumentId & "," _
                    & Me.MessageId & "," _
                    & Me.RecordId & "," _
                    & Me.PageNo & "," _
                    & Me.IsPosVerified & ")"
            ' Whatever AddData returns for this insert becomes the instance's ID, which Update
            ' later uses as its row filter.
            Me.ID = clsDataAccessFunctions.AddData(lsSQL, "B_Signer", "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "Save", ex.Message)
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Copies every Mst_Signer row that passes the filters into B_Signer in one INSERT ... SELECT.
    ''' Geometry, names, ConditionID, DesignID and DocumentId come from the master row. ProposalID,
    ''' Location, ValidFrom, ValidTo, Text, MessageId and RecordId come from the arguments, and
    ''' IsSigned, PageNo and IsPosVerified come from this instance's current properties. The
    ''' parameters ProposalID, Location, ValidFrom, ValidTo and Text shadow the properties of the
    ''' same names inside this method.
    ''' </summary>
    Public Function SetAllDataFromMaster(ByVal ProposalID As Integer, ByVal Location As String, ByVal ValidFrom As Date, ByVal ValidTo As Date, ByVal Text As String, Optional ByVal iDesignId As Integer = 0, Optional ByVal piCertificateType As Integer = 0, Optional ByVal piMessageId As Integer = 0, Optional ByVal piRecordId As Integer = 0)
        Dim lsSQL As String
        Try

            ' Location and Text have single quotes doubled so they stay inside their literals.
            ' Dates are written as their default string form inside quotes. IsSigned and
            ' IsPosVerified are not parameters here, so they resolve to the instance properties.
            lsSQL = "INSERT INTO B_Signer(ProposalID, CertificateType, ConditionID, BoxType, " _
                        & "BoxHeight, BoxWidth, XPosition, YPosition, AuthorityID, " _
                        & "Name, DesignName, DesignID, ImageName, FieldName, " _
                        & "IsMultiple, Location, ValidFrom, ValidTo, Text, IsSigned, DocumentId, MessageId, RecordId,PageNo, IsPosVerified)" _
                        & " Select " _
                        & ProposalID & ", CertificateType, ConditionID, BoxType, " _
                        & "BoxHeight, BoxWidth," _
                        & "XPosition, YPosition, AuthorityID, " _
                        & "Name, DesignName, DesignID, ImageName," _
                        & "FieldName, IsMultiple, '" & Replace(Location, "'", "''") & "','" & ValidFrom & "','" & ValidTo & "','" & Replace(Text, "'", "''") & "', " & IsSigned & " , DocumentId, " & piMessageId & "," & piRecordId & "," & Me.PageNo & "," & IsPosVerified _
                        & " From Mst_Signer "
            ' "Where 1=1" gives the optional CertificateType clause a WHERE to attach its "And"
            ' to. For example, iDesignId=5 and piCertificateType=1 end the query with " Where
            ' DesignID=5 And CertificateType=1", while 0 and 0 copy the whole master table.
            If Not (iDesignId > 0) Then
                lsSQL = lsSQL & " Where 1=1"

            Else
                lsSQL = lsSQL & " Where DesignID=" & iDesignId
            End If
            ' Zero, the default, leaves certificate type unfiltered, so every certificate type of
            ' the chosen design is copied.
            If piCertificateType > 0 Then
                lsSQL = lsSQL & " And CertificateType=" & piCertificateType
            End If
            ' Several rows may be inserted, but only the single value AddData returns is kept as
            ' ID. Errors are logged and not rethrown.
            Me.ID = clsDataAccessFunctions.AddData(lsSQL, "B_Signer", "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "SetAllDataFromMaster", ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Loads one row by key into this instance. If no row matches, only ID is reset to 0 and every
    ''' other property keeps its previous value, so callers should test ID after the call. Errors
    ''' are logged and swallowed, and the function always returns Nothing.
    ''' </summary>
    Public Function GetB_SignerByID(ByVal piID As Integer)
        Dim lsbSQL As StringBuilder
        Dim lydsDataSet As DataSet
        Dim lsSortOrder As String
        lsbSQL = New StringBuilder
        lsSortOrder = ""
        lydsDataSet = Nothing
        Try

            lsbSQL.Append("select ID,ProposalID, CertificateType,ConditionID,BoxType,BoxHeight,BoxWidth,XPosition,YPosition,AuthorityID,Name,")
            lsbSQL.Append("DesignName,ImageName,FieldName,DesignID,Location,ValidFrom,ValidTo,Text, IsSigned, DocumentId, MessageId, RecordId,PageNo, IsPosVerified ")
            lsbSQL.Append(" FROM B_Signer ")
            lsbSQL.Append(" Where ID = " & piID)
            lydsDataSet = clsDataAccessFunctions.GetData(lsbSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            ' Only the first row is used; ID filtering is expected to give at most one.
            If lydsDataSet.Tables(0).Rows.Count <> 0 Then
                Ini_B_Signer(lydsDataSet.Tables(0).Rows(0))

            Else
                m_ID = 0

            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "GetB_SignerByProposalID", ex.Message)


        End Try
    End Function

    ''' <summary>
    ''' Copies a row's columns into the properties by column name, so the row must contain every
    ''' column read here. Under Option Strict Off each Object value is converted on assignment, and
    ''' a DBNull in any of these columns throws InvalidCastException, which reaches the caller's
    ''' Catch. ProposalID is assigned twice with the same value.
    ''' </summary>
    Friend Sub Ini_B_Signer(ByVal pyDataRow As DataRow)
        Me.ID = pyDataRow("ID")
        Me.ProposalID = pyDataRow("ProposalID")
        Me.CertificateType = pyDataRow("CertificateType")
        Me.ConditionID = pyDataRow("ConditionID")
        Me.BoxHeight = pyDataRow("BoxHeight")
        Me.BoxWidth = pyDataRow("BoxWidth")
        Me.XPosition = pyDataRow("XPosition")
        Me.YPosition = pyDataRow("YPosition")
        Me.BoxType = pyDataRow("BoxType")
        Me.AuthorityID = pyDataRow("AuthorityID")
        Me.Name = pyDataRow("Name")
        Me.DesignName = pyDataRow("DesignName")
        Me.ImageName = pyDataRow("ImageName")
        Me.FieldName = pyDataRow("FieldName")
        Me.DesignID = pyDataRow("DesignID")
        Me.ProposalID = pyDataRow("ProposalID")
        Me.Location = pyDataRow("Location")
        Me.ValidFrom = pyDataRow("ValidFrom")
        Me.ValidTo = pyDataRow("ValidTo")
        Me.Text = pyDataRow("Text")
        Me.IsSigned = pyDataRow("IsSigned")
        Me.DocumentId = pyDataRow("DocumentId")
        Me.MessageId = pyDataRow("MessageId")
        Me.RecordId = pyDataRow("RecordId")
        Me.PageNo = pyDataRow("PageNo")
        Me.IsPosVerified = pyDataRow("IsPosVerified")
    End Sub

    ''' <summary>
    ''' Returns the B_Signer rows of one proposal and certificate type, narrowed by optional
    ''' filters. A value of -1 turns off the BoxType or DesignID filter, a blank or whitespace-only
    ''' field name turns off the FieldName filter, and RecordId is filtered only when greater than
    ''' zero. On an exception the error is logged and Nothing is returned, so callers must check for
    ''' Nothing before reading Rows.
    ''' </summary>
    Public Function GetB_SignerByProposalID(ByVal ProposalID As Integer, ByVal CertificateType As Integer, Optional ByVal BoxType As Integer = -1, Optional ByVal sFieldName As String = "", Optional ByVal iDesignID As Integer = -1, Optional ByVal pbSortOrder As Boolean = True, Optional ByVal pRecordId As Integer = 0) As DataTable
        Dim lsbSQL As StringBuilder
        Dim lydsDataSet As DataSet
        Dim lsSortOrder As String
        lsbSQL = New StringBuilder
        lsSortOrder = ""
        lydsDataSet = Nothing
        Try

            lsbSQL.Append("select ID,ProposalID, CertificateType,ConditionID,BoxType,BoxHeight,BoxWidth,XPosition,YPosition,AuthorityID,Name,")
            lsbSQL.Append("DesignName,ImageName,FieldName,DesignID,ProposalID,Location,ValidFrom,ValidTo,Text, IsSigned, DocumentId,MessageId, RecordId,PageNo, IsPosVerified  ")
            lsbSQL.Append(" FROM B_Signer ")
            ' For example, ProposalID 12 and CertificateType 1, with BoxType 3 and iDesignID 7,
            ' give "Where ProposalID = 12 AND CertificateType=1 AND BoxType=3 AND DesignID=7".
            lsbSQL.Append(" Where ProposalID = " & ProposalID & " AND CertificateType=" & CertificateType)
            If Not BoxType = -1 Then
                lsbSQL.Append(" AND BoxType=" & BoxType)
            End If
            If Trim(sFieldName) <> "" Then
                ' Single quotes in the field name are doubled, and the closing quote is appended
                ' separately.
                lsbSQL.Append(" AND FieldName='" & Replace(sFieldName, "'", "''")).Append("'")
            End If
            If (iDesignID <> -1) Then
                lsbSQL.Append(" AND DesignID=" & iDesignID)
            End If
            If (pRecordId > 0) Then
                lsbSQL.Append(" AND RecordId=" & pRecordId)
            End If
            lydsDataSet = clsDataAccessFunctions.GetData(lsbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            Return lydsDataSet.Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "GetB_SignerByProposalID", ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Writes every mapped property except IsMultiple back to the row whose Id equals Me.ID. The
    ''' instance should therefore have been saved or loaded first; with ID 0 the statement matches
    ''' only a row keyed 0. Unlike Save, failures are logged and then rethrown to the caller.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As New StringBuilder
        Try

            ' Text columns go through GetQuote, and most of them carry an N prefix for a Unicode
            ' literal. BoxWidth is turned into a string and quoted the same way, while Location
            ' and Text are quoted without the prefix.
            lsSQL.Append(" Update B_Signer set  ").Append(" ProposalID = ").Append(Me.ProposalID).Append(",").Append(" CertificateType = ").Append(CInt(Me.CertificateType)).Append(",").Append(" ConditionID = ").Append(Me.ConditionID).Append(",").Append(" BoxType = ").Append(CInt(Me.BoxType)).Append(",").Append(" BoxHeight = ").Append(Me.BoxHeight).Append(",").Append(" BoxWidth = N").Append(clsFunctions.GetQuote(CStr(Me.BoxWidth), False)).Append(",").Append(" Name = N").Append(clsFunctions.GetQuote(Me.Name, False)).Append(",").Append(" XPosition = ").Append(Me.XPosition).Append(",").Append(" YPosition = ").Append(Me.YPosition).Append(",").Append(" AuthorityID = ").Append(Me.AuthorityID).Append(",").Append(" DesignName = N").Append(clsFunctions.GetQuote(Me.DesignName, False)).Append(",").Append(" ImageName = N").Append(clsFunctions.GetQuote(Me.ImageName, False)).Append(",").Append(" FieldName = N").Append(clsFunctions.GetQuote(Me.FieldName, False)).Append(",").Append(" ValidFrom = N").Append(clsFunctions.GetQuote(Me.ValidFrom, False)).Append(",").Append(" ValidTo = N").Append(clsFunctions.GetQuote(Me.ValidTo, False)).Append(",").Append(" DesignID = ").Append(Me.DesignID).Append(",").Append(" Location = ").Append(clsFunctions.GetQuote(Me.Location, False)).Append(",").Append(" DocumentId = ").Append(Me.DocumentId).Append(",").Append(" MessageId = ").Append(Me.MessageId).Append(",").Append(" Text = ").Append(clsFunctions.GetQuote(Me.Text, False)).Append(",").Append(" RecordId = ").Append(Me.RecordId).Append(",").Append(" PageNo = ").Append(Me.PageNo).Append(",").Append(" IsPosVerified = ").Append(Me.IsPosVerified).Append(",").Append(" IsSigned = ").Append(Me.IsSigned).Append("").Append(" Where  Id= ").Append(Me.ID)


            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "Update", ex.Message)
            Throw ex

        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets the same YPosition on every row of one proposal, design and certificate type, and
    ''' leaves the instance's own YPosition untouched. The Double is appended with StringBuilder's
    ''' default formatting. Errors are logged under the name "Update" and rethrown.
    ''' </summary>
    Public Function UpdateYPostion(ByVal piProposalID As Integer, ByVal piDesignId As Integer, ByVal piCertiType As Integer, ByVal pdYPosition As Double)
        Dim lsSQL As New StringBuilder
        Try

            lsSQL.Append(" Update B_Signer set  ").Append(" YPosition = ").Append(pdYPosition).Append(" ").Append(" Where  ProposalID= ").Append(piProposalID).Append(" And DesignID=").Append(piDesignId).Append(" And CertificateType=").Append(piCertiType)


            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "Update", ex.Message)
            Throw ex

        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True when at least one B_Signer row exists for the proposal and design. On an
    ''' exception the error is logged and the function falls through to its default, False, so a
    ''' failed query looks the same as no rows.
    ''' </summary>
    Public Function CheckEntry(ByVal ProposalID As Integer, ByVal iDesignID As Integer) As Boolean
        Dim lsbSQL As StringBuilder
        Dim lydsDataSet As DataSet
        Dim lsSortOrder As String
        lsbSQL = New StringBuilder
        lsSortOrder = ""
        lydsDataSet = Nothing
        Dim lbStatus As Boolean = False
        Dim ldt As DataTable
        Try

            lsbSQL.Append("select ID ")
            lsbSQL.Append(" FROM B_Signer ")
            lsbSQL.Append(" Where ProposalID = " & ProposalID & " AND DesignID=" & iDesignID)
            lydsDataSet = clsDataAccessFunctions.GetData(lsbSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            ldt = lydsDataSet.Tables(0)
            If ldt.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "CheckEntry", ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets IsSigned on every row matching all three of message, document and design. The IsSigned
    ''' parameter shadows the property, so the argument is written, not the instance value. Errors
    ''' are logged under "Update" and rethrown.
    ''' </summary>
    Public Function UpdateStatus(ByVal IsSigned As Short, ByVal MsgID As Integer, ByVal DocumentID As Integer, ByVal DesigID As Integer)
        Dim lsSQL As New StringBuilder
        Try

            lsSQL.Append(" Update B_Signer set  ").Append(" IsSigned = ").Append(IsSigned).Append(" Where  MESSAGEID = ").Append(MsgID).Append("  AND  DOCUMENTID = ").Append(DocumentID).Append("  AND  DESIGNID = ").Append(DesigID)


            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "Update", ex.Message)
            Throw ex

        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reports whether the first B_Signer row for a record, proposal and certificate type has
    ''' IsPosVerified greater than zero. No matching row gives False, as does a stored 0. Design is
    ''' filtered only when piDesignId is positive. Errors are logged and rethrown.
    ''' </summary>
    Public Function CheckCertiPriview(ByVal piRecordid As Integer, ByVal piCertificateType As enCertificateType, ByVal piProposalID As Integer, Optional ByVal piDesignId As Integer = 0) As Boolean
        Dim lsSQL As String
        Dim lyDS As DataSet
        Dim lybIsPosVerified As Short = 0
        Dim lbReturnStatus As Boolean = False
        Try
            ' The certificate type enum is concatenated into the text as its number, as in Save.
            lsSQL = "Select IsPosVerified From B_Signer Where RecordId=" & piRecordid & " And ProposalID=" & piProposalID & "And CertificateType=" & piCertificateType
            If piDesignId > 0 Then
                lsSQL = lsSQL & " And DESIGNID=" & piDesignId
            End If

            ' Uses the source name "DataSource", unlike every other method here, which uses
            ' "TCDataSource".
            lyDS = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "DataSource", Nothing)

            If (lyDS.Tables(0).Rows.Count <> 0) Then
                ' If several rows match, only the first returned row decides the result; its value
                ' is converted to Short under Option Strict Off.
                lybIsPosVerified = lyDS.Tables(0).Rows(0).Item("IsPosVerified")
                
            Else
                lybIsPosVerified = 0
            End If
            If lybIsPosVerified > 0 Then
                lbReturnStatus = True
            Else
                lbReturnStatus = False
            End If
            Return lbReturnStatus

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "CheckCertiPriview", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets RecordId on the single row keyed by piID, for example linking signer box 40 to record
    ''' 9. Errors are logged and rethrown.
    ''' </summary>
    Public Function UpdateRecId(ByVal piID As Integer, ByVal piRecordId As Integer)

        Dim lsSQL As New StringBuilder
        Try

            lsSQL.Append(" Update B_Signer set  ").Append(" RecordId = ").Append(piRecordId).Append(" ").Append(" Where  Id= ").Append(piID)


            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "UpdateRecId", ex.Message)
            Throw ex

        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets IsSigned on every B_Signer row carrying the given RecordId, regardless of proposal or
    ''' design, so one call can mark several boxes. Errors are logged and rethrown.
    ''' </summary>
    Public Function UpdateIsSigned(ByVal piRecordId As Integer, ByVal piIsSigned As Short)

        Dim lsSQL As New StringBuilder
        Try

            lsSQL.Append(" Update B_Signer set  ").Append(" IsSigned = ").Append(piIsSigned).Append(" ").Append(" Where  RecordId= ").Append(piRecordId)


            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "UpdateIsSigned", ex.Message)
            Throw ex

        Finally
            lsSQL = Nothing
        End Try
    End Function
End Class
