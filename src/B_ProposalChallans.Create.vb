Imports System.Data.SqlClient
Imports RALNETEC.DataAccess
Partial Public Class B_ProposalChallans
#Region "Methods "

    ''' <summary>
    '''     To Create the record in the table with Out any Transaction. 
    ''' </summary>
    ''' <remarks>
    '''   Primary Key : ChallanId
    ''' </remarks>
    Private Function CreateChallanWithNoTransaction() As String
        ' Holds the query that checks whether BP_Proposal_Status exists, and is then reused for
        ' the UPDATE statement. It stays Nothing when the data source type is neither Oracle nor
        ' SQL.
        Dim sSelectTable As String
        Dim objTemp As Object
        Try
            ' Each of the three branches below builds one complete INSERT in sSQL before calling
            ' AddData, so nothing is sent to the database until the full statement is built.
            Dim sSQL As String = ""
            ' There are three paths: a Publish challan with both totals at or below zero, a
            ' Publish challan with at least one positive total, and any other status. Only the
            ' first path can refuse to insert.
            If miChallanStatus = clsEnums.enChallanStatus.Publish Then
                ' Both totals must be non-positive to enter this branch. For example, system 0 and
                ' authority 0 enters it, while system 0 and authority 500 goes to the Else branch
                ' and is inserted without this check.
                If mdTotalAmountBySystem <= 0 And mdTotalAmountByAuthority <= 0 Then
                    ' A non-positive Publish challan is written only when AmountCanbe equals
                    ' enAmountCanbe.ZeroOrLessThen; any other value returns the refusal message
                    ' below.
                    If AmountCanbe = enAmountCanbe.ZeroOrLessThen Then
                        ' The column list is matched to the VALUES list by position. Adding or
                        ' reordering a column means editing both lists, in all three branches.
                        sSQL = "INSERT INTO B_ProposalChallans( ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf _
                            & " CreatorId, ChallanNo, Challandate, ChallanType, " & vbCrLf _
                            & " FileNo, Area, OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf _
                            & " TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, ValidityDate, FirmId, " & vbCrLf _
                            & " FundType, ReferenceChallanID, IsAttemptedOnline, ConsultantId, IsPaymentResponseStatus, PaidAmount, ChallanStage,ULBCode, " & vbCrLf _
                            & " MessageId,OrgID,IsCustomLogic,IsFullPayReq,Flag,IsAdjusted, CreatorName,InstallmentStatus,DeptCode,IsExemptApplied,ExemptedAmt,Remarks,IsAmtTransferable,IsDemandFor, RSAppID "
                        sSQL += ")" & vbCrLf & "VALUES("
                        ' Values are joined straight into the SQL text. String and date members
                        ' pass through clsFunctions.GetQuote with False, and numeric and enum
                        ' members are appended as their string form. Members written through
                        ' GetHashCode() give an enum's underlying integer, or 1/0 for a Boolean.
                        ' This branch writes the IsCustomLogic property, where the other two
                        ' branches write the miIsCustomLogic field.
                        sSQL = sSQL & mlProposalID & "," & clsFunctions.GetQuote(mdtCreatedOn, False) _
                            & "," & vbCrLf & clsFunctions.GetQuote(mdtLastModifiedOn, False) & "," & miCreatorClsId & "," & mlCreatorId _
                            & "," & vbCrLf & clsFunctions.GetQuote(msChallanNo, False) & "," & clsFunctions.GetQuote(mdtChallandate, False) & "," & clsFunctions.GetQuote(msChallanType, False) _
                            & "," & vbCrLf & clsFunctions.GetQuote(msFileNo, False) & "," & clsFunctions.GetQuote(msArea, False) & "," & clsFunctions.GetQuote(msOwnerName, False) _
                            & "," & vbCrLf & clsFunctions.GetQuote(msArchitectName, False) & "," & clsFunctions.GetQuote(msAddress, False) & "," & miChallanStatus & "," & clsFunctions.GetQuote(msDeptType, False) & "," & mdTotalAmountBySystem _
                            & "," & vbCrLf & mdTotalAmountByAuthority & "," & mdGrossAmount & "," & mdAvblForAdjustment & "," & mdAdjustedAmt & "," & mdPrevPaidAmount & "," & clsFunctions.GetQuote(mdPrevPaymentDate, False) & "," & clsFunctions.GetQuote(msPrevReceiptNo, False) & "," & menPaymentStatus _
                            & "," & vbCrLf & clsFunctions.GetQuote(mdtValidityDate, False) & "," & miFirmId & "," & menFundType & "," & miReferenceChallanID & "," & menIsAttemptedOnline & "," & miConsultantId _
                            & "," & vbCrLf & IsPaymentResponseStatus & "," & PaidAmount & "," & ChallanStage.GetHashCode() & "," & clsFunctions.GetQuote(ULBCode, False) _
                            & "," & miMessageId & "," & miOrgId & "," & IsCustomLogic _
                            & "," & IsFullPayReq.GetHashCode() & "," & miFlag & "," & miIsAdjusted _
                            & "," & clsFunctions.GetQuote(msCreatorName, False) & "," & InstallmentStatus & "," & clsFunctions.GetQuote(DeptCode, False) & "," & IsExemptApplied.GetHashCode() & "," & ExemptedAmt & "," & clsFunctions.GetQuote(Remarks, False) & "," & IsAmtTransferable.GetHashCode() & "," & IsDemandFor.GetHashCode() & "," & RSAppID
                        ' The closing parenthesis ends the VALUES list; the statement has no
                        ' terminating semicolon.
                        sSQL += ")" & vbCrLf
                        ' AddData gets the SQL, the table name and the "TCDataSource" key, and its
                        ' return value is stored in ChallanId, the primary key named in the
                        ' remarks.
                        ChallanId = clsDataAccessFunctions.AddData(sSQL, "B_ProposalChallans", "TCDataSource", Nothing)


                        ' All three insert paths return this same message, so callers cannot tell
                        ' from the text which path ran.
                        CreateChallanWithNoTransaction = "Successfully Challan has been created."
                    Else
                        ' Returning here also skips the BP_Proposal_Status update below. The
                        ' challan is neither written nor reported as an exception; the caller only
                        ' gets this message.
                        CreateChallanWithNoTransaction = "Challan Total Amount Should Be Greater Then Zero."
                        Exit Function
                    End If
                Else

                    ' This is the same INSERT as the zero-amount branch, reached when either total
                    ' is above zero, so no AmountCanbe check applies.
                    sSQL = "INSERT INTO B_ProposalChallans( ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf _
                            & " CreatorId, ChallanNo, Challandate, ChallanType, " & vbCrLf _
                            & " FileNo, Area, OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf _
                            & " TotalAmountByAuthority,GrossAmount,AvblForAdjustment,AdjustedAmt, PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, ValidityDate, FirmId, " & vbCrLf _
                            & " FundType, ReferenceChallanID, IsAttemptedOnline, ConsultantId, IsPaymentResponseStatus, PaidAmount, ChallanStage,ULBCode, " & vbCrLf _
                            & " MessageId,OrgID,IsCustomLogic,IsFullPayReq,Flag,IsAdjusted, CreatorName,InstallmentStatus,DeptCode, " & vbCrLf _
                            & " IsExemptApplied,ExemptedAmt,Remarks,IsAmtTransferable,IsDemandFor, RSAppID "
                    sSQL += ")" & vbCrLf & "VALUES("
                    sSQL = sSQL & mlProposalID & "," & clsFunctions.GetQuote(mdtCreatedOn, False) _
                        & "," & vbCrLf & clsFunctions.GetQuote(mdtLastModifiedOn, False) & "," & miCreatorClsId & "," & mlCreatorId _
                        & "," & vbCrLf & clsFunctions.GetQuote(msChallanNo, False) & "," & clsFunctions.GetQuote(mdtChallandate, False) & "," & clsFunctions.GetQuote(msChallanType, False) _
                        & "," & vbCrLf & clsFunctions.GetQuote(msFileNo, False) & "," & clsFunctions.GetQuote(msArea, False) & "," & clsFunctions.GetQuote(msOwnerName, False) _
                        & "," & vbCrLf & clsFunctions.GetQuote(msArchitectName, False) & "," & clsFunctions.GetQuote(msAddress, False) & "," & miChallanStatus & "," & clsFunctions.GetQuote(msDeptType, False) & "," & mdTotalAmountBySystem _
                        & "," & vbCrLf & mdTotalAmountByAuthority & "," & mdGrossAmount & "," & mdAvblForAdjustment & "," & mdAdjustedAmt & "," & mdPrevPaidAmount & "," & clsFunctions.GetQuote(mdPrevPaymentDate, False) & "," & clsFunctions.GetQuote(msPrevReceiptNo, False) & "," & menPaymentStatus _
                        & "," & vbCrLf & clsFunctions.GetQuote(mdtValidityDate, False) & "," & miFirmId & "," & menFundType & "," & miReferenceChallanID & "," & menIsAttemptedOnline & "," & miConsultantId _
                        & "," & vbCrLf & IsPaymentResponseStatus & "," & PaidAmount & "," & ChallanStage.GetHashCode() & "," & clsFunctions.GetQuote(ULBCode, False) _
                        & "," & miMessageId & "," & miOrgId & "," & miIsCustomLogic _
                        & "," & IsFullPayReq.GetHashCode() & "," & miFlag & "," & miIsAdjusted _
                        & "," & clsFunctions.GetQuote(msCreatorName, False) & "," & InstallmentStatus & "," & clsFunctions.GetQuote(DeptCode, False) _
                        & "," & IsExemptApplied.GetHashCode() & "," & ExemptedAmt & "," & clsFunctions.GetQuote(Remarks, False) & "," & IsAmtTransferable.GetHashCode() & "," & IsDemandFor.GetHashCode() & "," & RSAppID
                    sSQL += ")" & vbCrLf
                    ' As in the other branches, ChallanId is overwritten with AddData's result for
                    ' the new row.
                    ChallanId = clsDataAccessFunctions.AddData(sSQL, "B_ProposalChallans", "TCDataSource", Nothing)
                    CreateChallanWithNoTransaction = "Successfully Challan has been created."
                End If
            Else
                ' Any status other than Publish is inserted with no amount check, so zero or
                ' negative totals are stored as given.
                sSQL = "INSERT INTO B_ProposalChallans( ProposalID, CreatedOn, LastModifiedOn, CreatorClsId, " & vbCrLf _
                    & " CreatorId, ChallanNo, Challandate, ChallanType, " & vbCrLf _
                    & " FileNo, Area, OwnerName, ArchitectName, Address , ChallanStatus, DeptType, TotalAmountBySystem, " & vbCrLf _
                    & " TotalAmountByAuthority, GrossAmount,AvblForAdjustment,AdjustedAmt, PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, PaymentStatus, ValidityDate, FirmId," & vbCrLf _
                    & " FundType, ReferenceChallanID, IsAttemptedOnline, ConsultantId, IsPaymentResponseStatus, PaidAmount, ChallanStage,ULBCode, MessageId,OrgID,IsCustomLogic,IsFullPayReq,Flag,IsAdjusted, CreatorName,InstallmentStatus,DeptCode,IsExemptApplied,ExemptedAmt,Remarks,IsAmtTransferable,IsDemandFor, RSAppID "
                sSQL += ")" & vbCrLf & "VALUES("
                sSQL = sSQL & mlProposalID & "," & clsFunctions.GetQuote(mdtCreatedOn, False) _
                    & "," & vbCrLf & clsFunctions.GetQuote(mdtLastModifiedOn, False) & "," & miCreatorClsId & "," & mlCreatorId _
                    & "," & vbCrLf & clsFunctions.GetQuote(msChallanNo, False) & "," & clsFunctions.GetQuote(mdtChallandate, False) & "," & clsFunctions.GetQuote(msChallanType, False) _
                    & "," & vbCrLf & clsFunctions.GetQuote(msFileNo, False) & "," & clsFunctions.GetQuote(msArea, False) & "," & clsFunctions.GetQuote(msOwnerName, False) _
                    & "," & vbCrLf & clsFunctions.GetQuote(msArchitectName, False) & "," & clsFunctions.GetQuote(msAddress, False) & "," & miChallanStatus & "," & clsFunctions.GetQuote(msDeptType, False) & "," & mdTotalAmountBySystem _
                    & "," & vbCrLf & mdTotalAmountByAuthority & "," & mdGrossAmount & "," & mdAvblForAdjustment & "," & mdAdjustedAmt & "," & mdPrevPaidAmount & "," & clsFunctions.GetQuote(mdPrevPaymentDate, False) & "," & clsFunctions.GetQuote(msPrevReceiptNo, False) _
                    & "," & vbCrLf & menPaymentStatus & "," & clsFunctions.GetQuote(mdtValidityDate, False) & "," & miFirmId & "," & menFundType & "," & miReferenceChallanID & "," & menIsAttemptedOnline _
                    & "," & vbCrLf & miConsultantId & "," & IsPaymentResponseStatus & "," & PaidAmount & "," & ChallanStage.GetHashCode() & "," & clsFunctions.GetQuote(ULBCode, False) _
                    & "," & miMessageId & "," & miOrgId & "," & miIsCustomLogic _
                    & "," & IsFullPayReq.GetHashCode() & "," & miFlag & "," & miIsAdjusted _
                    & "," & clsFunctions.GetQuote(msCreatorName, False) & "," & InstallmentStatus & "," & clsFunctions.GetQuote(DeptCode, False) _
                    & "," & IsExemptApplied.GetHashCode() & "," & ExemptedAmt & "," & clsFunctions.GetQuote(Remarks, False) & "," & IsAmtTransferable.GetHashCode() & "," & IsDemandFor.GetHashCode() & "," & RSAppID
                sSQL += ")" & vbCrLf
                ChallanId = clsDataAccessFunctions.AddData(sSQL, "B_ProposalChallans", "TCDataSource", Nothing)
                CreateChallanWithNoTransaction = "Successfully Challan has been created."
            End If
            ' After a Publish insert, the proposal's PaymentSubStatus is reset to 0, but only if
            ' the BP_Proposal_Status table exists in the connected database.
            If miChallanStatus = clsEnums.enChallanStatus.Publish Then
                Dim sDataSourceType As String
                Dim iCountTab As Integer
                Dim loException As Exception
                Try
                    ' Upper-casing makes the comparison with "ORACLE" and "SQL" case-insensitive.
                    ' Any other type leaves sSelectTable as Nothing, which Trim turns into "", so
                    ' the update is skipped.
                    sDataSourceType = UCase(clsDataAccessFunctions.GetDataSourceType())
                    If sDataSourceType = "ORACLE" Then
                        ' Oracle's Tab view lists table names; applying UPPER to both sides makes
                        ' the name match regardless of how the table was created.
                        sSelectTable = "SELECT count(*) as TabCount FROM Tab where UPPER(TNAME) =UPPER('BP_Proposal_Status')"
                    ElseIf sDataSourceType = "SQL" Then
                        ' In SQL Server's sysobjects, Type='U' limits the count to user tables, so
                        ' a view or other object with this name is not counted.
                        sSelectTable = "SELECT COUNT(*) as TabCount FROM sysobjects WHERE UPPER(Name)=UPPER(('BP_Proposal_Status')) And Type='U' "
                    End If
                Catch loException
                    ' If finding the data source type throws, the existence check and update are
                    ' skipped, and the insert already made still stands.
                    sSelectTable = ""
                End Try
                If Trim(sSelectTable) <> "" Then
                    ' The existence query runs on the "DataSource" key, while the insert and
                    ' update use "TCDataSource". The count is read from the TabCount column of the
                    ' first row.
                    iCountTab = CInt(clsDataAccessFunctions.GetData(sSelectTable, "", Nothing, "DataSource", Nothing).Tables(0).Rows(0).Item("TabCount"))

                    If iCountTab > 0 Then
                        ' The proposal id is appended unquoted as a number; the whole Publish step
                        ' assumes a row for this ProposalId may exist and simply updates zero rows
                        ' if it does not.
                        sSelectTable = "Update BP_Proposal_Status Set PaymentSubStatus=0 Where ProposalId=" & CStr(mlProposalID)
                        clsDataAccessFunctions.UpdateData(sSelectTable, "TCDataSource", Nothing)

                    End If
                End If
            End If
        Catch excError As Exception
            ' The error is logged and then thrown again, so CreateChallan sees the failure and can
            ' roll back.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "B_ProposalChallans", "CreateChallanWithNoTransaction", excError.Message)
            Throw excError
        Finally
            objTemp = Nothing
        End Try

    End Function

    ''' <summary>
    '''   To Create the record Within a Transaction. 
    ''' </summary>
    ''' <remarks>
    '''   Primary Key : ChallanId
    ''' </remarks>
    Public Function CreateChallan() As String
        ' Receives BeginTrans's result and is handed unchanged to CommitTrans or RollBackTrans,
        ' which decide from it how to end the transaction.
        Dim bIsTrans As Boolean

        Try
            ' The transaction is opened on "TCDataSource", the same key used by the INSERT and the
            ' status UPDATE in CreateChallanWithNoTransaction.
            bIsTrans = clsDataAccessFunctions.BeginTrans("TCDataSource")
            ' The inner method's message becomes this function's result. The "greater than zero"
            ' refusal also returns normally and is followed by a commit, even though no row was
            ' written.
            CreateChallan = CreateChallanWithNoTransaction()
            ' This line is reached only when the insert and status update raised no exception.
            clsDataAccessFunctions.CommitTrans(bIsTrans, "TCDataSource")
        Catch excError As Exception
            ' The exception is logged but not thrown again. If the inner call failed,
            ' CreateChallan was never assigned and returns Nothing. If only the commit failed, the
            ' success message already assigned is returned.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "B_ProposalChallans", "CreateChallan", excError.Message)
            ' The same bIsTrans value from BeginTrans is passed here, matching the commit call
            ' above.
            clsDataAccessFunctions.RollBackTrans(bIsTrans, "TCDataSource")
        Finally

        End Try
    End Function


#End Region


End Class
