' Loads a challan's fields from a database row and writes challan changes back through the
' "TCDataSource" connection. Ini_Challan copies each column of a row into the property of the same
' name. updateChallan wraps the class's updateChallanWithNoTransaction in a begin/commit pair and
' rolls back if it fails. UpdatePaymentStatus builds one SQL update itself and runs it without
' beginning a transaction here.
Imports RALNETEC.DataAccess

Partial Public Class B_ProposalChallans

    ''' <summary>
    ''' Reads each column by name with DataRow.Item, so the row must contain every one of these
    ''' columns. A missing column raises an exception partway through, and the properties assigned
    ''' before it stay set.
    ''' </summary>
    Friend Sub Ini_Challan(pyDataRow As DataRow)

        ChallanId = pyDataRow.Item("ChallanId")

        ProposalID = pyDataRow.Item("ProposalID")

        CreatedOn = pyDataRow.Item("CreatedOn")

        LastModifiedOn = pyDataRow.Item("LastModifiedOn")

        CreatorClsId = pyDataRow.Item("CreatorClsId")

        CreatorId = pyDataRow.Item("CreatorId")

        ChallanNo = pyDataRow.Item("ChallanNo")

        Challandate = pyDataRow.Item("Challandate")

        ChallanType = pyDataRow.Item("ChallanType")

        FileNo = pyDataRow.Item("FileNo")

        Area = pyDataRow.Item("Area")

        OwnerName = pyDataRow.Item("OwnerName")

        ArchitectName = pyDataRow.Item("ArchitectName")

        Address = pyDataRow.Item("Address")

        ChallanStatus = pyDataRow.Item("ChallanStatus")

        DeptType = pyDataRow.Item("DeptType")

        TotalAmountBySystem = pyDataRow.Item("TotalAmountBySystem")

        TotalAmountByAuthority = pyDataRow.Item("TotalAmountByAuthority")

        GrossAmount = pyDataRow.Item("GrossAmount")

        AvblForAdjustment = pyDataRow.Item("AvblForAdjustment")

        AdjustedAmt = pyDataRow.Item("AdjustedAmt")

        PrevPaidAmount = pyDataRow.Item("PrevPaidAmount")

        PrevPaymentDate = pyDataRow.Item("PrevPaymentDate")

        PrevReceiptNo = pyDataRow.Item("PrevReceiptNo")
        PaymentStatus = pyDataRow.Item("PaymentStatus")

        ValidityDate = pyDataRow.Item("ValidityDate")
        FirmId = pyDataRow.Item("FirmId")
        FundType = pyDataRow.Item("FundType")

        ReferenceChallanID = pyDataRow.Item("ReferenceChallanID")

        IsAttemptedOnline = pyDataRow.Item("IsAttemptedOnline")

        ConsultantId = pyDataRow.Item("ConsultantId")

        IsPaymentResponseStatus = pyDataRow.Item("IsPaymentResponseStatus")

        PaidAmount = pyDataRow.Item("PaidAmount")

        ChallanStage = pyDataRow.Item("ChallanStage")

        ULBCode = pyDataRow.Item("ULBCode")

        MessageId = pyDataRow.Item("MessageId")

        OrgID = pyDataRow.Item("OrgID")
        IsCustomLogic = pyDataRow.Item("IsCustomLogic")
        IsFullPayReq = pyDataRow.Item("IsFullPayReq")

        ' Added (Payment Receipt_13.06.08)...
        CreatorName = pyDataRow.Item("CreatorName")
        InstallmentStatus = pyDataRow.Item("InstallmentStatus")
        DeptCode = pyDataRow.Item("DeptCode")
        IsExemptApplied = pyDataRow.Item("IsExemptApplied")
        ExemptedAmt = pyDataRow.Item("ExemptedAmt")
        Remarks = pyDataRow.Item("Remarks")
        IsAmtTransferable = pyDataRow.Item("IsAmtTransferable")
        IsDemandFor = pyDataRow.Item("IsDemandFor")
        RSAppID = pyDataRow.Item("RSAppID")
        ' End of change (Payment Receipt_13.06.08).
    End Sub
    Public Function updateChallan() As String
        Dim loTrans As Boolean
        Dim lsResult As String
        Try
            ' The flag returned by BeginTrans is kept so that CommitTrans or RollBackTrans acts on
            ' the transaction opened here.
            loTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' Runs inside the open transaction. Its string result is returned only after the
            ' commit succeeds.
            lsResult = updateChallanWithNoTransaction()
            clsDataAccessFunctions.CommitTrans(loTrans, "TCDataSource")
            Return lsResult

        Catch ex As Exception
            ' The exception is logged but not rethrown, so the function ends without a Return and
            ' yields Nothing. Callers see Nothing when the update fails.
            clsDataAccessFunctions.RollBackTrans(loTrans, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "updateChallanWithNoTransaction", ex.Message)

        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing on success. Errors are logged and then rethrown.
    ''' </summary>
    Public Function UpdatePaymentStatus(piChallanId As Integer, piPaymentStatus As clsEnums.enPaymentStatus) As String
        Dim loTrans As Boolean
        Try

            Dim strSQL As String
            ' The enum value is concatenated as its number. For example, a status whose value is 2
            ' and a ChallanId of 15 give " Update B_ProposalChallans Set PaymentStatus=2 Where
            ' ChallanId=15".
            strSQL = " Update B_ProposalChallans Set PaymentStatus=" & piPaymentStatus & " Where ChallanId=" & piChallanId
            ' Runs as a single statement, with no transaction begun in this method.
            DataAccess.clsDataAccessFunctions.UpdateData(strSQL, "TCDataSource", Nothing)
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(loTrans, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "UpdatePaymentStatus", ex.Message)
            Throw
        End Try
    End Function

End Class
