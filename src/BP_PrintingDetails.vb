' Holds one printing-details record for a proposal (sheet count, key and creation time) and moves
' it to and from the BP_PrintingDetails table. Create inserts every field except PrintID and keeps
' the value AddData returns as PrintID. GetPrintingDetails loads the first row for a proposal into
' the fields through Ini_GetValue. Update writes the fields back to the row matching both PrintID
' and ProposalID, so those must be set first, by a load, by Create or through the properties.
Option Explicit On
Imports System.Data
Imports RALNETEC.DataAccess

Public Class BP_PrintingDetails
    Private mlPrintID As Long = 0
    Private mlProposalID As Long = 0
    Private msAutoDCRKey As String
    Private miNoOfSheets As Short = 0
    ''' <summary>
    ''' This default is written as is by Create and Update unless CreatedOn is set or loaded first.
    ''' </summary>
    Private mdtCreatedOn As DateTime = "01/01/1900"

    Public Property PrintID() As Long
        Get
            Return mlPrintID
        End Get
        Set(ByVal Value As Long)
            mlPrintID = Value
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
    Public Property AutoDCRKey() As String
        Get
            Return msAutoDCRKey
        End Get
        Set(ByVal Value As String)
            msAutoDCRKey = Value
        End Set
    End Property
    Public Property NoOfSheets() As Short
        Get
            Return miNoOfSheets
        End Get
        Set(ByVal Value As Short)
            miNoOfSheets = Value
        End Set
    End Property

    Public Property CreatedOn() As DateTime
        Get
            Return mdtCreatedOn
        End Get
        Set(ByVal Value As DateTime)
            mdtCreatedOn = Value
        End Set
    End Property

    Public Function Create()
        Dim lblnTransacStarted As Boolean
        Dim lsSql As String

        Try
            lblnTransacStarted = clsDataAccessFunctions.BeginTrans("DataSource")

            lsSql = "INSERT INTO BP_PrintingDetails( ProposalID, NoOfSheets, AutoDCRKey, CreatedOn "
            lsSql = lsSql & ")" & vbCrLf &
                  "VALUES(" &
                  mlProposalID & "," &
                  miNoOfSheets & "," &
                  clsFunctions.GetQuote(msAutoDCRKey, False) & "," &
                  clsFunctions.GetQuote(mdtCreatedOn, False)

            lsSql = lsSql & ") " & vbCrLf
            ' AddData's result becomes PrintID, so later Update calls target the new row.
            mlPrintID = clsDataAccessFunctions.AddData(lsSql, "BP_PrintingDetails", "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(True, "DataSource")

            Return mlPrintID

        Catch ex As Exception
            ' Any failure rolls back, is logged rather than rethrown, and makes Create return 0,
            ' which callers can test for.
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_PrintingDetails", "Create", ex.Message)
            Return 0
        Finally

        End Try

    End Function
    Public Function GetPrintingDetails(ByVal plProposalID As Long)
        Dim lsSQL As String
        Dim lDT_Data As DataTable
        Try
            lsSQL = "SELECT * from BP_PrintingDetails where ProposalID = " & plProposalID

            lDT_Data = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)
            ' The whole table is returned even when several rows match, but only the first row is
            ' copied into the fields.
            GetPrintingDetails = lDT_Data
            ' With no matching row the fields keep their earlier values and an empty table is
            ' returned.
            If lDT_Data.Rows.Count > 0 Then Ini_GetValue(lDT_Data.Rows(0))
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_PrintingDetails", "GetPrintingDetails", ex.Message)
            ' On error the caller gets Nothing instead of a table.
            GetPrintingDetails = Nothing
        Finally
            lDT_Data = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each column is converted implicitly to its field's type, so a null column raises a cast
    ''' error that GetPrintingDetails catches and logs.
    ''' </summary>
    Friend Sub Ini_GetValue(ByVal ayDatarow As DataRow)
        mlPrintID = ayDatarow("PrintID")
        mlProposalID = ayDatarow("ProposalID")
        miNoOfSheets = ayDatarow("NoOfSheets")
        msAutoDCRKey = ayDatarow("AutoDCRKey")
        mdtCreatedOn = ayDatarow("CreatedOn")

    End Sub
    Public Function Update()
        Try
            Dim lblnTransacStarted As Boolean
            Dim lsSql As String

            lblnTransacStarted = clsDataAccessFunctions.BeginTrans("DataSource")

            lsSql = "UPDATE BP_PrintingDetails SET "

            ' Only these three columns change; PrintID and ProposalID serve as keys and are never
            ' rewritten.
            lsSql = lsSql &
                   " NoOfSheets = " & miNoOfSheets & "," & vbCrLf &
                   " AutoDCRKey = " & clsFunctions.GetQuote(msAutoDCRKey, False) & "," & vbCrLf &
                   " CreatedOn = " & clsFunctions.GetQuote(mdtCreatedOn, False)

            lsSql = lsSql & " WHERE PrintID = " & mlPrintID &
                            " And ProposalId = " & mlProposalID

            clsDataAccessFunctions.UpdateData(lsSql, "TCDataSource", Nothing)

            clsDataAccessFunctions.CommitTrans(True, "DataSource")

        Catch ex As Exception
            ' Errors are rolled back and logged, and the caller is not told the update failed.
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BP_PrintingDetails", "Update", ex.Message)
        Finally

        End Try

    End Function


End Class
