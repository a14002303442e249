Option Strict Off
Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess
''' <summary>
''' Maps one row of NT_WaterNOC onto properties. GetNTWaterNOCByID reads a row into a new instance.
''' Save inserts or updates depending on WaterNOCID. Each of the three database paths goes through
''' the data-access helpers against the "TCDataSource" connection name.
''' </summary>
Public Class NTWaterNOC

    Private mlProposalID As Long
    ''' <summary>
    ''' Decides what Save does: above 0 it updates, otherwise it inserts. CreateNTWaterNOC sets it
    ''' from AddData and resets it to 0 when the insert fails.
    ''' </summary>
    Private mlWaterNOCID As Long
    Private msOutwardNo As String
    Private msWaterNOCRemarks As String
    Private mdWaterNOCDate As Date
    Private mdOverHeadTank As Double
    Private mdUnderGroundTank As Double

#Region "Public Properties"

    ''' <summary>
    ''' IDs start at 0, so a fresh instance inserts on its first Save. Strings start empty, tanks at
    ''' 0, and the date at a fixed default.
    ''' </summary>
    Public Sub New()

        mlProposalID = 0
        mlWaterNOCID = 0
        msOutwardNo = ""
        msWaterNOCRemarks = ""
        mdWaterNOCDate = CDate("01-Jan-1900")
        mdOverHeadTank = 0
        mdUnderGroundTank = 0

    End Sub

    Public Property WaterNOCID() As Long
        Get
            Return mlWaterNOCID
        End Get
        Set(ByVal Value As Long)
            mlWaterNOCID = Value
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

    Public Property WaterNOCDate() As Date
        Get
            Return mdWaterNOCDate
        End Get
        Set(ByVal Value As Date)
            mdWaterNOCDate = Value
        End Set

    End Property

    Public Property WaterNOCRemarks() As String
        Get
            Return msWaterNOCRemarks
        End Get
        Set(ByVal Value As String)
            msWaterNOCRemarks = Value
        End Set

    End Property

    Public Property OverHeadTank() As Double
        Get
            Return mdOverHeadTank
        End Get
        Set(ByVal Value As Double)
            mdOverHeadTank = Value
        End Set

    End Property

    Public Property UnderGroundTank() As Double
        Get
            Return mdUnderGroundTank
        End Get
        Set(ByVal Value As Double)
            mdUnderGroundTank = Value
        End Set

    End Property


#End Region

#Region "Private Methods"

    ''' <summary>
    ''' ProposalID and both tank values are written unquoted as numbers; text and date go through
    ''' GetQuote. The value AddData returns becomes the new WaterNOCID and the result. If anything
    ''' throws, the transaction is rolled back, 0 is returned and the ID is reset, so the next Save
    ''' inserts again.
    ''' </summary>
    Private Function CreateNTWaterNOC()

        Dim sSQL As New System.Text.StringBuilder
        Dim ltran As Boolean

        Try

            sSQL.Append("INSERT INTO NT_WaterNOC").Append("(ProposalID, OutwardNo,").Append("WaterNOCDate, WaterNOCRemarks, ").Append("OverHeadTank, UnderGroundTank ) ").Append("VALUES (").Append(mlProposalID & ", ").Append(clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append(clsFunctions.GetQuote(mdWaterNOCDate, False) & ", ").Append(clsFunctions.GetQuote(msWaterNOCRemarks, False) & ", ").Append(mdOverHeadTank & ", ").Append(mdUnderGroundTank & ")")


            ' ltran keeps what BeginTrans returned and is handed back to CommitTrans or
            ' RollBackTrans for the same data source.
            ltran = BeginTrans("TCDataSource")
            mlWaterNOCID = AddData(sSQL.ToString(), "NT_WaterNOC", "TCDataSource", Nothing)
            CreateNTWaterNOC = mlWaterNOCID

            CommitTrans(ltran, "TCDataSource")

        Catch ex As Exception

            ' If the exception came before BeginTrans returned, ltran is still False here.
            RollBackTrans(ltran, "TCDataSource")
            CreateNTWaterNOC = 0
            mlWaterNOCID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterNOC", "CreateNTWaterNOC", ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Filters by proposal and, when a nonzero ID is given, by WaterNOCID too. It always returns a
    ''' new instance with ProposalID set, even when no row matches. A WaterNOCID of 0 therefore
    ''' means not found, and a Save on that instance inserts. If an exception occurs, it logs and
    ''' returns Nothing.
    ''' </summary>
    Public Function GetNTWaterNOCByID(ByVal plProposalID As Long, Optional ByVal plWaterNOCID As Long = 0)

        Dim sSQL As New StringBuilder
        Dim ayWaterNOCDataTable As DataTable
        Dim ayNTWaterNOC As NTWaterNOC

        Try
            sSQL.Append("SELECT WaterNOCID, ProposalID,")
            sSQL.Append("OutwardNo, WaterNOCDate,")
            sSQL.Append("WaterNOCRemarks, OverHeadTank, UnderGroundTank ")
            sSQL.Append(" FROM NT_WaterNOC")
            sSQL.Append(" WHERE ProposalID = ").Append(plProposalID)
            If plWaterNOCID <> 0 Then
                sSQL.Append(" AND WaterNOCID = ").Append(plWaterNOCID)
            End If


            ayWaterNOCDataTable = GetData(sSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)

            ayNTWaterNOC = New NTWaterNOC
            ayNTWaterNOC.ProposalID = plProposalID


            ' When several rows match, only the first row in the result is used.
            If ayWaterNOCDataTable.Rows.Count <> 0 Then
                Call Initialise_NTWaterNOC(ayNTWaterNOC, ayWaterNOCDataTable.Rows(0))
            End If

            Return ayNTWaterNOC
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterNOC", "GetNTWaterNOCByID", ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' With Option Strict Off, each column value is converted implicitly to the property's type. A
    ''' value that cannot convert throws, and GetNTWaterNOCByID's Catch handles it.
    ''' </summary>
    Private Sub Initialise_NTWaterNOC(ByRef pyNTWaterNOC As NTWaterNOC, ByVal pdtNTWaterNOC As DataRow)

        With pyNTWaterNOC

            .WaterNOCID = pdtNTWaterNOC("WaterNOCID")
            .ProposalID = pdtNTWaterNOC("ProposalID")
            .WaterNOCDate = pdtNTWaterNOC("WaterNOCDate")
            .OutwardNo = pdtNTWaterNOC("OutwardNo")
            .WaterNOCRemarks = pdtNTWaterNOC("WaterNOCRemarks")
            .OverHeadTank = pdtNTWaterNOC("OverHeadTank")
            .UnderGroundTank = pdtNTWaterNOC("UnderGroundTank")

        End With

    End Sub

    ''' <summary>
    ''' Rewrites every column, ProposalID included, of the row whose WaterNOCID equals the current
    ''' field, and returns UpdateData's result. On an exception it rolls back and logs, and the
    ''' result is Nothing; unlike the insert path, the ID is kept.
    ''' </summary>
    Private Function UpdateNTWaterNOC()

        Dim sSQL As New System.Text.StringBuilder
        Dim ltran As Boolean

        Try

            sSQL.Append("UPDATE NT_WaterNOC ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("OutwardNo = ").Append(clsFunctions.GetQuote(msOutwardNo, False) & ", ").Append("WaterNOCDate = ").Append(clsFunctions.GetQuote(mdWaterNOCDate, False) & ", ").Append("WaterNOCRemarks = ").Append(clsFunctions.GetQuote(msWaterNOCRemarks, False) & ", ").Append("OverHeadTank = ").Append(mdOverHeadTank & ", ").Append("UnderGroundTank = ").Append(mdUnderGroundTank).Append(" WHERE WaterNOCID = ").Append(mlWaterNOCID)

            ltran = BeginTrans("TCDataSource")
            UpdateNTWaterNOC = UpdateData(sSQL.ToString(), "TCDataSource", Nothing)
            CommitTrans(ltran, "TCDataSource")

        Catch ex As Exception

            RollBackTrans(ltran, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTWaterNOC", "UpdateNTWaterNOC", ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Example: an instance loaded with WaterNOCID 7 runs UPDATE ... WHERE WaterNOCID = 7. A new
    ''' instance with ID 0 inserts and takes AddData's ID, so a second Save on it updates that row.
    ''' </summary>
    Public Function Save()

        If mlWaterNOCID > 0 Then
            Return UpdateNTWaterNOC()

        Else
            Return CreateNTWaterNOC()

        End If

    End Function

#End Region

End Class
