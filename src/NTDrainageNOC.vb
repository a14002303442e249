' Holds one drainage NOC record linked to a proposal and stores it in the NT_DrainageNOC table
' through the shared data access helpers on the "TCDataSource" source. Callers set the properties
' and call Save, which inserts when DrainageNOCID is not positive and updates otherwise. The
' insert writes the new ID back into the instance, so a later Save on the same object becomes an
' update. GetNTDrainageNOCByID builds a fresh instance from a matching row, copying columns
' through Initialise_NTDrainageNOC. Exceptions in each database method are logged, not raised.
Imports RALNETEC.DataAccess
Imports System.Text

Public Class NTDrainageNOC
#Region " Data Members "
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' A value of zero marks a record that is not yet stored, and Save branches on whether this is
    ''' above zero.
    ''' </summary>
    Private mlDrainageNOCID As Long = 0
    ''' <summary>
    ''' Held as a Byte and written into the SQL as its plain number, such as 1 or 0.
    ''' </summary>
    Private mbIsBasement As Byte = 0
    Private msOutwardNo As String = ""
    Private msDrainageNOCRemarks As String = ""
    ''' <summary>
    ''' The 1/1/1900 default marks an unset date and is saved as it stands if no other value is
    ''' assigned.
    ''' </summary>
    Private mdDrainageNOCDate As Date = #1/1/1900#
#End Region
#Region " Properties "
    Public Property DrainageNOCID() As Long
        Get
            Return mlDrainageNOCID
        End Get
        Set(ByVal Value As Long)
            mlDrainageNOCID = Value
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
    Public Property OutwardNo() As String
        Get
            Return msOutwardNo
        End Get
        Set(ByVal Value As String)
            msOutwardNo = Value
        End Set
    End Property
    Public Property IsBasement() As Byte
        Get
            Return mbIsBasement
        End Get
        Set(ByVal Value As Byte)
            mbIsBasement = Value
        End Set
    End Property
    Public Property DrainageNOCDate() As Date
        Get
            Return mdDrainageNOCDate
        End Get
        Set(ByVal Value As Date)
            mdDrainageNOCDate = Value
        End Set
    End Property
    Public Property DrainageNOCRemarks() As String
        Get
            Return msDrainageNOCRemarks
        End Get
        Set(ByVal Value As String)
            msDrainageNOCRemarks = Value
        End Set
    End Property
#End Region
#Region " Methods "
    ''' <summary>
    ''' Builds an INSERT from the current field values without DrainageNOCID, runs it inside a
    ''' transaction, and returns the ID that AddData reports. On any exception the transaction is
    ''' rolled back, and both the return value and mlDrainageNOCID are reset to 0 before logging. A
    ''' failed insert therefore leaves the object looking unsaved.
    ''' </summary>
    Private Function CreateNTDrainageNOC()
        Dim lsSQL As New StringBuilder
        Dim lbTransFlag As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_DrainageNOC")
            lsSQL.Append("(ProposalID, OutwardNo,")
            lsSQL.Append("IsBasement, DrainageNOCDate,")
            lsSQL.Append("DrainageNOCRemarks) ")
            lsSQL.Append("VALUES (")
            lsSQL.Append(mlProposalID & ", ")
            lsSQL.Append(clsFunctions.GetQuote(msOutwardNo, False) & ", ")
            lsSQL.Append(mbIsBasement & ", ")
            lsSQL.Append(clsFunctions.GetQuote(mdDrainageNOCDate, False) & ", ")
            lsSQL.Append(clsFunctions.GetQuote(msDrainageNOCRemarks, False) & ")")
            ' The flag is declared before Try so the Catch block can pass it to RollBackTrans. It
            ' stays False if BeginTrans itself throws.
            lbTransFlag = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' Keeping the returned ID on the instance makes a second Save call update this row
            ' instead of inserting another.
            mlDrainageNOCID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_DrainageNOC", "TCDataSource", Nothing)
            CreateNTDrainageNOC = mlDrainageNOCID
            clsDataAccessFunctions.CommitTrans(lbTransFlag, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransFlag, "TCDataSource")
            CreateNTDrainageNOC = 0
            mlDrainageNOCID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDrainageNOC", "CreateNTDrainageNOC", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The query always filters by proposal, and an optional ID of 0 adds no ID filter, so only the
    ''' first returned row is used. When no row matches, the result is a new instance with only
    ''' ProposalID set and DrainageNOCID 0, and saving it inserts a new row. If an exception occurs,
    ''' it is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetNTDrainageNOCByID(ByVal plProposalID As Long, Optional ByVal plDrainageNOCID As Long = 0)
        Dim lsSQL As New StringBuilder
        Dim selNTDrainageNOC As DataTable
        Dim pyNTDrainageNOC As NTDrainageNOC
        Try
            lsSQL.Append("SELECT DrainageNOCID, ProposalID,")
            lsSQL.Append("OutwardNo, IsBasement,")
            lsSQL.Append("DrainageNOCDate, DrainageNOCRemarks")
            lsSQL.Append(" FROM NT_DrainageNOC")
            lsSQL.Append(" WHERE ProposalID = " & plProposalID)
            If plDrainageNOCID <> 0 Then
                lsSQL.Append(" AND DrainageNOCID = " & plDrainageNOCID)
            End If
            selNTDrainageNOC = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            pyNTDrainageNOC = New NTDrainageNOC
            pyNTDrainageNOC.ProposalID = plProposalID
            If selNTDrainageNOC.Rows.Count <> 0 Then
                Initialise_NTDrainageNOC(pyNTDrainageNOC, selNTDrainageNOC.Rows(0))
            End If
            Return pyNTDrainageNOC
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDrainageNOC", "GetNTDrainageNOCByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies each column onto the given instance by name, using implicit conversion from the row's
    ''' object values to the property types.
    ''' </summary>
    Private Sub Initialise_NTDrainageNOC(ByRef pyNTDrainageNOC As NTDrainageNOC, ByVal pdtNTDrainageNOC As DataRow)
        With pyNTDrainageNOC
            .DrainageNOCID = pdtNTDrainageNOC.Item("DrainageNOCID")
            .ProposalID = pdtNTDrainageNOC.Item("ProposalID")
            .IsBasement = pdtNTDrainageNOC.Item("IsBasement")
            .DrainageNOCDate = pdtNTDrainageNOC.Item("DrainageNOCDate")
            .OutwardNo = pdtNTDrainageNOC.Item("OutwardNo")
            .DrainageNOCRemarks = pdtNTDrainageNOC.Item("DrainageNOCRemarks")
        End With
    End Sub
    ''' <summary>
    ''' Rewrites every column of the row whose DrainageNOCID equals the current field, inside a
    ''' transaction. It returns UpdateData's result, or Nothing after a rollback and a logged error.
    ''' </summary>
    Private Function UpdateNTDrainageNOC()
        Dim lsSQL As New StringBuilder
        Dim lbTransFlag As Boolean
        Try
            lsSQL.Append("UPDATE NT_DrainageNOC ")
            lsSQL.Append("SET ProposalID = " & mlProposalID & ", ")
            lsSQL.Append("OutwardNo = " & clsFunctions.GetQuote(msOutwardNo, False) & ", ")
            lsSQL.Append("IsBasement = " & mbIsBasement & ", ")
            lsSQL.Append("DrainageNOCDate = " & clsFunctions.GetQuote(mdDrainageNOCDate, False) & ", ")
            lsSQL.Append("DrainageNOCRemarks = " & clsFunctions.GetQuote(msDrainageNOCRemarks, False))
            lsSQL.Append(" WHERE DrainageNOCID  = " & mlDrainageNOCID)
            lbTransFlag = clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTDrainageNOC = clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lbTransFlag, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lbTransFlag, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDrainageNOC", "UpdateNTDrainageNOC", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A freshly constructed object with ID 0 is inserted, while one loaded with ID 12 updates row
    ''' 12.
    ''' </summary>
    Public Function Save()
        If mlDrainageNOCID > 0 Then
            Return UpdateNTDrainageNOC()
        Else
            Return CreateNTDrainageNOC()
        End If
    End Function
#End Region
End Class
