Imports System.Data.OracleClient
Imports System.Text
Imports RALNETEC.DataAccess

''' <summary>
''' Holds the layout and links of one signer box (its kind, size, position, authority, design, image
''' and field names) and stores it as a row of the Mst_Signer table. Callers set the properties,
''' then call Save to insert a new row, which sets SignerID from the value AddData returns. Update
''' rewrites every column of the row whose ID equals SignerID, so SignerID must already hold a saved
''' row's ID before Update is called. GetMasterSignerList reads every row back as a DataTable. Each
''' SQL statement is built by joining property values into text and is run against the
''' "TCDataSource" connection.
''' </summary>
Public Class Mst_Signer


#Region "Constructor"

#End Region

    Private m_SignerID As Integer
    Private m_CertificateType As Integer
    Private m_ConditionID As Integer
    ''' <summary>
    ''' Until it is set, this holds 0, which is none of the named enBoxType values, and 0 is what
    ''' Save would write to BoxType.
    ''' </summary>
    Private m_BoxType As enBoxType
    Private m_BoxHeight As Decimal
    Private m_BoxWidth As Decimal
    Private m_XPosition As Decimal
    Private m_YPosition As Decimal
    Private m_AuthorityID As Integer
    Private m_Name As String
    Private m_DesignName As String
    Private m_DesignID As Integer
    Private m_ImgName As String
    Private m_FieldName As String
    Private m_IsMultiple As Boolean
    Private m_DocumentId As Integer

    ''' <summary>
    ''' Named values for certificate kinds; the CertificateType property is an Integer, so it also
    ''' accepts numbers outside this list.
    ''' </summary>
    Public Enum enCertificateType
        FinalNote = 1
        Drawing = 2
    End Enum
    ''' <summary>
    ''' When joined into SQL with &amp;, an enBoxType value becomes its number, so the BoxType
    ''' column stores 1, 2 or 3 for these members.
    ''' </summary>
    Public Enum enBoxType
        Field = 1
        Image = 2
        Text = 3
    End Enum

#Region "Properties"

    Public Property CertificateType() As Integer
        Get
            Return m_CertificateType
        End Get
        Set(value As Integer)
            m_CertificateType = value
        End Set
    End Property

    Public Property ConditionID() As Integer
        Get
            Return m_ConditionID
        End Get
        Set(value As Integer)
            m_ConditionID = value
        End Set
    End Property

    Public Property BoxType() As enBoxType
        Get
            Return m_BoxType
        End Get
        Set(value As enBoxType)
            m_BoxType = value
        End Set
    End Property

    Public Property BoxHeight() As Decimal
        Get
            Return m_BoxHeight
        End Get
        Set(value As Decimal)
            m_BoxHeight = value
        End Set
    End Property

    Public Property BoxWidth() As Decimal
        Get
            Return m_BoxWidth
        End Get
        Set(value As Decimal)
            m_BoxWidth = value
        End Set
    End Property

    Public Property XPosition() As Decimal
        Get
            Return m_XPosition
        End Get
        Set(value As Decimal)
            m_XPosition = value
        End Set
    End Property

    Public Property YPosition() As Decimal
        Get
            Return m_YPosition
        End Get
        Set(value As Decimal)
            m_YPosition = value
        End Set
    End Property

    Public Property AuthorityID() As Integer
        Get
            Return m_AuthorityID
        End Get
        Set(value As Integer)
            m_AuthorityID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    Public Property DesignName() As String
        Get
            Return m_DesignName
        End Get
        Set(value As String)
            m_DesignName = value
        End Set
    End Property

    Public Property DesignID() As Integer
        Get
            Return m_DesignID
        End Get
        Set(value As Integer)
            m_DesignID = value
        End Set
    End Property

    Public Property ImgName() As String
        Get
            Return m_ImgName
        End Get
        Set(value As String)
            m_ImgName = value
        End Set
    End Property
    Public Property FieldName() As String
        Get
            Return m_FieldName
        End Get
        Set(value As String)
            m_FieldName = value
        End Set
    End Property
    Public Property IsMultiple() As Boolean
        Get
            Return m_IsMultiple
        End Get
        Set(value As Boolean)
            m_IsMultiple = value
        End Set
    End Property
    ''' <summary>
    ''' The table's ID column. Save fills it with the new row's ID, and Update uses it in its WHERE
    ''' clause, so a SignerID that was never set sends ID = 0.
    ''' </summary>
    Public Property SignerID() As Integer
        Get
            Return m_SignerID
        End Get
        Set(value As Integer)
            m_SignerID = value
        End Set
    End Property

    Public Property DocumentId() As Integer
        Get
            Return m_DocumentId
        End Get
        Set(value As Integer)
            m_DocumentId = value
        End Set
    End Property
#End Region

#Region "Save Mst_Signer "

    Public Function Save()

        Try

            Dim strSQL As String

            ' ID is left out of the column list, so the database supplies it. Integer, Decimal and
            ' enum values are joined in as bare numbers through the & operator, and string and
            ' Boolean values go through clsFunctions.GetQuote. Columns follow the same order as
            ' the VALUES list, for example BoxHeight 12.5 gives the literal 12.5 in the fifth
            ' slot.
            strSQL = "INSERT INTO Mst_Signer(CertificateType, ConditionID, BoxType, BoxHeight, BoxWidth, " & _
                     " XPosition, YPosition, AuthorityID, Name, DesignName, DesignID, ImageName, " & _
                     " FieldName,IsMultiple, DocumentId )" & _
                      vbCrLf & "VALUES (" & _
                     CertificateType & "," & _
                     ConditionID & "," & _
                     BoxType & "," & _
                     BoxHeight & "," & _
                     BoxWidth & "," & _
                     XPosition & "," & _
                     YPosition & "," & _
                     AuthorityID & "," & _
                     clsFunctions.GetQuote(Name) & "," & _
                     clsFunctions.GetQuote(DesignName) & "," & _
                     DesignID & "," & _
                     clsFunctions.GetQuote(ImgName) & "," & _
                     clsFunctions.GetQuote(FieldName) & "," & _
                     clsFunctions.GetQuote(IsMultiple) & "," & _
                   DocumentId & ")"

            ' Save does not check for an existing SignerID, so calling it twice on the same object
            ' inserts two rows, and SignerID then holds the second one's ID.
            SignerID = clsDataAccessFunctions.AddData(strSQL, "Mst_Signer", "TCDataSource")

        Catch ex As Exception

            ' The error is logged under the Mst_Signer and Save labels and then thrown again, so
            ' the caller still sees the failure.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Mst_Signer", "Save", ex.Message)
            Throw ex

        Finally

        End Try

    End Function

#End Region


#Region "Update Mst_Signer "

    Public Function Update()
        Dim strSQL As New StringBuilder
        Try

            With strSQL
                .Append(" Update Mst_Signer set  ")
                .Append(" CertificateType = " & CertificateType & ",")
                .Append(" ConditionID = " & ConditionID & ",")
                .Append(" BoxType = " & BoxType & ",")
                .Append(" BoxHeight = " & BoxHeight & ",")
                ' BoxWidth is sent here as a quoted N-prefixed string made by CStr, while
                ' BoxHeight and the positions are sent as bare numbers.
                .Append(" BoxWidth = N" & clsFunctions.GetQuote(CStr(BoxWidth)) & ",")
                .Append(" Name = N" & clsFunctions.GetQuote(Name) & ",")
                .Append(" XPosition = " & XPosition & ",")
                .Append(" YPosition = " & YPosition & ",")
                .Append(" AuthorityID = " & AuthorityID & ",")
                .Append(" DesignID = " & DesignID & ",")
                .Append(" DesignName = N" & clsFunctions.GetQuote(DesignName) & ",")
                .Append(" ImageName = N" & clsFunctions.GetQuote(ImgName) & ",")
                .Append(" FieldName = N" & clsFunctions.GetQuote(FieldName) & ",")
                .Append(" DocumentId = " & DocumentId & ",")
                ' This is the last SET item, so it has no trailing comma before the WHERE clause
                ' that follows.
                .Append(" IsMultiple = " & clsFunctions.GetQuote(IsMultiple))

                ' Only the row whose ID equals SignerID is changed. If no row has that ID, the
                ' statement matches nothing.
                .Append(" Where  ID= " & SignerID)

            End With


            clsDataAccessFunctions.UpdateData(strSQL.ToString, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Mst_Signer", "Update", ex.Message)
            Throw ex
        Finally
            strSQL = Nothing
        End Try
    End Function

#End Region

#Region "GetMasterSignerList"
    Public Function GetMasterSignerList() As DataTable
        Dim strsql As New StringBuilder
        GetMasterSignerList = Nothing
        Try
            strsql.Append("select ID,CertificateType, ConditionID, BoxType, BoxHeight, BoxWidth, ")
            strsql.Append("XPosition, YPosition, AuthorityID, Name, DesignName, DesignID, ImageName,")
            strsql.Append("FieldName,IsMultiple, DocumentId")
            strsql.Append(" FROM Mst_Signer ")

            ' There is no WHERE clause, so the result holds every Mst_Signer row, with ID
            ' included. Only the first table of the DataSet that GetData returns is kept.
            GetMasterSignerList = clsDataAccessFunctions.GetData(strsql.ToString, , , "TCDataSource").Tables(0)

            Return GetMasterSignerList
        Catch ex As Exception
            ' Unlike Save and Update, this does not throw again. After logging, the function ends
            ' and returns the Nothing assigned at its start, so callers must check for Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_Signer", "GetMasterSignerList", ex.Message)
        End Try
    End Function
#End Region

End Class
