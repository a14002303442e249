' Holds one floor's built-up area and FSI for a building within a proposal, and moves it to and
' from the B_FloorWiseBuildDetails table. Save inserts the current field values and writes the new
' key back into Id. GetMyDetail loads one row by key into the fields through Ini_FlatDetails.
' GetDetailByProposalId returns all floors of a proposal as a DataSet, and Delete removes them
' all. Each method catches its own exceptions and sends them to ErrorLog instead of passing them
' on, so callers learn of failure from field values or a Nothing result. Save uses the DataSource
' connection and Delete uses TCDataSource.
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess
Public Class B_FloorWiseBuildDetails

#Region " Properties "

    ''' <summary>
    ''' Zero until Save or a load assigns a database key; GetMyDetail sets it back to 0 when no row
    ''' matches.
    ''' </summary>
    Private mlId As Long = 0
    Private mlProposalId As Long = 0
    Private msFloorName As String
    Private msBuildingName As String
    Private mdFloorBUArea As Double = 0
    Private mdFloorFSI As Double

    Public Property Id() As Long
        Get
            Return Me.mlId
        End Get
        Set(ByVal Value As Long)
            Me.mlId = Value
        End Set
    End Property

    Public Property ProposalId() As Long
        Get
            Return Me.mlProposalId
        End Get
        Set(ByVal Value As Long)
            Me.mlProposalId = Value
        End Set
    End Property

    Public Property FloorName() As String
        Get
            Return Me.msFloorName
        End Get
        Set(ByVal Value As String)
            Me.msFloorName = Value
        End Set
    End Property

    Public Property BuildingName() As String
        Get
            Return Me.msBuildingName
        End Get
        Set(ByVal Value As String)
            Me.msBuildingName = Value
        End Set
    End Property

    Public Property FloorBUArea() As Double
        Get
            Return Me.mdFloorBUArea
        End Get
        Set(ByVal Value As Double)
            Me.mdFloorBUArea = Value
        End Set
    End Property

    Public Property FloorFSI() As Double
        Get
            Return Me.mdFloorFSI
        End Get
        Set(ByVal Value As Double)
            Me.mdFloorFSI = Value
        End Set
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Opens a transaction on DataSource and inserts the five data fields. The key returned by
    ''' AddData is written into Id before the commit. Id is not part of the insert, so calling Save
    ''' twice adds a second row. If the insert throws, Id keeps its earlier value, the transaction
    ''' is rolled back and the error is logged.
    ''' </summary>
    Public Function Save()

        Try
            Dim lbBeginTrans As Boolean
            Dim lsSql As String
            Dim lbCommitTrans As Boolean

            lbBeginTrans = clsDataAccessFunctions.BeginTrans("DataSource")

            lsSql = "INSERT INTO B_FloorWiseBuildDetails(ProposalId, FloorName, BuildingName, FloorBUArea, FloorFSI "
            lsSql &= ")" & vbNewLine & "VALUES ("
            lsSql &= mlProposalId & "," & GetQuote(Me.msFloorName) & "," & GetQuote(Me.msBuildingName) & ","
            lsSql &= Me.mdFloorBUArea & "," & Me.mdFloorFSI & ")"

            Me.mlId = clsDataAccessFunctions.AddData(lsSql, "B_FloorWiseBuildDetails")

            ' CommitTrans is always told to commit here; the flag returned by BeginTrans is not
            ' consulted.
            lbCommitTrans = True
            clsDataAccessFunctions.CommitTrans(lbCommitTrans, "DataSource")

        Catch ex As Exception

            Dim lbCommitTrans As Boolean = True
            clsDataAccessFunctions.RollBackTrans(lbCommitTrans, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_FloorWiseBuildDetails", "Save", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Loads the row whose ID equals piID through Ini_FlatDetails. If no row matches, only Id is
    ''' reset to 0 and the other fields keep their values, so callers should test Id. Errors,
    ''' including ones raised while copying the row, are logged and can leave the instance partly
    ''' updated.
    ''' </summary>
    Public Function GetMyDetail(ByVal piID As Integer)
        Try
            Dim lsSql As String
            lsSql = "Select Id, ProposalId, FloorName, BuildingName, FloorBUArea, FloorFSI   "
            lsSql &= " From B_FloorWiseBuildDetails Where ID = " & piID
            Dim lds As DataSet
            lds = clsDataAccessFunctions.GetData(lsSql)
            If lds.Tables(0).Rows.Count > 0 Then
                Ini_FlatDetails(lds.Tables(0).Rows(0))
            Else
                Me.mlId = 0
            End If

        Catch ex As Exception

            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_FloorWiseBuildDetails", "GetMyDetail", ex.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Copies one result row into the fields, so the row must carry all six columns selected above.
    ''' Id is set through its property and the rest go straight into the fields, with VB converting
    ''' each column value to the field's type.
    ''' </summary>
    Friend Sub Ini_FlatDetails(ByVal pyDataRow As DataRow)

        Id = pyDataRow("Id")
        Me.mlProposalId = pyDataRow("ProposalId")
        Me.msFloorName = pyDataRow("FloorName")
        Me.msBuildingName = pyDataRow("BuildingName")
        Me.mdFloorBUArea = pyDataRow("FloorBUArea")
        Me.mdFloorFSI = pyDataRow("FloorFSI")
    End Sub

    ''' <summary>
    ''' Returns every floor row of a proposal, or Nothing if the query throws. psSortBy is appended
    ''' after ORDER BY only when it is non-empty and made solely of letters, digits, underscores,
    ''' whitespace, commas and dots. With the defaults, the query ends in " Order By  Id   DESC ". A
    ''' value such as "Id;" fails the pattern, so the query runs with no ORDER BY.
    ''' </summary>
    Public Function GetDetailByProposalId(ByVal piProposalID As Integer, Optional ByVal psSortBy As String = " Id ", Optional ByVal pbSortAscending As Boolean = False) As DataSet

        Try
            Dim lsSql As String
            Dim lds As DataSet

            lsSql = "Select Id, ProposalId, FloorName, BuildingName, FloorBUArea, FloorFSI   "
            lsSql &= " From B_FloorWiseBuildDetails Where ProposalId = " & piProposalID
            If psSortBy <> "" AndAlso Regex.IsMatch(psSortBy, "^[\w\s,\.]+$") Then
                lsSql &= " Order By " & psSortBy
                ' DESC binds only to the last column listed, so "FloorName, Id" with
                ' pbSortAscending False sorts FloorName ascending and Id descending.
                If pbSortAscending = False Then
                    lsSql &= "  DESC "
                End If
            End If

            lds = clsDataAccessFunctions.GetData(lsSql)

            Return lds
        Catch ex As Exception

            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_FloorWiseBuildDetails", "GetDetailByProposalId", ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Removes every floor row of the given proposal inside a TCDataSource transaction. Commit and
    ''' rollback both receive the flag that BeginTrans returned, and errors are logged before the
    ''' rollback.
    ''' </summary>
    Public Function Delete(ByVal piProposalID As Integer)
        Dim lbBeginTrans As Boolean
        Dim lsSql As String
        Try
            lbBeginTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            lsSql = "Delete From B_FloorWiseBuildDetails Where ProposalId = " & piProposalID
            clsDataAccessFunctions.DeleteData(lsSql.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lbBeginTrans, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_FloorWiseBuildDetails", "Delete", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lbBeginTrans, "TCDataSource")
        Finally
            lsSql = Nothing
        End Try
    End Function

#End Region
    
End Class
