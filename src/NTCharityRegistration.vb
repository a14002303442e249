#Region " Imports "

Imports System
Imports System.Data
Imports System.Text
Imports System.Data.OleDb
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

#End Region

''' <summary>
''' Holds one NT_CharityRegistration row in memory. Callers load it with
''' GetNTCharityRegistrationByID, change its properties, and then call Save. Save inserts when
''' CharityRegistrationID is 0 or less and updates otherwise. All database work goes through the
''' shared data-access helpers against the "TCDataSource" connection name.
''' </summary>
Public Class NTCharityRegistration

#Region " Class Member Declarations "

    ''' <summary>
    ''' mlCharityRegistrationID is the key that decides between insert and update in Save. It is
    ''' filled from AddData after an insert or from the CharityRegID column on load. It is reset to
    ''' 0 when an insert fails.
    ''' </summary>
    Private mlProposalID, mlCharityRegistrationID As Long
    Private msTrustRegistrationNo, msRegisteredUnder As String
    Private msCharityRegistrationRemarks As String
    ''' <summary>
    ''' The flag fields are Byte, default to 0, and are appended to the SQL as plain numbers rather
    ''' than through GetQuote.
    ''' </summary>
    Private mbExtraFSIDemand, mbNOCAttached As Byte
    Private mbAimsObjectAttached As Byte
    Private mdCharityRegistrationDate As Date

#End Region

    ''' <summary>
    ''' Every field starts at an empty value, so an unsaved object takes the insert path of Save.
    ''' The date starts at 1 January 1900, and that value is written to RegDate if it is never set.
    ''' </summary>
    Public Sub New()
        mlProposalID = 0
        mlCharityRegistrationID = 0
        msTrustRegistrationNo = ""
        msRegisteredUnder = ""
        msCharityRegistrationRemarks = ""
        mbExtraFSIDemand = 0
        mbNOCAttached = 0
        mbAimsObjectAttached = 0
        mdCharityRegistrationDate = #1/1/1900#
    End Sub

#Region " Class Property Declarations "

    Public Property CharityRegistrationID() As Long
        Get
            Return mlCharityRegistrationID
        End Get
        Set(ByVal Value As Long)
            mlCharityRegistrationID = Value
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

    Public Property TrustRegistrationNo() As String
        Get
            Return msTrustRegistrationNo
        End Get
        Set(ByVal Value As String)
            msTrustRegistrationNo = Value
        End Set
    End Property

    Public Property RegisteredUnder() As String
        Get
            Return msRegisteredUnder
        End Get
        Set(ByVal Value As String)
            msRegisteredUnder = Value
        End Set
    End Property

    Public Property CharityRegistrationDate() As Date
        Get
            Return mdCharityRegistrationDate
        End Get
        Set(ByVal Value As Date)
            mdCharityRegistrationDate = Value
        End Set
    End Property

    Public Property ExtraFSIDemand() As Byte
        Get
            Return mbExtraFSIDemand
        End Get
        Set(ByVal Value As Byte)
            mbExtraFSIDemand = Value
        End Set
    End Property


    Public Property NOCAttached() As Byte
        Get
            Return mbNOCAttached
        End Get
        Set(ByVal Value As Byte)
            mbNOCAttached = Value
        End Set
    End Property

    Public Property AimsObjectAttached() As Byte
        Get
            Return mbAimsObjectAttached
        End Get
        Set(ByVal Value As Byte)
            mbAimsObjectAttached = Value
        End Set
    End Property


    Public Property CharityRegistrationRemarks() As String
        Get
            Return msCharityRegistrationRemarks
        End Get
        Set(ByVal Value As String)
            msCharityRegistrationRemarks = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Builds the INSERT text from the current fields and runs it inside a transaction. Text and
    ''' date values go through GetQuote, while numbers are appended directly. CharityRegID is not in
    ''' the column list. Instead, the value AddData returns is stored as the new ID and returned, so
    ''' the next Save updates this row instead of inserting again.
    ''' </summary>
    Private Function CreateNTCharityRegistration() As Long
        Dim lsSQL As StringBuilder = New StringBuilder
        Dim lblnNewTrans As Boolean

        Try
            lsSQL.Append("INSERT INTO NT_CharityRegistration")
            lsSQL.Append("(ProposalID, TrustRegNo, RegDate,")
            lsSQL.Append("RegUnder, ExtraFSIDemand, NOCAttached,")
            lsSQL.Append("AimsObjectAttached, CharityRegRemarks) ")
            lsSQL.Append("VALUES (")
            lsSQL.Append(mlProposalID & ", ")
            lsSQL.Append(GetQuote(msTrustRegistrationNo, False) & ", ")
            lsSQL.Append(GetQuote(mdCharityRegistrationDate, False) & ", ")
            lsSQL.Append(GetQuote(msRegisteredUnder, False) & ", ")
            lsSQL.Append(mbExtraFSIDemand & ", ")
            lsSQL.Append(mbNOCAttached & ", ")
            lsSQL.Append(mbAimsObjectAttached & ", ")
            lsSQL.Append(GetQuote(msCharityRegistrationRemarks, False) & ")")

            ' The flag returned by BeginTrans is handed to CommitTrans or RollBackTrans, so they
            ' act on the same transaction.
            lblnNewTrans = BeginTrans("TCDataSource")

            mlCharityRegistrationID = AddData(lsSQL.ToString, "NT_CharityRegistration", "TCDataSource", Nothing)

            CreateNTCharityRegistration = mlCharityRegistrationID

            CommitTrans(lblnNewTrans, "TCDataSource")

        Catch ex As Exception
            ' On any failure the transaction is rolled back and the ID is reset to 0, so the
            ' object is still treated as new. The error is logged rather than thrown, and the
            ' caller gets 0.
            Call RollBackTrans(lblnNewTrans, "TCDataSource")
            CreateNTCharityRegistration = 0
            mlCharityRegistrationID = 0

            ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "NTCharityRegistration", "CreateNTCharityRegistration", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a new object rather than filling this one. The query always filters on the proposal
    ''' and adds the registration ID only when it is non-zero. For example, (12) gives WHERE
    ''' ProposalID = 12, while (12, 40) adds AND CharityRegID = 40.
    ''' </summary>
    Public Function GetNTCharityRegistrationByID(ByVal plProposalID As Long, _
                                                Optional ByVal plCharityRegistrationID As Long = 0)

        Dim lsSQL As StringBuilder = New StringBuilder
        Dim ldtCharityRegistration As DataTable
        Dim lyNTCharityRegistration As NTCharityRegistration

        Try
            lsSQL.Append("SELECT CharityRegID, ProposalID, TrustRegNo,")
            lsSQL.Append("RegDate, RegUnder, ExtraFSIDemand,")
            lsSQL.Append("NOCAttached, AimsObjectAttached, CharityRegRemarks ")
            lsSQL.Append("FROM NT_CharityRegistration ")
            lsSQL.Append("WHERE ProposalID = ")
            lsSQL.Append(plProposalID)

            If plCharityRegistrationID <> 0 Then
                lsSQL.Append(" AND CharityRegID = ")
                lsSQL.Append(plCharityRegistrationID)
            End If

            ldtCharityRegistration = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' The proposal ID is set before the row check. With no matching row, the caller still
            ' gets an object tied to the proposal with ID 0, ready for Save to insert.
            lyNTCharityRegistration = New NTCharityRegistration
            lyNTCharityRegistration.ProposalID = plProposalID

            ' When several rows match, such as a proposal queried without a registration ID, only
            ' the first returned row is used.
            If ldtCharityRegistration.Rows.Count <> 0 Then
                Call Initialise_NTCharityRegistration(lyNTCharityRegistration, ldtCharityRegistration.Rows(0))
            End If
            Return lyNTCharityRegistration

        Catch ex As Exception
            ErrorLog(Today.Date, "RALNETEC.BPAMS.FormTemplates", "NTCharityRegistration", "GetNTCharityRegistrationByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies each column of the row into the matching property by name, so these column names must
    ''' match the SELECT list in GetNTCharityRegistrationByID.
    ''' </summary>
    Private Sub Initialise_NTCharityRegistration(ByRef pyNTCharityRegistration As NTCharityRegistration, _
                           ByVal pdtNTCharityRegistration As DataRow)
        With pyNTCharityRegistration
            .CharityRegistrationID = pdtNTCharityRegistration.Item("CharityRegID")
            .ProposalID = pdtNTCharityRegistration.Item("ProposalID")
            .TrustRegistrationNo = pdtNTCharityRegistration.Item("TrustRegNo")
            .CharityRegistrationDate = pdtNTCharityRegistration.Item("RegDate")
            .RegisteredUnder = pdtNTCharityRegistration.Item("RegUnder")
            .ExtraFSIDemand = pdtNTCharityRegistration.Item("ExtraFSIDemand")
            .NOCAttached = pdtNTCharityRegistration.Item("NOCAttached")
            .AimsObjectAttached = pdtNTCharityRegistration.Item("AimsObjectAttached")
            .CharityRegistrationRemarks = pdtNTCharityRegistration.Item("CharityRegRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Writes every field, including ProposalID, back to the row whose CharityRegID equals the
    ''' stored ID. Returns whatever UpdateData returns. On failure it rolls back and logs, and the
    ''' return is Nothing.
    ''' </summary>
    Private Function UpdateNTCharityRegistration()
        Dim lsSQL As StringBuilder = New StringBuilder
        Dim lblnNewTrans As Boolean
        Try
            lsSQL.Append("UPDATE NT_CharityRegistration ")
            lsSQL.Append("SET ProposalID = " & mlProposalID & ", ")
            lsSQL.Append("TrustRegNo = " & GetQuote(msTrustRegistrationNo, False) & ", ")
            lsSQL.Append("RegDate = " & GetQuote(mdCharityRegistrationDate, False) & ", ")
            lsSQL.Append("RegUnder = " & GetQuote(msRegisteredUnder, False) & ", ")
            lsSQL.Append("ExtraFSIDemand = " & mbExtraFSIDemand & ", ")
            lsSQL.Append("NOCAttached = " & mbNOCAttached & ", ")
            lsSQL.Append("AimsObjectAttached = " & mbAimsObjectAttached & ", ")
            lsSQL.Append("CharityRegRemarks = " & GetQuote(msCharityRegistrationRemarks, False))
            lsSQL.Append(" WHERE CharityRegID  = " & mlCharityRegistrationID)

            lblnNewTrans = BeginTrans("TCDataSource")

            UpdateNTCharityRegistration = UpdateData(lsSQL.ToString, "TCDataSource", Nothing)

            CommitTrans(lblnNewTrans, "TCDataSource")
        Catch ex As Exception
            Call RollBackTrans(lblnNewTrans, "TCDataSource")

            ErrorLog(Today.Date(), "RALNETEC.BPAMS.FormTemplates", "NTCharityRegistration", "UpdateNTCharityRegistration", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the path from the stored ID. A freshly constructed object (ID 0) inserts and returns
    ''' the new ID, say 7. A second call then runs the UPDATE for CharityRegID = 7.
    ''' </summary>
    Public Function Save()
        If mlCharityRegistrationID > 0 Then
            Save = UpdateNTCharityRegistration()
        Else
            Save = CreateNTCharityRegistration()
        End If
    End Function

End Class
