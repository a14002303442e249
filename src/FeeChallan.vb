Imports RALNETEC.DataAccess

''' <summary>
''' Represents one budget-head share of a challan receipt. Save writes a single share from the
''' properties, while SaveAllHeads writes all shares for a receipt in one INSERT...SELECT.
''' </summary>
Public Class B_ChallanReceiptHeads
    Private miId As Long
    Private miReceiptId As Long
    Private miBdHeadId As Integer
    Private mdPaidAmount As Double
    Private miChallanId As Long

    ''' <summary>
    ''' GLCode and FundCode are written only by Save. SaveAllHeads leaves those columns out of its
    ''' insert.
    ''' </summary>
    Private msGLCode As String
    Private msFundCode As String

#Region "Constant Or Properties declaration"
    Public Property Id() As Long
        Get
            Return miId
        End Get
        Set(ByVal Value As Long)
            miId = Value
        End Set
    End Property
    Public Property ReceiptId() As Long
        Get
            Return miReceiptId
        End Get
        Set(ByVal Value As Long)
            miReceiptId = Value
        End Set
    End Property
    Public Property BdHeadId() As Integer
        Get
            Return miBdHeadId
        End Get
        Set(ByVal Value As Integer)
            miBdHeadId = Value
        End Set
    End Property
    Public Property PaidAmount() As Double
        Get
            Return mdPaidAmount
        End Get
        Set(ByVal Value As Double)
            mdPaidAmount = Value
        End Set
    End Property
    Public Property ChallanId() As Long
        Get
            Return miChallanId
        End Get
        Set(ByVal Value As Long)
            miChallanId = Value
        End Set
    End Property

    Public Property GLCode() As String
        Get
            Return msGLCode
        End Get
        Set(ByVal Value As String)
            msGLCode = Value
        End Set
    End Property
    Public Property FundCode() As String
        Get
            Return msFundCode
        End Get
        Set(ByVal Value As String)
            msFundCode = Value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Inserts one receipt-head row from the current properties and keeps AddData's return value as
    ''' Id.
    ''' </summary>
    Public Function Save()
        Try
            Dim lsSQL As String

            ' PaidAmount is formatted with InvariantCulture, so the decimal separator in the SQL
            ' text is always a dot whatever the thread culture. For example, 1250.5 becomes
            ' "1250.5" and not "1250,5".
            lsSQL = "Insert Into B_ChallanReceiptHeads (ReceiptId, BdHeadId, PaidAmount, ChallanId, GLCode, FundCode )  Values (" & ReceiptId & "," & _
                    BdHeadId & "," & PaidAmount.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & ChallanId & "," & _
                     clsFunctions.GetQuote(msGLCode, False) & "," & clsFunctions.GetQuote(msFundCode, False) & ")"
            miId = clsDataAccessFunctions.AddData(lsSQL.ToString, "B_ChallanReceiptHeads", "DataSource", Nothing)
        Catch ex As Exception
            ' Raises the current Err number, source and description to the caller.
            Err.Raise(Err.Number, Err.Source, Err.Description)
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_ChallanReceiptHeads", "Save", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the receipt's head rows with each budget head's Description, ordered by Id.
    ''' </summary>
    Public Function GetReceiptHeads(ByVal piReceiptId As Integer) As DataSet
        Dim lsSQL As String, loDs As DataSet

        Try
            ' The inner join to B_MstBudgetHeads drops any row whose BdHeadId has no master entry.
            ' PaidAmount > 0 also drops rows with zero or negative amounts.
            lsSQL = "Select CH.Id, ReceiptId, BdHeadId, PaidAmount, MD.Description, ChallanId, GLCode, FundCode  From B_ChallanReceiptHeads CH" & _
                " Inner Join B_MstBudgetHeads MD ON CH.BdHeadId=MD.Id" & _
                " Where PaidAmount > 0 And ReceiptId= " & piReceiptId

            lsSQL = lsSQL & " Order by Id Asc "

            loDs = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            Return loDs

        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ChallanReceiptHeads", "GetReceiptHeads", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
            loDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the total paid so far against one budget head on one challan, summed over all its
    ''' receipts.
    ''' </summary>
    Public Function GetBudgetWisePaidAmt(ByVal piChallanIdId As Integer, ByVal piBudgetId As Integer) As Double
        Dim lsSQL As String, loDs As DataSet

        Try
            ' IsNull(Sum(...),0) makes the aggregate return a single row holding 0 when no rows
            ' match, so the normal result is never DBNull.
            lsSQL = "Select Isnull(Sum(PaidAmount),0) as PaidAmount From B_ChallanReceiptHeads Where BdHeadId= " & piBudgetId & " And ChallanId=" & piChallanIdId
            loDs = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' The Else branch returns 0 when the result set has no rows at all.
            If loDs.Tables(0).Rows.Count > 0 Then
                Return loDs.Tables(0).Rows(0)("PaidAmount")
            Else
                Return 0
            End If


        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ChallanReceiptHeads", "GetReceiptHeads", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
            loDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits receipt piReceiptId into budget-head rows in one statement, using one of two sources
    ''' chosen by IsInstallmenmtChallan. It can insert many rows, and Id gets whatever AddData
    ''' returns for the whole statement.
    ''' </summary>
    Public Function SaveAllHeads(ByVal piChallanId As Long, ByVal piReceiptId As Long, Optional ByVal IsInstallmenmtChallan As Boolean = False)
        Try
            Dim lsSQL As String

            If Not IsInstallmenmtChallan Then
                ' Each head gets the share of the payment that its authority amount is of the
                ' challan total. For example, with a head of 300, a total of 1200 and a payment of
                ' 600: 300*100/1200 = 25, then 25*600/100 = 150. Heads whose AmountByAuthority is
                ' 0, and challans whose total is 0, are excluded in the join, which also prevents
                ' division by zero.
                lsSQL = "Insert Into B_ChallanReceiptHeads (ReceiptId, ChallanId, BdHeadId, PaidAmount )  " & _
                        "(SELECT CR.ID AS ReceiptId, CR.ChallanId,PCH.BudgetID, " & _
                        " ((((PCH.AmountByAuthority * 100)/PC.TotalAmountByAuthority) * CR.PaymentAmount)/100)" & _
                        " AS ReceiptHeadAmount " & _
                        "FROM B_ProposalChallanReceipt CR INNER JOIN B_ProposalChallans PC" & _
                        " ON CR.ChallanId=PC.ChallanId INNER JOIN B_ProposalChallanHeads PCH ON PCH.ChallanId=PC.ChallanId" & _
                        " and PCH.AmountByAuthority != 0 AND PC.TotalAmountByAuthority != 0 WHERE CR.ID =" & piReceiptId & ")"
            Else
                'Installment wise challan
                lsSQL = "Insert Into B_ChallanReceiptHeads (ReceiptId, ChallanId, BdHeadId, PaidAmount )  " & _
                "(SELECT CR.ID AS ReceiptId, CR.ChallanId,PCI.BudgetID, PCI.TotalAmount AS ReceiptHeadAmount " & _
                "FROM B_ProposalChallanReceipt CR " & _
                "INNER JOIN B_ProposalChallans PC ON CR.ChallanId=PC.ChallanId INNER JOIN B_ProposalChPaySch  PCH ON PCH.ReceiptId=CR.ID " & _
                "INNER JOIN B_ProposalChPaySchItems  PCI ON PCI.SchID=PCH.ID WHERE CR.ID =" & piReceiptId & ")"
            End If
            miId = clsDataAccessFunctions.AddData(lsSQL.ToString, "B_ChallanReceiptHeads", "DataSource", Nothing)
        Catch ex As Exception
            Err.Raise(Err.Number, Err.Source, Err.Description)
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_ChallanReceiptHeads", "Save", ex.Message)
        End Try
    End Function
#End Region
End Class
#Region "*********************** Areacal for Challan   ************************"
''' <summary>
''' One area figure per challan, plot use and head type, stored with an enHeadType value.
''' </summary>
Public Class B_ChallanAreaCalculation

#Region "Variable Declaration"
    Private miId As Integer
    Private miChallanId As Integer
    ''' <summary>
    ''' Stored in the Type column as the enum's integer value.
    ''' </summary>
    Private miType As enHeadType
    Private mdArea As Double
    Private miPlotUse As Integer
#End Region
    ''' <summary>
    ''' The values are saved as integers, so reordering or inserting members changes what rows
    ''' already written mean. SubStructure_Area is 1 and each later member counts up by one, ending
    ''' with Service_Industry_Class_B_FSI at 22.
    ''' </summary>
    Enum enHeadType
        ''' <summary>
        ''' All (-1) is never stored. GetAllAreaByClannaId treats it as "no Type filter".
        ''' </summary>
        All = -1
        SubStructure_Area = 1
        Excess_Balacony
        Existing_StructureArea
        Residential_FSI
        Merchantile_FSI
        Office_Business_FSI
        Industrial_FSI
        Assembly_FSI
        Educational_FSI
        Storage_FSI
        Hazardous_Building_FSI
        Institutional_FSI
        Resi_Commercial_FSI
        Wholesale_Establishment_FSI
        Office_FSI
        Biotechnology_Building_BT_FSI
        Information_Technology_Building_IT__FSI
        Floriculture_Land_use_FSI
        Nanotechnology_Building_NT_FSI
        Business_FSI
        Service_Industry_Class_A_FSI
        Service_Industry_Class_B_FSI
    End Enum

#Region "Constant Or Properties declaration"
    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property
    Public Property ChallanId() As Integer
        Get
            Return miChallanId
        End Get
        Set(ByVal Value As Integer)
            miChallanId = Value
        End Set
    End Property

    Public Property Type() As enHeadType
        Get
            Return miType
        End Get
        Set(ByVal Value As enHeadType)
            miType = Value
        End Set
    End Property

    Public Property Area() As Double
        Get
            Return mdArea
        End Get
        Set(ByVal Value As Double)
            mdArea = Value
        End Set
    End Property
    Public Property PlotUse() As Integer
        Get
            Return miPlotUse
        End Get
        Set(ByVal Value As Integer)
            miPlotUse = Value
        End Set
    End Property
#End Region

#Region "Member Functions"

    ''' <summary>
    ''' Inserts the row, commits the transaction on "DataSource", and returns the value AddData gave
    ''' as Id. On any error it rolls that transaction back and logs, without rethrowing, so the
    ''' caller gets Nothing instead of an Id.
    ''' </summary>
    Public Function Save()
        Dim lsSQL As String
        Try
            lsSQL = "INSERT INTO B_ChallanAreaCalculation(ChallanId, PlotUse, Area, Type "
            ' The enum field concatenates as its number, so Residential_FSI is written as 4.
            lsSQL = lsSQL & ")" & vbCrLf & "VALUES (" & miChallanId & "," & miPlotUse & "," & mdArea & "," & miType & ")"
            ' The insert is issued on "TCDataSource", while the commit and rollback use
            ' "DataSource".
            miId = clsDataAccessFunctions.AddData(lsSQL, "B_ChallanAreaCalculation", "TCDataSource", Nothing)
            Call clsDataAccessFunctions.CommitTrans(True, "DataSource")
            Return Me.Id
        Catch ex As Exception
            Call clsDataAccessFunctions.RollBackTrans(True, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_ChallanAreaCalculation", "Save", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds a filtered query where each filter applies only when its argument is meaningful. A
    ''' challan ID of 0 means any challan, All means any Type, and a plot use of 0 or less means any
    ''' plot use. For example, (15, Residential_FSI) gives "... AND ChallanId = 15 AND Type = 4
    ''' order by ID ASC".
    ''' </summary>
    Public Function GetAllAreaByClannaId(ByVal piChallanID As Long, ByVal menNoType As enHeadType, Optional ByVal piPlotUse As Integer = -1) As DataTable
        Dim loDS As DataSet, lsSQL As String

        Try
            ' "1 = 1" lets every optional filter be appended with a leading AND, whether or not an
            ' earlier filter was added.
            lsSQL = "SELECT ID, ChallanId, PlotUse, Area, Type From B_ChallanAreaCalculation where 1 = 1 "

            If piChallanID <> 0 Then lsSQL = lsSQL & " AND   ChallanId = " & piChallanID
            If Not menNoType = enHeadType.All Then lsSQL = lsSQL & " AND Type = " & menNoType
            If piPlotUse > 0 Then lsSQL = lsSQL & " AND PlotUse = " & piPlotUse

            lsSQL = lsSQL & " order by ID ASC "
            loDS = clsDataAccessFunctions.GetData(lsSQL, "", Nothing, "TCDataSource", Nothing)
            ' Only the first table is returned. An empty match gives an empty DataTable, not
            ' Nothing.
            Return loDS.Tables(0)
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ChallanAreaCalculation", "GetScrutinyRemarks", ex.Message)
            Throw
        Finally
            lsSQL = Nothing
            loDS = Nothing
        End Try

    End Function


#End Region

End Class
#End Region
