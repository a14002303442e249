' Reads and writes per-challan budget amounts kept in BPTMC_ChallanBudgetDetails and joins them
' with the budget head hierarchy in BPTMC_BudgetMaster, where ParentID links a child head to its
' parent. One instance carries a single detail row through CreateBudgetDetails and
' updateCALRERABudgetChallan. The query methods build SQL text from optional filters, run it
' against the TCDataSource connection and return DataSets, DataTables or lists of new instances.
' Filters use "ALL" or -1 to mean no filter, and ID lists, quoted lists and sort text pass through
' the shared ToIdList, ToQuotedList and CheckSortExpression helpers first. Most query methods log
' a failure with ErrorLog and return Nothing instead of rethrowing.
Imports System.Data
Imports System.Collections
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Exception


''' <summary>
''' Plays two roles. As a record, its fields mirror one detail row plus two text fields. As a
''' collection, it holds other instances in the private ArrayList behind Add, Item, Count, Clear and
''' the enumerator. The two roles share no state, so a container instance's own ChallanID and
''' amounts are unrelated to the items it holds.
''' </summary>
Public Class CALRERABudgetChallanDetails
    Implements System.Collections.IEnumerable

    ''' <summary>
    ''' ChallanID and BudgetID together identify the row in BPTMC_ChallanBudgetDetails, and
    ''' updateCALRERABudgetChallan matches on both.
    ''' </summary>
    Private mlChallanID As Long
    Private mlBudgetID As Long
    ''' <summary>
    ''' Amount, Area, PreviousAmt, AmountBySystem, Remarks and HelpLogic are the values written by
    ''' CreateBudgetDetails and updateCALRERABudgetChallan. Both read them straight from these
    ''' fields, so they must be set before either call.
    ''' </summary>
    Private mdAmount As Double
    Private mdArea As Double
    '-----------------------------------------
    Private msDescription As String
    ''' <summary>
    ''' Description and BudgetHead come from the budget master, not the detail table. Of the shown
    ''' methods only FillChallanBudget sets them, and neither the insert nor the update writes them.
    ''' </summary>
    Private msBudgetHead As String
    '-----------------------------------------
    Private mdPreviousAmt As Double
    Private msRemarks As String
    '-----------------------------------------
    Private mdAmountBySystem As Double
    Private msHelpLogic As String
    '-----------------------------------------
    Property ChallanID As Long
        Get
            Return mlChallanID
        End Get
        Set(ByVal value As Long)
            mlChallanID = value
        End Set
    End Property
    '-----------------------------------------
    Property BudgetID As Long
        Get
            Return mlBudgetID
        End Get
        Set(ByVal value As Long)
            mlBudgetID = value
        End Set
    End Property
    '-----------------------------------------
    Property Amount As Double
        Get
            Return mdAmount
        End Get
        Set(ByVal value As Double)
            mdAmount = value
        End Set
    End Property
    '-----------------------------------------
    Property Area As Double
        Get
            Return mdArea
        End Get
        Set(ByVal value As Double)
            mdArea = value
        End Set
    End Property
    '-----------------------------------------
    Property Description As String
        Get
            Return msDescription
        End Get
        Set(ByVal value As String)
            msDescription = value
        End Set
    End Property
    '-----------------------------------------
    Property BudgetHead As String
        Get
            Return msBudgetHead
        End Get
        Set(ByVal value As String)
            msBudgetHead = value
        End Set
    End Property
    '-----------------------------------------
    Property PreviousAmt As Double
        Get
            Return mdPreviousAmt
        End Get
        Set(ByVal value As Double)
            mdPreviousAmt = value
        End Set
    End Property
    '-----------------------------------------
    Property Remarks As String
        Get
            Return msRemarks
        End Get
        Set(ByVal value As String)
            msRemarks = value
        End Set
    End Property
    '-----------------------------------------
    Property AmountBySystem As Double
        Get
            Return mdAmountBySystem
        End Get
        Set(ByVal value As Double)
            mdAmountBySystem = value
        End Set
    End Property
    '-----------------------------------------
    Property HelpLogic As String
        Get
            Return msHelpLogic
        End Get
        Set(ByVal value As String)
            msHelpLogic = value
        End Set
    End Property
    '-----------------------------------------
    Private mAL As New ArrayList()

    ''' <summary>
    ''' Enumerates the held items in the order Add appended them. Calling Add or Clear while a For
    ''' Each is running makes the ArrayList enumerator throw.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mAL.GetEnumerator()
    End Function

    ''' <summary>
    ''' Any failure, including an index below zero or at or beyond Count, is caught and becomes
    ''' Nothing, so callers must test for Nothing rather than expect an exception. Example: with
    ''' three items, Item(3) returns Nothing.
    ''' </summary>
    Public Default ReadOnly Property Item(ByVal vntIndexKey As Integer) As CALRERABudgetChallanDetails
        Get
            Try
                Return CType(mAL(vntIndexKey), CALRERABudgetChallanDetails)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Appends without checking for duplicates or Nothing, so the same instance can be held more
    ''' than once and Item returns entries exactly as stored.
    ''' </summary>
    Public Sub Add(ByVal value As CALRERABudgetChallanDetails)
        mAL.Add(value)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mAL.Count
        End Get
    End Property

    Public Sub Clear()
        mAL.Clear()
    End Sub
#Region "CreateBudgetDetails"
    ''' <summary>
    ''' Function used for CreateBudgetDetails
    ''' </summary>
    Public Function CreateBudgetDetails()
        Dim sSql As String
        Try
            ' Builds one INSERT from the current field values. Numbers are concatenated as text,
            ' while Remarks and HelpLogic pass through GetQuote before entering the VALUES list.
            ' The column order here must stay in step with the value order on the next statement.
            sSql = " Insert Into BPTMC_ChallanBudgetDetails (ChallanID ,BudgetID,Amount, Area, " _
                        & "PreviousAmt, Remarks,AmountBySystem, HelpLogic "
            sSql = sSql & ")" & vbNewLine & "VALUES(" & mlChallanID & "," & mlBudgetID & "," & mdAmount _
                & "," & mdArea & "," & mdPreviousAmt _
                & "," & GetQuote(msRemarks, False) & "," & mdAmountBySystem & "," & GetQuote(msHelpLogic, False)

            sSql = sSql & ")" & vbNewLine
            AddData(sSql, "BPTMC_ChallanBudgetDetails", "TCDataSource", Nothing)
            ' Returns the ChallanID already held in the field, not a key produced by the database,
            ' so the caller gets back what it set. With no As clause the Function returns it as
            ' Object.
            Return mlChallanID
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABudgetChallanDetails", "CreateBudgetDetails", ex.Message)
            ' Unlike the query methods, a failed insert is logged and then rethrown, so the caller
            ' sees the exception.
            Throw ex
        Finally
        End Try
    End Function
#End Region

#Region "GetBudgetMaster"
    ''' <summary>
    ''' Used for Get Budget maser table Details
    ''' </summary>
    ''' <param name="psBudgetHead">Budget Head </param>
    ''' <param name="SortOrder">Sorting</param>
    ''' <param name="Orderby">Ascending and Descending</param>
    ''' <param name="plBudgetCode">BudgetCode for Code to Find the Budget Head</param>
    ''' <param name="psDescription">Budget master  Description</param>
    ''' <param name="plParentID">Parent ID to find the child</param>
    ''' <returns>Dataset containing Budget head Details</returns>
    Public Function GetBudgetMaster(Optional ByVal plID As String = "ALL", Optional ByVal psBudgetHead As String = "ALL", Optional ByVal plBudgetCode As Long = -1, _
                                    Optional ByVal psType As String = "ALL", Optional ByVal psDescription As String = "ALL", _
                                    Optional ByVal plParentID As Long = -1, _
                                    Optional ByVal SortOrder As String = " SortID ", Optional ByVal Orderby As SortOrder = SortOrder.Ascending) As DataSet
        Try
            Dim sSql As String = ""
            ' Only the exact uppercase "ALL" skips the ID filter. Any other text goes through
            ' ToIdList, which rebuilds it as plain comma-separated numbers or throws
            ' ArgumentException. That exception is caught below, so the method logs it and returns
            ' Nothing.
            If (plID <> "ALL") Then plID = ToIdList(plID)
            ' The sort text is checked before use because it is placed into ORDER BY as raw SQL,
            ' not as a quoted value. A rejected character throws and ends in the same
            ' log-and-Nothing path.
            If Len(Trim(SortOrder)) > 0 Then CheckSortExpression(SortOrder)
            ' ChildCount is a correlated subquery counting master rows whose ParentID is this
            ' row's ID, so a leaf head reports 0 without needing a join.
            sSql = "SELECT   ID, BudgetHead, BudgetCode, Type, Description, ParentID, IsCalculated, SortID , Rate, " _
                & " (SELECT COUNT(ID) FROM BPTMC_BudgetMaster WHERE ParentID = A.ID ) AS ChildCount "
            ' The fixed 1=1 lets each optional condition below start with AND, whichever of them
            ' are present.
            sSql = sSql & " FROM BPTMC_BudgetMaster A WHERE  1=1 "


            If (plID <> "ALL") Then
                sSql = sSql & " AND A.ID in (" & plID & ")"
            End If

            ' String filters are compared case-insensitively with "ALL" through UCase. Doubling
            ' each single quote keeps a value such as a'b inside the literal, as 'a''b'.
            If UCase(psBudgetHead) <> "ALL" Then
                sSql = sSql & " AND A.BudgetHead = '" & Replace(psBudgetHead, "'", "''") & "' "
            End If

            If plBudgetCode <> -1 Then
                sSql = sSql & " AND A.BudgetCode = " & plBudgetCode
            End If

            If UCase(psType) <> "ALL" Then
                ' A comma in psType switches from equality to an IN list whose text comes from
                ' GetComma. A single value stays a quoted equality.
                If InStr(1, psType, ",") > 0 Then
                    psType = GetComma(psType)
                    sSql = sSql & " AND A.Type in(" & psType & ")"
                Else
                    sSql = sSql & " AND A.Type =  '" & Replace(psType, "'", "''") & "'"
                End If
            End If

            If UCase(psDescription) <> "ALL" Then
                sSql = sSql & " AND A.Description = '" & Replace(psDescription, "'", "''") & "' "
            End If

            If plParentID <> -1 Then
                sSql = sSql & " AND A.ParentID = " & plParentID
            End If

            If Len(Trim(SortOrder)) > 0 Then
                ' The full System.Windows.Forms.SortOrder name is needed because the string
                ' parameter named SortOrder hides the enum type inside this method. Only Ascending
                ' yields ASC; Descending and None both fall to DESC. The direction attaches to the
                ' last column only, so "BudgetCode, SortID" sorts BudgetCode ascending and SortID
                ' in the chosen direction.
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    sSql = sSql & " order by " & SortOrder & " ASC "
                Else
                    sSql = sSql & " order by " & SortOrder & " DESC "
                End If
            Else    ' Default Sort order
                ' An all-blank sort string such as " " skips validation and falls back to ordering
                ' by ID in the requested direction.
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    sSql &= " order by ID ASC"
                Else
                    sSql &= " order by ID DESC"
                End If
            End If

            Return GetData(sSql, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ' Nothing is rethrown here. After logging, the Function ends without a Return, so
            ' callers receive Nothing and must check for it before reading Tables.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABudgetChallanDetails", "GetBudgetMaster", ex.Message)
        Finally
        End Try
    End Function

#End Region

#Region "getBudgetDetails"
    ''' <summary>
    ''' Used to Get the Particular Budget Details for the ChallanID
    ''' </summary>
    ''' <param name="plChallanid">ChallanId for which Budget Details to Be fetched</param>
    ''' <returns>Arraylist of Budget Details for the particular ChallanID</returns>
    Public Function getBudgetDetails(ByVal plChallanid As Long)
        ' Produces a fresh ArrayList of new instances, one per detail row of the challan, rather
        ' than filling this instance's own collection.
        Dim sSql As New System.Text.StringBuilder()
        Dim ayBudgetDetails As New ArrayList()
        Dim ayDetails As CALRERABudgetChallanDetails
        Dim dsdata As DataSet
        Dim liCnt As Integer
        Try
            sSql.Append(" Select ChallanID ,BudgetID,Amount, Area, AmountBySystem,PreviousAmt, Remarks, HelpLogic ")
            sSql.Append(" From BPTMC_ChallanBudgetDetails where 1 = 1 ")
            sSql.Append(" AND Challanid = ").Append(plChallanid)

            dsdata = GetData(sSql.ToString, "", Nothing, "TCDataSource", Nothing)
            ' Each row is copied through the two-argument Ini_BudgetDetails. A NULL in any copied
            ' column throws there, and the whole call ends in the Catch and returns Nothing rather
            ' than a partial list.
            If dsdata.Tables(0).Rows.Count <> 0 Then
                For liCnt = 0 To dsdata.Tables(0).Rows.Count - 1
                    ayDetails = New CALRERABudgetChallanDetails()
                    Ini_BudgetDetails(dsdata.Tables(0).Rows(liCnt), ayDetails)
                    ayBudgetDetails.Add(ayDetails)
                Next
            Else
                plChallanid = 0
            End If
            ' An empty list means the challan has no detail rows. Nothing means the query or a row
            ' copy failed and was logged.
            Return ayBudgetDetails
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABudgetChallanDetails", "getBudgetDetails", ex.Message)
        Finally
            ' The DataSet is disposed on every path. The returned instances already hold their own
            ' Long, Double and String values, so disposal does not affect them.
            If dsdata IsNot Nothing Then dsdata.Dispose()
            dsdata = Nothing
            sSql = Nothing
        End Try
    End Function
#End Region

#Region "Ini_BudgetDetails"
    ''' <summary>
    ''' Function used to Ini Budget Details
    ''' </summary>
    ''' <param name="pyDataRow">DataRow containing the Budget details </param>
    ''' <param name="ayULCNOC">CALRERABudgetChallanDetails containing the Budget details </param>
    Friend Sub Ini_BudgetDetails(ByVal pyDataRow As DataRow, _
        ByVal ayULCNOC As CALRERABudgetChallanDetails)
        ' Copies one detail row into the given instance column by column with CType. The row must
        ' contain all eight columns and none may be NULL, because CType of DBNull to Long, Double
        ' or String throws InvalidCastException. DataRow column lookup ignores case, so
        ' "ChallanId" finds the selected ChallanID column.
        With ayULCNOC
            .ChallanID = CType(pyDataRow("ChallanId"), Long)
            .BudgetID = CType(pyDataRow("BudgetID"), Long)
            .Amount = CType(pyDataRow("Amount"), Double)
            .Area = CType(pyDataRow("Area"), Double)
            .AmountBySystem = CType(pyDataRow("AmountBySystem"), Double)
            .HelpLogic = CType(pyDataRow("HelpLogic"), String)
            .PreviousAmt = CType(pyDataRow("PreviousAmt"), Double)
            .Remarks = CType(pyDataRow("Remarks"), String)

        End With
    End Sub
#End Region

#Region "update CALRERABudget Challan"
    ''' <summary>
    ''' Used to update the update CALRERABudget Challan
    ''' </summary>
    Public Function updateCALRERABudgetChallan()
        Dim sSql As String
        Try
            ' Rewrites every value column of the existing row from the current properties and
            ' fields. There is no partial update, so each value must be loaded or set first, or
            ' its default is written.
            sSql = "UPDATE BPTMC_ChallanBudgetDetails SET "

            sSql = sSql & " Amount =  " & Amount & _
                                           "," & vbNewLine & " Area =  " & Area & _
                                           "," & vbNewLine & " PreviousAmt =  " & PreviousAmt & _
                                           "," & vbNewLine & " Remarks = " & GetQuote(Remarks, False) & _
                                           "," & vbNewLine & " HelpLogic = " & GetQuote(msHelpLogic, False) & _
                                           "," & vbNewLine & " AmountBySystem = " & mdAmountBySystem
            ' The row is located by the BudgetID and ChallanID pair. If no row has that pair, the
            ' UPDATE changes nothing; creating the row is left to CreateBudgetDetails.
            sSql = sSql & " WHERE BudgetID = " & BudgetID & " AND ChallanID = " & ChallanID
            UpdateData(sSql, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABudgetChallanDetails", "updateCALRERABudgetChallan", ex.Message)
            Throw ex
        Finally
        End Try
    End Function
#End Region

#Region "GetChallanBudget"
    ''' <summary>
    ''' Used to Get Challan Budget Amounts entered for a challan
    ''' </summary>
    ''' <param name="plChallanID">Challan ID for which budget details to be fetched</param>
    ''' <param name="plBudgetID">Budhget ID to fetch particular budget amount</param>
    ''' <returns>Challan Budget details dataset</returns>
    Public Function GetChallanBudget(Optional ByVal plChallanID As Long = -1, Optional ByVal plBudgetID As Long = -1, _
                                     Optional ByVal SortOrder As String = "", Optional ByVal Orderby As SortOrder = SortOrder.Ascending, _
                                     Optional ByVal WithAllBudgetHead As Boolean = False, Optional ByVal plProposalId As Long = -1) As DataSet
        Try
            Dim sSql As String = ""
            If Len(Trim(SortOrder)) > 0 Then CheckSortExpression(SortOrder)

            ' Starts from every budget master row, left-joined to detail rows. Amount, Area and
            ' PreviousAmt come from correlated subqueries keyed on plChallanID rather than from
            ' the join, and ISNULL turns a head with no detail row for that challan into 0.
            sSql = " SELECT BM.ID,BudgetCode, Type, Description, ParentID, IsCalculated, SortID, " &
              "(SELECT COUNT(ID) FROM BPTMC_BudgetMaster WHERE ParentID = BM.ID ) AS ChildCount , " &
              "isnull((Select Amount from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = BM.ID AND BD.ChallanId =" & plChallanID & "),0) as Amount, " &
               " isnull((Select Area from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = BM.ID AND BD.ChallanId = " & plChallanID & "),0) as Area, " & _
                " isnull((Select PreviousAmt from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = BM.ID AND BD.ChallanId = " & plChallanID & "),0) as PreviousAmt, " & _
                " CASE BM.BudgetHead WHEN 'FI32A' THEN "

            ' The CASE opened above replaces the head text only when BM.BudgetHead is 'FI32A'. It
            ' looks up Record$BudgetHeads by the AreaCode of the proposal tied to the joined
            ' challan CBD.ChallanID; every other head keeps BM.BudgetHead. A positive plProposalId
            ' picks the comma-join form, any other value the explicit-join form, and both close
            ' the CASE as BudgetHead.
            If plProposalId > 0 Then
                sSql = sSql & " (SELECT RBH.BudgetHead FROM BPTMC_TemplateChallan TC, ELLANO_TemplateProposals PROP, " &
             " Record$BudgetHeads RBH WHERE TC.ProposalID = PROP.ProposalID " &
             " AND RBH.LocationID = Prop.AreaCode AND TC.challanid = CBD.ChallanID)  " &
             " ELSE BM.BudgetHead END AS BudgetHead "
            Else
                sSql = sSql & " (SELECT RBH.BudgetHead FROM BPTMC_TemplateChallan TC Left Outer Join ELLANO_TemplateProposals PROP " &
                    " On TC.ProposalID = PROP.ProposalID Inner Join Record$BudgetHeads RBH On " &
            " RBH.LocationID = Prop.AreaCode Where TC.challanid = CBD.ChallanID)  " &
            " ELSE BM.BudgetHead END AS BudgetHead "
            End If

            ' The lookup subquery above refers to CBD, the alias defined in this join, which makes
            ' it a correlated subquery per joined row.
            sSql = sSql & " FROM BPTMC_BudgetMaster BM  " &
            " LEFT OUTER JOIN BPTMC_CHALLANBUDGETDETAILS CBD ON BM.ID = CBD.BudgetID "
            ' With WithAllBudgetHead the challan test goes into the join condition, so heads
            ' without a row for this challan survive with NULL detail columns. Without it, rows of
            ' every challan join first and the WHERE below narrows them.
            If plChallanID <> -1 AndAlso WithAllBudgetHead Then sSql = sSql & " AND CBD.ChallanID = " & plChallanID
            sSql = sSql & " WHERE 1=1 " & _
            " "

            If plChallanID <> -1 Then
                'Fetching all the BudgetHead irrespective of any Challan.
                If WithAllBudgetHead Then
                    ' The join already limits detail rows to this challan, so this keeps the
                    ' challan's own rows plus every master head with no entry for this challan.
                    sSql = sSql & " AND (CBD.ChallanID = " & plChallanID & " OR (ISNULL(CBD.ChallanID, - 1) = - 1)) "
                Else
                    ' Filtering CBD in WHERE drops master rows whose joined detail is NULL or
                    ' belongs to another challan. Example: take heads 1, 2 and 3, with challan 5
                    ' rows on 1 and 3 and a challan 9 row on 2. This branch returns two rows;
                    ' WithAllBudgetHead returns three.
                    sSql = sSql & " AND CBD.ChallanID = " & plChallanID
                End If
            End If

            ' BudgetID is the detail column, so this only matches heads with a joined detail row.
            ' Combined with WithAllBudgetHead, it also removes the NULL rows for unused heads.
            If plBudgetID <> -1 Then
                sSql = sSql & " AND BudgetID= " & plBudgetID
            End If

            If Len(Trim(SortOrder)) > 0 Then
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    sSql = sSql & " order by " & SortOrder & " ASC "
                Else
                    sSql = sSql & " order by " & SortOrder & " DESC "
                End If
            Else    ' Default Sort order
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    ' The default order uses the detail column BudgetID, which is NULL for heads
                    ' without a detail row. SQL Server puts those NULLs first when ascending and
                    ' last when descending.
                    sSql = sSql & " order by BudgetID ASC"
                Else
                    sSql = sSql & " order by BudgetID  DESC"
                End If
            End If
            Return GetData(sSql, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "LORRETORBudgetChallanDetails", "GetBudgetMaster", ex.Message)
        Finally
        End Try


    End Function
#End Region

#Region "GetBudgetMasterChallan"
    ''' <summary>
    ''' Used for Get Budget maser table Details With Challan ID
    ''' </summary>
    ''' <param name="psBudgetHead">Budget Head </param>
    ''' <param name="SortOrder">Sorting</param>
    ''' <param name="Orderby">Ascending and Descending</param>
    ''' <param name="plBudgetCode">BudgetCode for Code to Find the Budget Head</param>
    ''' <param name="psDescription">Budget master  Description</param>
    ''' <param name="plParentID">Parent ID to find the child</param>
    ''' <returns>Dataset containing Budget head Details</returns>
    Public Function GetBudgetMasterChallan(Optional ByVal plID As String = "ALL", Optional ByVal psBudgetHead As String = "ALL", Optional ByVal plBudgetCode As Long = -1, _
                                    Optional ByVal psType As String = "ALL", Optional ByVal psDescription As String = "ALL", _
                                    Optional ByVal plParentID As Long = -1, _
                                    Optional ByVal SortOrder As String = " SortID ", Optional ByVal plChallanID As Long = -1, _
                                    Optional ByVal Orderby As SortOrder = SortOrder.Ascending, Optional ByVal BlnAmtOrPrevAmt As Boolean = False, Optional ByVal BlnAmtOrPrevAmtOrAmtBySys As Boolean = False, Optional ByVal BlnChallanAmoutWithzero As Boolean = False) As DataSet
        Try
            Dim sSql As String = ""
            If (plID <> "ALL") Then plID = ToIdList(plID)
            If Len(Trim(SortOrder)) > 0 Then CheckSortExpression(SortOrder)

            ' Runs the same master query as GetBudgetMaster plus this challan's detail values,
            ' each fetched by its own correlated subquery on plChallanID. Amount, Area and
            ' PreviousAmt default to 0, and Remarks and HelpLogic to a single space, when the head
            ' has no detail row.
            sSql = "  SELECT   ID, BudgetHead, BudgetCode, Type, Description, ParentID, IsCalculated, SortID , " &
                    " (SELECT COUNT(ID) FROM BPTMC_BudgetMaster WHERE ParentID = A.ID ) AS ChildCount , " &
                    "isnull((Select Amount from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0) as Amount, " &
                    " isnull((Select Area from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as Area, " & _
                    " isnull((Select PreviousAmt from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as PreviousAmt, " & _
                    " isnull((Select Remarks from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),' ') as Remarks, " & _
                    " isnull((Select HelpLogic from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),' ') as HelpLogic, " & _
                    " isnull((Select AmountBySystem from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),' ') as AmountBySystem "

            sSql = sSql & " FROM BPTMC_BudgetMaster A WHERE  1=1 "
            ' The bare "and" appended here requires each branch below to emit exactly one
            ' condition. The OR forms are wrapped in parentheses so the later AND filters apply to
            ' the whole group.
            sSql = sSql & " and "
            ' BlnChallanAmoutWithzero chooses between >= 0 and > 0. ISNULL turns a missing detail
            ' row into 0, so >= 0 keeps every head with non-negative values, including heads the
            ' challan never touched. > 0 keeps only heads with a positive value. Example: a head
            ' with no row gives 0, which >= 0 keeps and > 0 drops.
            If BlnChallanAmoutWithzero Then 'HOF /ULC
                ' BlnAmtOrPrevAmtOrAmtBySys is tested before BlnAmtOrPrevAmt, so when both are
                ' True the three-column test wins. With both False, only Amount is checked.
                If BlnAmtOrPrevAmtOrAmtBySys Then 'CALRERA
                    sSql = sSql & " (isnull((Select Amount from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0)>=0 "
                    sSql = sSql & " OR isnull((Select PreviousAmt from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0)>=0 "
                    sSql = sSql & " OR isnull((Select AmountBySystem from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0)>=0) "
                ElseIf BlnAmtOrPrevAmt Then
                    sSql = sSql & " (isnull((Select Amount from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0)>=0 "
                    sSql = sSql & " OR isnull((Select PreviousAmt from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0)>=0) "
                Else
                    sSql = sSql & " isnull((Select Amount from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0)>=0 "
                End If
            Else
                If BlnAmtOrPrevAmtOrAmtBySys Then 'CALRERA
                    sSql = sSql & " (isnull((Select Amount from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0)>0 "
                    sSql = sSql & " OR isnull((Select PreviousAmt from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0)>0 "
                    sSql = sSql & " OR isnull((Select AmountBySystem from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0)>0) "
                ElseIf BlnAmtOrPrevAmt Then
                    sSql = sSql & " (isnull((Select Amount from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0)>0 "
                    sSql = sSql & " OR isnull((Select PreviousAmt from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0)>0) "
                Else
                    sSql = sSql & " isnull((Select Amount from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0)>0 "
                End If
            End If

            ' The remaining filters match GetBudgetMaster and narrow the amount-filtered set
            ' further.
            If (plID <> "ALL") Then
                sSql = sSql & " AND A.ID in (" & plID & ")"
            End If

            If UCase(psBudgetHead) <> "ALL" Then
                sSql = sSql & " AND A.BudgetHead = '" & Replace(psBudgetHead, "'", "''") & "' "
            End If

            If plBudgetCode <> -1 Then
                sSql = sSql & " AND A.BudgetCode = " & plBudgetCode
            End If

            If UCase(psType) <> "ALL" Then
                If InStr(1, psType, ",") > 0 Then
                    psType = GetComma(psType)
                    sSql = sSql & " AND A.Type in(" & psType & ")"
                Else
                    sSql = sSql & " AND A.Type =  '" & Replace(psType, "'", "''") & "'"
                End If
            End If

            If UCase(psDescription) <> "ALL" Then
                sSql = sSql & " AND A.Description = '" & Replace(psDescription, "'", "''") & "' "
            End If

            If plParentID <> -1 Then
                sSql = sSql & " AND A.ParentID = " & plParentID
            End If

            If Len(Trim(SortOrder)) > 0 Then
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    sSql = sSql & " order by " & SortOrder & " ASC "
                Else
                    sSql = sSql & " order by " & SortOrder & " DESC "
                End If
            Else    ' Default Sort order
                If Orderby = System.Windows.Forms.SortOrder.Ascending Then
                    sSql &= " order by ID ASC"
                Else
                    sSql &= " order by ID DESC"
                End If
            End If

            Return GetData(sSql, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABudgetChallanDetails", "GetBudgetMaster", ex.Message)
        Finally
        End Try
    End Function

#End Region

#Region "GetBudgetIDManagedByHO"
    ''' <summary>
    ''' Returns the amount enetred by HO to MMC for claiming by MMC to CALRERA.
    ''' </summary>
    Public Function GetBudgetAmountOnly(ByVal plChallanID As Long) As DataTable

        Dim sSql As String
        Dim liCNT As Integer
        ' dtBudgetMasterDetails starts as an empty table so the Finally block has an object to
        ' dispose, even when GetData or its Tables(0) access throws before the assignment.
        Dim dtBudgetMasterDetails As New DataTable
        Dim drBudgetMaster As DataRow
        Dim ayCALRERABudgetChallanDetails As CALRERABudgetChallanDetails
        Dim dcID As DataColumn
        Dim dcBudgetHead As DataColumn
        Dim dcBudgetCode As DataColumn
        Dim dcType As DataColumn
        Dim dcDescription As DataColumn
        Dim dcParentID As DataColumn
        Dim dcIsCalculated As DataColumn
        Dim dcSortID As DataColumn
        Dim dcChildCount As DataColumn
        Dim dcAmount As DataColumn
        Dim dcArea As DataColumn
        Dim dtBudgetMasterDetail As New DataTable
        ' The result table is built with fixed column types. Each copied value is converted to its
        ' column's type on assignment, for example ChildCount and SortID into Int16.
        dcID = New DataColumn("ID", GetType(System.Int32))
        dcBudgetHead = New DataColumn("BudgetHead", GetType(System.String))
        dcBudgetCode = New DataColumn("BudgetCode", GetType(System.Int32))
        dcType = New DataColumn("Type", GetType(System.String))
        dcDescription = New DataColumn("Description", GetType(System.String))
        dcParentID = New DataColumn("ParentID", GetType(System.Int32))
        dcIsCalculated = New DataColumn("IsCalculated", GetType(System.Int16))
        dcSortID = New DataColumn("SortID", GetType(System.Int16))
        dcChildCount = New DataColumn("ChildCount", GetType(System.Int16))
        dcAmount = New DataColumn("Amount", GetType(System.Double))
        dcArea = New DataColumn("Area", GetType(System.Double))

        dtBudgetMasterDetail.Columns.Add(dcID)
        dtBudgetMasterDetail.Columns.Add(dcBudgetHead)
        dtBudgetMasterDetail.Columns.Add(dcBudgetCode)
        dtBudgetMasterDetail.Columns.Add(dcType)
        dtBudgetMasterDetail.Columns.Add(dcDescription)
        dtBudgetMasterDetail.Columns.Add(dcParentID)
        dtBudgetMasterDetail.Columns.Add(dcIsCalculated)
        dtBudgetMasterDetail.Columns.Add(dcSortID)
        dtBudgetMasterDetail.Columns.Add(dcChildCount)
        dtBudgetMasterDetail.Columns.Add(dcAmount)
        dtBudgetMasterDetail.Columns.Add(dcArea)

        Try

            ' Reads every master head, whatever the challan, with this challan's Amount and Area
            ' set to 0 where the head has no detail row. Ordering by SortID carries through to the
            ' kept rows.
            sSql = "  SELECT   ID, BudgetHead, BudgetCode, Type, Description, ParentID, IsCalculated, SortID , " & _
                   " (SELECT COUNT(ID) FROM BPTMC_BudgetMaster WHERE ParentID = A.ID ) AS ChildCount , " & _
                   "isnull((Select Amount from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0) as Amount, " & _
                   "   isnull((Select Area from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId = " & plChallanID & "),0) as Area"

            sSql = sSql & " FROM BPTMC_BudgetMaster A WHERE  1=1"
            sSql = sSql & " order by  SortID  ASC "
            dtBudgetMasterDetails = GetData(sSql, "", Nothing, "TCDataSource", Nothing).Tables(0)
            If dtBudgetMasterDetails.Rows.Count <> 0 Then

                For liCNT = 0 To dtBudgetMasterDetails.Rows.Count - 1
                    ' Keeps a top-level head (ParentID 0) when it has children or a positive
                    ' amount, and a child head only when its amount is positive. Example: a parent
                    ' with two children and amount 0 is kept, a child with amount 0 is dropped,
                    ' and a childless top-level head with amount 150 is kept. VB's And and Or
                    ' evaluate both sides, comparing the Object values late-bound.
                    If (dtBudgetMasterDetails.Rows(liCNT).Item("ParentID") = 0 And (dtBudgetMasterDetails.Rows(liCNT).Item("ChildCount") > 0 Or dtBudgetMasterDetails.Rows(liCNT).Item("Amount") > 0)) Or (dtBudgetMasterDetails.Rows(liCNT).Item("Amount") > 0 And dtBudgetMasterDetails.Rows(liCNT).Item("ParentID") <> 0) Then

                        drBudgetMaster = dtBudgetMasterDetail.NewRow()

                        drBudgetMaster("ID") = dtBudgetMasterDetails.Rows(liCNT).Item("ID")
                        drBudgetMaster("BudgetHead") = dtBudgetMasterDetails.Rows(liCNT).Item("BudgetHead")
                        drBudgetMaster("BudgetCode") = dtBudgetMasterDetails.Rows(liCNT).Item("BudgetCode")
                        drBudgetMaster("Type") = dtBudgetMasterDetails.Rows(liCNT).Item("Type")
                        drBudgetMaster("Description") = dtBudgetMasterDetails.Rows(liCNT).Item("Description")
                        drBudgetMaster("ParentID") = dtBudgetMasterDetails.Rows(liCNT).Item("ParentID")
                        drBudgetMaster("IsCalculated") = dtBudgetMasterDetails.Rows(liCNT).Item("IsCalculated")
                        drBudgetMaster("SortID") = dtBudgetMasterDetails.Rows(liCNT).Item("SortID")
                        drBudgetMaster("ChildCount") = dtBudgetMasterDetails.Rows(liCNT).Item("ChildCount")
                        drBudgetMaster("Amount") = dtBudgetMasterDetails.Rows(liCNT).Item("Amount")
                        drBudgetMaster("Area") = dtBudgetMasterDetails.Rows(liCNT).Item("Area")

                        dtBudgetMasterDetail.Rows.Add(drBudgetMaster)
                    End If

                Next liCNT

            End If

            ' An empty table means nothing qualified. Nothing means the query failed and was
            ' logged.
            Return dtBudgetMasterDetail

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABudgetChallanDetails", "GetBudgetAmountOnly", ex.Message)
        Finally
            ' The source table is disposed on every path. Its values were already copied into rows
            ' of the returned table, so that table is unaffected.
            dtBudgetMasterDetails.Dispose()
            dtBudgetMasterDetails = Nothing
            ayCALRERABudgetChallanDetails = Nothing
            sSql = Nothing
        End Try

    End Function
#End Region

#Region "FillChallanBudget"
    ''' <summary>
    ''' Used to Fill ChallanBudget
    ''' </summary>
    Private Function FillChallanBudget(ByVal ayDatarow As DataRow)
        ' Fills this instance's display fields from a row with Description, BudgetHead, Area and
        ' Amount columns; ChallanID and BudgetID are untouched. The assignments convert
        ' late-bound, so a NULL in any of the four columns fails the conversion. A
        ' GetChallanBudget row already has missing Area and Amount turned into 0.
        Description = ayDatarow.Item("Description")
        BudgetHead = ayDatarow.Item("BudgetHead")
        Area = ayDatarow.Item("Area")
        Amount = ayDatarow.Item("Amount")
    End Function
#End Region

#Region "GetAccountWiseBudgetMasterChallan"
    ''' <summary>
    ''' Used for Get Budget maser table Details With Challan ID
    ''' </summary>
    ''' <param name="psBudgetHead">Budget Head </param>
    ''' <returns>Dataset containing Budget head Details</returns>
    Public Function GetAccountWiseBudgetMasterChallan(ByVal psBudgetHead As String, ByVal plChallanID As Long) As DataSet
        Dim dsData As DataSet
        Dim sSql As String
        Try

            ' psBudgetHead may hold several heads separated by commas; ToQuotedList turns A, 'B'
            ' into 'A','B' for the IN list. Rows are ordered by head, then SortID, and Amount is 0
            ' for heads without a detail row for the challan.
            sSql = "SELECT ID, BudgetHead, BudgetCode, Description, Type, SortID ,ParentID ,isnull((Select Amount from BPTMC_ChallanBudgetDetails BD Where BD.BudgetID = A.ID AND BD.ChallanId =" & plChallanID & "),0) as Amount FROM BPTMC_BudgetMaster A WHERE  1=1 AND   A.BudgetHead in (" & ToQuotedList(psBudgetHead) & ") Order by BudgetHead,sortID"


            dsData = GetData(sSql, "", Nothing, "TCDataSource", Nothing)

            Return dsData
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABudgetChallanDetails", "GetAccountWiseBudgetMasterChallan", ex.Message)
        End Try

    End Function
#End Region

#Region "GetBudgetAmount"
    ''' <summary>
    ''' Used for Get Budget maser table Details With Challan ID
    ''' </summary>
    Public Function GetBudgetAmount(ByVal plChallanID As Long, ByVal piBudgetID As Short)
        Dim sSql As String
        Dim dsBudgetMasterDetails As New DataSet
        ' Loads into this instance the first detail row that matches the challan and budget, with
        ' -1 meaning no filter on that column. There is no ORDER BY, so when several rows match,
        ' which one comes first is up to the database.
        sSql = "SELECT * From BPTMC_ChallanBudgetDetails where 1 = 1 "

        If (plChallanID <> -1) Then
            sSql = sSql & " AND ChallanID = " & plChallanID
        End If

        If (piBudgetID <> -1) Then
            sSql = sSql & " AND BudgetID  = " & piBudgetID
        End If
        ' There is no Try here, so query and conversion failures reach the caller directly. When
        ' nothing matches, the instance keeps whatever values it already had.
        dsBudgetMasterDetails = GetData(sSql, "", Nothing, "TCDataSource", Nothing)
        If dsBudgetMasterDetails.Tables(0).Rows.Count > 0 Then
            Ini_BudgetDetails(dsBudgetMasterDetails.Tables(0).Rows(0))

        End If

    End Function
    Friend Sub Ini_BudgetDetails(ByVal pyDataRow As DataRow)
        ' Fills this instance rather than a passed one. It sets the same columns as the
        ' two-argument overload except AmountBySystem, which keeps its prior value, and it shares
        ' the rule that no copied column may be NULL.
        ChallanID = CType(pyDataRow("ChallanID"), Long)
        BudgetID = CType(pyDataRow("BudgetID"), Long)
        Amount = CType(pyDataRow("Amount"), Double)
        Area = CType(pyDataRow("Area"), Double)
        PreviousAmt = CType(pyDataRow("PreviousAmt"), Double)
        Remarks = CType(pyDataRow("Remarks"), String)
        HelpLogic = CType(pyDataRow("HelpLogic"), String)
    End Sub


#End Region

#Region "GetTotalAmountBudgetWise"
    'This function is created for dispaly THF Including and exclude claimed
    Public Function GetTotalAmountBudgetWise(ByVal plProposalID As Long, ByVal piBudgetID As Short)
        Dim sSql As String
        Dim dsBudgetMasterDetails As New DataSet
        ' Sums Amount for one head across every challan belonging to the proposal. The BudgetID
        ' filter plus GROUP BY gives at most one row, and no row when no challan of the proposal
        ' has that head.
        sSql = "select Sum(Amount) Amount,BudgetID from BPTMC_ChallanBudgetDetails  " &
                "where ChallanID in " &
                "(Select challanID from BPTMC_TemplateChallan " &
                "where ProposalID = " & plProposalID & " )  " &
                "AND BudgetID  = " & piBudgetID & " group by BudgetID "

        dsBudgetMasterDetails = GetData(sSql, "", Nothing, "TCDataSource", Nothing)
        ' Only BudgetID and Amount are overwritten from the total; the other fields keep their
        ' values. With no row, nothing changes.
        If dsBudgetMasterDetails.Tables(0).Rows.Count > 0 Then
            Ini_BudgetAmount(dsBudgetMasterDetails.Tables(0).Rows(0))

        End If

    End Function
    Friend Sub Ini_BudgetAmount(ByVal pyDataRow As DataRow)
        BudgetID = CType(pyDataRow("BudgetID"), Long)
        Amount = CType(pyDataRow("Amount"), Double)
    End Sub


#End Region

#Region "Get All BudgetHead With ChallanID"
    ''' <summary>
    ''' Used To GetAllBudgetHeadwithChallanID
    ''' </summary>
    ''' <param name="plChallanID">challanid</param>
    Public Function GetAllBudgetHeadwithChallanID(ByVal plChallanID As Long) As DataSet
        Try
            Dim sSql As String
            ' Uses an inner join, so only heads with a detail row for this challan appear. The
            ' master BudgetHead is returned under the alias BudgetCode and Description as
            ' TranDesc, and a NULL detail Amount becomes 0.
            sSql = " SELECT  isnull(Description, ' ') as TranDesc,isnull(BudgetHead,0) as BudgetCode,isnull(Amount,0) as Amount, ID as BudgetID " &
           " FROM BPTMC_ChallanBudgetDetails BCB " &
           " INNER Join BPTMC_BudgetMaster BBM on BCB.BudgetID = BBM.ID  WHERE  1=1 " &
           "AND ChallanID = " & plChallanID &
           " Order by ID,sortID"

            Return GetData(sSql, "", Nothing, "TCDataSource", Nothing)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABudgetChallanDetails", "GetAllBudgetHeadwithChallanID", ex.Message)
        End Try

    End Function

#End Region
    'This Function is used to Get the Total amount With Proposal Wise.and Challan Wise

    Public Function GetBudgetAmountByProposalID(ByVal plProposalId As Long, Optional ByVal miPaymentDue As CALRERAChallan.ChallanStatusEnum = CALRERAChallan.ChallanStatusEnum.AllChallans) As DataSet
        Try
            Dim sSql As String
            ' Totals Amount per BudgetID over all challans of the proposal, giving one row per
            ' head, ordered by BudgetID.
            sSql = " Select BudgetID, SUM(Amount) as Amount From BPTMC_ChallanBudgetDetails CB  " &
                " Inner Join BPTMC_TemplateChallan TC On TC.ChallanId=CB.ChallanID " &
                " Where TC.ProposalID= " & plProposalId
            ' AllChallans means no status filter. Any other enum value is compared, as its
            ' integer, with ChallanStatus.
            If miPaymentDue <> CALRERAChallan.ChallanStatusEnum.AllChallans Then sSql = sSql & " AND ChallanStatus =  " & CInt(miPaymentDue)
            sSql = sSql & " Group By BudgetID Order By BudgetID "


            Return GetData(sSql, "", Nothing, "TCDataSource", Nothing)
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "CALRERABudgetChallanDetails", "GetBudgetAmountByProposalID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated ID list as plain numbers, so " 3, 07 ,12" becomes "3,7,12". Any
    ''' part that is not a whole number throws ArgumentException naming plID; this includes an empty
    ''' part from "3,," and an empty input.
    ''' </summary>
    Private Shared Function ToIdList(ByVal psIDs As String) As String
        Dim sbList As New System.Text.StringBuilder()
        For Each sPart As String In psIDs.Split(","c)
            Dim lValue As Long
            If Not Long.TryParse(Trim(sPart), lValue) Then Throw New System.ArgumentException("Invalid ID list.", "plID")
            If sbList.Length > 0 Then sbList.Append(",")
            sbList.Append(lValue.ToString())
        Next
        Return sbList.ToString()
    End Function

    ''' <summary>
    ''' Turns a comma-separated list into single-quoted SQL literals. Each trimmed part loses one
    ''' surrounding pair of quotes and has doubled quotes undone, then every quote is doubled again
    ''' and the part is re-wrapped. Example: 'A''B', C becomes 'A''B','C', so already-quoted input
    ''' comes out the same. Splitting happens first, so a comma inside a quoted value splits it.
    ''' </summary>
    Private Shared Function ToQuotedList(ByVal psValues As String) As String
        Dim sbList As New System.Text.StringBuilder()
        For Each sPart As String In psValues.Split(","c)
            Dim sValue As String = Trim(sPart)
            If sValue.Length >= 2 AndAlso sValue.StartsWith("'") AndAlso sValue.EndsWith("'") Then
                sValue = Replace(sValue.Substring(1, sValue.Length - 2), "''", "'")
            End If
            If sbList.Length > 0 Then sbList.Append(",")
            sbList.Append("'").Append(Replace(sValue, "'", "''")).Append("'")
        Next
        Return sbList.ToString()
    End Function

    ''' <summary>
    ''' Allows only letters, digits, whitespace and the characters _ . , [ ] $, which covers column
    ''' lists such as "SortID, ID" or "[BM].SortID". Any other character, such as ';', '(' or a
    ''' quote, throws ArgumentException.
    ''' </summary>
    Private Shared Sub CheckSortExpression(ByVal psSort As String)
        For Each c As Char In psSort
            If Not (Char.IsLetterOrDigit(c) OrElse Char.IsWhiteSpace(c) OrElse c = "_"c OrElse c = "."c OrElse c = ","c OrElse c = "["c OrElse c = "]"c OrElse c = "$"c) Then
                Throw New System.ArgumentException("Invalid sort expression.", "SortOrder")
            End If
        Next
    End Sub

End Class
