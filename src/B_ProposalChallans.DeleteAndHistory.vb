Imports System.Text
Imports RALNETEC.DataAccess
Imports RALNETEC.BPAMS.clsEnums
Imports RALNETEC.BPAMS.B_Proposal
Imports RALNETEC.BPAMS.BP_Proposal_Status
Partial Public Class B_ProposalChallans

    ''' <summary>
    ''' Writes every field of this challan back to its B_ProposalChallans row, keyed on ProposalID
    ''' and ChallanID. It then updates the proposal's payment sub-status and any linked RS
    ''' application. It returns "Update Successfully.", or a refusal message with nothing written.
    ''' The refusal happens for a published challan whose system and authority totals are both zero
    ''' when AmountCanbe is not ZeroOrLessThen. Load the fields before calling, because every listed
    ''' column is overwritten with whatever the fields hold at that moment.
    ''' </summary>
    Friend Function updateChallanWithNoTransaction() As String
        Dim lssql As String, lsResponse As String
        Try
            ' The zero-amount check applies only to a published challan. A draft, or any other
            ' status, goes straight to the unconditional update in the outer Else.
            If (miChallanStatus) = enChallanStatus.Publish Then
                ' Both totals must be zero to reach the amount check. For example, 0 by system and
                ' 250 by authority skips it and goes to the ordinary update below.
                If (mdTotalAmountBySystem = 0 And mdTotalAmountByAuthority = 0) Then
                    ' ZeroOrLessThen (value 1) is the only AmountCanbe setting that lets a
                    ' published challan be saved with both totals at zero.
                    If AmountCanbe = enAmountCanbe.ZeroOrLessThen Then
                        ' Unlike the other two UPDATE statements in this method, this branch also
                        ' writes the Flag and IsAdjusted columns.
                        lssql = "UPDATE B_ProposalChallans SET "
                        lssql = lssql & " CreatedOn =  " & clsFunctions.GetQuote(mdtCreatedOn, False) & _
                                    "," & vbCrLf & " LastModifiedOn =  " & clsFunctions.GetQuote(mdtLastModifiedOn, False) & _
                                    "," & vbCrLf & " CreatorClsId =  " & miCreatorClsId & _
                                    "," & vbCrLf & " CreatorId =  " & mlCreatorId & _
                                    "," & vbCrLf & " ChallanNo =  " & clsFunctions.GetQuote(msChallanNo, False) & _
                                    "," & vbCrLf & " Challandate =  " & clsFunctions.GetQuote(mdtChallandate, False) & _
                                    "," & vbCrLf & " ChallanType =  " & clsFunctions.GetQuote(msChallanType, False) & _
                                    "," & vbCrLf & " FileNo =  " & clsFunctions.GetQuote(msFileNo, False) & _
                                    "," & vbCrLf & " Area =  " & clsFunctions.GetQuote(msArea, False) & _
                                    "," & vbCrLf & " OwnerName =  " & clsFunctions.GetQuote(msOwnerName, False) & _
                                    "," & vbCrLf & " ArchitectName =  " & clsFunctions.GetQuote(msArchitectName, False) & _
                                    "," & vbCrLf & " Address =  " & clsFunctions.GetQuote(msAddress, False) & _
                                    "," & vbCrLf & " ChallanStatus = " & clsFunctions.GetQuote(CInt(miChallanStatus), False) & _
                                    "," & vbCrLf & " DeptType = " & clsFunctions.GetQuote(msDeptType, False) & _
                                    "," & vbCrLf & " TotalAmountBySystem = " & mdTotalAmountBySystem & _
                                    "," & vbCrLf & " TotalAmountByAuthority =  " & mdTotalAmountByAuthority & _
                                    "," & vbCrLf & " GrossAmount =  " & mdGrossAmount & _
                                    "," & vbCrLf & " AvblForAdjustment =  " & mdAvblForAdjustment & _
                                    "," & vbCrLf & " AdjustedAmt =  " & mdAdjustedAmt & _
                                    "," & vbCrLf & " PrevPaidAmount = " & mdPrevPaidAmount & _
                                    "," & vbCrLf & " PrevPaymentDate = " & clsFunctions.GetQuote(mdPrevPaymentDate, False) & _
                                    "," & vbCrLf & " PrevReceiptNo = " & clsFunctions.GetQuote(msPrevReceiptNo, False) & _
                                    "," & vbCrLf & " ValidityDate = " & clsFunctions.GetQuote(mdtValidityDate, False) & _
                                    "," & vbCrLf & " FirmId = " & miFirmId & _
                                    "," & vbCrLf & " FundType = " & menFundType & _
                                    "," & vbCrLf & " ReferenceChallanID = " & miReferenceChallanID & _
                                    "," & vbCrLf & " IsAttemptedOnline = " & menIsAttemptedOnline & _
                                    "," & vbCrLf & " ConsultantId = " & miConsultantId & _
                                    "," & vbCrLf & " IsPaymentResponseStatus= " & IsPaymentResponseStatus & _
                                    "," & vbCrLf & " PaymentStatus = " & CInt(menPaymentStatus) & _
                                    "," & vbCrLf & " Flag = " & miFlag & _
                                    "," & vbCrLf & " IsAdjusted = " & miIsAdjusted & _
                                    "," & vbCrLf & " CreatorName = " & clsFunctions.GetQuote(msCreatorName, False) & _
                                    "," & vbCrLf & " InstallmentStatus = " & InstallmentStatus & _
                                    "," & vbCrLf & " ISFULLPAYREQ = " & Me.IsFullPayReq.GetHashCode() & _
                                    "," & vbCrLf & " DeptCode = " & clsFunctions.GetQuote(Me.DeptCode, False) & _
                                    "," & vbCrLf & " IsExemptApplied = " & Me.IsExemptApplied.GetHashCode() & _
                                    "," & vbCrLf & " ExemptedAmt =  " & Me.ExemptedAmt & _
                                    "," & vbCrLf & " Remarks  = " & clsFunctions.GetQuote(msRemarks, False) & _
                                    "," & vbCrLf & " IsAmtTransferable = " & Me.IsAmtTransferable.GetHashCode() & _
                                    "," & vbCrLf & " IsDemandFor = " & Me.IsDemandFor.GetHashCode() & _
                                   "," & vbCrLf & " RSAppID = " & CInt(Me.RSAppID) & _
                                    "," & vbCrLf & " PaidAmount = " & CStr(mdPaidAmount)
                        ' Both keys are required in the WHERE clause. If no row matches, the
                        ' statement changes nothing, and the method still sets the success
                        ' message.
                        lssql = lssql & " WHERE ProposalID = " & ProposalID & " AND ChallanID = " & ChallanId
                        clsDataAccessFunctions.UpdateData(lssql, "TCDataSource", Nothing)
                        lsResponse = "Update Successfully."
                    Else
                        ' Leaving here also skips the proposal-status and RS application updates
                        ' below. A refused challan therefore leaves both untouched, and the caller
                        ' gets this text instead of the success message.
                        lsResponse = "Challan Total Amount Should Be Greater Then Zero."
                        updateChallanWithNoTransaction = lsResponse
                        Exit Function
                    End If
                Else
                    ' Covers a published challan with at least one non-zero total. The statement
                    ' matches the one above except that Flag and IsAdjusted are not written.
                    lssql = "UPDATE B_ProposalChallans SET "
                    lssql = lssql & " CreatedOn =  " & clsFunctions.GetQuote(mdtCreatedOn, False) & _
                                "," & vbCrLf & " LastModifiedOn =  " & clsFunctions.GetQuote(mdtLastModifiedOn, False) & _
                                "," & vbCrLf & " CreatorClsId =  " & miCreatorClsId & _
                                "," & vbCrLf & " CreatorId =  " & mlCreatorId & _
                                "," & vbCrLf & " ChallanNo =  " & clsFunctions.GetQuote(msChallanNo, False) & _
                                "," & vbCrLf & " Challandate =  " & clsFunctions.GetQuote(mdtChallandate, False) & _
                                "," & vbCrLf & " ChallanType =  " & clsFunctions.GetQuote(msChallanType, False) & _
                                "," & vbCrLf & " FileNo =  " & clsFunctions.GetQuote(msFileNo, False) & _
                                "," & vbCrLf & " Area =  " & clsFunctions.GetQuote(msArea, False) & _
                                "," & vbCrLf & " OwnerName =  " & clsFunctions.GetQuote(msOwnerName, False) & _
                                "," & vbCrLf & " ArchitectName =  " & clsFunctions.GetQuote(msArchitectName, False) & _
                                "," & vbCrLf & " Address =  " & clsFunctions.GetQuote(msAddress, False) & _
                                "," & vbCrLf & " ChallanStatus = " & clsFunctions.GetQuote(CInt(miChallanStatus), False) & _
                                "," & vbCrLf & " DeptType = " & clsFunctions.GetQuote(msDeptType, False) & _
                                "," & vbCrLf & " TotalAmountBySystem = " & mdTotalAmountBySystem & _
                                "," & vbCrLf & " TotalAmountByAuthority =  " & mdTotalAmountByAuthority & _
                                "," & vbCrLf & " GrossAmount =  " & mdGrossAmount & _
                                "," & vbCrLf & " AvblForAdjustment =  " & mdAvblForAdjustment & _
                                "," & vbCrLf & " AdjustedAmt =  " & mdAdjustedAmt & _
                                "," & vbCrLf & " PrevPaidAmount = " & mdPrevPaidAmount & _
                                "," & vbCrLf & " PrevPaymentDate = " & clsFunctions.GetQuote(mdPrevPaymentDate, False) & _
                                "," & vbCrLf & " PrevReceiptNo = " & clsFunctions.GetQuote(msPrevReceiptNo, False) & _
                                "," & vbCrLf & " ValidityDate = " & clsFunctions.GetQuote(mdtValidityDate, False) & _
                                "," & vbCrLf & " FirmId = " & miFirmId & _
                                "," & vbCrLf & " FundType = " & menFundType & _
                                "," & vbCrLf & " ReferenceChallanID = " & miReferenceChallanID & _
                                "," & vbCrLf & " IsAttemptedOnline = " & menIsAttemptedOnline & _
                                "," & vbCrLf & " ConsultantId = " & miConsultantId & _
                                "," & vbCrLf & " IsPaymentResponseStatus= " & IsPaymentResponseStatus & _
                                "," & vbCrLf & " PaymentStatus = " & CInt(menPaymentStatus) & _
                                "," & vbCrLf & " CreatorName = " & clsFunctions.GetQuote(msCreatorName, False) & _
                                "," & vbCrLf & " InstallmentStatus = " & InstallmentStatus & _
                                "," & vbCrLf & " ISFULLPAYREQ = " & Me.IsFullPayReq.GetHashCode() & _
                                "," & vbCrLf & " DeptCode = " & clsFunctions.GetQuote(Me.DeptCode, False) & _
                                "," & vbCrLf & " IsExemptApplied = " & Me.IsExemptApplied.GetHashCode() & _
                                "," & vbCrLf & " ExemptedAmt =  " & Me.ExemptedAmt & _
                                "," & vbCrLf & " Remarks  = " & clsFunctions.GetQuote(msRemarks, False) & _
                                "," & vbCrLf & " IsAmtTransferable = " & Me.IsAmtTransferable.GetHashCode() & _
                                "," & vbCrLf & " IsDemandFor = " & Me.IsDemandFor.GetHashCode() & _
                              "," & vbCrLf & " RSAppID = " & CInt(Me.RSAppID) & _
                                "," & vbCrLf & " PaidAmount = " & CStr(mdPaidAmount)
                    lssql = lssql & " WHERE ProposalID = " & ProposalID & " AND ChallanID = " & ChallanId
                    clsDataAccessFunctions.UpdateData(lssql, "TCDataSource", Nothing)
                    lsResponse = "Update Successfully."
                End If
            Else
                ' Handles every status other than Publish without the amount check, again leaving
                ' Flag and IsAdjusted as they are in the database.
                lssql = "UPDATE B_ProposalChallans SET "
                lssql = lssql & " CreatedOn =  " & clsFunctions.GetQuote(mdtCreatedOn, False) & _
                            "," & vbCrLf & " LastModifiedOn =  " & clsFunctions.GetQuote(mdtLastModifiedOn, False) & _
                            "," & vbCrLf & " CreatorClsId =  " & miCreatorClsId & _
                            "," & vbCrLf & " CreatorId =  " & mlCreatorId & _
                            "," & vbCrLf & " ChallanNo =  " & clsFunctions.GetQuote(msChallanNo, False) & _
                            "," & vbCrLf & " Challandate =  " & clsFunctions.GetQuote(mdtChallandate, False) & _
                            "," & vbCrLf & " ChallanType =  " & clsFunctions.GetQuote(msChallanType, False) & _
                            "," & vbCrLf & " FileNo =  " & clsFunctions.GetQuote(msFileNo, False) & _
                            "," & vbCrLf & " Area =  " & clsFunctions.GetQuote(msArea, False) & _
                            "," & vbCrLf & " OwnerName =  " & clsFunctions.GetQuote(msOwnerName, False) & _
                            "," & vbCrLf & " ArchitectName =  " & clsFunctions.GetQuote(msArchitectName, False) & _
                            "," & vbCrLf & " Address =  " & clsFunctions.GetQuote(msAddress, False) & _
                            "," & vbCrLf & " ChallanStatus = " & clsFunctions.GetQuote(CInt(miChallanStatus), False) & _
                            "," & vbCrLf & " DeptType = " & clsFunctions.GetQuote(msDeptType, False) & _
                            "," & vbCrLf & " TotalAmountBySystem = " & mdTotalAmountBySystem & _
                            "," & vbCrLf & " TotalAmountByAuthority =  " & mdTotalAmountByAuthority & _
                            "," & vbCrLf & " GrossAmount =  " & mdGrossAmount & _
                            "," & vbCrLf & " AvblForAdjustment =  " & mdAvblForAdjustment & _
                            "," & vbCrLf & " AdjustedAmt =  " & mdAdjustedAmt & _
                            "," & vbCrLf & " PrevPaidAmount = " & mdPrevPaidAmount & _
                            "," & vbCrLf & " PrevPaymentDate = " & clsFunctions.GetQuote(mdPrevPaymentDate, False) & _
                            "," & vbCrLf & " PrevReceiptNo = " & clsFunctions.GetQuote(msPrevReceiptNo, False) & _
                            "," & vbCrLf & " ValidityDate = " & clsFunctions.GetQuote(mdtValidityDate, False) & _
                            "," & vbCrLf & " FirmId = " & miFirmId & _
                            "," & vbCrLf & " FundType = " & menFundType & _
                            "," & vbCrLf & " ReferenceChallanID = " & miReferenceChallanID & _
                            "," & vbCrLf & " IsAttemptedOnline = " & menIsAttemptedOnline & _
                            "," & vbCrLf & " ConsultantId = " & miConsultantId & _
                            "," & vbCrLf & " IsPaymentResponseStatus= " & IsPaymentResponseStatus & _
                            "," & vbCrLf & " PaymentStatus = " & CInt(menPaymentStatus) & _
                            "," & vbCrLf & " CreatorName = " & clsFunctions.GetQuote(msCreatorName, False) & _
                            "," & vbCrLf & " InstallmentStatus = " & InstallmentStatus & _
                            "," & vbCrLf & " ISFULLPAYREQ = " & Me.IsFullPayReq.GetHashCode() & _
                            "," & vbCrLf & " DeptCode = " & clsFunctions.GetQuote(Me.DeptCode, False) & _
                            "," & vbCrLf & " IsExemptApplied = " & Me.IsExemptApplied.GetHashCode() & _
                            "," & vbCrLf & " ExemptedAmt =  " & Me.ExemptedAmt & _
                            "," & vbCrLf & " Remarks  = " & clsFunctions.GetQuote(msRemarks, False) & _
                            "," & vbCrLf & " IsAmtTransferable = " & Me.IsAmtTransferable.GetHashCode() & _
                            "," & vbCrLf & " IsDemandFor = " & Me.IsDemandFor.GetHashCode() & _
                           "," & vbCrLf & " RSAppID = " & CInt(Me.RSAppID) & _
                            "," & vbCrLf & " PaidAmount = " & CStr(mdPaidAmount)
                lssql = lssql & " WHERE ProposalID = " & ProposalID & " AND ChallanID = " & ChallanId
                clsDataAccessFunctions.UpdateData(lssql, "TCDataSource", Nothing)
                lsResponse = "Update Successfully."
            End If

            'In B_ProposalChallans for that proposal , check some extra condtiion and then update.
            Dim lbIsAllPAid As Boolean
            ' This runs only after the challan row has been written. Any database read
            ' CheckAllPaidChallan makes therefore already sees this challan's new values.
            lbIsAllPAid = CheckAllPaidChallan(CInt(ProposalID))

            ' The proposal's status row is touched only when every challan is reported paid;
            ' otherwise it keeps its current sub-status.
            If (lbIsAllPAid) Then
                'check current status before updating.
                Dim oPS As New BP_Proposal_Status
                ' The current status is loaded first so that a PaymentSubStatus of 4 is preserved.
                ' Any other value is moved to 1 once all challans count as paid.
                oPS.GetByProcessID(CInt(ProposalID), "TCDataSource")
                If (oPS.PaymentSubStatus <> 4) Then
                    Dim cmd As String
                    ' Statements are issued one after another through separate UpdateData calls on
                    ' the TCDataSource connection name.
                    cmd = "Update BP_Proposal_Status Set PaymentSubStatus=1 Where ProposalId=" & mlProposalID
                    clsDataAccessFunctions.UpdateData(cmd, "TCDataSource", Nothing)
                End If
            End If

            ' A failure in the RS application update is only logged, not rethrown. The challan and
            ' proposal updates already issued stand, and the caller still receives the success
            ' message.
            Try
                ' An RSAppID of zero or below means no linked RS application, and RS_Applications
                ' is not touched.
                If (RSAppID > 0) Then
                    Dim cmdRS As String
                    cmdRS = "UPDATE RS_Applications SET PayStatus =1  WHERE ID=" & RSAppID
                    clsDataAccessFunctions.UpdateData(cmdRS, "TCDataSource", Nothing)
                End If
            Catch ex As Exception
                ' Logged under its own method label, so RS failures can be told apart from
                ' failures in the main update in the error log.
                clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.Client", "B_ProposalChallans", "updateChallanWithNoTransaction- RS application Status", ex.Message)

            End Try
            updateChallanWithNoTransaction = lsResponse


        Catch ex As Exception
            ' Any other failure is logged and rethrown, so the caller sees the exception rather
            ' than a response string. Statements that ran before the failure are not reversed
            ' here.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.Client", "B_ProposalChallans", "updateChallanWithNoTransaction", ex.Message)
            Throw ex
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Deletes a challan's head rows and then the challan row, returning the DeleteData result of
    ''' the challan delete. With iCheckChallanStatus True (the default), only a Draft challan is
    ''' deleted and any other status returns False. With False, the rows are deleted whatever the
    ''' status.
    ''' </summary>
    Public Function DeleteChallan(ByVal plProposalID As Long, ByVal plChallanID As Long, Optional ByVal iCheckChallanStatus As Boolean = True) As Boolean
        Dim objSB As New StringBuilder
        Dim blnResult As Boolean
        Dim status As Boolean
        Dim liChallanStatus As Int16 = 2
        Try

            objSB.Append(" SELECT ChallanStatus FROM B_ProposalChallans WHERE Proposalid = ").Append(plProposalID).Append(" And ChallanID = ").Append(plChallanID)
            ' The stored status is read from the database, not taken from this instance's fields.
            ' The Draft check below therefore reflects the saved row even when this object holds
            ' different values.
            liChallanStatus = CShort(clsDataAccessFunctions.GetValue(objSB.ToString, "TCDataSource", Nothing))
            If (iCheckChallanStatus) Then
                If (liChallanStatus = clsEnums.enChallanStatus.Draft) Then
                    objSB = New StringBuilder
                    ' Heads are removed before their challan so no head row is left pointing at a
                    ' ChallanID that no longer exists. This delete's result goes into status and
                    ' does not affect the return value.
                    objSB.Append(" DELETE FROM B_ProposalChallanHeads WHERE ChallanID = ").Append(plChallanID)
                    status = clsDataAccessFunctions.DeleteData(objSB.ToString, "TCDataSource", Nothing)

                    objSB = New StringBuilder
                    ' The ChallanStatus = 0 condition restricts the delete to rows that still hold
                    ' status 0 when it runs. The list queries display status 0 as Draft.
                    objSB.Append(" DELETE FROM B_ProposalChallans WHERE Proposalid = ").Append(plProposalID).Append("And ChallanID = ").Append(plChallanID).Append(" AND ChallanStatus = 0 ")
                    blnResult = clsDataAccessFunctions.DeleteData(objSB.ToString, "TCDataSource", Nothing)
                End If
            Else
                ' Without the status check, both deletes run regardless of status, so a published
                ' challan is removed together with its heads.
                objSB = New StringBuilder
                objSB.Append(" DELETE FROM B_ProposalChallanHeads WHERE ChallanID = ").Append(plChallanID)
                status = clsDataAccessFunctions.DeleteData(objSB.ToString, "TCDataSource", Nothing)

                objSB = New StringBuilder
                objSB.Append(" DELETE FROM B_ProposalChallans WHERE Proposalid = ").Append(plProposalID).Append("And ChallanID = ").Append(plChallanID)
                blnResult = clsDataAccessFunctions.DeleteData(objSB.ToString, "TCDataSource", Nothing)

            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown. The method then returns whatever blnResult held,
            ' which is False if the failure happened before the challan delete completed.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalChallans", "DeleteChallan", ex.Message)
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Runs the ChallanHistory stored procedure with the given challan id. Returns True when the
    ''' call completes without an exception and False when one is caught and logged. It does not
    ''' inspect what the procedure wrote.
    ''' </summary>
    Public Function AddChallanHistory(ByVal plChallanId As Long) As Boolean
        Dim objSB As New StringBuilder
        Dim blnResult As Boolean = False
        Try
            objSB.Append(" EXEC ChallanHistory ").Append(plChallanId)
            clsDataAccessFunctions.UpdateData(objSB.ToString, "TCDataSource", Nothing)
            blnResult = True
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalChallans", "AddChallanHistory", ex.Message)
            blnResult = False
        End Try
        Return blnResult
    End Function

End Class
