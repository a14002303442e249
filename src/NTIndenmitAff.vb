Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Public Class NTIndenmitAff
#Region "Class level variables"
    ''' <summary>
    ''' Parent key for the rows; Delete filters on it, and GetULCIndemnityByID resets it to 0 on
    ''' this instance when its lookup finds no rows.
    ''' </summary>
    Private mlULCID As Long
    ''' <summary>
    ''' Set only from database rows by Ini_NTULCIndemnity, since Create leaves it out of the insert;
    ''' Update uses it alone in its WHERE clause.
    ''' </summary>
    Private mlIndenmityID As Long
    Private mlOwnerID As Long
    Private msOwnerName As String
    Private miAffNotarized As Integer
    ''' <summary>
    ''' Both notarized dates start at 1 January 1900, so Create and Update write that date whenever
    ''' the caller never assigns one.
    ''' </summary>
    Private mdtAffNotarizedDate As Date = #1/1/1900#
    Private mdAffArea As Double
    Private miIndNotarized As Integer
    Private mdtIndNotarizedDate As Date = #1/1/1900#
    Private mdIndArea As Double
    Private miBICheck As Integer

#End Region

#Region "Class level properties"
    Public Property ULCID() As Long
        Get
            Return mlULCID
        End Get
        Set(ByVal Value As Long)
            mlULCID = Value
        End Set
    End Property
    Public Property IndenmityID() As Long
        Get
            Return mlIndenmityID
        End Get
        Set(ByVal Value As Long)
            mlIndenmityID = Value
        End Set
    End Property
    Public Property OwnerID() As Long
        Get
            Return mlOwnerID
        End Get
        Set(ByVal Value As Long)
            mlOwnerID = Value
        End Set
    End Property
    Public Property OwnerName() As String
        Get
            Return msOwnerName
        End Get
        Set(ByVal Value As String)
            msOwnerName = Value
        End Set
    End Property
    Public Property AffNotarized() As Integer
        Get
            Return miAffNotarized
        End Get
        Set(ByVal Value As Integer)
            miAffNotarized = Value
        End Set
    End Property
    Public Property AffNotarizedDate() As Date
        Get
            Return mdtAffNotarizedDate
        End Get
        Set(ByVal Value As Date)
            mdtAffNotarizedDate = Value
        End Set
    End Property
    Public Property AffArea() As Double
        Get
            Return mdAffArea
        End Get
        Set(ByVal Value As Double)
            mdAffArea = Value
        End Set
    End Property
    Public Property IndNotarized() As Integer
        Get
            Return miIndNotarized
        End Get
        Set(ByVal Value As Integer)
            miIndNotarized = Value
        End Set
    End Property
    Public Property IndNotarizedDate() As Date
        Get
            Return mdtIndNotarizedDate
        End Get
        Set(ByVal Value As Date)
            mdtIndNotarizedDate = Value
        End Set
    End Property
    Public Property IndArea() As Double
        Get
            Return mdIndArea
        End Get
        Set(ByVal Value As Double)
            mdIndArea = Value
        End Set
    End Property
    Public Property BICheck() As Integer
        Get
            Return miBICheck
        End Get
        Set(ByVal Value As Integer)
            miBICheck = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Builds one INSERT from the current field values, with the owner name and both dates passed
    ''' through GetQuote and the numbers appended as plain text. It returns whatever AddData gives
    ''' back for table NT_IndenmitAff on TCDataSource.
    ''' </summary>
    Public Function Create()
        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append("Insert Into NT_IndenmitAff ") _
        .Append("(ULCID, OwnerID, OwnerName, ") _
        .Append(" AffNotarized, AffNotarizedDate, AffArea , ") _
        .Append(" IndNotarized, IndNotarizedDate, IndArea , BICheck ) ") _
        .Append(" Values (") _
        .Append(mlULCID & ", ") _
        .Append(mlOwnerID & ", ") _
        .Append(GetQuote(msOwnerName, False) & ", ") _
        .Append(miAffNotarized & ", ") _
        .Append(GetQuote(mdtAffNotarizedDate, False) & ", ") _
        .Append(mdAffArea & ", ") _
        .Append(miIndNotarized & ", ") _
        .Append(GetQuote(mdtIndNotarizedDate, False) & ", ") _
        .Append(mdIndArea & ", ") _
        .Append(miBICheck & ")")

            Return AddData(lsSQL.ToString, "NT_IndenmitAff", "TCDataSource", Nothing)

        Catch ex As Exception
            Create = -1
            ' Failures are logged under this class and method name and then thrown on to the
            ' caller.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTIndenmitAff", "Create", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one new NTIndenmitAff for each row whose ULCID equals plULCID, each filled by
    ''' Ini_NTULCIndemnity. When nothing matches, the list comes back empty rather than Nothing.
    ''' </summary>
    Public Function GetULCIndemnityByID(ByVal plULCID As Long) As ArrayList
        Dim lsSQL As New StringBuilder
        Dim ldtList As DataSet
        Dim ayIndemnityList As New ArrayList
        Dim lyIndemnity As New NTIndenmitAff
        Try
            Try
                ' The constant condition 1 = 1 lets the ULCID filter be added with a leading AND.
                lsSQL.Append(" Select ULCID, OwnerID, OwnerName, ") _
                            .Append(" AffNotarized, IndenmityID, AffNotarizedDate, AffArea , ") _
                            .Append(" IndNotarized, IndNotarizedDate, IndArea , BICheck  ") _
                            .Append(" From NT_IndenmitAff where 1 = 1 ")
                lsSQL.Append(" AND ULCID = ").Append(plULCID)
                ldtList = GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
                If ldtList.Tables(0).Rows.Count <> 0 Then
                    Dim liCount As Integer
                    For liCount = 0 To ldtList.Tables(0).Rows.Count - 1
                        ' A fresh instance per row is needed because the list holds references;
                        ' reusing one object would make every entry show the last row.
                        lyIndemnity = New NTIndenmitAff
                        Ini_NTULCIndemnity(ldtList.Tables(0).Rows(liCount), lyIndemnity)
                        ayIndemnityList.Add(lyIndemnity)
                    Next
                Else
                    ' Only this instance's ULCID is cleared here; the returned list stays empty.
                    mlULCID = 0
                End If
                Return ayIndemnityList
            Catch ex As Exception
                ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULC", "GetULCList", ex.Message)
                ' The bare Throw rethrows after logging and keeps the original stack trace.
                Throw
            End Try
        Finally
            ' If GetData threw, ldtList was never assigned, so this check keeps Dispose from
            ' failing inside Finally.
            If Not ldtList Is Nothing Then
                ldtList.Dispose()
            End If
            ldtList = Nothing
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies every column of one NT_IndenmitAff row onto the given object through its properties.
    ''' Each column must hold a value, because DBNull cannot convert to the Long, Integer, Double,
    ''' Date or String targets and the assignment throws.
    ''' </summary>
    Friend Sub Ini_NTULCIndemnity(ByVal pyDataRow As DataRow, ByVal ayULCIndemnity As NTIndenmitAff)
        With ayULCIndemnity
            .ULCID = pyDataRow("ULCID")
            .OwnerID = pyDataRow("OwnerID")
            .OwnerName = pyDataRow("OwnerName")
            .AffArea = pyDataRow("AffArea")
            .AffNotarized = pyDataRow("AffNotarized")
            .AffNotarizedDate = pyDataRow("AffNotarizedDate")
            .BICheck = pyDataRow("BICheck")
            .IndArea = pyDataRow("IndArea")
            .IndenmityID = pyDataRow("IndenmityID")
            .IndNotarized = pyDataRow("IndNotarized")
            .IndNotarizedDate = pyDataRow("IndNotarizedDate")
        End With
    End Sub

    ''' <summary>
    ''' Writes every property except IndenmityID back to the row whose IndenmityID matches, so the
    ''' object needs a loaded IndenmityID first. With the default of 0, the WHERE clause targets id
    ''' 0.
    ''' </summary>
    Public Function Update()
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" UPDate NT_IndenmitAff set  ") _
                            .Append(" ULCID = ").Append(ULCID).Append(",") _
                            .Append(" OwnerID = ").Append(OwnerID).Append(",") _
                            .Append(" OwnerName = ").Append(GetQuote(OwnerName, False)).Append(",") _
                            .Append(" AffNotarized = ").Append(AffNotarized).Append(",") _
                            .Append(" AffNotarizedDate = ").Append(GetQuote(AffNotarizedDate, False)).Append(",") _
                            .Append(" AffArea = ").Append(AffArea).Append(",") _
                            .Append(" IndNotarized = ").Append(IndNotarized).Append(",") _
                            .Append(" IndNotarizedDate = ").Append(GetQuote(IndNotarizedDate, False)).Append(",") _
                            .Append(" IndArea = ").Append(IndArea).Append(",") _
                            .Append(" BICheck = ").Append(BICheck)

            lsSQL.Append(" where IndenmityID = ").Append(IndenmityID)

            ' The result of UpdateData is not kept, so the function itself returns Nothing when no
            ' exception occurs.
            UpdateData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTIndenmitAff", "Update", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes every row for the current ULCID at once, not just the row matching IndenmityID. For
    ''' example, with ULCID 5, all NT_IndenmitAff rows under 5 are deleted.
    ''' </summary>
    Public Function Delete()
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Delete From NT_IndenmitAff Where  ULCID = ").Append(ULCID)
            DeleteData(lsSQL.ToString, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCNOC", "Delete", ex.Message)
            Throw ex
        Finally
            lsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw DataSet instead of objects. Passing -1 skips the filter and returns every
    ''' row, while 5 appends AND ULCID = 5.
    ''' </summary>
    Public Function getULCIndemnityAffList(ByVal plULCID As Long) As DataSet
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" Select ULCID, OwnerID, OwnerName, ") _
                            .Append(" AffNotarized, IndenmityID, AffNotarizedDate, AffArea , ") _
                            .Append(" IndNotarized, IndNotarizedDate, IndArea , BICheck  ") _
                            .Append(" From NT_IndenmitAff where 1 = 1 ")
            If plULCID <> -1 Then
                lsSQL.Append(" AND ULCID = ").Append(plULCID)
            End If
            Return GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ' Errors are logged but not rethrown, so on failure the function falls through and
            ' returns Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTULCIndemnityAffList", "getULCIndemnityAffList", ex.Message)
        Finally
            lsSQL = Nothing
        End Try

    End Function
End Class
