' Stores and reads rates in BP_ColonyRateMaster for each colony, keyed by land use and challan
' type. Queries are built as SQL text from optional filters and run through clsDataAccessFunctions
' on "TCDataSource". In the readers, a filter left at its default (-1 for ids, land use and legal
' type, 0 for challan type, colony type and CrId) is dropped from the query. The writers take the
' rate from Rate (and Insert and MixedInsertUpdate take the colony from ColonyID), so these must
' be set first; each writer wraps its statement in BeginTrans/CommitTrans on "DataSource" and
' keeps AddData's result in ColonyRateID. Every method catches its errors and logs them through
' ErrorLog, so a failed read returns 0 or Nothing.
Imports System.Text
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports RALNETEC.Utility

Public Class BP_ColonyRateMaster

    ''' <summary>
    ''' Stored in the LandUse column as its number (1 to 4); methods use -1 for this type to mean
    ''' "no land use given".
    ''' </summary>
    Public Enum enLandUse
        Residencial = 1
        Busniess = 2
        Commercial = 3
        Industrial = 4

    End Enum
    ''' <summary>
    ''' Stored in the ChallanType column as its number. Methods treat 0 as "no challan type given",
    ''' and GetRateOfColonyPlot returns a plot rate only for Narmada.
    ''' </summary>
    Public Enum enChallanType
        POF = 1
        Narmada = 2
    End Enum
    ''' <summary>
    ''' Compared by number with the ColonyType column in GetListOfColonyWithRate, where 0 means no
    ''' filter.
    ''' </summary>
    Public Enum enColonyType
        T_CP = 1
        ColonyCell = 2
        Khasra = 3
        Other = 4
    End Enum
    ''' <summary>
    ''' Holds whatever AddData returns after Insert, MixedInsertUpdate or Update.
    ''' </summary>
    Private miColonyRateId As Integer
    ''' <summary>
    ''' Insert and MixedInsertUpdate write this field into the ColonyId column when they add a row,
    ''' not their ColonyId argument.
    ''' </summary>
    Private miColonyId As Integer
    Private miLandUse As enLandUse
    ''' <summary>
    ''' Every write puts this value into the Rate column, so set Rate before calling Insert,
    ''' MixedInsertUpdate or Update.
    ''' </summary>
    Private mdRate As Double
    ''' <summary>
    ''' The write methods take challan type from their argument, so setting this property alone does
    ''' not change what is stored.
    ''' </summary>
    Private miChallanType As enChallanType


    Public Property ColonyRateID() As Integer
        Get
            Return miColonyRateId
        End Get
        Set(ByVal Value As Integer)
            miColonyRateId = Value
        End Set
    End Property

    Public Property ColonyID() As Integer
        Get
            Return miColonyId
        End Get
        Set(ByVal Value As Integer)
            miColonyId = Value
        End Set
    End Property

    Public Property LandUse() As enLandUse
        Get
            Return miLandUse
        End Get
        Set(ByVal Value As enLandUse)
            miLandUse = Value
        End Set
    End Property

    Public Property Rate() As Double
        Get
            Return mdRate
        End Get
        Set(ByVal Value As Double)
            mdRate = Value
        End Set
    End Property
    Public Property ChallanType() As enChallanType
        Get
            Return miChallanType
        End Get
        Set(ByVal Value As enChallanType)
            miChallanType = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the Rate of the first row that matches the given filters, or 0 when no row matches
    ''' or the query fails. There is no ORDER BY, so when several rows match, the database's row
    ''' order decides. Example: ColonyId=5 with Commercial adds " And ColonyId=5 And LandUse=3".
    ''' </summary>
    Function GetListOfColonyRate(Optional ByVal ColonyId As Integer = -1, Optional ByVal menLandUse As enLandUse = -1, _
                                  Optional ByVal menChallanType As enChallanType = 0) As Double

        Dim lsSQL As New System.Text.StringBuilder
        Dim ldtTable As DataTable
        Dim dRate As Double
        Try
            ' "where 1=1" lets each optional filter below begin with " And", whichever filters
            ' come before it.
            lsSQL.Append("SELECT CrId,ColonyId,LandUse,Rate,ChallanType from BP_ColonyRateMaster where 1=1 ")
            If ColonyId <> -1 Then
                lsSQL.Append(" And ColonyId=" & ColonyId)
            End If
            If menLandUse <> -1 Then
                lsSQL.Append(" And LandUse=" & menLandUse)
            End If
            If menChallanType <> 0 Then
                lsSQL.Append(" And ChallanType=" & menChallanType)
            End If
            ' Only the first table of the returned DataSet is read.
            ldtTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If ldtTable.Rows.Count > 0 Then
                ' The cell is converted to Double here; a NULL Rate fails the conversion, and the
                ' failure is logged with 0 returned.
                dRate = ldtTable.Rows(0).Item("Rate")
            Else
                dRate = 0
            End If

            Return dRate

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyRateMaster", "GetListOfColonyRate", ex.Message)
        Finally
            ldtTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads NarmadaRate for one plot of one colony, but returns it only when the challan type is
    ''' Narmada. Any other challan type leaves dRate at 0 even when the plot exists, e.g. (7, 12,
    ''' POF) gives 0.
    ''' </summary>
    Function GetRateOfColonyPlot(ByVal ColonyId As Integer, ByVal PlotId As Integer, ByVal menChallanType As enChallanType) As Double

        Dim lsSQL As New System.Text.StringBuilder
        Dim ldtTable As DataTable
        Dim dRate As Double
        Try
            ' ColonyId and PlotId are both required here and are joined into the text as integers.
            lsSQL.Append("SELECT NarmadaRate From BP_Colony_Plots where ColonyID = " & ColonyId & _
                         " AND PlotId = " & PlotId)

            ldtTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If ldtTable.Rows.Count > 0 Then
                If menChallanType = enChallanType.Narmada Then
                    dRate = ldtTable.Rows(0).Item("NarmadaRate")
                End If

            Else
                dRate = 0
            End If

            Return dRate

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyRateMaster", "GetRateOfColonyPlot", ex.Message)
        Finally
            ldtTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists colonies from BP_ColonyMaster left-joined to their rate rows, so a colony with no rate
    ''' row still appears, with empty CrId, LandUse and ChallanType and a Rate of 0. Filtering on
    ''' CRId, land use or challan type tests the joined C columns in WHERE, which drops those
    ''' unmatched colonies. Returns Nothing when anything fails.
    ''' </summary>
    Function GetListOfColonyWithRate(Optional ByVal ColonyId As Integer = -1, Optional ByVal menLandUse As enLandUse = -1, _
                                  Optional ByVal menChallanType As enChallanType = 0, Optional ByVal menColonyName As String = "", _
                                  Optional ByVal menColonyType As enColonyType = 0, _
                                  Optional ByVal menLegalType As Integer = -1, _
                                   Optional ByVal CRId As Integer = 0, _
                                  Optional ByVal psSortBy As String = "") As DataSet

        Dim lsSQL As New System.Text.StringBuilder
        Dim ldtstTable As DataSet

        Try
            lsSQL.Append("select C.CrId,M.ColonyId as ColonyId,C.LandUse,C.ChallanType,M.ColonyName as ColonyName, ")
            ' The correlated lookup on CrId with isnull yields 0 instead of NULL for colonies that
            ' have no rate row.
            lsSQL.Append(" isnull((select Rate From BP_ColonyRateMaster C1 where C1.CrId=C.CrId) ,0) as Rate ")
            lsSQL.Append(" from BP_ColonyMaster M ")
            lsSQL.Append(" left join BP_ColonyRateMaster C on M.ColonyId=C.ColonyId Where 1=1 ")

            If menColonyName <> "" Then


                ' Matches names that start with the given text. Each single quote is doubled so
                ' the literal stays closed, e.g. A'B becomes like 'A''B%'.
                lsSQL.Append(" AND M.ColonyName like '").Append(Replace(menColonyName, "'", "''")).Append("%'")
            End If
            If CRId <> 0 Then
                lsSQL.Append(" And C.CRId=" & CRId)
            End If
            If ColonyId <> -1 Then
                lsSQL.Append(" And M.ColonyId=" & ColonyId)
            End If
            If menLandUse <> -1 Then
                lsSQL.Append(" And C.LandUse=" & menLandUse)
            End If
            If menChallanType <> 0 Then
                lsSQL.Append(" And C.ChallanType=" & menChallanType)
            End If
            If menColonyType <> 0 Then
                lsSQL.Append(" And ColonyType = " & menColonyType)
            End If
            ' -1 leaves IsLegalType unfiltered; any other value is compared as given.
            If menLegalType <> -1 Then
                lsSQL.Append(" And IsLegalType = " & menLegalType)
            End If


            ' The sort text is appended only after IsSortList accepts it. The exception is thrown
            ' inside this Try, so it is logged and the caller gets Nothing.
            If Trim(psSortBy) <> "" Then
                If Not IsSortList(psSortBy) Then
                    Throw New ArgumentException("Invalid sort expression.", "psSortBy")
                End If
                lsSQL.Append(" Order By  " & psSortBy)
            End If
            ldtstTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            Return ldtstTable
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyRateMaster", "GetListOfColonyRate", ex.Message)
        Finally
            ldtstTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Accepts only comma-separated terms that are a column name, optionally prefixed by an alias
    ''' and a dot (either part bare or in brackets, made of word characters), followed by an
    ''' optional ASC or DESC. "M.ColonyName DESC, [Rate]" passes, while "Rate + 1" or a trailing
    ''' comma, which gives an empty term, fails.
    ''' </summary>
    Private Function IsSortList(ByVal psSortBy As String) As Boolean
        For Each lsTerm As String In psSortBy.Split(","c)
            If Not Regex.IsMatch(lsTerm, "^\s*((\[\w+\]|\w+)\.)?(\[\w+\]|\w+)(\s+(ASC|DESC))?\s*$", RegexOptions.IgnoreCase) Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Looks for a rate row for the colony, optionally narrowed by land use and challan type. If
    ''' none exists, it inserts one using the ColonyID and Rate properties. Otherwise it updates
    ''' only the first matched row, found by its CrId, as Insert does. The ColonyID
    ''' property must be set to the same colony as the ColonyId argument. Errors are logged and not
    ''' rethrown.
    ''' </summary>
    Sub MixedInsertUpdate(ByVal ColonyId As Integer, Optional ByVal LandUse As enLandUse = -1, Optional ByVal ChallanType As enChallanType = 0)

        Dim Flag As Boolean
        Dim lsSQL As String
        Dim ldtstTable As New DataSet
        Try

            Flag = clsDataAccessFunctions.BeginTrans("DataSource")

            ' Filters on the colony and, when given, on land use and challan type, so that the row
            ' updated below is one with the same combination.
            lsSQL = " select CRId,ColonyID,LandUse,Rate,ChallanType from BP_ColonyRateMaster where ColonyId=" & ColonyId
            If LandUse <> -1 Then
                lsSQL = lsSQL & " AND LandUse = " & LandUse
            End If
            If ChallanType <> 0 Then
                lsSQL = lsSQL & " AND ChallanType = " & ChallanType
            End If
            ldtstTable = GetListOfColonyWithRate(ColonyId)
            ldtstTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)


            Flag = clsDataAccessFunctions.BeginTrans("DataSource")

            ' No matching row means a new row is inserted. Leaving LandUse or ChallanType at its
            ' default writes -1 or 0 into that column.
            If ldtstTable.Tables(0).Rows.Count <= 0 Then
                lsSQL = " Insert into BP_ColonyRateMaster(ColonyId,LandUse,Rate,ChallanType) values(" & miColonyId & "," & LandUse & "," & mdRate & _
                                   ", " & ChallanType
                lsSQL = lsSQL & " )"
            Else
                lsSQL = " Update BP_ColonyRateMaster Set Rate= " & mdRate & " , LandUse = " & LandUse & " , ChallanType=" & ChallanType
                ' Val reads the CrId of the first matched row; the colony condition is kept
                ' alongside it.
                lsSQL = lsSQL & " where ColonyId=" & ColonyId & " and CrId=" & Val(ldtstTable.Tables(0).Rows(0).Item("CrId"))
            End If

            miColonyRateId = clsDataAccessFunctions.AddData(lsSQL, "BP_ColonyMaster", "TCDataSource", Nothing)

            Flag = True
            clsDataAccessFunctions.CommitTrans(Flag, "DataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyRateMaster", "MixedInsertUpdate", ex.Message)
        Finally
            ldtstTable = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same lookup-then-write path as MixedInsertUpdate, so a call whose colony, land
    ''' use and challan type already match a row changes that row's Rate instead of adding another.
    ''' </summary>
    Sub Insert(ByVal ColonyId As Integer, Optional ByVal LandUse As enLandUse = -1, Optional ByVal ChallanType As enChallanType = 0)

        Dim Flag As Boolean
        Dim lsSQL As String
        Dim ldtstTable As New DataSet

        Try
            Flag = clsDataAccessFunctions.BeginTrans("DataSource")

            lsSQL = " select CRId,ColonyID,LandUse,Rate,ChallanType from BP_ColonyRateMaster where ColonyId=" & ColonyId
            If LandUse <> -1 Then
                lsSQL = lsSQL & " AND LandUse = " & LandUse
            End If
            If ChallanType <> 0 Then
                lsSQL = lsSQL & " AND ChallanType = " & ChallanType
            End If
            ldtstTable = GetListOfColonyWithRate(ColonyId)
            ldtstTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)


            Flag = clsDataAccessFunctions.BeginTrans("DataSource")

            ' An empty result from the lookup above selects the INSERT branch; otherwise the first
            ' matched row is updated.
            If ldtstTable.Tables(0).Rows.Count <= 0 Then
                lsSQL = " Insert into BP_ColonyRateMaster(ColonyId,LandUse,Rate,ChallanType) values(" & miColonyId & "," & LandUse & "," & mdRate & _
                                   ", " & ChallanType
                lsSQL = lsSQL & " )"
            Else
                lsSQL = " Update BP_ColonyRateMaster Set Rate= " & mdRate & " , LandUse = " & LandUse & " , ChallanType=" & ChallanType
                lsSQL = lsSQL & " where ColonyId=" & ColonyId & " and CrId=" & Val(ldtstTable.Tables(0).Rows(0).Item("CrId"))

            End If
            ' The same AddData call runs either statement; its result replaces ColonyRateID.
            miColonyRateId = clsDataAccessFunctions.AddData(lsSQL, "BP_ColonyMaster", "TCDataSource", Nothing)

            Flag = True
            clsDataAccessFunctions.CommitTrans(Flag, "DataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyRateMaster", "Insert", ex.Message)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Updates the row with this CrId, but only if it also belongs to ColonyId; a CrId from another
    ''' colony changes no row. Rate comes from the Rate property, and LandUse and ChallanType from
    ''' the arguments, so defaults here write -1 and 0. Errors are logged and not rethrown.
    ''' </summary>
    Sub Update(ByVal CrId As Integer, ByVal ColonyId As Integer, Optional ByVal LandUse As enLandUse = -1, Optional ByVal ChallanType As enChallanType = 0)

        Dim Flag As Boolean
        Dim lsSQL As String


        Try

            Flag = clsDataAccessFunctions.BeginTrans("DataSource")


            lsSQL = " Update BP_ColonyRateMaster Set Rate= " & mdRate & " , LandUse = " & LandUse & " , ChallanType=" & ChallanType
            lsSQL = lsSQL & " where ColonyId=" & ColonyId & " and CrId=" & CrId
            miColonyRateId = clsDataAccessFunctions.AddData(lsSQL, "BP_ColonyMaster", "TCDataSource", Nothing)

            Flag = True
            clsDataAccessFunctions.CommitTrans(Flag, "DataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS", "BP_ColonyRateMaster", "Update", ex.Message)
        Finally

        End Try
    End Sub
End Class
