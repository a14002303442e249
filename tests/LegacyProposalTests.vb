Imports RALNETEC.DataAccess
Imports Xunit

''' <summary>
''' The legacy proposal (ELLANO_TemplateProposals) with its annexures A1/A2/B/C and the
''' non-technical summary. Every wide record is filled with a distinct value per property, stored,
''' loaded into a fresh object and compared property by property, then changed and compared again.
''' </summary>
Public Class LegacyProposalTests

    ''' <summary>
    ''' A new instance runs for each test, so the proposal, its annexures, the message links and the
    ''' messages start empty each time.
    ''' </summary>
    Public Sub New()
        Empty("ELLANO_TemplateProposals", "BP_Proposal_AnnexureA1", "BP_Proposal_AnnexureA2", "BP_ProposalMessages",
              "BP_Proposal_AnnexureB", "BP_Project_AnnexureC", "B_Project_AnnexureA1", "B_Project_AnnexureA2",
              "B_Project_AnnexureB", "LORRETOR_NonTechnicaldetails1", "LORRETOR_NonTechnicaldetails2", "Message")
    End Sub

    ''' <summary>Gives every writable text, number, date and enum property its own value, counting up from piSeed.</summary>
    Private Shared Sub Fill(ByVal pobjTarget As Object, ByVal piSeed As Integer)
        ' Only public, writable, non-indexed properties are filled. The seed is raised before the
        ' type check, so every such property takes a number even when its type is skipped;
        ' starting from 0, the first gets 1, as "v1", 1/2/2024 or 1.25. The seed is ByVal, so the
        ' caller's value stays put, and Fill at 500 gives values that all differ from Fill at 0,
        ' which makes an update visible.
        For Each lobjProp As Reflection.PropertyInfo In pobjTarget.GetType().GetProperties()
            If Not lobjProp.CanWrite OrElse lobjProp.GetIndexParameters().Length > 0 Then Continue For
            piSeed += 1
            Dim lobjType As Type = lobjProp.PropertyType
            If lobjType Is GetType(String) Then
                lobjProp.SetValue(pobjTarget, "v" & piSeed)
            ElseIf lobjType Is GetType(Date) Then
                lobjProp.SetValue(pobjTarget, #1/1/2024#.AddDays(piSeed))
            ElseIf lobjType.IsEnum Then
                ' Every enum gets the underlying value 2, so enum properties are the same after
                ' both fills and only their round trip is checked.
                lobjProp.SetValue(pobjTarget, [Enum].ToObject(lobjType, 2))
            ElseIf lobjType Is GetType(Double) OrElse lobjType Is GetType(Integer) OrElse lobjType Is GetType(Long) OrElse lobjType Is GetType(Short) Then
                ' Doubles get a quarter added, so a store that drops the fraction would be caught.
                ' The other number types get the seed converted to their own type, and types not
                ' listed, such as Boolean, keep their defaults.
                lobjProp.SetValue(pobjTarget, Convert.ChangeType(If(lobjType Is GetType(Double), piSeed + 0.25, piSeed), lobjType))
            End If
        Next
    End Sub

    ''' <summary>The properties (other than psSkip) whose values differ between the two objects, as "Name: a &lt;&gt; b".</summary>
    Private Shared Function Differences(ByVal pobjExpected As Object, ByVal pobjActual As Object, ByVal ParamArray psSkip() As String) As List(Of String)
        ' Uses the same property filter as Fill, so only what Fill could set is compared. The
        ' result is a list rather than a Boolean so that a failing Assert.Empty shows each
        ' differing name with both values.
        Dim lobjList As New List(Of String)
        For Each lobjProp As Reflection.PropertyInfo In pobjExpected.GetType().GetProperties()
            If Not lobjProp.CanWrite OrElse lobjProp.GetIndexParameters().Length > 0 OrElse psSkip.Contains(lobjProp.Name) Then Continue For
            Dim lobjA As Object = lobjProp.GetValue(pobjExpected), lobjB As Object = lobjProp.GetValue(pobjActual)
            If Not Object.Equals(lobjA, lobjB) Then lobjList.Add(lobjProp.Name & ": " & Convert.ToString(lobjA) & " <> " & Convert.ToString(lobjB))
        Next
        Return lobjList
    End Function

    Private Shared Sub AddMessage(ByVal piMsgId As Integer, ByVal piType As Integer, ByVal piSubType As Integer)
        ' The joined load finds a proposal only through a Message row whose MsgID equals the
        ' proposal's DocID and whose type and sub-type match, as the tests below show.
        Run("INSERT INTO Message (MsgID, MsgTypID, MsgSubTypID) VALUES (@p0, @p1, @p2)", piMsgId, piType, piSubType)
    End Sub

    ''' <summary>A proposal created through the library with the keys the where-condition flags look for.</summary>
    Private Shared Function CreateProposal(ByVal plDocId As Long, ByVal psBcpNo As String, ByVal pdtInward As Date, ByVal plActionId As Long, ByVal piProjectId As Integer) As Long
        ' Sets each key that one of the condition flags looks up, plus the proposal date whose
        ' year flag 8 checks. CreateProposalAnnexureA sets ProposalID, which is returned.
        Dim lobjProposal As New ProposalAppendixA With {.DocID = plDocId, .VPNo = psBcpNo, .TempNo = "T-" & plDocId, .ProposalDate = pdtInward,
            .AutoDCRRunKey = "K-" & plDocId, .FastTrackNo = "F-" & plDocId, .ActionID = plActionId, .ProjectID = piProjectId, .RevNo = 0}
        lobjProposal.CreateProposalAnnexureA()
        Return lobjProposal.ProposalID
    End Function

    <Fact>
    Public Sub ProposalWithAnnexureAIsCreatedLinkedLoadedAndUpdated()
        Dim lobjProposal As New ProposalAppendixA
        Fill(lobjProposal, 0)
        lobjProposal.CreateProposalAnnexureA()
        Assert.True(lobjProposal.ProposalID > 0)
        ' The create commits its three inserts: no transaction is left open behind it.
        Assert.False(clsDataAccessFunctions.RollBackTrans(True, "DataSource"))
        ' The message link returns the proposal id and stores 77 in BP_ProposalMessages.
        Assert.Equal(lobjProposal.ProposalID, CLng(lobjProposal.createBPProposalMessage(lobjProposal.ProposalID, 77)))
        Assert.Equal(77, CInt(clsDataAccessFunctions.GetValue("SELECT MessageID FROM BP_ProposalMessages", "TCDataSource")))

        Dim lobjLoaded As New ProposalAppendixA
        lobjLoaded.getCALRERAProposalAppendixA(1, lobjProposal.ProposalID)
        ' PrintingFlag is not written by the create; SiteRemarks is no column.
        Assert.Empty(Differences(lobjProposal, lobjLoaded, "PrintingFlag", "SiteRemarks"))
        Assert.True(lobjLoaded.IsBCPNoGenerated)

        ' Fill at 500 also overwrites ProposalID, so the key is set back before the update.
        Fill(lobjLoaded, 500)
        lobjLoaded.ProposalID = lobjProposal.ProposalID
        lobjLoaded.updateProposalAnnexureA()
        Assert.False(clsDataAccessFunctions.RollBackTrans(True, "DataSource"))
        ' The message is keyed by the new DocID so the joined load finds the updated proposal.
        AddMessage(CInt(lobjLoaded.DocID), 3, 17)
        Dim lobjUpdated As New ProposalAppendixA
        lobjUpdated.getProposalAppendixAWithMessage(3, 17, 1, lobjProposal.ProposalID)
        ' The stage has its own update (UpdateProposalStage).
        Assert.Empty(Differences(lobjLoaded, lobjUpdated, "PrintingFlag", "SiteRemarks", "CurrentStage"))
    End Sub

    <Fact>
    Public Sub ProposalConditionFlagsSelectTheProposal()
        Dim llFirst As Long = CreateProposal(10, "B'7", #5/6/2019#, 30, 40)
        Dim llOther As Long = CreateProposal(11, "B8", #5/6/2020#, 31, 41)
        AddMessage(10, 3, 17)
        ' Keys for flags 1 to 9 in order: ProposalID, DocID, ActionID, number, TempNo,
        ' AutoDCRRunKey, FastTrackNo, nothing (flag 8 takes the number and a year), ProjectID. The
        ' quote in "B'7" checks that a key containing a quote still matches.
        Dim lobjKeys As Object() = {llFirst, 10, 30, "B'7", "T-10", "K-10", "F-10", Nothing, 40}
        For liFlag As Integer = 1 To 9
            Dim lobjProposal As New ProposalAppendixA
            If liFlag = 8 Then lobjProposal.getCALRERAProposalAppendixA(8, "B'7", 2019) Else lobjProposal.getCALRERAProposalAppendixA(liFlag, lobjKeys(liFlag - 1))
            Assert.Equal(llFirst, lobjProposal.ProposalID)
        Next
        Dim lobjOther As New ProposalAppendixA
        ' Flag 4 with the other number finds the other proposal, so the flags narrow the search
        ' and don't just return the first row.
        lobjOther.getCALRERAProposalAppendixA(4, "B8")
        Assert.Equal(llOther, lobjOther.ProposalID)

        ' The year narrows flag 8; the message type and sub-type narrow the joined load.
        Dim lobjNone As New ProposalAppendixA
        lobjNone.getCALRERAProposalAppendixA(8, "B'7", 2020)
        Assert.Equal(0L, lobjNone.ProposalID)
        lobjNone.getProposalAppendixAWithMessage(3, 18, 1, llFirst)
        Assert.Equal(0L, lobjNone.ProposalID)
        lobjNone.getProposalAppendixAWithMessage(3, 17, 1, llOther)
        Assert.Equal(0L, lobjNone.ProposalID)
        lobjNone.getProposalAppendixAWithMessage(3, 17, 4, "B'7")
        Assert.Equal(llFirst, lobjNone.ProposalID)
    End Sub

    <Fact>
    Public Sub UnknownConditionFlagLoadsNothing()
        CreateProposal(12, "B9", #1/2/2021#, 1, 1)
        Dim lobjProposal As New ProposalAppendixA
        ' Flag 10 is outside 1 to 9 and leaves ProposalID 0.
        lobjProposal.getCALRERAProposalAppendixA(10, 12)
        Assert.Equal(0L, lobjProposal.ProposalID)
        ' No B annexure row exists, so the load misses. NetArea keeps its 5, showing that a miss
        ' does not reset the object.
        Dim lobjB As New ProposalAppendixB With {.NetArea = 5}
        lobjB.getCALRERAProposalAppendixB(1, 12)
        Assert.Equal(0L, lobjB.ProposalID)
        Assert.Equal(5.0, lobjB.NetArea)
    End Sub

    <Fact>
    Public Sub ProcessAndProposalAreRemovedThroughTheProcedures()
        Dim llProposal As Long = CreateProposal(20, "B20", #1/2/2021#, 1, 1)
        Dim lobjProposal As New ProposalAppendixA
        AddMessage(20, 3, 17)
        AddMessage(21, 4, 1)
        ' Message 21 is linked to the proposal, while message 20 belongs to it through its DocID.
        lobjProposal.createBPProposalMessage(llProposal, 21)

        ' DeleteProcess removes message 21 and its link but leaves message 20, so the joined load
        ' still finds the proposal. DeleteFiles, given the proposal id and DocID, then removes the
        ' proposal, message 20 and the A2 rows.
        Assert.True(lobjProposal.DeleteProcess(21))
        Assert.Equal(1, CInt(clsDataAccessFunctions.GetValue("SELECT COUNT(*) FROM Message", "TCDataSource")))
        Assert.Equal(0, CInt(clsDataAccessFunctions.GetValue("SELECT COUNT(*) FROM BP_ProposalMessages", "TCDataSource")))
        lobjProposal.getProposalAppendixAWithMessage(3, 17, 1, llProposal)
        Assert.Equal(llProposal, lobjProposal.ProposalID)

        Assert.True(lobjProposal.DeleteFiles(CInt(llProposal), 20))
        Dim lobjGone As New ProposalAppendixA
        lobjGone.getCALRERAProposalAppendixA(1, llProposal)
        Assert.Equal(0L, lobjGone.ProposalID)
        Assert.Equal(0, CInt(clsDataAccessFunctions.GetValue("SELECT COUNT(*) FROM Message", "TCDataSource")))
        Assert.Equal(0, CInt(clsDataAccessFunctions.GetValue("SELECT COUNT(*) FROM BP_Proposal_AnnexureA2", "TCDataSource")))
    End Sub

    <Fact>
    Public Sub AnnexureBIsCreatedLoadedAndUpdated()
        Dim lobjAnnexure As New ProposalAppendixB
        Fill(lobjAnnexure, 0)
        ' ProposalID comes from Fill and is read back after the create.
        lobjAnnexure.CreateProposalAnnexureB()
        Dim lobjLoaded As New ProposalAppendixB
        lobjLoaded.getCALRERAProposalAppendixB(1, lobjAnnexure.ProposalID)
        Assert.Empty(Differences(lobjAnnexure, lobjLoaded))

        Fill(lobjLoaded, 500)
        lobjLoaded.ProposalID = lobjAnnexure.ProposalID
        lobjLoaded.updateProposalAnnexureB()
        ' Flags 1, 2 and 3 all select by ProposalID.
        For liFlag As Integer = 1 To 3
            Dim lobjUpdated As New ProposalAppendixB
            ' The id is passed as text here.
            lobjUpdated.getCALRERAProposalAppendixB(liFlag, CStr(lobjAnnexure.ProposalID))
            Assert.Empty(Differences(lobjLoaded, lobjUpdated))
        Next
    End Sub

    <Fact>
    Public Sub AnnexureCIsSavedLoadedAndUpdated()
        Dim lobjAnnexure As New ProposalAppendixC
        Fill(lobjAnnexure, 0)
        ' Save and Update key on ProposalId, which Fill has set.
        lobjAnnexure.Save()
        Dim lobjLoaded As New ProposalAppendixC
        lobjLoaded.GetDetailByProposalId(lobjAnnexure.ProposalId)
        Assert.Empty(Differences(lobjAnnexure, lobjLoaded))

        Fill(lobjLoaded, 500)
        lobjLoaded.ProposalId = lobjAnnexure.ProposalId
        lobjLoaded.Update()
        Dim lobjUpdated As New ProposalAppendixC
        lobjUpdated.GetDetailByProposalId(lobjAnnexure.ProposalId)
        Assert.Empty(Differences(lobjLoaded, lobjUpdated))
        ' A row that can't be read is an error to the caller, as a failed save or update is.
        Run("INSERT INTO BP_Project_AnnexureC (ProposalId) VALUES (42)")
        Assert.ThrowsAny(Of Exception)(Function() New ProposalAppendixC().GetDetailByProposalId(42))
    End Sub

    <Theory>
    <InlineData(GetType(B_Project_AnnexureA1))>
    <InlineData(GetType(B_Project_AnnexureA2))>
    <InlineData(GetType(B_Project_AnnexureB))>
    Public Sub ProjectAnnexureIsSavedLoadedUpdatedAndDeleted(ByVal pobjType As Type)
        ' The objects are typed Object, so Fill and Differences see the real type's properties and
        ' the member calls are late bound. Save returns the ProposalID it wrote.
        Dim lobjAnnexure As Object = Activator.CreateInstance(pobjType)
        Fill(lobjAnnexure, 0)
        Dim liProposalId As Integer = CInt(lobjAnnexure.ProposalID)
        Assert.Equal(CLng(liProposalId), CLng(lobjAnnexure.Save()))
        Dim lobjLoaded As Object = Activator.CreateInstance(pobjType)
        lobjLoaded.GetByProposalID(liProposalId)
        Assert.Empty(Differences(lobjAnnexure, lobjLoaded))

        Fill(lobjLoaded, 500)
        ' Fill at 500 overwrote the key, so it is set back.
        lobjLoaded.ProposalID = liProposalId
        lobjLoaded.Update()
        Dim lobjUpdated As Object = Activator.CreateInstance(pobjType)
        lobjUpdated.GetByProposalID(liProposalId)
        Assert.Empty(Differences(lobjLoaded, lobjUpdated))

        ' After the delete a load finds nothing and says so by a zero key.
        lobjUpdated.DeleteByProposalID(liProposalId)
        lobjUpdated.GetByProposalID(liProposalId)
        Assert.Equal(0L, CLng(lobjUpdated.ProposalID))
    End Sub

    <Fact>
    Public Sub ProjectAnnexureLoadThatCannotReachItsSourceIsLogged()
        ' The failed read is logged and the annexure stays unloaded; the caller sees no exception.
        Dim lobjAnnexure As New B_Project_AnnexureA1
        lobjAnnexure.GetByProposalID(1, "NoSuchSource")
        Assert.Equal(0L, CLng(lobjAnnexure.ProposalID))
    End Sub

    <Fact>
    Public Sub NonTechnicalDetailsAreCreatedLoadedAndUpdated()
        Dim lobjDetails As New LORRETORNonTechnicaldetails
        Fill(lobjDetails, 0)
        ' The create returns the ProposalId it wrote. The update takes the same flag and id as the
        ' load to pick its row.
        Assert.Equal(lobjDetails.ProposalId, CLng(lobjDetails.CreateNonTechnicaldetails()))
        Dim lobjLoaded As New LORRETORNonTechnicaldetails
        lobjLoaded.GetLORRETORNonTechnicaldetailsRecord(1, lobjDetails.ProposalId)
        Assert.Empty(Differences(lobjDetails, lobjLoaded))

        Fill(lobjLoaded, 500)
        lobjLoaded.ProposalId = lobjDetails.ProposalId
        lobjLoaded.UpdateNonTechnicaldetails(1, lobjDetails.ProposalId)
        Dim lobjUpdated As New LORRETORNonTechnicaldetails
        lobjUpdated.GetLORRETORNonTechnicaldetailsRecord(1, lobjDetails.ProposalId)
        Assert.Empty(Differences(lobjLoaded, lobjUpdated))
    End Sub

End Class
