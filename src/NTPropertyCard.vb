' Stores and reads property cards: a head row in NT_PropCardHead and, under it, detail rows plus
' owner, information, owner group, attorney group and attorney rows. Each write builds one SQL
' statement in a StringBuilder and runs it through AddData or UpdateData between BeginTrans and
' CommitTrans. On an exception it rolls back, logs through ErrorLog and returns 0, False or
' Nothing rather than throwing. The instance holds one head's fields: Save inserts or updates
' them, and every child insert takes CardID from mlCardID, so the head must be saved or CardID set
' first. DeletePRCByID refuses while ULC rows exist and keeps CardCount in step.
Option Strict Off
Option Explicit On
Imports System.Text
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

''' <summary>
''' Holds one card head's values and is the entry point for all the card tables. An instance whose
''' CardID is 0 stands for a head that is not stored yet.
''' </summary>
Public Class NTPropertyCard
    ''' <summary>
    ''' Proposal the head belongs to. GetNTPropertyCardHeadByID leaves it at the requested value, -1
    ''' when no proposal was given, if no row matches.
    ''' </summary>
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means the head is not stored yet: Save inserts when this is 0 or less and updates
    ''' otherwise. Every child insert writes this value as its CardID, and a failed head insert puts
    ''' it back to 0.
    ''' </summary>
    Private mlCardID As Long = 0
    ''' <summary>
    ''' Number of detail rows the head counts. DeletePRCByID reads it to choose between deleting the
    ''' whole head (count 1) and deleting one detail and lowering the count.
    ''' </summary>
    Private mbCardCount As Int32 = 0
    ''' <summary>
    ''' Remarks text, passed through GetQuote before it goes into the INSERT or UPDATE text.
    ''' </summary>
    Private msCardRemarks As String = ""

    ''' <summary>
    ''' Setting this to the id of a stored head makes Save update that row and makes the child
    ''' Create methods attach their rows to it.
    ''' </summary>
    Public Property CardID() As Long
        Get
            Return mlCardID
        End Get
        Set(ByVal Value As Long)
            mlCardID = Value
        End Set
    End Property

    Public Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
   
    ''' <summary>
    ''' Set by the caller. The class itself changes it only in DeletePRCByID, which lowers it by one
    ''' after a single detail row is removed.
    ''' </summary>
    Public Property CardCount() As Int32
        Get
            Return mbCardCount
        End Get
        Set(ByVal Value As Int32)
            mbCardCount = Value
        End Set
    End Property

    Public Property CardRemarks() As String
        Get
            Return msCardRemarks
        End Get
        Set(ByVal Value As String)
            msCardRemarks = Value
        End Set
    End Property

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Property Card Head
    ''' </summary>
    ''' <returns>Long</returns>
    ''' ---------------------------------------------------------------------------------------
    Private Function CreateNTPropertyCardHead() As Long
        ' Inserts the head from the current fields and stores the value AddData returns as the new
        ' CardID, which later child inserts and a second Save rely on. Only Save calls it, when
        ' CardID is 0 or less.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            ' The column list and VALUES must stay in the same order: ProposalID, CardCount,
            ' CardRemarks. The numbers are appended as text; only the remarks go through GetQuote.
            loSB.Append("INSERT INTO NT_PropCardHead").Append("(ProposalID, CardCount,").Append("CardRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(mbCardCount & ", ").Append(GetQuote(msCardRemarks, False) & ")")

            ' BeginTrans returns a flag that is handed back to CommitTrans or RollBackTrans, so
            ' the same flag must reach whichever of the two runs.
            lbFlag = BeginTrans("TCDataSource")
            ' The id is stored before the commit so the function result and the field agree; on a
            ' failure the catch block sets both back to 0.
            Me.mlCardID = AddData(loSB.ToString, "NT_PropCardHead", "TCDataSource", Nothing)
            CreateNTPropertyCardHead = Me.mlCardID
            CommitTrans(lbFlag, "DataSource") ' Commit transaction here
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            ' Resetting the field as well as the result keeps the instance unsaved, so a retry
            ' through Save inserts again instead of updating a row that was never written.
            CreateNTPropertyCardHead = 0
            mlCardID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardHead", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads the first head row matching the given proposal and/or card id into a new instance, not
    ''' into Me; each filter left at -1 is skipped. On a miss the instance comes back with CardID 0,
    ''' CardCount 0 and ProposalID set to the requested value, so calling Save on it would insert a
    ''' new head. The result is typed Object, and it is Nothing after a logged exception.
    ''' </summary>
    Public Function GetNTPropertyCardHeadByID(Optional ByVal plProposalID As Long = -1, Optional ByVal plCardID As Long = -1)
        Dim loNTPropertyCard As NTPropertyCard
        Dim loSB As New StringBuilder
        Dim ldtNTPropertyCard As DataTable

        Try
            ' CardID = CardID holds for any row with a non-null CardID, so each optional filter
            ' below can start with AND whether or not another filter came before it.
            loSB.Append("SELECT CardID, ProposalID,").Append("CardCount, CardRemarks ").Append("FROM NT_PropCardHead ").Append("WHERE CardID = CardID")
            If plProposalID <> -1 Then loSB.Append(" AND ProposalID = ").Append(plProposalID)
            If plCardID <> -1 Then loSB.Append(" AND CardID = ").Append(plCardID)
            ldtNTPropertyCard = GetData(loSB.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            loNTPropertyCard = New NTPropertyCard
            ' Set before the row is read, so a miss still carries the requested ProposalID; a hit
            ' overwrites it with the stored value.
            loNTPropertyCard.ProposalID = plProposalID
            ' Only the first row is used. With no filters, or a proposal that has several heads,
            ' the other rows are ignored.
            If ldtNTPropertyCard.Rows.Count <> 0 Then Initialise_NTPropertyCardHead(loNTPropertyCard, ldtNTPropertyCard.Rows(0))
            GetNTPropertyCardHeadByID = loNTPropertyCard

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardHeadByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the four head columns of a row into the given instance. The row's object values are
    ''' converted implicitly because Option Strict is off.
    ''' </summary>
    Private Sub Initialise_NTPropertyCardHead(ByRef pyNTPropertyCard As NTPropertyCard, ByVal pdtNTPropertyCard As DataRow)
        With pyNTPropertyCard
            .CardID = pdtNTPropertyCard.Item("CardID")
            .ProposalID = pdtNTPropertyCard.Item("ProposalID")
            .CardCount = pdtNTPropertyCard.Item("CardCount")
            .CardRemarks = pdtNTPropertyCard.Item("CardRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Writes the current fields over the head row whose CardID is mlCardID. The result is whatever
    ''' UpdateData returns, or Nothing after a logged exception. Only Save calls it, when CardID is
    ''' above 0.
    ''' </summary>
    Private Function UpdateNTPropertyCardHead()
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            ' ProposalID is rewritten too, so changing ProposalID before Save moves this head to
            ' another proposal.
            loSB.Append("UPDATE NT_PropCardHead ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("CardCount = ").Append(mbCardCount & ", ").Append("CardRemarks = " & GetQuote(msCardRemarks, False)).Append(" WHERE CardID = ").Append(mlCardID)

            lbFlag = BeginTrans("TCDataSource")
            UpdateNTPropertyCardHead = UpdateData(loSB.ToString, "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource") ' Commit transaction here
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardHead", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses insert or update from mlCardID. Example: a new instance (CardID 0) inserts, gets
    ''' back an id such as 12 and stores it in CardID, and the next Save on the same instance runs
    ''' UPDATE ... WHERE CardID = 12. A failed insert leaves CardID at 0, so Save tries to insert
    ''' again.
    ''' </summary>
    Public Function Save()
        If (mlCardID > 0) Then
            Save = UpdateNTPropertyCardHead()
        Else
            Save = CreateNTPropertyCardHead()
        End If
    End Function

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Property Card Details
    ''' </summary>
    ''' <returns>Long</returns>
    ''' ---------------------------------------------------------------------------------------
    Public Function CreateNTPropertyCardDetails(ByVal ProposalID As Long, ByVal CardNo As Int32, ByVal SurveyNo As String, ByVal SheetNo As String, _
                                                ByVal CardDate As Date, ByVal OwnerCount As Int32, ByVal CumulativeArea As Double, ByVal AreaDivision As String, _
                                                ByVal AreaGroupCount As Int32, ByVal PAHCount As Int32, ByVal PAHGroupCount As Int32, ByVal BIChecked As Byte, Optional ByVal PlotId As Int32 = 0) As Long
        ' Inserts one detail row under the current head. CardID comes from mlCardID rather than
        ' from a parameter, so the head must be saved or CardID set before this is called. Returns
        ' AddData's result, or 0 after a logged failure.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            ' Text values and the date go through GetQuote; numbers and the byte flag are appended
            ' as text. When adding a field, keep the column list and the VALUES list in the same
            ' order.
            loSB.Append("INSERT INTO NT_PropCardDetails").Append("(CardID, CardNo,").Append("ProposalID, SurveyNo,").Append("SheetNo, CardDate,").Append("OwnerCount, CumulativeArea,").Append("AreaDivision, AreaGroupCount,").Append("PAHCount, PAHGroupCount,").Append("BIChecked")
            ' PlotId is optional: when it is 0 or less the column is left out of both lists, so
            ' the row gets whatever the table supplies for it.
            If PlotId > 0 Then
                loSB.Append(",plotID ")
            End If
            loSB.Append(" ) ")
            loSB.Append("VALUES(").Append(Me.mlCardID & ", ").Append(CardNo & ", ").Append(ProposalID & ", ").Append(GetQuote(SurveyNo, False) & ", ").Append(GetQuote(SheetNo, False) & ", ") _
            .Append(GetQuote(CardDate, False) & ", ").Append(OwnerCount & ", ").Append(CumulativeArea & ", ").Append(GetQuote(AreaDivision, False) & ", ").Append(AreaGroupCount & ", ") _
            .Append(PAHCount & ", ").Append(PAHGroupCount & ", ").Append(BIChecked)
            ' This must mirror the check that added plotID to the column list, or the number of
            ' values would differ from the number of columns.
            If PlotId > 0 Then
                loSB.Append(", " & CStr(PlotId))
            End If
            loSB.Append(" )")

            lbFlag = BeginTrans("TCDataSource")
            CreateNTPropertyCardDetails = AddData(loSB.ToString, "NT_PropCardDetails", "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            CreateNTPropertyCardDetails = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns detail rows as a DataTable. A CardDetailID other than -1 selects by that id alone
    ''' and ignores every other filter and the sort. Otherwise the CardID, ProposalID, CardNo and
    ''' PlotID filters not left at -1 are ANDed together. A null PlotId comes back as 0, and the
    ''' result is Nothing after a logged failure.
    ''' </summary>
    Public Function GetNTPropertyCardDetailsByID(Optional ByVal plCardDetailID As Long = -1, Optional ByVal plCardID As Long = -1, Optional ByVal plProposalID As Long = -1, Optional ByVal plCardNo As Integer = -1, Optional ByVal plPlotID As Integer = -1, Optional ByVal psSortBy As String = "CardID,CardNo ", Optional ByVal pbSortAscending As Boolean = False) As DataTable
        Dim loSB As New StringBuilder
        Dim ldtNTPropertyCardDetails As DataTable
        Try
            loSB.Append("SELECT CardDetailID, CardID, CardNo,").Append("ProposalID, SurveyNo,").Append("SheetNo, CardDate,").Append("OwnerCount, CumulativeArea,").Append("AreaDivision, AreaGroupCount,") _
             .Append("PAHCount, PAHGroupCount,").Append("BIChecked, isNull(PlotId,0) as PlotID ").Append("FROM NT_PropCardDetails ").Append("WHERE CardDetailID = CardDetailID")
            ' The single-id path appends no ORDER BY.
            If plCardDetailID <> -1 Then
                loSB.Append(" AND CardDetailID = ").Append(plCardDetailID)
            Else
                If plCardID <> -1 Then loSB.Append(" AND CardID = ").Append(plCardID)
                If plProposalID <> -1 Then loSB.Append(" AND ProposalID = ").Append(plProposalID)
                If plCardNo <> -1 Then loSB.Append(" AND CardNo = ").Append(plCardNo)
                If plPlotID <> -1 Then loSB.Append(" AND PlotID = ").Append(plPlotID)
                ' psSortBy is put into the SQL text only when it consists of letters, digits,
                ' underscores, dots, commas and spaces. Anything else, or an empty string, drops
                ' the ORDER BY without raising an error.
                If psSortBy <> "" AndAlso Regex.IsMatch(psSortBy, "^[A-Za-z0-9_., ]+$") Then
                    loSB.Append(" Order By ").Append(psSortBy)
                    ' DESC is appended after the whole list, so it applies only to the last
                    ' column. With the defaults the text is Order By CardID,CardNo  DESC, which
                    ' sorts CardID ascending and CardNo descending.
                    If pbSortAscending = False Then
                        loSB.Append(" DESC ")
                    End If
                End If
            End If

            ' The first table of GetData's result is returned as it is, with the column names used
            ' in the SELECT.
            ldtNTPropertyCardDetails = GetData(loSB.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetNTPropertyCardDetailsByID = ldtNTPropertyCardDetails
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardDetailsByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the detail fields on the rows picked by the key parameters: CardDetailID if
    ''' given, otherwise CardID narrowed by ProposalID and CardNo. Failures are logged, not reported
    ''' through the return value.
    ''' </summary>
    Public Function UpdateNTPropertyCardDetails(ByVal SurveyNo As String, ByVal SheetNo As String, ByVal CardDate As Date, _
                                                ByVal OwnerCount As Int32, ByVal CumulativeArea As Double, ByVal AreaDivision As String, _
                                                ByVal AreaGroupCount As Int32, ByVal PAHCount As Int32, ByVal PAHGroupCount As Int32, ByVal BIChecked As Byte, _
                                                Optional ByVal CardDetailID As Long = -1, Optional ByVal CardID As Long = -1, Optional ByVal ProposalID As Long = -1, _
                                                Optional ByVal CardNo As Int32 = -1, Optional ByVal PlotId As Int32 = 0)
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            loSB.Append("UPDATE NT_PropCardDetails ").Append("SET SurveyNo = ").Append(GetQuote(SurveyNo, False) & ", ").Append("SheetNo = ").Append(GetQuote(SheetNo, False) & ", ") _
            .Append("CardDate = ").Append(GetQuote(CardDate, False) & ", ").Append("OwnerCount = ").Append(OwnerCount & ", ").Append("CumulativeArea = ").Append(CumulativeArea & ", ") _
            .Append("AreaDivision = ").Append(GetQuote(AreaDivision, False) & ", ").Append("AreaGroupCount = ").Append(AreaGroupCount & ", ").Append("PAHCount = ").Append(PAHCount & ", ") _
            .Append("PAHGroupCount = ").Append(PAHGroupCount & ", ").Append("BIChecked = ").Append(BIChecked)
            ' A PlotId of 0 or less leaves the stored PlotId unchanged, unlike the other fields,
            ' which are always overwritten.
            If PlotId > 0 Then
                loSB.Append(", PlotId = " & CStr(PlotId))
            End If
            ' CardDetailID takes precedence. When it is given, the CardID, ProposalID and CardNo
            ' arguments are not used.
            If CardDetailID <> -1 Then
                loSB.Append(" WHERE CardDetailID = ").Append(CardDetailID)
            Else
                ' Without CardDetailID the update can cover several rows; for example, giving only
                ' CardID rewrites every card number of that card with the same values.
                If CardID <> -1 Then loSB.Append(" WHERE CardID = ").Append(CardID)
                If ProposalID <> -1 Then loSB.Append(" AND ProposalID = ").Append(ProposalID)
                If CardNo <> -1 Then loSB.Append(" AND CardNo = ").Append(CardNo)
            End If
            lbFlag = BeginTrans("TCDataSource")
            UpdateData(loSB.ToString, "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardDetails", ex.Message)
        End Try
    End Function

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Property Card Ownership Details
    ''' </summary>
    ''' <returns>Long</returns>
    ''' ---------------------------------------------------------------------------------------
    Public Function CreateNTPropertyCardOwnershipDetails(ByVal CardDetailID As Long, ByVal ProposalID As Long, ByVal OwnerName As String, ByVal IsProposer As Byte, _
                                                ByVal IndivisualArea As Double, ByVal OwnerGroupNo As String, ByVal OwnerSignStatus As String, _
                                                ByVal Encumbrances As String, ByVal EncumbranceDetails As String, ByVal OwnerType As String, ByVal LeaseCondition As String, ByVal LeaseDate As Date, _
                                                ByVal BIChecked As Byte) As Long

        ' Inserts an owner row for one detail. CardID comes from mlCardID, so the head must be
        ' saved or CardID set first, while CardDetailID and ProposalID come from the caller.
        ' Returns AddData's result, or 0 after a logged failure.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            ' The fourteen columns and fourteen values line up one to one. CardDetailID,
            ' ProposalID, IsProposer, IndivisualArea and BIChecked are appended bare, while every
            ' string and LeaseDate go through GetQuote.
            loSB.Append("INSERT INTO NT_PrpCrdOwnerDetails").Append("(CardID, CardDetailID, ProposalID,").Append("OwnerName, IsProposer,").Append("IndivisualArea, OwnerGroupNo,").Append("OwnerSignStatus, Encumbrances,") _
            .Append("EncumbranceDetails, OwnerType,").Append("LeaseCondition, LeaseDate,").Append("BIChecked) ").Append("VALUES(").Append(Me.mlCardID & ", ").Append(CardDetailID & ", ").Append(ProposalID & ", ") _
            .Append(GetQuote(OwnerName, False) & ", ").Append(IsProposer & ", ").Append(IndivisualArea & ", ").Append(GetQuote(OwnerGroupNo, False) & ", ").Append(GetQuote(OwnerSignStatus, False) & ", ").Append(GetQuote(Encumbrances, False) & ", ") _
            .Append(GetQuote(EncumbranceDetails, False) & ", ").Append(GetQuote(OwnerType, False) & ", ").Append(GetQuote(LeaseCondition, False) & ", ").Append(GetQuote(LeaseDate, False) & ", ").Append(BIChecked & ")")

            lbFlag = BeginTrans("TCDataSource")
            CreateNTPropertyCardOwnershipDetails = AddData(loSB.ToString, "NT_PrpCrdOwnerDetails", "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            CreateNTPropertyCardOwnershipDetails = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardOwnershipDetails", ex.Message)
        End Try
    End Function

    Public Function GetNTPropertyCardOwnershipDetailsByID(Optional ByVal plOwnerDetailID As Long = -1, Optional ByVal plCardDetailID As Long = -1, Optional ByVal plCardID As Long = -1, Optional ByVal plProposalID As Long = -1) As DataTable
        ' Returns owner rows joined to their detail row, so an owner whose CardDetailID has no row
        ' in NT_PropCardDetails is left out. OwnerDetailID, when given, overrides the other
        ' filters; otherwise each filter not left at -1 is ANDed.
        Dim loSB As New StringBuilder
        Dim ldtNTPropertyCardOwnershipDetails As DataTable

        Try
            ' CardID, CardDetailID, ProposalID and BIChecked exist in both joined tables. They are
            ' qualified with NTPCOD and renamed back, so the result shows the owner row's values
            ' under the plain names.
            loSB.Append("SELECT OwnerDetailID, NTPCOD.CardID as CardID,").Append("NTPCOD.CardDetailID as CardDetailID, NTPCOD.ProposalID as ProposalID,").Append("OwnerName, IsProposer,") _
            .Append("IndivisualArea, OwnerGroupNo,").Append("OwnerSignStatus, Encumbrances,").Append("OwnerType, LeaseCondition,").Append("LeaseDate, NTPCOD.BIChecked as BIChecked,").Append("ULCStatus, EncumbranceDetails ").Append("FROM NT_PrpCrdOwnerDetails NTPCOD ").Append("INNER Join NT_PropCardDetails NTPCD ON NTPCD.CardDetailID = NTPCOD.CardDetailID ").Append("WHERE OwnerDetailID = OwnerDetailID")
            If plOwnerDetailID <> -1 Then
                loSB.Append(" AND OwnerDetailID = ").Append(plOwnerDetailID)
            Else
                ' The filters also use the NTPCOD alias so they test the owner row's columns.
                If plCardDetailID <> -1 Then loSB.Append(" AND NTPCOD.CardDetailID = ").Append(plCardDetailID)
                If plCardID <> -1 Then loSB.Append(" AND NTPCOD.CardID = ").Append(plCardID)
                If plProposalID <> -1 Then loSB.Append(" AND NTPCOD.ProposalID = ").Append(plProposalID)
            End If
            ldtNTPropertyCardOwnershipDetails = GetData(loSB.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetNTPropertyCardOwnershipDetailsByID = ldtNTPropertyCardOwnershipDetails
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardOwnershipDetailsByID", ex.Message)
        End Try
    End Function

    Public Function UpdateNTPropertyCardOwnershipDetails(ByVal OwnerName As String, ByVal IsProposer As Byte, _
                                                ByVal IndivisualArea As Double, ByVal OwnerGroupNo As String, _
                                                ByVal OwnerSignStatus As String, ByVal Encumbrances As String, ByVal EncumbranceDetails As String, ByVal OwnerType As String, ByVal LeaseCondition As String, ByVal LeaseDate As Date, _
                                                ByVal BIChecked As Byte, _
                                                Optional ByVal OwnerDetailID As Long = -1, Optional ByVal CardDetailID As Long = -1, _
                                                Optional ByVal CardID As Long = -1, Optional ByVal ProposalID As Long = -1)
        ' Overwrites every owner field on the rows picked by the keys, in order of precedence:
        ' OwnerDetailID, then CardDetailID, then CardID with ProposalID. Failures are only logged.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            loSB.Append("UPDATE NT_PrpCrdOwnerDetails ").Append("SET OwnerName = ").Append(GetQuote(OwnerName, False) & ", ").Append("IsProposer = ").Append(IsProposer & ", ").Append("IndivisualArea = ").Append(IndivisualArea & ", ") _
            .Append("OwnerGroupNo = ").Append(GetQuote(OwnerGroupNo, False) & ", ").Append("OwnerSignStatus = ").Append(GetQuote(OwnerSignStatus, False) & ", ").Append("Encumbrances = ").Append(GetQuote(Encumbrances, False) & ", ") _
            .Append("EncumbranceDetails = ").Append(GetQuote(EncumbranceDetails, False) & ", ").Append("OwnerType = ").Append(GetQuote(OwnerType, False) & ", ").Append("LeaseCondition = ").Append(GetQuote(LeaseCondition, False) & ", ") _
            .Append("LeaseDate = ").Append(GetQuote(LeaseDate, False) & ", ").Append("BIChecked = ").Append(BIChecked)
            ' Example: OwnerDetailID 5 gives WHERE OwnerDetailID = 5 and ignores the other keys.
            ' With only CardDetailID 9, every owner under detail 9 receives the same values.
            If OwnerDetailID <> -1 Then
                loSB.Append(" WHERE OwnerDetailID = ").Append(OwnerDetailID)
            Else
                If (CardDetailID <> -1) Then
                    loSB.Append(" WHERE CardDetailID = ").Append(CardDetailID)
                Else
                    If CardID <> -1 Then loSB.Append(" WHERE CardID = ").Append(CardID)
                    If ProposalID <> -1 Then loSB.Append(" AND ProposalID = ").Append(ProposalID)
                End If
            End If
            lbFlag = BeginTrans("TCDataSource")
            UpdateData(loSB.ToString, "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardOwnershipDetails", ex.Message)
        End Try
    End Function

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Property Card Info Details
    ''' </summary>
    ''' <returns>Long</returns>
    ''' ---------------------------------------------------------------------------------------
    Public Function CreateNTPropertyCardInformationDetails(ByVal CardDetailID As Long, ByVal ProposalID As Long, ByVal PlotNo As String, ByVal Area As String, _
                                                            ByVal PossesionCategory As String, ByVal DEChecked As Byte) As Long

        ' Inserts an information row (plot number, area text, possession category) for one detail,
        ' with CardID again taken from mlCardID. Area is a string here and is quoted, unlike the
        ' numeric Area of the attorney table.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            ' The PossesionCategory argument is written to the column PossesionCat, the name that
            ' the reads in this class use.
            loSB.Append("INSERT INTO NT_PrpCrdInfoDetails").Append("(CardID, CardDetailID, ProposalID,").Append("PlotNo, Area,").Append("PossesionCat, DEChecked) ").Append("VALUES(").Append(Me.mlCardID & ", ").Append(CardDetailID & ", ").Append(ProposalID & ", ") _
            .Append(GetQuote(PlotNo, False) & ", ").Append(GetQuote(Area, False) & ", ").Append(GetQuote(PossesionCategory, False) & ", ").Append(DEChecked & ")")

            lbFlag = BeginTrans("TCDataSource")
            CreateNTPropertyCardInformationDetails = AddData(loSB.ToString, "NT_PrpCrdInfoDetails", "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            CreateNTPropertyCardInformationDetails = 0

            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardInformationDetails", ex.Message)
        End Try
    End Function

    Public Function GetNTPropertyCardInformationDetailsByID(Optional ByVal plInfoDetailID As Long = -1, Optional ByVal plCardDetailID As Long = -1, Optional ByVal plCardID As Long = -1, Optional ByVal plProposalID As Long = -1) As DataTable
        ' Returns information rows from a single table. InfoDetailID overrides the other filters;
        ' otherwise each filter not left at -1 is ANDed.
        Dim loSB As New StringBuilder
        Dim ldtNTPropertyCardInformationDetails As DataTable

        Try
            ' InfoDetailID = InfoDetailID holds for any row with a non-null id, which lets each
            ' filter below begin with AND.
            loSB.Append("SELECT InfoDetailID, CardID,").Append("CardDetailID, ProposalID,").Append("PlotNo, Area,").Append("PossesionCat, DEChecked ").Append("FROM NT_PrpCrdInfoDetails ").Append("WHERE InfoDetailID = InfoDetailID")
            If plInfoDetailID <> -1 Then
                loSB.Append(" AND InfoDetailID = ").Append(plInfoDetailID)
            Else
                If plCardDetailID <> -1 Then loSB.Append(" AND CardDetailID = ").Append(plCardDetailID)
                If plCardID <> -1 Then loSB.Append(" AND CardID = ").Append(plCardID)
                If plProposalID <> -1 Then loSB.Append(" AND ProposalID = ").Append(plProposalID)
            End If
            ldtNTPropertyCardInformationDetails = GetData(loSB.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetNTPropertyCardInformationDetailsByID = ldtNTPropertyCardInformationDetails
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardInformationDetailsByID", ex.Message)
        End Try
    End Function

    Public Function UpdateNTPropertyCardInformationDetails(ByVal PlotNo As String, ByVal Area As String, _
                                                ByVal PossesionCategory As String, ByVal DEChecked As Byte, _
                                                Optional ByVal InfoDetailID As Long = -1, Optional ByVal CardDetailID As Long = -1, _
                                                Optional ByVal CardID As Long = -1, Optional ByVal ProposalID As Long = -1)
        ' Uses the same key precedence as the other child updates: InfoDetailID, then
        ' CardDetailID, then CardID with ProposalID. All four fields are rewritten, DEChecked
        ' included.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            loSB.Append("UPDATE NT_PrpCrdInfoDetails ").Append("SET PlotNo = ").Append(GetQuote(PlotNo, False) & ", ").Append("Area = ").Append(GetQuote(Area, False) & ", ") _
            .Append("PossesionCat = ").Append(GetQuote(PossesionCategory, False) & ", ").Append("DEChecked = ").Append(DEChecked)
            If InfoDetailID <> -1 Then
                loSB.Append(" WHERE InfoDetailID = ").Append(InfoDetailID)
            Else
                If (CardDetailID <> -1) Then
                    loSB.Append(" WHERE CardDetailID = ").Append(CardDetailID)
                Else
                    If CardID <> -1 Then loSB.Append(" WHERE CardID = ").Append(CardID)
                    If ProposalID <> -1 Then loSB.Append(" AND ProposalID = ").Append(ProposalID)
                End If
            End If
            lbFlag = BeginTrans("TCDataSource")
            UpdateData(loSB.ToString, "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardInformationDetails", ex.Message)
        End Try
    End Function

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Propert Card Owner Group Details
    ''' </summary>
    ''' <returns>Long</returns>
    ''' ---------------------------------------------------------------------------------------
    Public Function CreateNTPropertyCardOwnerGroupDetails(ByVal CardDetailID As Long, ByVal ProposalID As Long, ByVal OwnerIDs As String, ByVal GroupArea As Double, _
                                                            ByVal DEChecked As Byte) As Long
        ' Inserts an owner group row for one detail. OwnerIDs is stored as one quoted string,
        ' GroupArea is a Double appended bare, and CardID comes from mlCardID.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            loSB.Append("INSERT INTO NT_PrpCrdOwnerGrpDetails").Append("(CardID, CardDetailID, ProposalID,").Append("OwnerIDs, GroupArea,").Append("DEChecked) ").Append("VALUES(").Append(Me.mlCardID & ", ").Append(CardDetailID & ", ").Append(ProposalID & ", ") _
            .Append(GetQuote(OwnerIDs, False) & ", ").Append(GroupArea & ", ").Append(DEChecked & ")")

            lbFlag = BeginTrans("TCDataSource")
            CreateNTPropertyCardOwnerGroupDetails = AddData(loSB.ToString, "NT_PrpCrdOwnerGrpDetails", "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            CreateNTPropertyCardOwnerGroupDetails = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardOwnerGroupDetails", ex.Message)
        End Try
    End Function

    Public Function GetNTPropertyCardOwnerGroupDetailsByID(Optional ByVal plGroupDetailID As Long = -1, Optional ByVal plCardDetailID As Long = -1, Optional ByVal plCardID As Long = -1, Optional ByVal plProposalID As Long = -1) As DataTable
        ' Returns owner group rows under the same filter rules as the other child reads.
        ' GroupDetailID overrides the rest.
        Dim loSB As New StringBuilder
        Dim ldtNTOwnerGroupDetails As DataTable

        Try
            ' The OwnerIDs column in the result is not the stored text. It is the value of the
            ' database function getOwnerNames, named with the DBUser prefix for TCDataSource and
            ' called with the stored OwnerIDs, the literal 2, ProposalID and CardDetailID. Code
            ' reading OwnerIDs from this table therefore gets the function's output rather than
            ' what the Create and Update methods saved.
            loSB.Append("SELECT GroupDetailID, CardID,").Append("CardDetailID, ProposalID,").Append(DBUser("TCDataSource") & "getOwnerNames(OwnerIDs,2,ProposalID,CardDetailID) as OwnerIDs, GroupArea,").Append("DEChecked ").Append("FROM NT_PrpCrdOwnerGrpDetails ").Append("WHERE GroupDetailID = GroupDetailID")
            If plGroupDetailID <> -1 Then
                loSB.Append(" AND GroupDetailID = ").Append(plGroupDetailID)
            Else
                If plCardDetailID <> -1 Then loSB.Append(" AND CardDetailID = ").Append(plCardDetailID)
                If plCardID <> -1 Then loSB.Append(" AND CardID = ").Append(plCardID)
                If plProposalID <> -1 Then loSB.Append(" AND ProposalID = ").Append(plProposalID)
            End If
            ldtNTOwnerGroupDetails = GetData(loSB.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetNTPropertyCardOwnerGroupDetailsByID = ldtNTOwnerGroupDetails
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardOwnerGroupDetailsByID", ex.Message)
        End Try
    End Function

    Public Function UpdateNTPropertyCardOwnerGroupDetails(ByVal OwnerIDs As String, ByVal GroupArea As Double, _
                                                            ByVal DEChecked As Byte, _
                                                Optional ByVal GroupDetailID As Long = -1, Optional ByVal CardDetailID As Long = -1, _
                                                Optional ByVal CardID As Long = -1, Optional ByVal ProposalID As Long = -1)
        ' Rewrites OwnerIDs, GroupArea and DEChecked, choosing rows by GroupDetailID, then
        ' CardDetailID, then CardID with ProposalID.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            loSB.Append("UPDATE NT_PrpCrdOwnerGrpDetails ").Append("SET OwnerIDs = ").Append(GetQuote(OwnerIDs, False) & ", ").Append("GroupArea = ").Append(GroupArea & ", ") _
            .Append("DEChecked = ").Append(DEChecked)
            If GroupDetailID <> -1 Then
                loSB.Append(" WHERE GroupDetailID = ").Append(GroupDetailID)
            Else
                If (CardDetailID <> -1) Then
                    loSB.Append(" WHERE CardDetailID = ").Append(CardDetailID)
                Else
                    If CardID <> -1 Then loSB.Append(" WHERE CardID = ").Append(CardID)
                    If ProposalID <> -1 Then loSB.Append(" AND ProposalID = ").Append(ProposalID)
                End If
            End If
            lbFlag = BeginTrans("TCDataSource")
            UpdateData(loSB.ToString, "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardOwnerGroupDetails", ex.Message)
        End Try
    End Function

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Property Card Attorny Group Details
    ''' </summary>
    ''' <returns>Long</returns>
    ''' ---------------------------------------------------------------------------------------
    Public Function CreateNTPropertyCardAttornyGroupDetails(ByVal CardDetailID As Long, ByVal ProposalID As Long, ByVal OwnerIDs As String, ByVal GroupNo As String, _
                                                            ByVal PAHSigned As Byte, ByVal BIChecked As Byte) As Long
        ' Inserts an attorney group row. GroupNo is quoted text, PAHSigned and BIChecked are bytes
        ' appended bare, and CardID comes from mlCardID.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            loSB.Append("INSERT INTO NT_PrpCrdAttorGrpDetails").Append("(CardID, CardDetailID, ProposalID,").Append("OwnerIDs, GroupNo,").Append("PAHSigned, BIChecked) ").Append("VALUES(").Append(Me.mlCardID & ", ").Append(CardDetailID & ", ").Append(ProposalID & ", ") _
            .Append(GetQuote(OwnerIDs, False) & ", ").Append(GetQuote(GroupNo, False) & ", ").Append(PAHSigned & ", ").Append(BIChecked & ")")

            lbFlag = BeginTrans("TCDataSource")
            CreateNTPropertyCardAttornyGroupDetails = AddData(loSB.ToString, "NT_PrpCrdAttorGrpDetails", "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            CreateNTPropertyCardAttornyGroupDetails = 0

            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardAttornyGroupDetails", ex.Message)
        End Try
    End Function

    Public Function GetNTPropertyCardAttornyGroupDetailsByID(Optional ByVal plGroupDetailID As Long = -1, Optional ByVal plCardDetailID As Long = -1, Optional ByVal plCardID As Long = -1, Optional ByVal plProposalID As Long = -1) As DataTable
        ' Unlike the owner group read, OwnerIDs is returned here as stored, without going through
        ' getOwnerNames. GroupDetailID overrides the other filters.
        Dim loSB As New StringBuilder
        Dim ldtNTAttornyGroupDetails As DataTable

        Try
            loSB.Append("SELECT GroupDetailID, CardID,").Append("CardDetailID, ProposalID,").Append(" OwnerIDs, GroupNo,").Append("PAHSigned, BIChecked ").Append("FROM NT_PrpCrdAttorGrpDetails ").Append("WHERE GroupDetailID = GroupDetailID")
            If plGroupDetailID <> -1 Then
                loSB.Append(" AND GroupDetailID = ").Append(plGroupDetailID)
            Else
                If plCardDetailID <> -1 Then loSB.Append(" AND CardDetailID = ").Append(plCardDetailID)
                If plCardID <> -1 Then loSB.Append(" AND CardID = ").Append(plCardID)
                If plProposalID <> -1 Then loSB.Append(" AND ProposalID = ").Append(plProposalID)
            End If
            ldtNTAttornyGroupDetails = GetData(loSB.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetNTPropertyCardAttornyGroupDetailsByID = ldtNTAttornyGroupDetails
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardAttornyGroupDetailsByID", ex.Message)
        End Try
    End Function

    Public Function UpdateNTPropertyCardAttornyGroupDetails(ByVal OwnerIDs As String, ByVal GroupNo As String, _
                                                            ByVal PAHSigned As Byte, ByVal BIChecked As Byte, _
                                                Optional ByVal GroupDetailID As Long = -1, Optional ByVal CardDetailID As Long = -1, _
                                                Optional ByVal CardID As Long = -1, Optional ByVal ProposalID As Long = -1)
        ' Chooses rows by GroupDetailID of NT_PrpCrdAttorGrpDetails, then CardDetailID, then
        ' CardID with ProposalID. All four fields are rewritten.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean
        Try
            loSB.Append("UPDATE NT_PrpCrdAttorGrpDetails ").Append("SET OwnerIDs = ").Append(GetQuote(OwnerIDs, False) & ", ").Append("GroupNo = ").Append(GetQuote(GroupNo, False) & ", ") _
            .Append("PAHSigned = ").Append(PAHSigned & ", ").Append("BIChecked = ").Append(BIChecked)
            If GroupDetailID <> -1 Then
                loSB.Append(" WHERE GroupDetailID = ").Append(GroupDetailID)
            Else
                If (CardDetailID <> -1) Then
                    loSB.Append(" WHERE CardDetailID = ").Append(CardDetailID)
                Else
                    If CardID <> -1 Then loSB.Append(" WHERE CardID = ").Append(CardID)
                    If ProposalID <> -1 Then loSB.Append(" AND ProposalID = ").Append(ProposalID)
                End If
            End If
            lbFlag = BeginTrans("TCDataSource")
            UpdateData(loSB.ToString, "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardAttornyGroupDetails", ex.Message)
        End Try
    End Function

    ''' ---------------------------------------------------------------------------------------
    ''' <summary>
    ''' Property Card Attorny Details
    ''' </summary>
    ''' <returns>Long</returns>
    ''' ---------------------------------------------------------------------------------------
    Public Function CreateNTPropertyCardAttornyDetails(ByVal CardDetailID As Long, ByVal ProposalID As Long, ByVal HolderName As String, ByVal GivenByName As String, _
                                                        ByVal Area As Double, ByVal RegNo As String, ByVal BIChecked As Byte) As Long
        ' Inserts an attorney row. HolderName and GivenByName are quoted text, Area is a Double
        ' appended bare, and CardID comes from mlCardID. Returns AddData's result, or 0 after a
        ' logged failure.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean

        Try
            loSB.Append("INSERT INTO NT_PrpCrdAttorDetails").Append("(CardID, CardDetailID, ProposalID,").Append("HolderName, GivenByName,").Append("Area, RegNo,").Append("BIChecked) ").Append("VALUES(").Append(Me.mlCardID & ", ").Append(CardDetailID & ", ").Append(ProposalID & ", ") _
            .Append(GetQuote(HolderName, False) & ", ").Append(GetQuote(GivenByName, False) & ", ").Append(Area & ", ").Append(GetQuote(RegNo, False) & ", ").Append(BIChecked & ")")

            lbFlag = BeginTrans("TCDataSource")
            CreateNTPropertyCardAttornyDetails = AddData(loSB.ToString, "NT_PrpCrdAttorDetails", "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            CreateNTPropertyCardAttornyDetails = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "CreateNTPropertyCardAttornyDetails", ex.Message)
        End Try
    End Function

    Public Function GetNTPropertyCardAttornyDetailsByID(Optional ByVal plAttornyDetailID As Long = -1, Optional ByVal plCardDetailID As Long = -1, Optional ByVal plCardID As Long = -1, Optional ByVal plProposalID As Long = -1) As DataTable
        ' Returns attorney rows joined to their detail row, so rows without a matching detail are
        ' left out. HolderName in the result is the value of getOwnerNames called with the stored
        ' HolderName, the literal 4, ProposalID and CardDetailID, not the stored text.
        Dim loSB As New StringBuilder
        Dim ldtNTPropertyCardAttornyDetails As DataTable

        Try
            ' Columns shared with NT_PropCardDetails are qualified with NTPCAD and renamed back,
            ' so they carry the attorney row's values. The function's arguments are qualified for
            ' the same reason.
            loSB.Append("SELECT AttornyDetailID, NTPCAD.CardID as CardID,").Append("NTPCAD.CardDetailID as CardDetailID, NTPCAD.ProposalID as ProposalID,").Append(DBUser("TCDataSource") & "getOwnerNames( HolderName,4,NTPCAD.ProposalID,NTPCAD.CardDetailID)  as  HolderName, GivenByName,").Append("Area, RegNo,").Append("NTPCAD.BIChecked as BIChecked ").Append("FROM NT_PrpCrdAttorDetails NTPCAD ").Append("INNER Join NT_PropCardDetails NTPCD ON NTPCD.CardDetailID = NTPCAD.CardDetailID ").Append("WHERE AttornyDetailID = AttornyDetailID")
            If plAttornyDetailID <> -1 Then
                loSB.Append(" AND AttornyDetailID = ").Append(plAttornyDetailID)
            Else
                If plCardDetailID <> -1 Then loSB.Append(" AND NTPCAD.CardDetailID = ").Append(plCardDetailID)
                If plCardID <> -1 Then loSB.Append(" AND NTPCAD.CardID = ").Append(plCardID)
                If plProposalID <> -1 Then loSB.Append(" AND NTPCAD.ProposalID = ").Append(plProposalID)
            End If
            ldtNTPropertyCardAttornyDetails = GetData(loSB.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetNTPropertyCardAttornyDetailsByID = ldtNTPropertyCardAttornyDetails
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardAttornyDetailsByID", ex.Message)
        End Try
    End Function

    Public Function UpdateNTPropertyCardAttornyDetails(ByVal HolderName As String, ByVal GivenByName As String, _
                                                        ByVal Area As Double, ByVal RegNo As String, ByVal BIChecked As Byte, _
                                                Optional ByVal AttornyDetailID As Long = -1, Optional ByVal CardDetailID As Long = -1, _
                                                Optional ByVal CardID As Long = -1, Optional ByVal ProposalID As Long = -1)
        ' Stores HolderName as given, and that stored text is what
        ' GetNTPropertyCardAttornyDetailsByID later passes to getOwnerNames. Rows are chosen by
        ' AttornyDetailID, then CardDetailID, then CardID with ProposalID.
        Dim loSB As New StringBuilder
        Dim lbFlag As Boolean

        Try
            loSB.Append("UPDATE NT_PrpCrdAttorDetails ").Append("SET HolderName = ").Append(GetQuote(HolderName, False) & ", ").Append("GivenByName = ").Append(GetQuote(GivenByName, False) & ", ") _
            .Append("Area = ").Append(Area & ", ").Append("RegNo = ").Append(GetQuote(RegNo, False) & ", ").Append("BIChecked = ").Append(BIChecked)
            If AttornyDetailID <> -1 Then
                loSB.Append(" WHERE AttornyDetailID = ").Append(AttornyDetailID)
            Else
                If (CardDetailID <> -1) Then
                    loSB.Append(" WHERE CardDetailID = ").Append(CardDetailID)
                Else
                    If CardID <> -1 Then loSB.Append(" WHERE CardID = ").Append(CardID)
                    If ProposalID <> -1 Then loSB.Append(" AND ProposalID = ").Append(ProposalID)
                End If
            End If
            lbFlag = BeginTrans("TCDataSource")
            UpdateData(loSB.ToString, "TCDataSource", Nothing)
            CommitTrans(lbFlag, "DataSource")
        Catch ex As Exception
            RollBackTrans(lbFlag, "DataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "UpdateNTPropertyCardAttornyDetails", ex.Message)
        End Try
    End Function

    Public Function GetNTPropertyCardDetailsByIDWithPlotDetails(Optional ByVal plCardDetailID As Long = -1, Optional ByVal plCardID As Long = -1, Optional ByVal plProposalID As Long = -1, Optional ByVal plCardNo As Integer = -1) As DataTable
        ' Returns each detail row paired with its information rows through an implicit inner join
        ' on both CardID and CardDetailID. A detail with no information row is left out, and one
        ' with several appears once for each. CardDetailID overrides the other filters.
        Dim loSB As New StringBuilder
        Dim ldtNTPropertyCardDetails As DataTable
        Try
            ' A is NT_PropCardDetails and B is NT_PrpCrdInfoDetails. PlotNo, Area, PossesionCat
            ' and DEChecked come from B; the key columns are read from A.
            loSB.Append("SELECT A.CardDetailID, A.CardID, A.CardNo,").Append("A.ProposalID, SurveyNo,").Append("SheetNo, CardDate,").Append("OwnerCount, CumulativeArea,").Append("AreaDivision, AreaGroupCount,") _
             .Append("PAHCount, PAHGroupCount,").Append("BIChecked ,PlotNo,Area, PossesionCat,DEChecked ").Append("FROM NT_PropCardDetails A,  NT_PrpCrdInfoDetails B ") _
             .Append("WHERE A.CardID = B.CardID AND A.CardDetailID = B.CardDetailID   ")
            If plCardDetailID <> -1 Then
                loSB.Append(" AND A.CardDetailID = ").Append(plCardDetailID)
            Else
                If plCardID <> -1 Then loSB.Append(" AND A.CardID = ").Append(plCardID)
                If plProposalID <> -1 Then loSB.Append(" AND A.ProposalID = ").Append(plProposalID)
                If plCardNo <> -1 Then loSB.Append(" AND A.CardNo = ").Append(plCardNo)
            End If
            ldtNTPropertyCardDetails = GetData(loSB.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetNTPropertyCardDetailsByIDWithPlotDetails = ldtNTPropertyCardDetails
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetNTPropertyCardDetailsByIDWithPlotDetails", ex.Message)
        End Try
    End Function

    Public Function GetPRCardWithPlotDetails(ByVal plProposalID As Long, Optional ByVal plPlotID As Long = -1) As DataTable
        ' Lists one proposal's details that are tied to a plot, together with the plot's PlotDesc.
        ' CumulativeArea is returned as Area and CardDetailID as detailID. plProposalID is
        ' required, and plPlotID narrows the list to one plot when it is not -1.
        Dim objSB As New StringBuilder
        Dim ldtPlotDetails As DataTable
        Try
            objSB.Append("SELECT NTED.CardDetailID as detailID,NTED.ProposalID as ProposalID,").Append("NTED.CumulativeArea as Area,isNull(NTED.PlotId,0) as PlotID,")
            objSB.Append("NTPD.PlotDesc FROM NT_PropCardDetails NTED ")
            ' Because this is an inner join on PlotId, details whose PlotId has no row in
            ' NT_PlotExtractDetails are not returned, and neither are those with a null PlotId,
            ' since a null never compares equal.
            objSB.Append("INNER JOIN NT_PlotExtractDetails NTPD ON NTPD.PlotId = NTED.PlotId ")
            objSB.Append("WHERE NTED.ProposalId =" & plProposalID)
            If plPlotID <> -1 Then
                objSB.Append(" AND NTED.PlotID = ").Append(plPlotID)
            End If
            ldtPlotDetails = GetData(objSB.ToString, "", Nothing, "TCDataSource", Nothing).Tables(0)
            GetPRCardWithPlotDetails = ldtPlotDetails
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "GetPRCardWithPlotDetails", ex.Message)
        End Try
    End Function

    Public Function DeletePRCByID(ByVal plProposalID As Long, Optional ByVal plCardDetailID As Long = -1, Optional ByRef psErrorMsg As String = "") As Boolean
        ' Deletes a whole card or a single detail of a proposal and returns DeleteData's result.
        ' It returns False with psErrorMsg set when GetULCList finds rows for the proposal and
        ' detail, and False after a logged exception.
        Dim objSB As New StringBuilder
        Try
            Dim lbDeleteFlag As Boolean
            Dim ltHeadCard As NTPropertyCard = Nothing
            Dim loNTULC As New NTULCTMC
            ' Any ULC row blocks the delete. The message goes back through psErrorMsg, which is
            ' cleared first so that a call which gets past this check leaves it empty.
            Dim loCardULCDS As DataSet = loNTULC.GetULCList(plProposalID, plCardDetailID)
            lbDeleteFlag = True
            psErrorMsg = ""
            If Not IsNothing(loCardULCDS) Then
                If loCardULCDS.Tables.Count > 0 Then
                    If loCardULCDS.Tables(0).Rows.Count > 0 Then
                        psErrorMsg = "Can not delete Property Card ! First Delete ULC Information !"
                        lbDeleteFlag = False
                    End If
                End If
            End If
            If lbDeleteFlag = True Then
                ' Without a detail id, the proposal's head rows are deleted rather than its detail
                ' rows.
                If plCardDetailID = -1 Then
                    objSB.Append(" DELETE FROM NT_PropCardHead WHERE Proposalid =  ").Append(plProposalID)
                Else
                    Dim ltNTPropertyCard As New NTPropertyCard
                    ' The head is loaded by proposal only. If the proposal has no head, CardCount
                    ' is 0 and the branch below deletes just the detail row.
                    ltNTPropertyCard = ltNTPropertyCard.GetNTPropertyCardHeadByID(plProposalID)
                    ' Example: a CardCount of 1 means the detail being removed is the card's only
                    ' one, so the head for the whole proposal is deleted instead. With CardCount
                    ' 3, only the detail row goes and the head later drops to 2.
                    If (ltNTPropertyCard.CardCount) = 1 Then
                        objSB.Append(" DELETE FROM NT_PropCardHead WHERE Proposalid =  ").Append(plProposalID)
                    Else
                        objSB.Append(" DELETE FROM NT_PropCarddetails WHERE Proposalid = ").Append(plProposalID)
                        objSB.Append(" AND CardDetailID = ").Append(plCardDetailID)
                        ' The header is saved with the lower count only after the DELETE below
                        ' has removed this detail row. The two writes are separate calls.
                        Dim ldtDetail As DataTable = GetNTPropertyCardDetailsByID(plCardDetailID)
                        ' The count is lowered only for a detail that exists and belongs to this
                        ' proposal. An unknown id, or one belonging to another proposal, matches
                        ' nothing in the DELETE and leaves CardCount alone.
                        If ldtDetail.Rows.Count > 0 AndAlso ldtDetail.Rows(0).Item("ProposalID") = plProposalID Then ltHeadCard = ltNTPropertyCard
                    End If
                End If
                ' DeleteData's result is the return value, and it also gates the CardCount update
                ' below.
                DeletePRCByID = DeleteData(objSB.ToString, "TCDataSource", Nothing)
                ' The loaded head carries its stored CardID, so Save here runs
                ' UpdateNTPropertyCardHead. It rewrites ProposalID and CardRemarks with the values
                ' just read, along with the new count.
                If ltHeadCard IsNot Nothing AndAlso DeletePRCByID AndAlso GetNTPropertyCardDetailsByID(plCardDetailID).Rows.Count = 0 Then
                    ltHeadCard.CardCount = ltHeadCard.CardCount - 1
                    ltHeadCard.Save()
                End If
            Else
                ' Reached only when ULC rows were found, so the result is False.
                DeletePRCByID = lbDeleteFlag
            End If
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTPropertyCard", "DeletePRCByID", ex.Message)
        Finally

        End Try
    End Function

End Class
