Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess
Public Class CN_PermitIssue

    ''' <summary>
    ''' Each public property below reads and writes one of these fields. Save, Update and
    ''' Ini_PlotDetails move the fields to and from the CN_PermitIssue columns of the same names,
    ''' except that miClass maps to the column Class.
    ''' </summary>
    Private miID As Integer
    Private miProposalID As Integer
    Private miName As String
    Private miAddress As String
    Private miEmailID As String
    Private miMobile As String
    Private miMandal As Integer
    Private miVillage As Integer
    Private miZone As Integer
    Private miDistrict As Integer
    Private miObjection As String
    Private miSuggestion As String
    Private miCreatedOn As Date
    Private miReference As String
    Private miField1 As String
    Private miField2 As String
    Private miField3 As String
    Private miSubType As Integer
    Private miMsgID As Integer
    Private miClass As Integer
    Private miType As Integer
    Private miModifiedOn As Date
    Private miOrgId As Integer
    Private miPersonId As Integer

    ''' <summary>
    ''' The members carry the integer values 1 and 2.
    ''' </summary>
    Public Enum enObjectionStatus
        CitizenObjection = 1
        CLUObjection = 2
    End Enum
    ''' <summary>
    ''' Save's INSERT does not write ID. Save fills it from the value AddData returns, and Update
    ''' uses it as its only WHERE key, so ID must be set by Save, GetDetailsById,
    ''' GetDetailsByProposalId or the caller before Update runs.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal pvalue As Integer)
            miID = pvalue
        End Set
    End Property


    Public Property ProposalID() As Integer
        Get
            Return miProposalID
        End Get
        Set(ByVal pvalue As Integer)
            miProposalID = pvalue
        End Set
    End Property

    Public Property Name() As String
        Get
            Return miName
        End Get
        Set(ByVal pvalue As String)
            miName = pvalue
        End Set
    End Property
    Public Property Address() As String
        Get
            Return miAddress
        End Get
        Set(ByVal pvalue As String)
            miAddress = pvalue
        End Set
    End Property
    Public Property EmailID() As String
        Get
            Return miEmailID
        End Get
        Set(ByVal pvalue As String)
            miEmailID = pvalue
        End Set
    End Property
    Public Property Mobile() As String
        Get
            Return miMobile
        End Get
        Set(ByVal pvalue As String)
            miMobile = pvalue
        End Set
    End Property
    Public Property Mandal() As Integer
        Get
            Return miMandal
        End Get
        Set(ByVal pvalue As Integer)
            miMandal = pvalue
        End Set
    End Property
    Public Property Village() As Integer
        Get
            Return miVillage
        End Get
        Set(ByVal pvalue As Integer)
            miVillage = pvalue
        End Set
    End Property
    Public Property Zone() As Integer
        Get
            Return miZone
        End Get
        Set(ByVal pvalue As Integer)
            miZone = pvalue
        End Set
    End Property

    Public Property District() As Integer
        Get
            Return miDistrict
        End Get
        Set(ByVal pvalue As Integer)
            miDistrict = pvalue
        End Set
    End Property

    Public Property Objection() As String
        Get
            Return miObjection
        End Get
        Set(ByVal pvalue As String)
            miObjection = pvalue
        End Set
    End Property

    Public Property Suggestion() As String
        Get
            Return miSuggestion
        End Get
        Set(ByVal pvalue As String)
            miSuggestion = pvalue
        End Set
    End Property
    Public Property CreatedOn() As Date
        Get
            Return miCreatedOn
        End Get
        Set(ByVal pvalue As Date)
            miCreatedOn = pvalue
        End Set
    End Property
    Public Property Field1() As String
        Get
            Return miField1
        End Get
        Set(ByVal pvalue As String)
            miField1 = pvalue
        End Set
    End Property
    Public Property Reference() As String
        Get
            Return miReference
        End Get
        Set(ByVal pvalue As String)
            miReference = pvalue
        End Set
    End Property
    Public Property Field2() As String
        Get
            Return miField2
        End Get
        Set(ByVal pvalue As String)
            miField2 = pvalue
        End Set
    End Property
    Public Property Field3() As String
        Get
            Return miField3
        End Get
        Set(ByVal pvalue As String)
            miField3 = pvalue
        End Set
    End Property

    Public Property SubType() As Integer
        Get
            Return miSubType
        End Get
        Set(ByVal pvalue As Integer)
            miSubType = pvalue
        End Set
    End Property
    Public Property MsgID() As Integer
        Get
            Return miMsgID
        End Get
        Set(ByVal pvalue As Integer)
            miMsgID = pvalue
        End Set
    End Property

    ''' <summary>
    ''' This property is named iClass but is read from and written to the Class column, both in the
    ''' SQL statements and in Ini_PlotDetails.
    ''' </summary>
    Public Property iClass() As Integer
        Get
            Return miClass
        End Get
        Set(ByVal pvalue As Integer)
            miClass = pvalue
        End Set
    End Property

    Public Property Type() As Integer
        Get
            Return miType
        End Get
        Set(ByVal pvalue As Integer)
            miType = pvalue
        End Set
    End Property

    Public Property ModifiedOn() As Date
        Get
            Return miModifiedOn
        End Get
        Set(ByVal pvalue As Date)
            miModifiedOn = pvalue
        End Set
    End Property
    Public Property OrgId() As Integer
        Get
            Return miOrgId
        End Get
        Set(ByVal pvalue As Integer)
            miOrgId = pvalue
        End Set
    End Property
    Public Property PersonId() As Integer
        Get
            Return miPersonId
        End Get
        Set(ByVal pvalue As Integer)
            miPersonId = pvalue
        End Set
    End Property
    ''' <summary>
    ''' Builds one INSERT covering every column except ID and sends it through
    ''' clsDataAccessFunctions.AddData. Text and date fields go through clsFunctions.GetQuote, and
    ''' integer fields are concatenated as bare numbers, so an unset integer is inserted as 0.
    ''' </summary>
    Public Function Save()
        Dim lsSQL As String
        Try

            ' The column list and the value list each hold 23 entries in the same order, so adding
            ' or moving a column means editing both lists at the same position. For example, with
            ' miProposalID = 42 and miMandal = 7, the values start "42," and the sixth value is
            ' "7".
            lsSQL = "Insert Into CN_PermitIssue ( ProposalID, Name, Address, EmailID, Mobile, Mandal, Village, Zone, District, Objection, Suggestion, CreatedOn, Reference, Field1, Field2," & _
                      " Field3, SubType, MsgID, Class, Type, ModifiedOn, OrgId, PersonId ) Values (" & _
                      miProposalID & "," & clsFunctions.GetQuote(miName) & "," & _
                      clsFunctions.GetQuote(miAddress) & "," & clsFunctions.GetQuote(miEmailID) & "," & _
                      clsFunctions.GetQuote(miMobile) & "," & miMandal & "," & _
                      miVillage & "," & miZone & "," & miDistrict & "," & _
                      clsFunctions.GetQuote(miObjection) & "," & clsFunctions.GetQuote(miSuggestion) & "," & _
                      clsFunctions.GetQuote(miCreatedOn) & "," & clsFunctions.GetQuote(miReference) & "," & _
                      clsFunctions.GetQuote(miField1) & "," & clsFunctions.GetQuote(miField2) & "," & _
                      clsFunctions.GetQuote(miField3) & "," & miSubType & "," & _
                      miMsgID & "," & miClass & "," & miType & "," & _
                      clsFunctions.GetQuote(miCreatedOn) & "," & miOrgId & "," & _
                      miPersonId & ")"

            ' AddData receives the SQL and the table name. Whatever it returns is kept in miID,
            ' which is the key Update later uses in its WHERE clause.
            miID = clsDataAccessFunctions.AddData(lsSQL.ToString, "CN_PermitIssue")

        Catch Ex As Exception
            ' Logs today's date, the component, the class, the method and the message. It then
            ' raises a new error from the Err object's number, source and description, so callers
            ' receive that error rather than the original exception object.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "CN_PermitIssue", "Save", Ex.Message)
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try

    End Function

    ''' <summary>
    ''' Rewrites every column except ID, ProposalID and CreatedOn. The row is chosen only by miID.
    ''' ModifiedOn comes from miModifiedOn, so the caller sets ModifiedOn before calling. If miID
    ''' was never filled, it is 0 and the statement targets ID=0.
    ''' </summary>
    Public Function Update()
        Dim lsSql As String
        Try
            lsSql = " Update CN_PermitIssue Set Name= " & clsFunctions.GetQuote(miName) & ", Address=" & clsFunctions.GetQuote(miAddress) & _
                      ", EmailID=" & clsFunctions.GetQuote(miEmailID) & ", Mobile=" & clsFunctions.GetQuote(miMobile) & _
                      ", Mandal=" & miMandal & ", Village=" & miVillage & ", Zone=" & miZone & ", District=" & miDistrict & _
                      ", Objection=" & clsFunctions.GetQuote(miObjection) & ", Suggestion=" & clsFunctions.GetQuote(miSuggestion) & _
                      ", ModifiedOn=" & clsFunctions.GetQuote(miModifiedOn) & _
                      ", Reference=" & clsFunctions.GetQuote(miReference) & ", Field1=" & clsFunctions.GetQuote(miField1) & _
                      ", Field2=" & clsFunctions.GetQuote(miField2) & ", Field3=" & clsFunctions.GetQuote(miField3) & _
                      ", SubType=" & miSubType & ", MsgID=" & miMsgID & ", Class=" & miClass & ", OrgId=" & miOrgId & ", PersonId=" & miPersonId & ", Type=" & miType & ""
            ' The WHERE clause is appended after the SET list. For example, with miType = 3 and
            ' miID = 15 the statement ends "Type=3 Where ID=15".
            lsSql += " Where ID=" & miID

            clsDataAccessFunctions.UpdateData(lsSql.ToString)

        Catch Ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "CN_PermitIssue", "Update", Ex.Message)
            ' Throw (Ex) rethrows the caught exception object. This restarts its stack trace here,
            ' unlike the bare Throw used in the query methods below, which keeps the original
            ' trace.
            Throw (Ex)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The parameter shares the field's name and shadows it, so the WHERE clause uses the argument
    ''' and not the object's own ProposalID. All matching rows are returned in the DataSet, but only
    ''' the first row, in whatever order the data source returns them, is copied into the
    ''' properties.
    ''' </summary>
    Public Function GetDetailsByProposalId(ByVal miProposalID As Integer) As DataSet
        Dim lsSql As String
        Dim lobjDs As DataSet
        Try
            lsSql = "Select ID, ProposalID, Name, Address, EmailID, Mobile, Mandal, Village, Zone, District, Objection, Suggestion, CreatedOn, " & _
                         "Reference, Field1, Field2, Field3, SubType, MsgID, Class, Type, ModifiedOn, OrgId, PersonId" & _
                      " From CN_PermitIssue" & _
                      " Where ProposalID=" & miProposalID

            ' The two skipped optional arguments keep their defaults, and the last argument
            ' selects "TCDataSource" as the connection to query.
            lobjDs = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")

            ' When no row matches, the properties keep whatever values they already had. A caller
            ' must therefore check the returned row count rather than the properties to know
            ' whether anything was loaded.
            If lobjDs.Tables(0).Rows.Count > 0 Then
                ' Ini_PlotDetails runs before Return, so the properties are already filled when
                ' the caller receives the DataSet.
                Ini_PlotDetails(lobjDs.Tables(0).Rows(0))
            End If
            Return lobjDs
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CN_PermitIssue", "GetDetailsByProposalId", ex.Message)
            Throw
        Finally
            ' Clearing the locals here does not affect the caller. The Return statement has
            ' already captured the DataSet reference before Finally runs.
            lsSql = Nothing
            lobjDs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Filters on the SubType argument, which shadows the field, and leaves the properties
    ''' untouched. Record$Location is joined three times to add MandalName, VillageName and
    ''' DistrictName. Because these are inner joins, a record whose Mandal, Village or District has
    ''' no matching LocationID is left out of the result. Zone is not joined.
    ''' </summary>
    Public Function GetDetailsBySource(ByVal miSubType As Integer) As DataSet
        Dim lsSql As String
        Dim lobjDs As DataSet
        Try
            lsSql = "SELECT CLU.ID, CLU.ProposalID, CLU.Name, CLU.Address, CLU.EmailID, CLU.Mobile, CLU.Mandal," & _
                        " CLU.Village, CLU.Zone, CLU.District, CLU.Objection, CLU.Suggestion, CLU.CreatedOn," & _
                        " CLU.Reference, CLU.Field1, CLU.Field2, CLU.Field3, CLU.SubType, CLU.MsgID, " & _
                        " CLU.Class, CLU.Type, CLU.ModifiedOn, RLM.LocationName as MandalName," & _
                        "RLV.LocationName as VillageName," & _
                        "RLD.LocationName as DistrictName, " & _
                        " CLU.OrgId, CLU.PersonId" & _
                        " FROM CN_PermitIssue CLU " & _
                        "INNER JOIN Record$Location RLM ON RLM.LocationID = CLU.Mandal " & _
                        " INNER JOIN Record$Location RLV ON RLV.LocationID = CLU.Village " & _
                        " INNER JOIN Record$Location RLD ON RLD.LocationID = CLU.District " & _
                        " WHERE CLU.SubType=" & miSubType
            lobjDs = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")
            Return (lobjDs)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CN_PermitIssue", "GetDetailsById", ex.Message)
            Throw
        Finally
            lsSql = Nothing
            lobjDs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Selects the row whose ID equals the argument and copies it into the properties through
    ''' Ini_PlotDetails. Callers read the loaded record from the properties. When no row matches,
    ''' the properties keep their earlier values.
    ''' </summary>
    Public Function GetDetailsById(ByVal miId As Integer)
        Dim lsSql As String
        Dim lobjDs As DataSet
        Try
            lsSql = "Select ID, ProposalID, Name, Address, EmailID, Mobile, Mandal, Village, Zone, District, Objection, Suggestion, CreatedOn, " & _
                         "Reference, Field1, Field2, Field3, SubType, MsgID, Class, Type, ModifiedOn, OrgId, PersonId" & _
                      " From CN_PermitIssue" & _
                      " Where ID=" & miId

            ' This query uses the same "TCDataSource" connection as GetDetailsByProposalId, so
            ' both loaders read from one source.
            lobjDs = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")

            If lobjDs.Tables(0).Rows.Count > 0 Then
                Ini_PlotDetails(lobjDs.Tables(0).Rows(0))
            End If
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CN_PermitIssue", "GetDetailsByProposalId", ex.Message)
            Throw
        Finally
            lsSql = Nothing
            lobjDs = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs the stored procedure GetObjectionListData with the proposal ID as its only argument.
    ''' The shape of the returned DataSet is decided by that procedure, and no properties are
    ''' changed.
    ''' </summary>
    Public Function GetObjectionList(ByVal miProposalId As Integer) As DataSet
        Dim lsSql As String
        Dim lobjDs As DataSet
        Try
            lsSql = "EXEC GetObjectionListData " & miProposalId & ""
            lobjDs = clsDataAccessFunctions.GetData(lsSql, , , "TCDataSource")
            Return lobjDs

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.CN_PermitIssue", "CN_PermitIssue", "GetObjectionList", ex.Message)
            Throw

        Finally
            lsSql = Nothing
            lobjDs = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Copies one row into the properties, so every column named here must be present in the row.
    ''' CInt, CStr and CDate throw InvalidCastException on DBNull, so a NULL in any column aborts
    ''' the load. Properties assigned before the failing column keep their new values, and those
    ''' after it keep their old ones. Rows from the two loaders above and from GetDetailsBySource
    ''' contain all of these columns.
    ''' </summary>
    Friend Sub Ini_PlotDetails(ByVal pyDataRow As DataRow)
        ID = CInt(pyDataRow.Item("ID"))
        ProposalID = CInt(pyDataRow.Item("ProposalID"))
        Name = CStr(pyDataRow.Item("Name"))
        Address = CStr(pyDataRow.Item("Address"))
        EmailID = CStr(pyDataRow.Item("EmailID"))
        Mobile = CStr(pyDataRow.Item("Mobile"))
        Mandal = CInt(pyDataRow.Item("Mandal"))
        Village = CInt(pyDataRow.Item("Village"))
        Zone = CInt(pyDataRow.Item("Zone"))
        District = CInt(pyDataRow.Item("District"))
        Objection = CStr(pyDataRow.Item("Objection"))
        Suggestion = CStr(pyDataRow.Item("Suggestion"))
        ' CreatedOn and ModifiedOn go through CDate, so a NULL or non-date value in either column
        ' ends the load at this point.
        CreatedOn = CDate(pyDataRow.Item("CreatedOn"))
        Reference = CStr(pyDataRow.Item("Reference"))
        Field1 = CStr(pyDataRow.Item("Field1"))
        Field2 = CStr(pyDataRow.Item("Field2"))
        Field3 = CStr(pyDataRow.Item("Field3"))
        SubType = CInt(pyDataRow.Item("SubType"))
        ' The Class column feeds the property iClass, matching the name mapping used in Save and
        ' Update.
        iClass = CInt(pyDataRow.Item("Class"))
        MsgID = CInt(pyDataRow.Item("MsgID"))
        Type = CInt(pyDataRow.Item("Type"))
        ModifiedOn = CDate(pyDataRow.Item("ModifiedOn"))
        OrgId = CInt(pyDataRow.Item("OrgId"))
        PersonId = CInt(pyDataRow.Item("PersonId"))
    End Sub

    ''' <summary>
    ''' Type is always filtered. Each optional argument adds an AND condition only when it differs
    ''' from its default, either -1 or an empty string, so the defaults mean no filter on that
    ''' column. For example, GetDetailsByType(2, miDistrict:=5) yields "Where CNP.Type=2 AND
    ''' CNP.District  = 5".
    ''' </summary>
    Public Function GetDetailsByType(ByVal miType As Integer, _
                                     Optional ByVal miSubType As Integer = -1, _
                                     Optional ByVal miField2 As Integer = -1, _
                                     Optional ByVal miDistrict As Integer = -1, _
                                     Optional ByVal miMandal As Integer = -1, _
                                     Optional ByVal miVillage As Integer = -1, _
                                     Optional ByVal miOrgID As Integer = -1, _
                                     Optional ByVal miField1 As String = "", _
                                     Optional ByVal psULB As String = "DataSource") As DataTable
        Dim lsSql As New Text.StringBuilder
        Dim lobjDataSet As DataSet
        Dim lobjDatatable As DataTable
        Try
            ' The inner join with Organisation adds OrgNm. A record whose OrgId has no matching
            ' Organisation row is not returned.
            lsSql.Append("Select CNP.ID, CNP.ProposalID, CNP.Name, CNP.Address, CNP.EmailID, CNP.Mobile, CNP.Mandal, " & _
                         "CNP.Village, CNP.Zone, CNP.District, CNP.Objection, CNP.Suggestion,") _
            .Append(" CNP.CreatedOn, CNP.Reference, CNP.Field1, CNP.Field2,CNP.Field3, CNP.SubType, CNP.MsgID, CNP.Class, CNP.Type, CNP.ModifiedOn, CNP.OrgID, CNP.PersonID,Org.OrgNm") _
            .Append(" From CN_PermitIssue CNP") _
            .Append("  INNER JOIN Organisation Org ON CNP.OrgId= Org.OrgID") _
            .Append("  Where CNP.Type=" & miType)

            ' The conditions are appended in a fixed order. Each one starts with " AND", so any
            ' subset of them produces valid SQL after the Type condition.
            If miSubType <> -1 Then lsSql.Append(" AND CNP.SubType  = " & miSubType)

            If miField2 <> -1 Then lsSql.Append(" AND CNP.Field2  = " & miField2)

            If miDistrict <> -1 Then lsSql.Append(" AND CNP.District  = " & miDistrict)
            If miMandal <> -1 Then lsSql.Append(" AND CNP.Mandal  = " & miMandal)
            If miVillage <> -1 Then lsSql.Append(" AND CNP.Village  = " & miVillage)
            If miOrgID <> -1 Then lsSql.Append(" AND CNP.OrgID  = " & miOrgID)

            ' Field1 is compared as text, so it is wrapped in quotes with each single quote
            ' doubled. For example, a'b becomes 'a''b'.
            If miField1 <> "" Then lsSql.Append(" AND CNP.Field1  = '" & Replace(miField1, "'", "''") & "'")

            ' psULB chooses the connection and defaults to "DataSource". This differs from the
            ' "TCDataSource" that the other query methods always use.
            lobjDataSet = clsDataAccessFunctions.GetData(lsSql.ToString, , , psULB)

            ' Only the first table of the DataSet is returned to the caller.
            lobjDatatable = lobjDataSet.Tables(0)

            Return (lobjDatatable)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CN_PermitIssue", "GetDetailsByProposalId", ex.Message)
            Throw
        Finally
            ' The StringBuilder is released in Finally whether the query succeeded or threw.
            lsSql = Nothing
        End Try

    End Function

End Class
