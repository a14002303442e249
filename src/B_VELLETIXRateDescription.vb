' Maps one row of fee-calculation inputs to typed fields and moves it to and from the database as
' SQL text built from the current property values. Save inserts a row from the properties and
' keeps the key it gets back in Id; Update rewrites that row, matched on Id, PersonId and
' ProposalId together. GetDetailByPersonId and GetMaxDetails run a select and pass the first
' returned row to Ini_Process, which copies every selected column into the properties; when
' nothing matches, the properties keep what they already held. GetDetailByProposalId hands back
' the raw DataSet without loading the object. So a row must be saved or loaded before Update has
' an Id to match.
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
''' <summary>
''' Holds one row of B_VELLETIXRateDescription: the fee calculation inputs for a proposal. The
''' properties do no validation, so whatever is assigned is written by Save or Update unchanged.
''' </summary>
Public Class B_VELLETIXRateDescription

#Region " Class Level Variable(s)"

    ''' <summary>
    ''' Backing fields for the properties. Each holds exactly what was last assigned or loaded, and
    ''' until then it keeps its type's default: 0 for the numbers and the default Date value for the
    ''' two dates.
    ''' </summary>
    Private miId As Integer
    Private miProposalId As Integer
    Private miPersonId As Integer
    ''' <summary>
    ''' The Is... fields are Int16 rather than Boolean, so they are written into the SQL as plain
    ''' numbers and read back by numeric conversion. Nothing in this class limits them to particular
    ''' values.
    ''' </summary>
    Private miIsOCPanelty As Int16
    Private mdResi_Area As Double
    Private mdNonResi_Area As Double
    Private miIsConstructionStart As Int16
    Private mdConstructionArea As Double
    Private miConstructionFloor As Integer
    ''' <summary>
    ''' This field and the deposit factor are Integer while the rates are Double. A fractional value
    ''' that reaches them by implicit conversion is rounded by VB's rules, for example 2.5 becomes 2
    ''' and 3.5 becomes 4.
    ''' </summary>
    Private miRegulizationFeeFector As Integer
    Private miIsPaidBettermentCharges As Int16
    Private mdBettermentRate As Double
    Private miIsDepositBettermentCharges As Int16
    Private mdDepositRate As Double
    Private miDepositFactor As Integer
    Private mdPaidFSI As Double
    Private mdInterest As Double
    Private mdResiUnitAbove100 As Double
    Private mdResiUnitBelow100 As Double
    ''' <summary>
    ''' Both dates are only what the caller or a loaded row supplied. No method here stamps the
    ''' current time into them.
    ''' </summary>
    Private mdtCreatedOn As Date
    Private mdtModifiedOn As Date
#End Region

#Region " Constructor(s) "
#End Region

#Region " Public Property "
    ''' <summary>
    ''' Id is set in two places: by Save from the key AddData returns, and by Ini_Process from a
    ''' loaded row. Update depends on it to find its row, so it must hold a stored row's key before
    ''' Update is called.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Id = miId
        End Get
        Set(ByVal pnId As Integer)
            miId = pnId
        End Set
    End Property


    ''' <summary>
    ''' ProposalId filters all three selects and is part of Update's match. Because it is not in
    ''' Update's Set list, Update can never move a row to another proposal.
    ''' </summary>
    Public Property ProposalId() As Integer
        Get
            ProposalId = miProposalId
        End Get
        Set(ByVal pnProposalId As Integer)
            miProposalId = pnProposalId
        End Set
    End Property

    ''' <summary>
    ''' PersonId is written only by Save and used by Update only in its Where clause. Changing it
    ''' after a load makes Update match no row.
    ''' </summary>
    Public Property PersonId() As Integer
        Get
            PersonId = miPersonId
        End Get
        Set(ByVal pnPersonId As Integer)
            miPersonId = pnPersonId
        End Set
    End Property
    Public Property IsOCPanelty() As Int16
        Get
            IsOCPanelty = miIsOCPanelty
        End Get
        Set(ByVal pnIsOCPanelty As Int16)
            miIsOCPanelty = pnIsOCPanelty
        End Set
    End Property

    Public Property Resi_Area() As Double
        Get
            Resi_Area = mdResi_Area
        End Get
        Set(ByVal pdResi_Area As Double)
            mdResi_Area = pdResi_Area
        End Set
    End Property
    Public Property NonResi_Area() As Double
        Get
            NonResi_Area = mdNonResi_Area
        End Get
        Set(ByVal pdNonResi_Area As Double)
            mdNonResi_Area = pdNonResi_Area
        End Set
    End Property
    Public Property IsConstructionStart() As Int16
        Get
            IsConstructionStart = miIsConstructionStart
        End Get
        Set(ByVal pnIsConstructionStart As Int16)
            miIsConstructionStart = pnIsConstructionStart
        End Set
    End Property

    Public Property ConstructionArea() As Double
        Get
            ConstructionArea = mdConstructionArea
        End Get
        Set(ByVal pdConstructionArea As Double)
            mdConstructionArea = pdConstructionArea
        End Set
    End Property
    Public Property ConstructionFloor() As Integer
        Get
            ConstructionFloor = miConstructionFloor
        End Get
        Set(ByVal pnConstructionFloor As Integer)
            miConstructionFloor = pnConstructionFloor
        End Set
    End Property

    Public Property RegulizationFeeFector() As Integer
        Get
            RegulizationFeeFector = miRegulizationFeeFector
        End Get
        Set(ByVal pnRegulizationFeeFector As Integer)
            miRegulizationFeeFector = pnRegulizationFeeFector
        End Set
    End Property
    Public Property IsPaidBettermentCharges() As Int16
        Get
            IsPaidBettermentCharges = miIsPaidBettermentCharges
        End Get
        Set(ByVal pnIsPaidBettermentCharges As Int16)
            miIsPaidBettermentCharges = pnIsPaidBettermentCharges
        End Set
    End Property
    Public Property BettermentRate() As Double
        Get
            BettermentRate = mdBettermentRate
        End Get
        Set(ByVal pdBettermentRate As Double)
            mdBettermentRate = pdBettermentRate
        End Set
    End Property
    Public Property IsDepositBettermentCharges() As Int16
        Get
            IsDepositBettermentCharges = miIsDepositBettermentCharges
        End Get
        Set(ByVal pnIsDepositBettermentCharges As Int16)
            miIsDepositBettermentCharges = pnIsDepositBettermentCharges
        End Set
    End Property
    Public Property DepositRate() As Double
        Get
            DepositRate = mdDepositRate
        End Get
        Set(ByVal pdDepositRate As Double)
            mdDepositRate = pdDepositRate
        End Set
    End Property
    Public Property DepositFactor() As Integer
        Get
            DepositFactor = miDepositFactor
        End Get
        Set(ByVal pnDepositFactor As Integer)
            miDepositFactor = pnDepositFactor
        End Set
    End Property
    Public Property PaidFSI() As Double
        Get
            PaidFSI = mdPaidFSI
        End Get
        Set(ByVal pdDepositBettermentCharges As Double)
            mdPaidFSI = pdDepositBettermentCharges
        End Set
    End Property
    Public Property Interest() As Double
        Get
            Interest = mdInterest
        End Get
        Set(ByVal pdInterest As Double)
            mdInterest = pdInterest
        End Set
    End Property
    Public Property ResiUnitAbove100() As Double
        Get
            ResiUnitAbove100 = mdResiUnitAbove100
        End Get
        Set(ByVal pdResiUnitAbove100 As Double)
            mdResiUnitAbove100 = pdResiUnitAbove100
        End Set
    End Property
    Public Property ResiUnitBelow100() As Double
        Get
            ResiUnitBelow100 = mdResiUnitBelow100
        End Get
        Set(ByVal pdResiUnitBelow100 As Double)
            mdResiUnitBelow100 = pdResiUnitBelow100
        End Set
    End Property

    ''' <summary>
    ''' CreatedOn goes to the database only through Save. Update leaves the stored column unchanged,
    ''' so a value changed here after insert is not persisted.
    ''' </summary>
    Public Property CreatedOn() As DateTime
        Get
            CreatedOn = mdtCreatedOn
        End Get
        Set(ByVal pdtCreatedOn As DateTime)
            mdtCreatedOn = pdtCreatedOn
        End Set
    End Property

    ''' <summary>
    ''' ModifiedOn is written by both Save and Update exactly as it stands. To record the time of an
    ''' update, the caller must set it before calling Update.
    ''' </summary>
    Public Property ModifiedOn() As DateTime
        Get
            ModifiedOn = mdtModifiedOn
        End Get
        Set(ByVal pdtModifiedOn As DateTime)
            mdtModifiedOn = pdtModifiedOn
        End Set
    End Property

#End Region

#Region " Public Function(s) & Method(s) "

#Region " AddData "

    ''' <summary>
    ''' Inserts a new row from the current property values. Declared without a return type, it
    ''' reports its result only by updating Id.
    ''' </summary>
    Public Function Save()

        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Purpose   : This Function insert record in the table 
        '             B_VELLETIXRateDescription and stores the new Id.
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Error Handling  : Any error will be raised back. 
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =

        Const cstrTableName As String = "B_VELLETIXRateDescription"               ' Pass Table Name
        Const cstrFunctionName As String = "Save"          ' Function Name


        ' *******  Variable/Constant Initialization  ******* 
        Dim strSql As String

        ' The column list and the Values list run in the same order, one value per column, and Id
        ' is left out so the table supplies it. Example: ProposalId 40, PersonId 5 and IsOCPanelty
        ' 1 give text starting "Values (40,5,1,". Adding a column means adding it at the same
        ' position in both lists.
        Try
            'Create the insert commmand text.
            strSql = "Insert Into B_VELLETIXRateDescription " & _
                      "(ProposalId , PersonId , IsOCPanelty , Resi_Area , NonResi_Area , " & _
                      "IsConstructionStart , ConstructionArea , ConstructionFloor , RegulizationFeeFector , IsPaidBettermentCharges , " & _
                      "BettermentRate , IsDepositBettermentCharges ,DepositRate , " & _
                      "DepositFactor , PaidFSI , Interest, " & _
                      "ResiUnitAbove100, ResiUnitBelow100, CreatedOn, ModifiedOn )  " & _
                      "Values (" & _
                      ProposalId & "," & _
                      PersonId & "," & _
                      IsOCPanelty & "," & _
                      Resi_Area & "," & _
                      NonResi_Area & "," & _
                      IsConstructionStart & "," & _
                      ConstructionArea & "," & _
                      ConstructionFloor & "," & _
                      RegulizationFeeFector & "," & _
                      IsPaidBettermentCharges & "," & _
                      BettermentRate & "," & _
                      IsDepositBettermentCharges & "," & _
                      DepositRate & "," & _
                      DepositFactor & "," & _
                      PaidFSI & "," & _
                      Interest & "," & _
                      ResiUnitAbove100 & "," & _
                      ResiUnitBelow100 & "," & _
                      GetQuote(CreatedOn) & "," & _
                      GetQuote(ModifiedOn) & _
                      ")"

            'To Insert record in a table.
            Id = CLng(AddData(strSql.ToString, cstrTableName))


        Catch ex As Exception
            ' *** Write the Error Message & Remrk to the Trace File
            ErrorLog(Today, "RALNETEC.BPAMS", cstrTableName, cstrFunctionName, ex.Message)

            ' *** Raise the Error Message back to the Calling Program
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Try

    End Function

#End Region

#Region " Update Data "

    ''' <summary>
    ''' Rewrites every column of the stored row except Id, ProposalId, PersonId and CreatedOn. It
    ''' uses the values currently held in the properties, so any property not loaded or set is
    ''' written as its default.
    ''' </summary>
    Public Function Update()

        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Purpose   : This Function Updates record in the table 
        '            B_VELLETIXRateDescription .
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Error Handling  : Any error will be logged and thrown back. 
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =

        Const cstrTableName As String = "B_VELLETIXRateDescription"               ' Pass Table Name
        Const cstrFunctionName As String = "Update"          ' Function Name


        ' *******  Variable/Constant Initialization  ******* 
        Dim strSql As String

        ' Errors are logged under this function's name and then thrown on to the caller. The
        ' Finally block clears the SQL text whether the update succeeds or fails.
        Try

            'Create Update Command With Reference to object
            strSql = " Update B_VELLETIXRateDescription Set " & _
                     "IsOCPanelty= " & IsOCPanelty & _
                     ", Resi_Area=" & Resi_Area & _
                     ", NonResi_Area=" & NonResi_Area & _
                     ", IsConstructionStart =" & IsConstructionStart & _
                     ", ConstructionArea =" & ConstructionArea & _
                     ", ConstructionFloor =" & ConstructionFloor & _
                     ", RegulizationFeeFector =" & RegulizationFeeFector & _
                     ", IsPaidBettermentCharges  =" & IsPaidBettermentCharges & _
                     ", BettermentRate  =" & BettermentRate & _
                     ", IsDepositBettermentCharges  =" & IsDepositBettermentCharges & _
                     ", DepositRate  =" & DepositRate & _
                     ", DepositFactor  =" & DepositFactor & _
                     ", PaidFSI   =" & PaidFSI & _
                     ", ResiUnitAbove100   =" & ResiUnitAbove100 & _
                     ", ResiUnitBelow100   =" & ResiUnitBelow100 & _
                     ", ModifiedOn =" & GetQuote(ModifiedOn) & _
                     ", Interest=" & GetQuote(CStr(Interest))

            ' All three keys must match the stored row. Example: after loading Id 12, PersonId 5
            ' and ProposalId 40, the clause reads "Where Id=12 And PersonId =5 And ProposalId
            ' =40". If PersonId were changed to 6 first, the statement would match no row.
            strSql = strSql + " Where Id=" & miId & " And PersonId =" & PersonId & " And ProposalId =" & ProposalId

            'To Update record in a table.
            UpdateData(strSql.ToString)

        Catch ex As Exception
            ' *** Write the Error Message & Remrk to the Trace File
            ErrorLog(Today, "RALNETEC.BPAMS", cstrTableName, cstrFunctionName, ex.Message)

            ' *** Throw the Error Message back to the Calling Program
            Throw ex
        Finally
            strSql = Nothing
        End Try

    End Function

#End Region

#Region " Get Detail By Person Id "

    ''' <summary>
    ''' Loads one row for a person and proposal into the properties. Results arrive through the
    ''' properties, not through the return value.
    ''' </summary>
    Public Function GetDetailByPersonId(ByVal piPersonId As Integer, ByVal piProposalId As Integer)

        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Purpose   : This Function Loads values in the class variables.
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Parameters       : [IN]     : piPersonId    : Integer  : Person to be filtered
        '                    [IN]     : piProposalId  : Integer  : Proposal to be filtered
        '
        ' Error Handling  : Any error is written to the error log.
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =

        Const cstrFunctionName As String = "GetDetailByPersonId"   'Name of Current Procedure

        ' *******  Variable/Constant Initialization  ******* 
        Dim strSql As String
        Dim pdTable As DataTable

        Try

            'Fill The Dataset 
            strSql = "Select Id, ProposalId , PersonId , IsOCPanelty , Resi_Area , " & _
                    "NonResi_Area , IsConstructionStart , ConstructionArea ,  ConstructionFloor , RegulizationFeeFector , " & _
                    "IsPaidBettermentCharges , BettermentRate , IsDepositBettermentCharges, " & _
                    "DepositRate , DepositFactor , PaidFSI , Interest, ResiUnitAbove100, ResiUnitBelow100, CreatedOn, ModifiedOn " & _
                    "From B_VELLETIXRateDescription " & _
                    "Where PersonId=" & piPersonId & " And ProposalId=" & piProposalId


            ' Only the first table of the DataSet returned by GetData is read.
            pdTable = GetData(strSql).Tables(0)

            ' The query has no Order By, so when several rows match, which one comes first is left
            ' to the database. With no match, Ini_Process is skipped and the properties keep their
            ' previous values.
            If pdTable.Rows.Count > 0 Then
                'Call Ini_Process To initialise variable(s)
                Ini_Process(pdTable.Rows(0))
            End If

        Catch ex As Exception

            ' The error is logged but not thrown on. After a failure the caller sees the same
            ' unchanged properties as after an empty result.
            ErrorLog(Today, "RALNETEC.BPAMS", "B_VELLETIXRateDescription", cstrFunctionName, ex.Message)

        Finally
            strSql = Nothing
            pdTable = Nothing
        End Try

    End Function

#End Region
#Region " Get Detail By ProposalId "


    ''' <summary>
    ''' Returns every row for the proposal as a DataSet, in the same column layout that Ini_Process
    ''' reads. The object's own properties are left untouched.
    ''' </summary>
    Public Function GetDetailByProposalId(ByVal piProposalId As Integer) As DataSet

        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Purpose   : This Function returns the records of a proposal.
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Parameters       : [IN]     : piProposalId  : Integer  : Proposal to be filtered
        '
        ' Error Handling  : Any error is written to the error log.
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =

        Const cstrFunctionName As String = "GetDetailByProposalId"   'Name of Current Procedure

        ' *******  Variable/Constant Initialization  ******* 
        Dim strSql As String
        Dim pdTable As DataTable

        Try

            'Fill The Dataset 
            strSql = "Select Id, ProposalId , PersonId , IsOCPanelty , Resi_Area , " & _
                    "NonResi_Area , IsConstructionStart , ConstructionArea ,  ConstructionFloor , RegulizationFeeFector , " & _
                    "IsPaidBettermentCharges , BettermentRate , IsDepositBettermentCharges, " & _
                    "DepositRate , DepositFactor , PaidFSI , Interest, ResiUnitAbove100, ResiUnitBelow100, CreatedOn, ModifiedOn " & _
                    "From B_VELLETIXRateDescription " & _
                    "Where ProposalId=" & piProposalId

            ' The whole DataSet is returned, so a proposal with no rows gives an empty table
            ' rather than Nothing.
            GetDetailByProposalId = GetData(strSql)

        Catch ex As Exception

            ' The exception is logged and not thrown on, so the function returns Nothing after a
            ' failure. Callers must check for Nothing before using Tables(0).
            ErrorLog(Today, "RALNETEC.BPAMS", "B_VELLETIXRateDescription", cstrFunctionName, ex.Message)

        Finally
            strSql = Nothing
            pdTable = Nothing
        End Try

    End Function

#End Region
#Region " GetMaxDetails"

    ''' <summary>
    ''' Loads the row with the highest Id for a proposal. A higher Id stands for the latest insert
    ''' only as far as the table assigns Ids in increasing order.
    ''' </summary>
    Public Function GetMaxDetails(ByVal piProposalId As Integer)

        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Purpose   : This Function Loads the latest record of a proposal
        '             in the class variables.
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Parameters      : [IN]     : piProposalId  : Integer  : Proposal to be filtered
        '
        ' Error Handling  : Any error is written to the error log.
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =

        Const cstrFunctionName As String = "GetMaxDetails"   'Name of Current Procedure

        ' *******  Variable/Constant Initialization  ******* 
        Dim strSql As String
        Dim pdTable As DataTable

        Try

            'Fill The Dataset 
            strSql = "Select Id, ProposalId , PersonId , IsOCPanelty , Resi_Area , " & _
                    "NonResi_Area , IsConstructionStart , ConstructionArea ,  ConstructionFloor , RegulizationFeeFector , " & _
                    "IsPaidBettermentCharges , BettermentRate , IsDepositBettermentCharges, " & _
                    "DepositRate , DepositFactor , PaidFSI , Interest, ResiUnitAbove100, ResiUnitBelow100, CreatedOn, ModifiedOn " & _
                    "From B_VELLETIXRateDescription " & _
                    "Where ProposalId=" & piProposalId & _
                    " Order By Id DESC "


            ' Ordering by Id descending puts the highest Id first. Example: stored Ids 7, 12 and 9
            ' come back as 12, 9, 7, and the row with Id 12 is loaded.
            pdTable = GetData(strSql).Tables(0)

            ' With no rows for the proposal, the properties keep whatever they held before the
            ' call.
            If pdTable.Rows.Count > 0 Then
                'Call Ini_Process To initialise variable(s)
                Ini_Process(pdTable.Rows(0))
            End If

        Catch ex As Exception

            ' Errors are logged and then thrown back, so the caller does not use the
            ' properties as the latest record after a failure.
            ErrorLog(Today, "RALNETEC.BPAMS", "B_VELLETIXRateDescription", cstrFunctionName, ex.Message)
            ' A bare Throw passes on the original exception unchanged, with its stack trace.
            Throw

        Finally
            strSql = Nothing
            pdTable = Nothing
        End Try

    End Function

#End Region


#End Region

#Region " Private Function(s) & Method(s) "

#Region " Ini_Process "

    ''' <summary>
    ''' Copies one result row into the properties. It is shared by both loaders, so each column name
    ''' it reads must be in their select lists, which use the same 21 columns. A name missing from
    ''' the row makes the DataRow indexer throw.
    ''' </summary>
    Private Sub Ini_Process(ByVal pyDataRow As DataRow)

        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Purpose   : This Function Initializes Class level variables.
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
        ' Parameters       : [IN]     : pyDataRow  : DataRow  : Row holding the values
        ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =

        ' Pass The Values From Data Table Field to Class Properties

        Id = pyDataRow("Id")
        ' Each assignment converts the column's Object value implicitly to the property's type,
        ' which relies on Option Strict being off. A DBNull value throws an InvalidCastException
        ' at that line, and the properties assigned before it keep their new values.
        ProposalId = pyDataRow("ProposalId")
        PersonId = pyDataRow("PersonId")
        IsOCPanelty = pyDataRow("IsOCPanelty")
        Resi_Area = pyDataRow("Resi_Area")
        NonResi_Area = pyDataRow("NonResi_Area")
        IsConstructionStart = pyDataRow("IsConstructionStart")
        ConstructionArea = pyDataRow("ConstructionArea")
        ConstructionFloor = pyDataRow("ConstructionFloor")
        RegulizationFeeFector = pyDataRow("RegulizationFeeFector")
        IsPaidBettermentCharges = pyDataRow("IsPaidBettermentCharges")
        BettermentRate = pyDataRow("BettermentRate")
        IsDepositBettermentCharges = pyDataRow("IsDepositBettermentCharges")
        DepositRate = pyDataRow("DepositRate")
        DepositFactor = pyDataRow("DepositFactor")
        PaidFSI = pyDataRow("PaidFSI")
        ' Interest is converted to Double here, whatever the column's own type is, so a value that
        ' cannot be read as a number throws at this line.
        Interest = pyDataRow("Interest")
        ResiUnitAbove100 = pyDataRow("ResiUnitAbove100")
        ResiUnitBelow100 = pyDataRow("ResiUnitBelow100")
        ' The two date columns come back into Date fields. Because Update never sets CreatedOn, a
        ' reload shows the CreatedOn value that Save wrote.
        CreatedOn = pyDataRow("CreatedOn")
        ModifiedOn = pyDataRow("ModifiedOn")

    End Sub

#End Region

#End Region

End Class
