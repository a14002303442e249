#Region "Namespace Details"
Option Explicit On

Imports System.Data
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

#End Region

''' <summary>
''' Holds one row of ELLANO_PlotDetails in memory and moves it to and from the database. Callers
''' fill the properties, then call CreatePlotDetails or UpdatePlotDetails. Each builds SQL text from
''' the private fields, runs it between BeginTrans and CommitTrans, and returns ProposalID, or 0
''' after rolling back and logging a failure. GetPlotDetailsRecord works the other way: it selects
''' with a WHERE clause from GetPlotDetailsSQLCondition and copies the first returned row into the
''' fields through Ini_LORRETORPlotDetails. The private save method picks update or insert from
''' ProposalID, so ProposalID 0 is both the "nothing loaded" signal and the route to the insert
''' path.
''' </summary>
Public Class LORRETORPlotDetails

#Region "Instance Variables for LORRETORPlotDetails Class"

    ''' <summary>
    ''' Key of the row: it is written as a column by insert and update, and it is also the WHERE
    ''' value of the update. GetPlotDetailsRecord resets it to 0 when no row is found or loading
    ''' fails.
    ''' </summary>
    Private mlProposalID As Long = 0

    Private msAreaZone As String
    Private msGenerating_TDR_Zone As String
    Private msReceiving_TDR_Zone As String
    Private msProposalCategory As String
    Private mlNoOfRccColumn As Long = 0
    Private msLocationType As String

    ''' <summary>
    ''' Each compass direction is kept as a pair of strings, a name and a _Value, stored in the
    ''' columns of the same names.
    ''' </summary>
    Private msNorth As String
    Private msNorth_Value As String

    Private msSouth As String
    Private msSouth_Value As String

    Private msWest As String
    Private msWest_Value As String

    Private msEast As String
    Private msEast_Value As String

    ''' <summary>
    ''' Numeric fields are concatenated into the SQL without quoting, unlike the string fields,
    ''' which go through GetQuote.
    ''' </summary>
    Private mdIndexValue As Double = 0
    Private mdReadyRecValue As Double = 0

    Private mdSizeofFootingforColumn As Double
    Private mdSizeofFootingforBasement As Double

#End Region

#Region "Property Procedure for LORRETORPlotDetails Class"

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Public Property AreaZone() As String
        Get
            Return msAreaZone
        End Get
        Set(ByVal Value As String)
            msAreaZone = Value
        End Set
    End Property

    Public Property Generating_TDR_Zone() As String
        Get
            Return msGenerating_TDR_Zone
        End Get
        Set(ByVal Value As String)
            msGenerating_TDR_Zone = Value
        End Set
    End Property

    Public Property Receiving_TDR_Zone() As String
        Get
            Return msReceiving_TDR_Zone
        End Get
        Set(ByVal Value As String)
            msReceiving_TDR_Zone = Value
        End Set
    End Property

    Public Property ProposalCategory() As String
        Get
            Return msProposalCategory
        End Get
        Set(ByVal Value As String)
            msProposalCategory = Value
        End Set
    End Property

    Public Property NoOfRccColumn() As Long
        Get
            Return mlNoOfRccColumn
        End Get
        Set(ByVal Value As Long)
            mlNoOfRccColumn = Value
        End Set
    End Property

    Public Property LocationType() As String
        Get
            Return msLocationType
        End Get
        Set(ByVal Value As String)
            msLocationType = Value
        End Set
    End Property

    Public Property North() As String
        Get
            Return msNorth
        End Get
        Set(ByVal Value As String)
            msNorth = Value
        End Set
    End Property

    Public Property North_Value() As String
        Get
            Return msNorth_Value
        End Get
        Set(ByVal Value As String)
            msNorth_Value = Value
        End Set
    End Property


    Public Property South() As String
        Get
            Return msSouth
        End Get
        Set(ByVal Value As String)
            msSouth = Value
        End Set
    End Property

    Public Property South_Value() As String
        Get
            Return msSouth_Value
        End Get
        Set(ByVal Value As String)
            msSouth_Value = Value
        End Set
    End Property

    Public Property West() As String
        Get
            Return msWest
        End Get
        Set(ByVal Value As String)
            msWest = Value
        End Set
    End Property

    Public Property West_Value() As String
        Get
            Return msWest_Value
        End Get
        Set(ByVal Value As String)
            msWest_Value = Value
        End Set
    End Property


    Public Property East() As String
        Get
            Return msEast
        End Get
        Set(ByVal Value As String)
            msEast = Value
        End Set
    End Property

    Public Property East_Value() As String
        Get
            Return msEast_Value
        End Get
        Set(ByVal Value As String)
            msEast_Value = Value
        End Set
    End Property

    Public Property IndexValue() As Double
        Get
            Return mdIndexValue
        End Get
        Set(ByVal Value As Double)
            mdIndexValue = Value
        End Set
    End Property

    Public Property ReadyRecValue() As Double
        Get
            Return mdReadyRecValue
        End Get
        Set(ByVal Value As Double)
            mdReadyRecValue = Value
        End Set
    End Property

    Public Property SizeofFootingforColumn() As Double
        Get
            Return mdSizeofFootingforColumn
        End Get
        Set(value As Double)
            mdSizeofFootingforColumn = value
        End Set
    End Property

    Public Property SizeofFootingforBasement() As Double
        Get
            Return mdSizeofFootingforBasement
        End Get
        Set(value As Double)
            mdSizeofFootingforBasement = value
        End Set
    End Property

#End Region

#Region "Methods pertaining to LORRETORPlotDetails Class"

    ''' <summary>
    ''' Inserts the current field values as a new row and returns mlProposalID as the caller set it,
    ''' or 0 on any exception; the database does not supply the key here.
    ''' </summary>
    Public Function CreatePlotDetails()
        Dim lbStartNewTrans As Boolean
        Dim lsSql As String
        Try
            ' The flag returned here must be handed back unchanged to CommitTrans or
            ' RollBackTrans.
            lbStartNewTrans = BeginTrans("DataSource")

            ' The column list puts LocationType after East_Value, unlike the SELECT and UPDATE, so
            ' the value list below follows the same order; reordering one list without the other
            ' would shift values into the wrong columns.
            lsSql = "INSERT INTO ELLANO_PlotDetails( ProposalID , AreaZone, Generating_TDR_Zone, Receiving_TDR_Zone, " & vbCrLf & _
                    " NoOfRccColumn, ProposalCategory, North, North_Value, South, South_Value, " & vbCrLf & _
                    " West, West_Value, East, East_Value , LocationType , IndexValue, ReadyRecValue, SizeofFootingforColumn, SizeofFootingforBasement " & _
                    " )" & vbCrLf & "VALUES("

            lsSql = lsSql & mlProposalID & ", " & GetQuote(msAreaZone, False) & "," & GetQuote(msGenerating_TDR_Zone, False) & "," & vbCrLf & GetQuote(msReceiving_TDR_Zone, False) & "," & mlNoOfRccColumn & _
                     "," & vbCrLf & GetQuote(msProposalCategory, False) & "," & GetQuote(msNorth, False) & _
                     "," & vbCrLf & GetQuote(msNorth_Value, False) & "," & GetQuote(msSouth, False) & _
                     "," & vbCrLf & GetQuote(msSouth_Value, False) & "," & GetQuote(msWest, False) & _
                     "," & vbCrLf & GetQuote(msWest_Value, False) & "," & GetQuote(msEast, False) & _
                     "," & vbCrLf & GetQuote(msEast_Value, False) & "," & GetQuote(msLocationType, False) & "," & vbCrLf & mdIndexValue & "," & mdReadyRecValue & "," & mdSizeofFootingforColumn & "," & mdSizeofFootingforBasement
            lsSql = lsSql + ")" + vbCrLf

            AddData(lsSql, "ELLANO_PlotDetails", "TCDataSource", Nothing)

            ' Reached only if AddData did not throw; any exception skips the commit and goes to
            ' the rollback.
            CommitTrans(lbStartNewTrans, "DataSource")

            CreatePlotDetails = mlProposalID

        Catch lobjException As Exception
            RollBackTrans(lbStartNewTrans, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORPlotDetails", "CreatePlotDetails", lobjException.Message)
            ' A 0 result lets callers tell failure apart from a stored row, since a successful
            ' insert returns the caller's ProposalID.
            CreatePlotDetails = 0
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Fills this object's fields from the first matching row instead of returning data; the
    ''' function itself returns Nothing. Example: GetPlotDetailsRecord(1, 42) selects WHERE
    ''' ProposalID = 42, then callers read ProposalID to see whether a row came back.
    ''' </summary>
    Public Function GetPlotDetailsRecord(ByVal plFlag As Long, ByVal ParamArray pvFlagValue() As Object)
        Dim lobjDataset As DataSet
        Dim lsSQL As String

        Try
            lsSQL = "SELECT   ProposalID , AreaZone, Generating_TDR_Zone, Receiving_TDR_Zone, " & vbCrLf & _
                    " NoOfRccColumn, ProposalCategory, LocationType, North, North_Value, South, South_Value, " & vbCrLf & _
                    " West, West_Value, East, East_Value , IndexValue, ReadyRecValue, SizeofFootingforColumn, SizeofFootingforBasement"
            ' The condition text is built by GetPlotDetailsSQLCondition from the flag and the
            ' ParamArray values.
            lsSQL = lsSQL & " FROM ELLANO_PlotDetails WHERE " & GetPlotDetailsSQLCondition(plFlag, pvFlagValue)

            lobjDataset = GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)

            With lobjDataset.Tables(0)
                ' Only the first row is used; any further matching rows are ignored.
                If .Rows.Count <> 0 Then
                    ' A DBNull in any column makes the conversion in Ini_LORRETORPlotDetails
                    ' throw. The catch below then zeroes ProposalID, but fields assigned before
                    ' the null column keep their new values.
                    Ini_LORRETORPlotDetails(lobjDataset.Tables(0).Rows(0))
                Else
                    mlProposalID = 0
                End If
            End With
        Catch lobjException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORPlotDetails", "GetPlotDetailsRecord", lobjException.Message)
            mlProposalID = 0
        Finally
            ' GetData may have thrown before lobjDataset was assigned, so it is checked before
            ' Dispose.
            If Not lobjDataset Is Nothing Then
                lobjDataset.Dispose()
            End If
            lobjDataset = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Maps a flag to a WHERE condition. Only flag 1 is handled, and it reads the first element of
    ''' the values array. For any other flag the function returns Nothing, which concatenates as an
    ''' empty string.
    ''' </summary>
    Private Function GetPlotDetailsSQLCondition(ByVal plFlag As Long, ByVal pvFlagValue As Object) As String

        Select Case plFlag

            Case 1
                ' CLng converts and rounds the value, so 42.6 becomes ProposalID = 43 and "42"
                ' becomes ProposalID = 42; a value that cannot convert throws, and that exception
                ' is caught in GetPlotDetailsRecord.
                GetPlotDetailsSQLCondition = "ProposalID = " & CLng(pvFlagValue(0))

        End Select
    End Function

    ''' <summary>
    ''' Assigns every column through the property setters, relying on implicit conversion from the
    ''' row's Object values. The row must contain all nineteen columns named here, or the lookup
    ''' throws.
    ''' </summary>
    Friend Sub Ini_LORRETORPlotDetails(ByVal pyDataRow As DataRow)

        ProposalID = pyDataRow("ProposalID")
        AreaZone = pyDataRow("AreaZone")
        Generating_TDR_Zone = pyDataRow("Generating_TDR_Zone")
        Receiving_TDR_Zone = pyDataRow("Receiving_TDR_Zone")
        NoOfRccColumn = pyDataRow("NoOfRccColumn")
        ProposalCategory = pyDataRow("ProposalCategory")
        LocationType = pyDataRow("LocationType")
        North = pyDataRow("North")
        North_Value = pyDataRow("North_Value")
        South = pyDataRow("South")
        South_Value = pyDataRow("South_Value")
        West = pyDataRow("West")
        West_Value = pyDataRow("West_Value")
        East = pyDataRow("East")
        East_Value = pyDataRow("East_Value")
        IndexValue = pyDataRow("IndexValue")
        ReadyRecValue = pyDataRow("ReadyRecValue")
        SizeofFootingforColumn = pyDataRow("SizeofFootingforColumn")
        SizeofFootingforBasement = pyDataRow("SizeofFootingforBasement")

    End Sub


    ''' <summary>
    ''' Rewrites every column of the row whose ProposalID equals mlProposalID. It returns that ID,
    ''' or 0 after rolling back on an exception.
    ''' </summary>
    Public Function UpdatePlotDetails()
        Dim lbStartNewTrans As Boolean
        Dim lsSql As String
        Try

            lbStartNewTrans = BeginTrans("DataSource")

            lsSql = "UPDATE ELLANO_PlotDetails SET "
            ' ProposalID is set to the same value used in the WHERE clause, so this method cannot
            ' change a row's key.
            lsSql = lsSql & " ProposalID  =  " & mlProposalID & _
                    "," & vbCrLf & " AreaZone =  " & GetQuote(msAreaZone, False) & _
                    "," & vbCrLf & " Generating_TDR_Zone =  " & GetQuote(msGenerating_TDR_Zone, False) & _
                    "," & vbCrLf & " Receiving_TDR_Zone =  " & GetQuote(msReceiving_TDR_Zone, False) & _
                    "," & vbCrLf & " NoOfRccColumn =  " & mlNoOfRccColumn & _
                    "," & vbCrLf & " ProposalCategory =  " & GetQuote(msProposalCategory, False) & _
                    "," & vbCrLf & " LocationType = " & GetQuote(msLocationType, False) & _
                    "," & vbCrLf & " North =  " & GetQuote(msNorth, False) & _
                    "," & vbCrLf & " North_Value =  " & GetQuote(msNorth_Value, False) & _
                    "," & vbCrLf & " South =  " & GetQuote(msSouth, False) & _
                    "," & vbCrLf & " South_Value =  " & GetQuote(msSouth_Value, False) & _
                    "," & vbCrLf & " West =  " & GetQuote(msWest, False) & _
                    "," & vbCrLf & " West_Value =  " & GetQuote(msWest_Value, False) & _
                    "," & vbCrLf & " East =  " & GetQuote(msEast, False) & _
                    "," & vbCrLf & " East_Value =  " & GetQuote(msEast_Value, False) & _
                    "," & vbCrLf & " IndexValue = " & mdIndexValue & _
                    "," & vbCrLf & " ReadyRecValue = " & mdReadyRecValue & _
                    "," & vbCrLf & " SizeofFootingforColumn=" & mdSizeofFootingforColumn & _
                    "," & vbCrLf & " SizeofFootingforBasement=" & mdSizeofFootingforBasement
            ' With mlProposalID at 0 this targets rows keyed 0, so a record must be loaded or its
            ' ID set before updating.
            lsSql = lsSql & " WHERE ProposalID  = " & mlProposalID

            ' Runs on "TCDataSource", like AddData and GetData, while the transaction calls around
            ' it name "DataSource".
            UpdateData(lsSql, "TCDataSource", Nothing)

            CommitTrans(lbStartNewTrans, "DataSource")

            ' Returns the key the update was filtered on, not a count of affected rows.
            UpdatePlotDetails = mlProposalID

        Catch lobjException As Exception
            RollBackTrans(lbStartNewTrans, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORPlotDetails", "UpdatePlotDetails", lobjException.Message)
            UpdatePlotDetails = 0
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Routes on the key alone: a positive ProposalID takes the update path and 0 or a negative
    ''' value takes the insert path, returning whatever that method returns.
    ''' </summary>
    Private Function save()
        If mlProposalID > 0 Then
            Return UpdatePlotDetails
        Else
            Return CreatePlotDetails()
        End If

    End Function
#End Region

End Class
