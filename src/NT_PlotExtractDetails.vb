' Holds one row of NT_PlotExtractDetails, together with the extract type read from its
' NT_PlotExtractHead row, and moves it to and from the "TCDataSource" database through shared
' data-access helpers. The loaders GetPlotID and GetPlotExtractDetails run a SELECT joined to the
' head table and pass the first row to FillData, which copies each column into the private fields.
' Save inserts the row when PlotID is zero or negative and keeps the returned key in PlotID;
' otherwise it updates the row, as Update always does. Every public method catches its errors and
' hands the message to ErrorLog instead of rethrowing, so a failed call leaves the fields as they
' were.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Collections.SortedList
Imports System.Text


Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions


Public Class NT_PlotExtractDetails

#Region "Global Variables"
    'this region conatins all the declarations of variables
    Private mlPlotID As Long
    ''' <summary>
    ''' Key of the head row this detail belongs to; the joins in the loaders match on it.
    ''' </summary>
    Private mlPlotExtactID As Long
    Private msPlotDesc As String
    Private miNoOfExtract As Integer
    Private msOwnerName As String
    ''' <summary>
    ''' Set only by FillData from the head table's column, so Save and Update never write it.
    ''' </summary>
    Private miExtractType As Integer
#End Region

#Region "Property Procedures"
    'this makes the Properties for the class 
    Public Property PlotID() As Long
        Get
            PlotID = mlPlotID
        End Get
        Set(value As Long)
            mlPlotID = value
        End Set
    End Property

    Public Property PlotExtactID() As Long
        Get
            PlotExtactID = mlPlotExtactID
        End Get
        Set(value As Long)
            mlPlotExtactID = value
        End Set
    End Property

    Public Property PlotDesc() As String
        Get
            PlotDesc = msPlotDesc
        End Get
        Set(value As String)
            msPlotDesc = value
        End Set
    End Property

    Public Property NoOfExtract() As Integer
        Get
            NoOfExtract = miNoOfExtract
        End Get
        Set(value As Integer)
            miNoOfExtract = value
        End Set
    End Property
    ''' <summary>
    ''' With Option Strict Off the Integer field converts to the enum on return; it stays 0 until a
    ''' loader fills it.
    ''' </summary>
    Public ReadOnly Property ExtractType() As NT_PlotExtractHead.enExtractType
        Get
            ExtractType = miExtractType
        End Get
    End Property


    Public Property OwnerName() As String
        Get
            OwnerName = msOwnerName
        End Get
        Set(value As String)
            msOwnerName = value
        End Set
    End Property

    ''' <summary>
    ''' A new object with PlotID 0 is inserted, and the key from AddData is stored in PlotID, so a
    ''' second Save on the same object updates that row instead of inserting again.
    ''' </summary>
    Public Sub Save()
        Dim lbTransStarted As Boolean
        Try
            ' The flag from BeginTrans is passed to both CommitTrans and RollBackTrans so that
            ' they work on the same transaction state.
            lbTransStarted = BeginTrans("TCDataSource")
            Dim lsSqlQuery As String
            If PlotID <= 0 Then
                ' PlotID is not in the column list because its value comes back from AddData; text
                ' values go through GetQuote, while numbers are joined in as they are.
                lsSqlQuery = "INSERT INTO NT_PlotExtractDetails (PlotExtactID,PlotDesc,NoOfExtract, OwnerName) VALUES  (" & PlotExtactID & "," & GetQuote(PlotDesc, False) & "," & NoOfExtract & "," & GetQuote(OwnerName, False) & ")"
                PlotID = AddData(lsSqlQuery, "NT_PlotExtractDetails", "TCDataSource", Nothing)
            Else
                lsSqlQuery = "UPDATE NT_PlotExtractDetails SET " & _
                             "PlotExtactID=" & PlotExtactID & "," & _
                             "PlotDesc=" & GetQuote(PlotDesc, False) & "," & _
                             "NoOfExtract=" & NoOfExtract & "," & _
                             "OwnerName=" & GetQuote(OwnerName, False) & _
                             " WHERE PlotID=" & PlotID

                UpdateData(lsSqlQuery, "TCDataSource", Nothing)
            End If
            CommitTrans(lbTransStarted, "TCDataSource")
        Catch ex As Exception
            ' On failure the caller is not told; if the insert fails, PlotID keeps its old value.
            RollBackTrans(lbTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "NT_PlotExtractDetails", "Save", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the first detail in the given extract whose description contains the text; if nothing
    ''' matches, the fields are left untouched.
    ''' </summary>
    Public Sub GetPlotID(piPlotExtractID As Long, psPlotDescription As String)
        Dim lsSqlQuery As String
        Dim ldtPlotExtractDetails As DataTable
        Try

            lsSqlQuery = " SELECT PlotID,ExtractType,PEHead.PlotExtactID,PlotDesc, NT_PlotExtractDetails.NoOfExtract, OwnerName " & _
                         " FROM NT_PlotExtractDetails  " & _
                         " INNER JOIN NT_PlotExtractHead PEHead on PEHead.PlotExtactID = NT_PlotExtractDetails.PlotExtactID " & _
                         " WHERE NT_PlotExtractDetails.PlotExtactID = " & piPlotExtractID & _
                         " AND PlotDesc LIKE '%" & Replace(psPlotDescription, "'", "''") & "%'"

            ldtPlotExtractDetails = GetData(lsSqlQuery, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If ldtPlotExtractDetails.Rows.Count <> 0 Then
                FillData(ldtPlotExtractDetails.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "NT_PlotExtractDetails", "GetPlotID", ex.Message)
        Finally
            ldtPlotExtractDetails = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns a one-row table with the column iCount; if the query throws, the function returns
    ''' Nothing.
    ''' </summary>
    Public Function GetExtractCount(piPlotExtractID As Long) As DataTable
        Dim lsSqlQuery As String
        Dim ldtExtractCount As DataTable
        Try
            lsSqlQuery = "select count(*) as iCount from NT_PlotExtractDetails where PlotExtactID = " & piPlotExtractID
            GetExtractCount = GetData(lsSqlQuery, "", Nothing, "TCDataSource", Nothing).Tables(0)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "NT_PlotExtractDetails", "GetExtractCount", ex.Message)
        Finally
            ldtExtractCount = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same query as GetPlotID but keyed on PlotID, so at most one row is expected.
    ''' </summary>
    Public Sub GetPlotExtractDetails(piPlotID As Long)
        Dim lsSqlQuery As String
        Dim ldtPlotExtractDetails As DataTable
        Try

            lsSqlQuery = " SELECT PlotID,ExtractType,PEHead.PlotExtactID,PlotDesc,NT_PlotExtractDetails.NoOfExtract, OwnerName" & _
                         " FROM NT_PlotExtractDetails " & _
                         " INNER JOIN NT_PlotExtractHead PEHead on PEHead.PlotExtactID = NT_PlotExtractDetails.PlotExtactID " & _
                         " WHERE PlotID = " & piPlotID

            ldtPlotExtractDetails = GetData(lsSqlQuery, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If ldtPlotExtractDetails.Rows.Count <> 0 Then
                FillData(ldtPlotExtractDetails.Rows(0))
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "NT_PlotExtractDetails", "GetPlotExtractDetails", ex.Message)
        Finally
            ldtPlotExtractDetails = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Takes a comma-separated list of extract ids and returns every matching row, unlike the
    ''' loaders, which fill only the object itself.
    ''' </summary>
    Public Function GetExtractDetailsByExtId(piPlotExtactID As String) As DataTable
        Dim lsSqlQuery As String
        Dim ldtPlotExtractDetails As DataTable
        Try

            lsSqlQuery = " SELECT PlotID,ExtractType,PEHead.PlotExtactID,PlotDesc,NT_PlotExtractDetails.NoOfExtract, OwnerName" & _
                                  " FROM NT_PlotExtractDetails " & _
                                  " INNER JOIN NT_PlotExtractHead PEHead on PEHead.PlotExtactID = NT_PlotExtractDetails.PlotExtactID " & _
                                  " WHERE NT_PlotExtractDetails.PlotExtactID IN ( " & ToIdList(piPlotExtactID) & ")"

            ldtPlotExtractDetails = GetData(lsSqlQuery, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetExtractDetailsByExtId = ldtPlotExtractDetails
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "NT_PlotExtractDetails", "GetExtractDetailsByExtId", ex.Message)
        Finally
            ldtPlotExtractDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each comma-separated part is trimmed and parsed as a Long with the invariant culture, so
    ''' "12, 5" becomes "12,5". An empty string or a part that is not a number throws, and
    ''' GetExtractDetailsByExtId catches this and returns Nothing.
    ''' </summary>
    Private Shared Function ToIdList(psIds As String) As String
        Dim lsbIds As New StringBuilder
        For Each lsPart As String In psIds.Split(","c)
            If lsbIds.Length > 0 Then lsbIds.Append(",")
            lsbIds.Append(Long.Parse(lsPart.Trim(), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return lsbIds.ToString()
    End Function

    ''' <summary>
    ''' The row must have all six columns. Fields are assigned in order, so a failure part-way
    ''' leaves the earlier fields already overwritten.
    ''' </summary>
    Friend Sub FillData(dtPlotExtractDetails As DataRow)
        Try
            PlotID = dtPlotExtractDetails("PlotID")
            PlotExtactID = dtPlotExtractDetails("PlotExtactID")
            PlotDesc = dtPlotExtractDetails("PlotDesc")
            NoOfExtract = dtPlotExtractDetails("NoOfExtract")
            OwnerName = dtPlotExtractDetails("OwnerName")
            miExtractType = dtPlotExtractDetails("ExtractType")
        Catch ex As Exception
            ' Raises the error again to the calling loader, whose own Catch logs it.
            Err.Raise(Err.Number, Err.Source, Err.Description)
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "NT_PlotExtractDetails", "FillData", ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns the result of DeleteData; if an exception is caught, the Boolean default False is
    ''' returned.
    ''' </summary>
    Public Function DeletePlotExtractDetail(piPlotID As Integer) As Boolean
        Dim sSqlString As New StringBuilder
        Dim bTransStarted As Boolean = False
        Try
            sSqlString.Append(" DELETE FROM NT_PlotExtractDetails WHERE PlotID =  ").Append(piPlotID)
            Return DeleteData(sSqlString.ToString(), "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_PlotExtractDetails", "DeletePlotExtractDetail", ex.Message)
        Finally
            sSqlString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike Save, this always issues an UPDATE keyed on the current PlotID, so it needs a loaded
    ''' or saved object; with PlotID 0 it affects only a row whose key is 0.
    ''' </summary>
    Public Function Update()
        Dim lbtranstarted As Boolean
        Dim lssql As String
        Try
            lbtranstarted = BeginTrans("TCDataSource")
            lssql = "UPDATE NT_PlotExtractDetails SET "
            ' The vbCrLf breaks only split the SQL text over lines and do not change the
            ' statement.
            lssql = lssql & " PlotExtactID = " & mlPlotExtactID & "," & vbCrLf & _
                            " PlotDesc = " & GetQuote(msPlotDesc, False) & "," & vbCrLf & _
                            " NoOfExtract = " & miNoOfExtract & "," & vbCrLf & _
                            " OwnerName = " & GetQuote(msOwnerName, False)

            lssql = lssql & " WHERE PlotID = " & Me.PlotID


            UpdateData(lssql, "TCDataSource", Nothing)

            CommitTrans(lbtranstarted, "TCDataSource")
            ' Leaves after the commit; the Finally block still runs. Having no declared type, the
            ' function returns Nothing as an Object.
            Exit Function
        Catch ex As Exception
            RollBackTrans(lbtranstarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS", "NT_PlotExtractDetails", "Update", ex.Message)
        Finally
            lssql = Nothing
        End Try
    End Function
#End Region

End Class
