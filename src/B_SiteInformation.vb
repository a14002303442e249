Imports RALNETEC.DataAccess
Imports RALNETEC.Utility.BusinessEntity
Imports System.Text


''' <summary>
''' Holds one site-information record for a proposal. Callers fill the properties and call Save or
''' Update, or call one of the Get methods to load a stored row into them. Each method builds its
''' own SQL text and passes it to clsDataAccessFunctions under the "TCDataSource" data source unless
''' a Get caller supplies another. Results come back through the properties and ProposalId, not
''' through the functions' return values, except for Save.
''' </summary>
Public Class B_SiteInformation

#Region "Private Variable"
    ''' <summary>
    ''' ProposalId is the key for every statement here: Update and DeleteByProposalID use it in
    ''' their Where clause, the Get methods set it from the loaded row or reset it to 0 when nothing
    ''' matches, and Save overwrites it with the value AddData returns.
    ''' </summary>
    Private miProposalId As Integer
    Private msField1 As String
    Private msField2 As String
    Private msField3 As String
    Private msField4 As String
    Private msField5 As String
    Private msField6 As String
    Private msField7 As String
    ''' <summary>
    ''' Declared as String, so PinCode goes through GetQuote and is written and compared like the
    ''' other text columns rather than as a number.
    ''' </summary>
    Private miPinCode As String
    Private msField8 As String
    Private msField9 As String
    Private msField10 As String
    Private msField11 As String
    Private msField12 As String
    Private msField13 As String
    Private msField14 As String
    Private msField15 As String
    Private msField16 As String
    Private msField17 As String
    Private msField18 As String
    Private msField19 As String
    Private msSiteaddress As String


#End Region

#Region "Properties"
    ''' <summary>
    ''' Shares miProposalId with Save and the two Get methods, so reading it right after any of them
    ''' tells the caller the outcome: -1 after a failed Save, 0 after a lookup that found no row.
    ''' </summary>
    Public Property ProposalId() As Integer
        Get
            Return miProposalId
        End Get
        Set(ByVal Value As Integer)
            miProposalId = Value
        End Set
    End Property
    Public Property Field1() As String
        Get
            Return msField1
        End Get
        Set(ByVal Value As String)
            msField1 = Value
        End Set
    End Property
    Public Property Field2() As String
        Get
            Return msField2
        End Get
        Set(ByVal Value As String)
            msField2 = Value
        End Set
    End Property
    Public Property Field3() As String
        Get
            Return msField3
        End Get
        Set(ByVal Value As String)
            msField3 = Value
        End Set
    End Property
    Public Property Field4() As String
        Get
            Return msField4
        End Get
        Set(ByVal Value As String)
            msField4 = Value
        End Set
    End Property

    Public Property Field5() As String
        Get
            Return msField5
        End Get
        Set(ByVal Value As String)
            msField5 = Value
        End Set
    End Property
    Public Property Field6() As String
        Get
            Return msField6
        End Get
        Set(ByVal Value As String)
            msField6 = Value
        End Set
    End Property
    Public Property Field7() As String
        Get
            Return msField7
        End Get
        Set(ByVal Value As String)
            msField7 = Value
        End Set
    End Property
    Public Property PinCode() As String
        Get
            Return miPinCode
        End Get
        Set(ByVal Value As String)
            miPinCode = Value
        End Set
    End Property
    Public Property Field8() As String
        Get
            Return msField8
        End Get
        Set(ByVal Value As String)
            msField8 = Value
        End Set
    End Property
    Public Property Field9() As String
        Get
            Return msField9
        End Get
        Set(ByVal Value As String)
            msField9 = Value
        End Set
    End Property
    Public Property Field10() As String
        Get
            Return msField10
        End Get
        Set(ByVal Value As String)
            msField10 = Value
        End Set
    End Property
    Public Property Field11() As String
        Get
            Return msField11
        End Get
        Set(ByVal Value As String)
            msField11 = Value
        End Set
    End Property
    Public Property Field12() As String
        Get
            Return msField12
        End Get
        Set(ByVal Value As String)
            msField12 = Value
        End Set
    End Property
    Public Property Field13() As String
        Get
            Return msField13
        End Get
        Set(ByVal Value As String)
            msField13 = Value
        End Set
    End Property
    Public Property Field14() As String
        Get
            Return msField14
        End Get
        Set(ByVal Value As String)
            msField14 = Value
        End Set
    End Property
    Public Property Field15() As String
        Get
            Return msField15
        End Get
        Set(ByVal Value As String)
            msField15 = Value
        End Set
    End Property
    Public Property Field16() As String
        Get
            Return msField16
        End Get
        Set(ByVal Value As String)
            msField16 = Value
        End Set
    End Property
    Public Property Field17() As String
        Get
            Return msField17
        End Get
        Set(ByVal Value As String)
            msField17 = Value
        End Set
    End Property
    Public Property Field18() As String
        Get
            Return msField18
        End Get
        Set(ByVal Value As String)
            msField18 = Value
        End Set
    End Property
    Public Property Field19() As String
        Get
            Return msField19
        End Get
        Set(ByVal Value As String)
            msField19 = Value
        End Set
    End Property

    Public Property Siteaddress() As String
        Get
            Return msSiteaddress
        End Get
        Set(ByVal Value As String)
            msSiteaddress = Value
        End Set
    End Property
#End Region

#Region "Public Function"
    '**************************************************************************************************************************'
    'Functions to work with the records in B_SiteInformation table
    '**************************************************************************************************************************'


    Public Function Save()

        ' lyTrans receives the value from BeginTrans and must be passed unchanged to CommitTrans
        ' or RollBackTrans, so it is declared outside the Try where the Catch can reach it.
        Dim lyTrans As Boolean
        Dim lymsSQL As StringBuilder = New StringBuilder
        ' The column list and the Values list must stay in the same order, with PinCode after
        ' Field7 in both; adding a column means adding it in both places. ProposalId is appended
        ' bare as a number and every text value goes through clsFunctions.GetQuote with False, so
        ' ProposalId 5 yields "Values (5," followed by the quoted texts.
        Try
            '*********************************************************************
            'Purpose : Inserts  SiteInformation record into B_SiteInformation Table
            'Input   : All properties of B_SiteInformation Class
            'Output  : Integer 
            '********************************************************************

            lymsSQL.Append(" Insert Into B_SiteInformation ") _
                   .Append(" (ProposalId,Field1,Field2,Field3,Field4,Field5,Field6,Field7,PinCode,Field8,Field9,Field10,Field11,Field12,Field13,Field14,Field15,Field16,Field17,Field18 ,Field19, Siteaddress) ") _
                   .Append(" Values (").Append(miProposalId & ",") _
                    .Append(clsFunctions.GetQuote(msField1, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField2, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField3, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField4, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField5, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField6, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField7, False) & ",") _
                    .Append(clsFunctions.GetQuote(miPinCode, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField8, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField9, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField10, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField11, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField12, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField13, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField14, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField15, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField16, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField17, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField18, False) & ",") _
                    .Append(clsFunctions.GetQuote(msField19, False) & ",") _
                    .Append(clsFunctions.GetQuote(Siteaddress, False) & ")")

            ' The insert runs between BeginTrans and CommitTrans on the same data source, so a
            ' failure in AddData lands in the Catch, where the same transaction is rolled back.
            lyTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The value AddData returns replaces miProposalId, so after a successful Save the
            ' object's ProposalId is whatever AddData reports rather than the value the caller
            ' set.
            miProposalId = clsDataAccessFunctions.AddData(lymsSQL.ToString(), "B_SiteInformation", "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lyTrans, "TCDataSource")

            ' On success the caller gets the same value now held in ProposalId; on any exception
            ' the Catch returns -1 instead, and no exception reaches the caller.
            Return miProposalId

        Catch ex As Exception
            ' Save logs under the name "SaveSiteInformation" and then rolls back before returning
            ' -1, so callers must test the return value to detect failure.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SiteInformation", "SaveSiteInformation", ex.Message)
            clsDataAccessFunctions.RollBackTrans(lyTrans, "TCDataSource")
            Return -1
        Finally
            lymsSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' The parameters miProposalId and msField3 hide the private fields of the same names, which is
    ''' why the not-found branch writes Me.miProposalId. psDataSource lets a caller read from a data
    ''' source other than the default used by every write method.
    ''' </summary>
    Public Function GetSiteInformationById(ByVal miProposalId As Integer, Optional ByVal msField3 As String = "", Optional ByVal psDataSource As String = "TCDataSource")
        Dim lymsSQL As New StringBuilder
        Dim lyDataset As DataSet
        Try
            '*********************************************************************
            'Purpose : Here we get the site Information. 
            'Input   : MIProposalId
            'Output  : Dataset
            '********************************************************************

            lymsSQL.Append(" Select ProposalId,Field1,Field2,Field3,Field4,Field5,Field6,Field7,PinCode, Field8, Field9,Field10,Field11,Field12,Field13,Field14,Field15,Field16,Field17,Field18,Field19, Siteaddress ") _
                   .Append(" From B_SiteInformation ") _
                   .Append(" Where ProposalId = ").Append(miProposalId)


            ' The Field3 filter is added only for a non-empty value. For example, (42, "X") gives
            ' "Where ProposalId = 42 And Field3=" followed by GetQuote("X", False), while (42)
            ' matches on ProposalId alone.
            If msField3 <> "" Then
                lymsSQL = lymsSQL.Append(" And Field3=").Append(clsFunctions.GetQuote(msField3, False))
            End If
            ' The second, third and fifth arguments to GetData are passed empty or Nothing; only
            ' the SQL text and the data source vary between callers here.
            lyDataset = clsDataAccessFunctions.GetData(lymsSQL.ToString(), "", Nothing, psDataSource, Nothing)
            ' When several rows match, only the first row is loaded into the properties.
            If lyDataset.Tables(0).Rows.Count <> 0 Then
                Ini_DevelopmentDetails(lyDataset.Tables(0).Rows(0))
            Else
                ' Only ProposalId is reset when no row matches; Field1 through Field19, PinCode
                ' and Siteaddress keep whatever they held before the call, so callers should test
                ' ProposalId = 0 before reading them.
                Me.miProposalId = 0

            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SiteInformation", "GetSiteInformationById", ex.Message)
            Throw
        Finally
            ' lyDataset is still Nothing if GetData threw, so the Dispose call is guarded.
            If lyDataset IsNot Nothing Then
                lyDataset.Dispose()
            End If
            lyDataset = Nothing
            lymsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies one row of B_SiteInformation into the properties by column name, so the order of the
    ''' assignments need not match the Select list. Each value from the row is Object and is
    ''' converted to the property's type on assignment. The row must contain every column named
    ''' here, which both Select statements in this class provide.
    ''' </summary>
    Friend Sub Ini_DevelopmentDetails(ByVal pyDataRow As DataRow)

        ProposalId = pyDataRow("ProposalId")
        Field1 = pyDataRow("Field1")
        Field2 = pyDataRow("Field2")
        Field3 = pyDataRow("Field3")
        Field4 = pyDataRow("Field4")
        Field5 = pyDataRow("Field5")
        Field6 = pyDataRow("Field6")
        Field7 = pyDataRow("Field7")
        Field8 = pyDataRow("Field8")
        Field9 = pyDataRow("Field9")
        Field10 = pyDataRow("Field10")
        Field11 = pyDataRow("Field11")
        Field12 = pyDataRow("Field12")
        Field13 = pyDataRow("Field13")
        Field14 = pyDataRow("Field14")
        Field15 = pyDataRow("Field15")
        PinCode = pyDataRow("PinCode")
        Field16 = pyDataRow("Field16")
        Field17 = pyDataRow("Field17")
        Field18 = pyDataRow("Field18")
        Field19 = pyDataRow("Field19")
        Siteaddress = pyDataRow("Siteaddress")


    End Sub

    '*********************************************************************
    'Purpose : Update a record into Site Information Table.
    'Input   : Properties of B_SiteInformation class
    'Output  : 
    '********************************************************************
    Public Function Update()
        Dim lymsSQL As New StringBuilder
        Try

            ' Writes every column except ProposalId from the current property values, so
            ' properties left unset are written as well. It is usually run after a Get method has
            ' loaded the row. The tab characters before some "=" signs are ordinary whitespace to
            ' SQL.
            lymsSQL.Append(" Update B_SiteInformation set  ") _
                .Append(" Field1 = ").Append(clsFunctions.GetQuote(Field1, False)) _
                .Append(",") _
              .Append(" Field2 = ").Append(clsFunctions.GetQuote(Field2, False)) _
              .Append(",") _
              .Append(" Field3 = ").Append(clsFunctions.GetQuote(Field3, False)) _
              .Append(",") _
                  .Append(" Field4 = ").Append(clsFunctions.GetQuote(Field4, False)) _
                  .Append(",") _
              .Append(" Field5 = ").Append(clsFunctions.GetQuote(Field5, False)) _
              .Append(",") _
                .Append(" Field6	= ").Append(clsFunctions.GetQuote(Field6, False)) _
                .Append(",") _
              .Append(" Field7	= ").Append(clsFunctions.GetQuote(Field7, False)) _
              .Append(",") _
                .Append(" Field8	= ").Append(clsFunctions.GetQuote(Field8, False)) _
                 .Append(",") _
                        .Append(" Field9	= ").Append(clsFunctions.GetQuote(Field9, False)) _
                        .Append(",") _
                        .Append(" Field10 = ").Append(clsFunctions.GetQuote(Field10, False)) _
                        .Append(",") _
                        .Append(" Field11 = ").Append(clsFunctions.GetQuote(Field11, False)) _
                        .Append(",") _
                        .Append(" Field12 = ").Append(clsFunctions.GetQuote(Field12, False)) _
                        .Append(",") _
                        .Append(" Field13 = ").Append(clsFunctions.GetQuote(Field13, False)) _
                        .Append(",") _
                        .Append(" Field14 = ").Append(clsFunctions.GetQuote(Field14, False)) _
                        .Append(",") _
                        .Append(" Field15 = ").Append(clsFunctions.GetQuote(Field15, False)) _
                        .Append(",") _
                        .Append(" Field16 = ").Append(clsFunctions.GetQuote(Field16, False)) _
                        .Append(",") _
                        .Append(" Field17 = ").Append(clsFunctions.GetQuote(Field17, False)) _
                        .Append(",") _
                        .Append(" Field18 = ").Append(clsFunctions.GetQuote(Field18, False)) _
                        .Append(",") _
                        .Append(" Field19 = ").Append(clsFunctions.GetQuote(Field19, False)) _
                        .Append(",") _
                        .Append(" Siteaddress = ").Append(clsFunctions.GetQuote(Siteaddress, False)) _
                        .Append(",") _
                        .Append(" PinCode= ").Append(clsFunctions.GetQuote(PinCode, False))

            ' Only rows whose ProposalId equals the current property are changed. If ProposalId is
            ' 0 after a failed lookup, the Where clause still uses 0.
            lymsSQL.Append(" Where ProposalId   = ").Append(ProposalId)


            ' UpdateData is called without BeginTrans or CommitTrans, unlike Save and
            ' DeleteByProposalID, and Update returns no value.
            clsDataAccessFunctions.UpdateData(lymsSQL.ToString, "TCDataSource", Nothing)

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SiteInformation", "Update", ex.Message)
            ' The error is logged and then passed on, so callers must handle Update failures
            ' themselves, unlike Save, which catches them and returns -1.
            Throw ex
        Finally
            lymsSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes every row with the given ProposalId and leaves the object's own properties
    ''' untouched.
    ''' </summary>
    Public Function DeleteByProposalID(ByVal miPoposalId As Integer)
        Dim lyTrans As Boolean
        Dim lymsSQL As String
        Try
            lyTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' lymsSQL is a plain String here, so the later ToString call returns the same text.
            lymsSQL = " Delete From B_SiteInformation where ProposalId = " & miPoposalId
            clsDataAccessFunctions.DeleteData(lymsSQL.ToString, "TCDataSource", Nothing)
            clsDataAccessFunctions.CommitTrans(lyTrans, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SiteInformation", "DeleteByProposalID", ex.Message)
            ' Rollback uses the same lyTrans and data source as BeginTrans. The exception is then
            ' rethrown, so a failed delete is both logged and reported to the caller.
            clsDataAccessFunctions.RollBackTrans(lyTrans, "TCDataSource")
            Throw
        Finally
            lymsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Looks rows up by Field10, with ProposalId as an optional second filter. The parameters hide
    ''' the private fields of the same names, so the not-found branch again writes Me.miProposalId.
    ''' </summary>
    Public Function GetSiteInformationByUId(ByVal msField10 As String, Optional ByVal miProposalId As Integer = 0)
        Dim lymsSQL As New StringBuilder
        Dim lyDataset As DataSet
        Try
            lymsSQL.Append(" Select ProposalId,Field1,Field2,Field3,Field4,Field5,Field6,Field7,PinCode, Field8, Field9,Field10,Field11,Field12,Field13,Field14,Field15,Field16,Field17,Field18,Field19, Siteaddress ") _
                   .Append(" From B_SiteInformation ") _
                   .Append(" Where Field10 = ").Append(clsFunctions.GetQuote(msField10, False))


            ' The ProposalId filter is added only for values above zero. ("A") matches on Field10
            ' alone, while ("A", 7) adds " And ProposalId=7"; a value of 0 or below is treated as
            ' no filter.
            If miProposalId > 0 Then
                lymsSQL = lymsSQL.Append(" And ProposalId=").Append(miProposalId)
            End If
            lyDataset = clsDataAccessFunctions.GetData(lymsSQL.ToString(), "", Nothing, "TCDataSource", Nothing)
            ' As in GetSiteInformationById, only the first matching row is loaded, so when several
            ' rows share a Field10 value and no ProposalId is given, the one loaded depends on the
            ' order in which the rows are returned.
            If lyDataset.Tables(0).Rows.Count <> 0 Then
                Ini_DevelopmentDetails(lyDataset.Tables(0).Rows(0))
            Else
                ' Only ProposalId is cleared on a miss; the other properties keep their earlier
                ' values.
                Me.miProposalId = 0

            End If

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_SiteInformation", "GetSiteInformationById", ex.Message)
            Throw
        Finally
            ' The guard covers the case where GetData threw before lyDataset was assigned.
            If lyDataset IsNot Nothing Then
                lyDataset.Dispose()
            End If
            lyDataset = Nothing
            lymsSQL = Nothing
        End Try
    End Function

#End Region

End Class
