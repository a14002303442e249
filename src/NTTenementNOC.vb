' Keeps one tenement NOC record for a proposal in the NT_TenementNOC table of "TCDataSource". Save
' inserts or updates depending on whether TenementNOCID is positive. GetNTTenementNOCByID loads
' the first matching row into a new object through Initialise_NTTenementNOC. The private fields
' are the shared state; the SQL text is built directly from them, and each write runs in its own
' transaction that is rolled back and logged on error.
Imports System
Imports System.Text
Imports System.Data.OleDb
Imports Microsoft.VisualBasic

Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Public Class NTTenementNOC

#Region "Data Structure"

    Private mlProposalID As Int64 = 0
    Private mlTenementNOCID As Int64 = 0
    Private msTenementNOCRemarks As String = ""
    ''' <summary>
    ''' Kept as a Byte and appended unquoted, so the column gets its decimal text, which is 0 unless
    ''' set.
    ''' </summary>
    Private mbIsNOCGivenAllTenements As Byte = 0
    ''' <summary>
    ''' Written as-is on Save unless the caller or a loaded row replaces it.
    ''' </summary>
    Private mdTenementNOCDate As Date = #1/1/1900#

#End Region

#Region " Attributes "
    Public Property TenementNOCID() As Int64
        Get
            Return mlTenementNOCID
        End Get
        Set(ByVal Value As Int64)
            mlTenementNOCID = Value
        End Set
    End Property

    Public Property ProposalID() As Int64
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Int64)
            mlProposalID = Value
        End Set
    End Property

    Public Property TenementNOCDate() As Date
        Get
            Return mdTenementNOCDate
        End Get
        Set(ByVal Value As Date)
            mdTenementNOCDate = Value
        End Set
    End Property

    Public Property TenementNOCRemarks() As String
        Get
            Return msTenementNOCRemarks
        End Get
        Set(ByVal Value As String)
            msTenementNOCRemarks = Value
        End Set
    End Property
    ''' <summary>
    ''' The property name differs from the field and from the column IsNOCGivenAllTenements. The SQL
    ''' uses the column name, and Initialise_NTTenementNOC maps that column back to this property.
    ''' </summary>
    Public Property IsNOCGivenForAllTenements() As Byte
        Get
            Return mbIsNOCGivenAllTenements
        End Get
        Set(ByVal Value As Byte)
            mbIsNOCGivenAllTenements = Value
        End Set
    End Property
#End Region

#Region " Insert Function for NTTenementNOC "
    ''' <summary>
    ''' Inserts the current fields and stores the ID that AddData returns, so the same object
    ''' updates on its next Save.
    ''' </summary>
    Private Function CreateNTTenementNOC() As Object

        Dim sSQL As New StringBuilder
        Dim bIsComTran As Boolean

        Try
            ' Columns and values are paired by position. Both the date and the remarks go through
            ' GetQuote, while the ID and the flag are appended bare.
            sSQL.Append("INSERT INTO NT_TenementNOC").Append("(ProposalID, TenementNOCDate,").Append("IsNOCGivenAllTenements,TenementNOCRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(GetQuote(mdTenementNOCDate, False) & ", ").Append(mbIsNOCGivenAllTenements & ", ").Append(GetQuote(msTenementNOCRemarks, False) & ")")

            bIsComTran = BeginTrans("TCDataSource")
            mlTenementNOCID = AddData(sSQL.ToString, "NT_TenementNOC", "TCDataSource", Nothing)

            CreateNTTenementNOC = mlTenementNOCID

            CommitTrans(bIsComTran, "TCDataSource")

        Catch ex As Exception

            RollBackTrans(bIsComTran, "TCDataSource")
            CreateNTTenementNOC = 0
            ' Resetting to 0 keeps Save on the insert path after a failed insert.
            mlTenementNOCID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTTenementNOC", "CreateNTTenementNOC", ex.Message)
        End Try

    End Function
#End Region

#Region "Get Function for NTTenementNOC"
    'This function returns an NTTenementNOC object
    'filling the data according to the filter options specified
    Public Function GetNTTenementNOCByID(ByVal plProposalID As Int64, Optional ByVal plTenementNOCID As Int64 = 0) As Object
        Dim sSQL As New StringBuilder
        Dim pyNTTenementNOC As NTTenementNOC
        Dim pdtNTTenementNOC As DataTable

        Try
            'Generate the SQL string
            'Column List
            sSQL.Append("SELECT TenementNOCID, ProposalID,").Append("TenementNOCDate, IsNOCGivenAllTenements,").Append("TenementNOCRemarks").Append(" FROM NT_TenementNOC")
            'Filter conditions
            sSQL.Append(" WHERE ProposalID = ").Append(plProposalID)

            ' With the ID left at 0, only ProposalID filters, and the first row returned is taken.
            If plTenementNOCID <> 0 Then
                sSQL.Append(" AND TenementNOCID = ").Append(plTenementNOCID)
            End If

            pdtNTTenementNOC = GetData(sSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ' The object is created even when no row matches. It then carries only ProposalID and
            ' default values with TenementNOCID 0, so saving it inserts.
            pyNTTenementNOC = New NTTenementNOC
            pyNTTenementNOC.ProposalID = plProposalID
            If pdtNTTenementNOC.Rows.Count <> 0 Then
                Initialise_NTTenementNOC(pyNTTenementNOC, pdtNTTenementNOC.Rows(0))
            End If
            Return pyNTTenementNOC


        Catch ex As Exception

            ' No value is returned from this path, so the caller gets Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTTenementNOC", "GetNTTenementNOCByID", ex.Message)
        End Try
    End Function

    'This function initialises data from the data row on to
    'the object passed by ref
    Private Sub Initialise_NTTenementNOC(ByRef pyNTTenementNOC As NTTenementNOC, ByVal pdtNTTenementNOC As DataRow)

        ' A DBNull in any of these columns cannot convert to the property type. The exception
        ' surfaces in GetNTTenementNOCByID, which logs it and returns Nothing.
        With pyNTTenementNOC
            .TenementNOCID = pdtNTTenementNOC("TenementNOCID")
            .ProposalID = pdtNTTenementNOC("ProposalID")
            .TenementNOCDate = pdtNTTenementNOC("TenementNOCDate")
            .IsNOCGivenForAllTenements = pdtNTTenementNOC("IsNOCGivenAllTenements")
            .TenementNOCRemarks = pdtNTTenementNOC("TenementNOCRemarks")
        End With

    End Sub
#End Region

#Region "Update Function for NTTenementNOC"
    ''' <summary>
    ''' Overwrites all columns of the row keyed by TenementNOCID and returns UpdateData's result. If
    ''' an exception occurs, the function returns Nothing.
    ''' </summary>
    Private Function UpdateNTTenementNOC() As Object

        Dim sSQL As New StringBuilder
        Dim bIsComTran As Boolean

        Try
            'build the update sql string
            sSQL.Append("UPDATE NT_TenementNOC ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("TenementNOCDate = ").Append(GetQuote(mdTenementNOCDate, False) & ", ").Append("IsNOCGivenAllTenements = ").Append(mbIsNOCGivenAllTenements & ", ").Append("TenementNOCRemarks = ").Append(GetQuote(msTenementNOCRemarks, False)).Append(" WHERE TenementNOCID = ").Append(mlTenementNOCID)

            bIsComTran = BeginTrans("TCDataSource")

            UpdateNTTenementNOC = UpdateData(sSQL.ToString, "TCDataSource", Nothing)

            CommitTrans(bIsComTran, "TCDataSource")
        Catch ex As Exception

            RollBackTrans(bIsComTran, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", _
            "NTTenementNOC", "UpdateNTTenementNOC", ex.Message)
        End Try

    End Function
#End Region

#Region "Save Function for NTTenementNOC"
    ''' <summary>
    ''' A positive TenementNOCID, such as 7, updates row 7. Zero or a negative value inserts
    ''' instead.
    ''' </summary>
    Public Function Save() As Object

        If mlTenementNOCID > 0 Then
            Save = UpdateNTTenementNOC()
        Else
            Save = CreateNTTenementNOC()
        End If

    End Function
#End Region

End Class
