' Loads and saves one row of the Config_OrgEnumConfig table, which gives an organisation its own
' description, short description, parent, external code and catalogue code for one member of a
' base enumeration. Each lookup builds a SELECT from the organisation, the base enum value and the
' member value (or the row ID, or ExtAppCode), runs it through clsDataAccessFunctions.GetData and
' hands the first row to FillME, which copies the columns into the fields through the properties.
' SaveData writes the fields back, inserting when ID is zero or less and otherwise updating by ID.
' Most methods log exceptions to clsFunctions.ErrorLog instead of raising them, so a failed lookup
' leaves the object as it was.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess


Public Class clsOrgEnumConfig


#Region "Propertires"

    Private mlID As Long
    Private menBaseEnum As clsEnums.enOrgEnumConfig
    Private miMemberValue As Integer
    ''' <summary>
    ''' Only the Type overload of GetMyDetail sets this, in its no-table branch; FillME leaves it
    ''' untouched, so rows read from the table keep whatever value it already had.
    ''' </summary>
    Friend msMemberDescription As String

    Private msDescription As String
    Private mbActiveForOrg As Boolean
    Private miOrgID As Integer
    Private msShortDesc As String
    Private miParentID As Integer
    ''' <summary>
    ''' Read from the IsDeleted column. MarkAsDelete sets that column to 1, and the lookups that
    ''' take piIsDeleted filter on it.
    ''' </summary>
    Private miIsDeleted As Short

    Private msExtAppCode As String
    Private msCatlogIdnCode As String


    Public Property ID() As Long
        Get
            ID = mlID
        End Get
        Set(ByVal Value As Long)
            mlID = Value
        End Set
    End Property


    Public Property Description() As String
        Get
            Description = msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property
    Public ReadOnly Property MemberDescription() As String
        Get
            MemberDescription = msMemberDescription
        End Get
    End Property

    Public Property OrgID() As Integer
        Get
            OrgID = miOrgID
        End Get
        Set(ByVal Value As Integer)
            miOrgID = Value
        End Set
    End Property

    Public Property BaseEnum() As clsEnums.enOrgEnumConfig
        Get
            BaseEnum = menBaseEnum
        End Get
        Set(ByVal Value As clsEnums.enOrgEnumConfig)
            menBaseEnum = Value
        End Set
    End Property

    Public Property ActiveForOrg() As Boolean
        Get
            ActiveForOrg = mbActiveForOrg
        End Get
        Set(ByVal Value As Boolean)
            mbActiveForOrg = Value
        End Set
    End Property

    Public Property MemberValue() As Integer
        Get
            MemberValue = miMemberValue
        End Get
        Set(ByVal Value As Integer)
            miMemberValue = Value
        End Set
    End Property
    Public Property ShortDesc() As String
        Get
            ShortDesc = msShortDesc
        End Get
        Set(ByVal Value As String)
            msShortDesc = Value
        End Set
    End Property

    Public Property ParentID() As Integer
        Get
            ParentID = miParentID
        End Get
        Set(ByVal Value As Integer)
            miParentID = Value
        End Set
    End Property

    Public Property IsDeleted() As Short
        Get
            IsDeleted = miIsDeleted
        End Get
        Set(ByVal Value As Short)
            miIsDeleted = Value
        End Set
    End Property

    Public Property ExtAppCode() As String
        Get
            ExtAppCode = msExtAppCode
        End Get
        Set(ByVal Value As String)
            msExtAppCode = Value
        End Set
    End Property

    Public Property CatlogIdnCode() As String
        Get
            CatlogIdnCode = msCatlogIdnCode
        End Get
        Set(ByVal Value As String)
            msCatlogIdnCode = Value
        End Set
    End Property

#End Region

    Public Enum enAttached
        Not_Attached = 0
        Attached = 1
    End Enum

#Region "Public Members"

#Region "Constructor / Destructor"


#End Region

#Region " Public Methods "


#Region " Functions "

    ''' <summary>
    ''' The enum is given as a Type and mapped through clsOrgEnumConfigs.GetEnumValue. When that
    ''' yields None, no query runs and the fields come from the enum member's name instead. Only
    ''' active rows match, piIsDeleted of -1 skips the deleted filter, and psDataSource picks the
    ''' connection. When no row matches, ID is not reset.
    ''' </summary>
    Public Sub GetMyDetail(ByVal piOrgID As Integer, ByVal peEnum As Type, ByVal penEnumValue As Integer, Optional ByVal psDataSource As String = "TCDataSource", Optional ByVal piIsDeleted As Short = -1)
        Dim lenBaseEnumValue As clsEnums.enOrgEnumConfig
        Dim ldtbOrgDetails As DataTable

        Dim lsSql As String

        Try

            lenBaseEnumValue = clsOrgEnumConfigs.GetEnumValue(peEnum)
            If lenBaseEnumValue <> clsEnums.enOrgEnumConfig.None Then

                ' GetHashCode on an Integer-backed enum returns its numeric value, so
                ' BaseEnumValue is compared with the enum's number.
                lsSql = "Select * from " & clsDataAccessFunctions.DBUser & "Config_OrgEnumConfig  Where OrgID = " & piOrgID & " AND BaseEnumValue=" & lenBaseEnumValue.GetHashCode & "   and ActiveforOrg =  1 And MemberValue = " & penEnumValue

                If piIsDeleted > -1 Then
                    lsSql &= " AND IsDeleted=" & piIsDeleted
                End If

                ldtbOrgDetails = clsDataAccessFunctions.GetData(lsSql, , , psDataSource).Tables(0)

                If ldtbOrgDetails.Rows.Count > 0 Then
                    FillME(ldtbOrgDetails.Rows(0))
                End If
            Else

                ' Underscores become spaces, so a member named Not_Attached gives "Not Attached".
                ' If penEnumValue is not defined in the enum, GetName returns Nothing, Replace
                ' throws, and the Catch logs it with the fields left unset.
                msDescription = [Enum].GetName(peEnum, penEnumValue).Replace("_", " ")
                msMemberDescription = [Enum].GetName(peEnum, penEnumValue).Replace("_", " ")
                MemberValue = penEnumValue
                ActiveForOrg = True
                msShortDesc = [Enum].GetName(peEnum, penEnumValue).Replace("_", " ")

            End If

        Catch loEx As Exception
            clsFunctions.ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfigs", "GetOrgEnums", loEx.Message)
        Finally
            ldtbOrgDetails = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Here the base enum is given directly, and the default data source is used. With
    ''' bActiveforOrg False, inactive rows match as well. When nothing matches, ID becomes 0, so a
    ''' later SaveData inserts a new row instead of updating an old one. A None enum leaves the
    ''' object untouched.
    ''' </summary>
    Public Sub GetMyDetail(ByVal piOrgID As Integer, ByVal peEnum As clsEnums.enOrgEnumConfig, ByVal penEnumValue As Integer, Optional ByVal bActiveforOrg As Boolean = True, Optional ByVal piIsDeleted As Short = -1)
        Dim ldtbOrgDetails As DataTable

        Try
            Dim lsSql As String
            If peEnum <> clsEnums.enOrgEnumConfig.None Then

                lsSql = "Select * from " & clsDataAccessFunctions.DBUser & "Config_OrgEnumConfig  Where OrgID = " & piOrgID & " AND BaseEnumValue=" & peEnum.GetHashCode & " And MemberValue = " & penEnumValue

                If bActiveforOrg = True Then
                    lsSql &= " AND ActiveforOrg =  1 "
                End If

                If piIsDeleted > -1 Then
                    lsSql &= " AND IsDeleted=" & piIsDeleted
                End If

                ldtbOrgDetails = clsDataAccessFunctions.GetData(lsSql).Tables(0)

                If ldtbOrgDetails.Rows.Count > 0 Then
                    FillME(ldtbOrgDetails.Rows(0))
                Else
                    ID = 0
                End If

            End If

        Catch loEx As Exception
            clsFunctions.ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfigs", "GetOrgEnums", loEx.Message)
        Finally
            ldtbOrgDetails = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Matches on ExtAppCode with no active or deleted filter. When several rows share the code,
    ''' only the first returned one is loaded. With no match, ID becomes 0.
    ''' </summary>
    Public Sub GetMyDetailByExtAppCode(ByVal piOrgID As Integer, ByVal peEnum As clsEnums.enOrgEnumConfig, ByVal ExtAppCode As String)
        Dim ldtbOrgDetails As DataTable

        Try
            Dim lsSql As String
            If peEnum <> clsEnums.enOrgEnumConfig.None Then

                lsSql = "Select * from " & clsDataAccessFunctions.DBUser & "Config_OrgEnumConfig " & _
                        " Where OrgID = " & piOrgID & " AND BaseEnumValue=" & peEnum.GetHashCode & _
                        " And ExtAppCode = " & clsFunctions.GetQuote(ExtAppCode)

                ldtbOrgDetails = clsDataAccessFunctions.GetData(lsSql).Tables(0)

                If ldtbOrgDetails.Rows.Count > 0 Then
                    FillME(ldtbOrgDetails.Rows(0))
                Else
                    ID = 0
                End If

            End If

        Catch loEx As Exception
            clsFunctions.ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfigs", "GetOrgEnums", loEx.Message)
        Finally
            ldtbOrgDetails = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Each column is assigned in turn with implicit conversion. If a column is missing or holds
    ''' DBNull where a String or number is expected, the exception stops the remaining assignments.
    ''' The fields set before it keep their new values, the later ones keep their old values, and
    ''' the error is logged.
    ''' </summary>
    Friend Sub FillME(ByVal pDataRow As DataRow)

        Try

            ID = pDataRow("ID")
            BaseEnum = pDataRow("BaseEnumValue")
            Description = pDataRow("Description")
            OrgID = pDataRow("OrgID")
            MemberValue = pDataRow("MemberValue")
            ActiveForOrg = pDataRow("ActiveforOrg")
            ShortDesc = pDataRow("ShortDesc")
            ParentID = pDataRow("ParentID")
            IsDeleted = pDataRow("IsDeleted")
            ExtAppCode = pDataRow("ExtAppCode")
            CatlogIdnCode = pDataRow("CatlogIdnCode")

        Catch loEx As Exception
            clsFunctions.ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfig", "FillME", loEx.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Loads by primary key. With no matching row, every field keeps its previous value.
    ''' </summary>
    Public Sub GetMyDetail(ByVal plID As Long)

        Try

            Dim lsSql As String

            lsSql = "Select * from " & clsDataAccessFunctions.DBUser & "Config_OrgEnumConfig Where ID = " & plID
            Dim ldtbOrgDetails As DataTable
            ldtbOrgDetails = clsDataAccessFunctions.GetData(lsSql).Tables(0)
            With ldtbOrgDetails.Rows
                If .Count > 0 Then
                    FillME(.Item(0))
                End If
            End With

        Catch loEx As Exception
            clsFunctions.ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfig", "GetMyDetail", loEx.Message)
        End Try

    End Sub


    ''' <summary>
    ''' The insert covers BaseEnumValue, MemberValue, OrgID and the editable columns, but not
    ''' IsDeleted. The update rewrites only Description, ActiveforOrg, ParentID, ShortDesc,
    ''' ExtAppCode and CatlogIdnCode, so changing BaseEnum, MemberValue or OrgID on a loaded row has
    ''' no effect in the table.
    ''' </summary>
    Public Sub SaveData()

        Try

            Dim lsSQL As String
            If ID <= 0 Then

                ' ActiveForOrg.GetHashCode gives 1 for True and 0 for False, which is the value
                ' stored in ActiveforOrg.
                lsSQL = "Insert into Config_OrgEnumConfig  (BaseEnumValue, MemberValue,Description,ActiveforOrg,OrgID, ShortDesc, ParentID,ExtAppCode, CatlogIdnCode ) " & vbCrLf & _
                                      "Values (" & BaseEnum.GetHashCode & "," & MemberValue & "," & clsFunctions.GetQuote(Description) & "," & ActiveForOrg.GetHashCode & "," & OrgID & "," & clsFunctions.GetQuote(ShortDesc) & "," & ParentID & "," & clsFunctions.GetQuote(ExtAppCode) & "," & clsFunctions.GetQuote(CatlogIdnCode) & ");"
                ' The value AddData returns becomes ID, so the next SaveData on this object takes
                ' the update branch.
                ID = clsDataAccessFunctions.AddData(lsSQL, "Config_OrgEnumConfig", "DataSource", Nothing)

            Else

                ' Text values are placed inside literal quotes here after getQuotedText, while the
                ' insert relies on GetQuote to supply them.
                lsSQL = "Update Config_OrgEnumConfig  " & _
                    "set Description = '" & clsFunctions.getQuotedText(Description) & "', " & _
                    "ActiveforOrg = " & ActiveForOrg.GetHashCode & ", " & _
                    "ParentID = " & ParentID & ", " & _
                    "ShortDesc = '" & clsFunctions.getQuotedText(ShortDesc) & "', " & _
                    "ExtAppCode = '" & clsFunctions.getQuotedText(ExtAppCode) & "', " & _
                    "CatlogIdnCode = '" & clsFunctions.getQuotedText(CatlogIdnCode) & "' " & _
                    "Where ID = " & ID

                clsDataAccessFunctions.UpdateData(lsSQL)

            End If

        Catch loEx As Exception
            clsFunctions.ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfig", "SaveData", loEx.Message)
        Finally


        End Try

    End Sub

    ''' <summary>
    ''' Soft delete: the row stays in the table with IsDeleted = 1. There is no Catch here, so
    ''' unlike the other methods, failures reach the caller. The result is the one UpdateData
    ''' returns.
    ''' </summary>
    Public Function MarkAsDelete(ByVal miId As Integer) As Boolean
        Dim sSql As String

        Try
            sSql = "UPDATE Config_OrgEnumConfig SET IsDeleted = 1 WHERE ID = " & miId
            Return clsDataAccessFunctions.UpdateData(sSql, "TCDataSource")
        Finally
            sSql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Hard delete of the row whose ID is passed. The parameter shadows the ID property, and the
    ''' object's own fields are not changed.
    ''' </summary>
    Public Sub Delete(ByVal ID As Integer)

        Try
            Dim lsSql As String

            lsSql = "Delete From " & clsDataAccessFunctions.DBUser & "Config_OrgEnumConfig " & vbCrLf & " Where ID =" & ID
            clsDataAccessFunctions.DeleteData(lsSql)

        Catch loEx As Exception
            clsFunctions.ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfig", "Delete", loEx.Message)
        End Try


    End Sub

    ''' <summary>
    ''' piMemberValue is a comma-separated list that goes into an IN clause, e.g. "1, 3,5" gives
    ''' MemberValue In (1, 3,5). A list rejected by IsNumberList returns at once with nothing
    ''' loaded. A piOrgID of 0 or less drops the organisation filter, so rows from any organisation
    ''' can match. With no ORDER BY, which matching row FillME receives is not fixed.
    ''' </summary>
    Public Sub GetOrgEnumByTyp(ByVal piOrgID As Integer, ByVal peEnum As Type, ByVal piMemberValue As String)

        Dim lenBaseEnumValue As clsEnums.enOrgEnumConfig
        Try
            Dim lsSql As String

            lenBaseEnumValue = clsOrgEnumConfigs.GetEnumValue(peEnum)

            If Not IsNumberList(piMemberValue) Then
                Exit Sub
            End If

            lsSql = "Select ID, BaseEnumValue, MemberValue, Description, ActiveforOrg, OrgID, ShortDesc, ParentId,IsDeleted,ExtAppCode,CatlogIdnCode " & _
                " From " & clsDataAccessFunctions.DBUser & "Config_OrgEnumConfig  Where  BaseEnumValue=" & lenBaseEnumValue.GetHashCode & " And ActiveforOrg =  1  And MemberValue In (" & piMemberValue & ") "

            If piOrgID > 0 Then
                lsSql = lsSql & " AND OrgID = " & piOrgID

            End If

            With clsDataAccessFunctions.GetData(lsSql).Tables(0).Rows
                If .Count > 0 Then
                    FillME(.Item(0))
                End If
            End With

        Catch loEx As Exception
            clsFunctions.ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfig", "GetOrgEnumByTyp", loEx.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Returns the DataTable as Object. The result is Nothing when the list fails IsNumberList or
    ''' when an exception is logged, because the function then ends without a Return. An empty
    ''' piMemberValue returns every active member of the enum for the organisation.
    ''' </summary>
    Public Function GetOrgEnumByBaseEnumValue(ByVal piOrgID As Integer, ByVal peEnum As Type, Optional ByVal piMemberValue As String = "") As Object
        Dim lenBaseEnumValue As clsEnums.enOrgEnumConfig
        Try
            Dim lsSql As String

            lenBaseEnumValue = clsOrgEnumConfigs.GetEnumValue(peEnum)

            lsSql = "Select *  From " & clsDataAccessFunctions.DBUser & "Config_OrgEnumConfig  Where OrgID = " & piOrgID & " AND BaseEnumValue=" & lenBaseEnumValue.GetHashCode & " And ActiveforOrg =  1  "
            If piMemberValue <> "" Then
                If Not IsNumberList(piMemberValue) Then
                    Return Nothing
                End If
                lsSql = lsSql & " And MemberValue In (" & piMemberValue & ") "
            End If
            Dim ldtbValue As DataTable
            ldtbValue = clsDataAccessFunctions.GetData(lsSql.ToString).Tables(0)
            Return ldtbValue

        Catch loEx As Exception
            clsFunctions.ErrorLog(Date.Now, "seConfig", "clsOrgEnumConfig", "GetOrgEnumByBaseEnumValue", loEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accepts integers separated by commas, each optionally negative and wrapped in single quotes,
    ''' with spaces allowed around the commas. For example "2, '-4'" passes, while "2;3", "" and
    ''' Nothing fail.
    ''' </summary>
    Private Shared Function IsNumberList(ByVal psValue As String) As Boolean
        If psValue Is Nothing Then
            Return False
        End If
        Return Regex.IsMatch(psValue, "^\s*'?-?\d+'?(\s*,\s*'?-?\d+'?)*\s*$")
    End Function

#End Region

#End Region
#End Region

End Class
