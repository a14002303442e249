' Stand-in for the maker's CSMsgFLow library (the messages of a person, as documents in their inbox),
' which can't be had here. GetMessageDocument lists the proposal messages whose flow targets a person,
' from the tables the project's own inbox queries read (Message, Message$Document, Message_Flow,
' Message_Flow_Target, ELLANO_TemplateProposals). It filters on the arguments its caller gives meaning
' to (message type and subtype, target person, message state, responder status, proposal inward dates)
' and sorts on the column named; the other arguments are accepted and not used.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Text
Imports RALNETEC.DataAccess

Namespace CSMsgFLow

    Public Class Message
        Public Enum enMessageMode
            None = 0
        End Enum
    End Class

    Public Class VMsgDocument
        ''' <summary>
        ''' The messages targeted to piTargetID. A number of -1 and a date of 1/1/1900 give no filter;
        ''' psState and psResponderActive are comma lists ("" gives no filter); pdToDate takes the whole day.
        ''' </summary>
        Public Function GetMessageDocument(ByVal plMsgTypID As Long, ByVal plMsgSubTypID As Long, ByVal plArg3 As Long, ByVal plArg4 As Long, _
                ByVal plArg5 As Long, ByVal plArg6 As Long, ByVal piTargetID As Integer, ByVal psState As String, _
                ByVal psArg9 As String, ByVal psResponderActive As String, ByVal plArg11 As Long, ByVal plArg12 As Long, _
                ByVal psSortColumn As String, ByVal pbSortAscending As Boolean, ByVal psArg15 As String, ByVal pdArg16 As Date, _
                ByVal pdArg17 As Date, ByVal psArg18 As String, ByVal psArg19 As String, ByVal psArg20 As String, _
                ByVal pdFromDate As Date, ByVal pdToDate As Date, ByVal pdArg23 As Date, ByVal pdArg24 As Date, _
                ByVal plArg25 As Long, ByVal plArg26 As Long, ByVal psArg27 As String, ByVal psArg28 As String, _
                ByVal psArg29 As String, ByVal psArg30 As String, ByVal psArg31 As String, ByVal psArg32 As String, _
                ByVal plArg33 As Long, ByVal plArg34 As Long, ByVal psArg35 As String, ByVal psArg36 As String, _
                ByVal psArg37 As String, ByVal psArg38 As String, ByVal psArg39 As String, ByVal psArg40 As String, _
                ByVal psArg41 As String, ByVal psArg42 As String, ByVal pdArg43 As Date, ByVal pdArg44 As Date, _
                ByVal pdArg45 As Date, ByVal pdArg46 As Date, ByVal pdArg47 As Date, ByVal pdArg48 As Date, _
                ByVal psArg49 As String, ByVal penArg50 As Message.enMessageMode, ByVal psArg51 As String, ByVal psArg52 As String, _
                ByVal psArg53 As String, ByVal psArg54 As String, ByVal psArg55 As String, ByVal psArg56 As String, _
                ByVal pdArg57 As Date, ByVal pdArg58 As Date, ByVal psArg59 As String, ByVal plArg60 As Long) As DataTable
            Dim lsSQL As New StringBuilder
            Dim lobjParams As New SortedList
            lsSQL.Append("SELECT Msg.MsgID, Msg.MsgTypID, Msg.MsgSubTypID, Msg.State, MF.FlowID, MF.InwardDate, MT.TargetID, MT.TargetPostID, MT.ResponderActive,") _
                 .Append(" MT.SentDate, PROP.ProposalID, PROP.BCPNO, PROP.TempNo, PROP.InwardDate AS ProposalInwardDate") _
                 .Append(" FROM Message Msg INNER JOIN Message$Document MsgDocument ON MsgDocument.DocId = Msg.MsgID") _
                 .Append(" INNER JOIN Message_Flow MF ON MF.MsgID = Msg.MsgID INNER JOIN Message_Flow_Target MT ON MT.FlowID = MF.FlowID") _
                 .Append(" INNER JOIN ELLANO_TemplateProposals PROP ON PROP.DocId = Msg.MsgID WHERE 1 = 1")
            If plMsgTypID <> -1 Then AddFilter(lsSQL, lobjParams, " AND Msg.MsgTypID = @MsgTypID", "@MsgTypID", DbType.Int32, CInt(plMsgTypID))
            If plMsgSubTypID <> -1 Then AddFilter(lsSQL, lobjParams, " AND Msg.MsgSubTypID = @MsgSubTypID", "@MsgSubTypID", DbType.Int32, CInt(plMsgSubTypID))
            If piTargetID <> -1 Then AddFilter(lsSQL, lobjParams, " AND MT.TargetID = @TargetID", "@TargetID", DbType.Int32, piTargetID)
            AddInFilter(lsSQL, lobjParams, "Msg.State", "@State", psState, DbType.Int32)
            AddInFilter(lsSQL, lobjParams, "MT.ResponderActive", "@ResponderActive", psResponderActive, DbType.String)
            If pdFromDate <> #1/1/1900# Then AddFilter(lsSQL, lobjParams, " AND PROP.InwardDate >= @FromDate", "@FromDate", DbType.DateTime, pdFromDate.Date)
            If pdToDate <> #1/1/1900# Then AddFilter(lsSQL, lobjParams, " AND PROP.InwardDate < @ToDate", "@ToDate", DbType.DateTime, pdToDate.Date.AddDays(1))
            If Trim(psSortColumn) <> "" Then lsSQL.Append(" ORDER BY ").Append(psSortColumn).Append(If(pbSortAscending, " ASC", " DESC"))
            Return clsDataAccessFunctions.GetData(lsSQL.ToString(), "Message", Nothing, "DataSource", lobjParams).Tables(0)
        End Function

        Private Sub AddFilter(ByVal psSQL As StringBuilder, ByVal pobjParams As SortedList, ByVal psCondition As String, ByVal psName As String, ByVal penType As DbType, ByVal pobjValue As Object)
            psSQL.Append(psCondition)
            pobjParams.Add(psName, New DBParameter(psName, penType, pobjValue))
        End Sub

        ''' <summary>"column IN (@p0, @p1 ...)" for the items of a comma list; nothing for an empty list.</summary>
        Private Sub AddInFilter(ByVal psSQL As StringBuilder, ByVal pobjParams As SortedList, ByVal psColumn As String, ByVal psName As String, ByVal psList As String, ByVal penType As DbType)
            Dim lsNames As New List(Of String)
            For Each lsItem As String In Split(If(psList, ""), ",")
                If Trim(lsItem) = "" Then Continue For
                Dim lsParam As String = psName & lsNames.Count
                Dim lobjValue As Object = Trim(lsItem)
                If penType <> DbType.String Then lobjValue = CInt(lobjValue)
                pobjParams.Add(lsParam, New DBParameter(lsParam, penType, lobjValue))
                lsNames.Add(lsParam)
            Next
            If lsNames.Count > 0 Then psSQL.Append(" AND ").Append(psColumn).Append(" IN (").Append(String.Join(", ", lsNames)).Append(")")
        End Sub
    End Class

End Namespace
