' Two classes move records between objects and the NT_AllotmentLetterSociety and
' NT_PlotExtractHead tables. Each builds SQL text and hands it to the AddData, GetData, UpdateData
' and DeleteData helpers. In both classes Save inserts or updates depending on whether the
' object's key is above zero. Writes run between BeginTrans and CommitTrans, and the flag
' BeginTrans returns is passed on to CommitTrans or RollBackTrans. NT_PlotExtractHead also owns a
' list of NT_PlotExtractDetails: it saves them after its own row, once the head key is known, and
' GetPlotExtract rebuilds them from a joined query, one detail per row.
#Region "Imports"
Imports System.Text
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
#End Region

#Region "NT_Plots"

Public Class NTAllotmentLetter
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Zero means the letter has no stored row yet. Save updates only when this is above zero, and
    ''' CreateNTAllotmentLetter sets it to the new key, or back to 0 if the insert fails.
    ''' </summary>
    Private mlAllotmentLetterID As Long = 0
    ''' <summary>
    ''' Holds text despite the "md" prefix; it is written to and read from the Area column.
    ''' </summary>
    Private mdAllotmentArea As String
    Private msAddress As String = ""
    Private msPersonToAllot As String = ""
    Private msNameOfSociety As String = ""
    Private msConditionInLetter As String = ""
    Private msAllotmentLetterRemarks As String = ""
    ''' <summary>
    ''' Stays 1/1/1900 until set or loaded, and create and update write it as it is, so a letter
    ''' saved without a date stores that value.
    ''' </summary>
    Private mdAllotmentDate As Date = #1/1/1900#

    Property AllotmentLetterID() As Long
        Get
            Return mlAllotmentLetterID
        End Get
        Set(ByVal Value As Long)
            mlAllotmentLetterID = Value
        End Set
    End Property

    Property ProposalID() As Long
        Get
            Return mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property

    Property AllotmentArea() As String
        Get
            Return mdAllotmentArea
        End Get
        Set(ByVal Value As String)
            mdAllotmentArea = Value
        End Set
    End Property

    Property Address() As String
        Get
            Return msAddress
        End Get
        Set(ByVal Value As String)
            msAddress = Value
        End Set
    End Property

    Property NameOfSociety() As String
        Get
            Return msNameOfSociety
        End Get
        Set(ByVal Value As String)
            msNameOfSociety = Value
        End Set
    End Property
    Property ConditionInLetter() As String
        Get
            Return msConditionInLetter
        End Get
        Set(ByVal Value As String)
            msConditionInLetter = Value
        End Set
    End Property

    Property PersonToAllot() As String
        Get
            Return msPersonToAllot
        End Get
        Set(ByVal Value As String)
            msPersonToAllot = Value
        End Set
    End Property

    Property AllotmentDate() As Date
        Get
            Return mdAllotmentDate
        End Get
        Set(ByVal Value As Date)
            mdAllotmentDate = Value
        End Set
    End Property

    Property AllotmentLetterRemarks() As String
        Get
            Return msAllotmentLetterRemarks
        End Get
        Set(ByVal Value As String)
            msAllotmentLetterRemarks = Value
        End Set
    End Property


#Region "Create NT Allotment Letter"

    ''' <summary>
    ''' Returns the new key from AddData and also keeps it in mlAllotmentLetterID, so a later Save
    ''' on the same object runs the update instead of a second insert.
    ''' </summary>
    Private Function CreateNTAllotmentLetter() As Long

        Dim lsSQL As New StringBuilder
        Dim lblnCreateTrans As Boolean
        Try
            ' The column list and the VALUES list must stay in the same order; ProposalID goes in
            ' as a bare number and every other value goes through GetQuote.
            lsSQL.Append("INSERT INTO NT_AllotmentLetterSociety") _
                .Append("(ProposalID, NameOfSociety, AllotmentDate,") _
                .Append("Address, Area, PersonToAllot, ConditionInLetter,") _
                .Append("AllotmentLetterRemarks) ") _
                .Append("VALUES (") _
                .Append(mlProposalID & ", ") _
                .Append(clsFunctions.GetQuote(msNameOfSociety) & ", ") _
                .Append(clsFunctions.GetQuote(mdAllotmentDate) & ", ") _
                .Append(clsFunctions.GetQuote(msAddress) & ", ") _
                .Append(clsFunctions.GetQuote(mdAllotmentArea) & ", ") _
                .Append(clsFunctions.GetQuote(msPersonToAllot) & ", ") _
                .Append(clsFunctions.GetQuote(msConditionInLetter) & ", ") _
                .Append(clsFunctions.GetQuote(msAllotmentLetterRemarks) & ")")

            ' Keep this one flag for both CommitTrans and RollBackTrans, since each takes the
            ' value BeginTrans returned.
            lblnCreateTrans = BeginTrans()
            mlAllotmentLetterID = AddData(lsSQL.ToString, "NT_AllotmentLetterSociety")
            CreateNTAllotmentLetter = mlAllotmentLetterID

            clsDataAccessFunctions.CommitTrans(lblnCreateTrans)

        Catch ex As Exception
            ' Resetting the key to 0 keeps the object counted as unsaved, so the next Save tries
            ' the insert again.
            clsDataAccessFunctions.RollBackTrans(lblnCreateTrans)
            CreateNTAllotmentLetter = 0
            mlAllotmentLetterID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTAllotmentLetter", "CreateNTAllotmentLetter", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds and returns a separate NTAllotmentLetter and leaves Me untouched. ProposalID is set
    ''' from the argument even when no row matches. If the query throws, the error is logged and the
    ''' unassigned result comes back as Nothing.
    ''' </summary>
    Public Function GetNTAllotmentLetterByID(ByVal plProposalID As Long, Optional ByVal plAllotmentLetterID As Long = 0)

        Dim lobjNTAllotmentLetter As NTAllotmentLetter
        Dim ldtNTAllotmentLetter As DataTable
        Dim lsSQL As New StringBuilder

        Try
            lsSQL.Append("SELECT AllotmentLetterID, ProposalID, NameOfSociety, AllotmentDate,") _
                .Append("Address, Area, PersonToAllot, ConditionInLetter,") _
                .Append("AllotmentLetterRemarks") _
                .Append(" FROM NT_AllotmentLetterSociety") _
                .Append(" WHERE ProposalID = " & plProposalID)

            ' For example, (15, 0) filters only on ProposalID = 15, while (15, 7) adds AND
            ' AllotmentLetterID = 7.
            If plAllotmentLetterID <> 0 Then
                lsSQL.Append(" AND AllotmentLetterID = ").Append(plAllotmentLetterID)
            End If

            ldtNTAllotmentLetter = GetData(lsSQL.ToString).Tables(0)

            lobjNTAllotmentLetter = New NTAllotmentLetter
            lobjNTAllotmentLetter.ProposalID = plProposalID

            ' Only the first row is copied. The query has no ORDER BY, so which row comes first is
            ' left to the database.
            If ldtNTAllotmentLetter.Rows.Count <> 0 Then
                Initialise_NTAllotmentLetter(lobjNTAllotmentLetter, ldtNTAllotmentLetter.Rows(0))
            End If

            GetNTAllotmentLetterByID = lobjNTAllotmentLetter

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTAllotmentLetter", "GetNTAllotmentLetterByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the row's columns one by one into the given object, relying on VB's implicit
    ''' conversion from Object. The Area column lands in AllotmentArea.
    ''' </summary>
    Private Sub Initialise_NTAllotmentLetter(ByRef pyNTAllotmentLetter As NTAllotmentLetter, _
                                             ByVal pdtNTAllotmentLetter As DataRow)


        With pyNTAllotmentLetter
            .AllotmentLetterID = pdtNTAllotmentLetter("AllotmentLetterID")
            .ProposalID = pdtNTAllotmentLetter("ProposalID")
            .NameOfSociety = pdtNTAllotmentLetter("NameOfSociety")
            .AllotmentDate = pdtNTAllotmentLetter("AllotmentDate")
            .Address = pdtNTAllotmentLetter("Address")
            .AllotmentArea = pdtNTAllotmentLetter("Area")
            .PersonToAllot = pdtNTAllotmentLetter("PersonToAllot")
            .ConditionInLetter = pdtNTAllotmentLetter("ConditionInLetter")
            .AllotmentLetterRemarks = pdtNTAllotmentLetter("AllotmentLetterRemarks")

        End With


    End Sub
#End Region

#Region "Update NT Allotment Letter"

    ''' <summary>
    ''' Rewrites every column, ProposalID included, of the row whose key is mlAllotmentLetterID, and
    ''' returns whatever UpdateData returns. On an exception it rolls back and logs, and the
    ''' unassigned result is Nothing.
    ''' </summary>
    Private Function UpdateNTAllotmentLetter()

        Dim lsSQL As New StringBuilder
        Dim lblnCreateTrans As Boolean

        Try
            lsSQL.Append("UPDATE NT_AllotmentLetterSociety ") _
                .Append("SET ProposalID = " & mlProposalID & ", ") _
                .Append("NameOfSociety = " & clsFunctions.GetQuote(msNameOfSociety) & ", ") _
                .Append("AllotmentDate = " & clsFunctions.GetQuote(mdAllotmentDate) & ", ") _
                .Append("Address = " & clsFunctions.GetQuote(msAddress) & ", ") _
                .Append("Area = " & clsFunctions.GetQuote(mdAllotmentArea) & ", ") _
                .Append("PersonToAllot = " & clsFunctions.GetQuote(msPersonToAllot) & ", ") _
                .Append("ConditionInLetter = " & clsFunctions.GetQuote(msConditionInLetter) & ", ") _
                .Append("AllotmentLetterRemarks = " & clsFunctions.GetQuote(msAllotmentLetterRemarks)) _
                .Append(" WHERE AllotmentLetterID  = " & mlAllotmentLetterID)

            lblnCreateTrans = BeginTrans()
            UpdateNTAllotmentLetter = UpdateData(lsSQL.ToString)
            clsDataAccessFunctions.CommitTrans(lblnCreateTrans)

        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnCreateTrans)
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTAllotmentLetter", "UpdateNTAllotmentLetter", ex.Message)
        End Try

    End Function

#End Region

#Region "Save NT Allotment Letter"
    ''' <summary>
    ''' For example, a key of 12 runs the update, while a key of 0 or below runs the insert and
    ''' returns the new key.
    ''' </summary>
    Public Function Save()

        If mlAllotmentLetterID > 0 Then
            Save = UpdateNTAllotmentLetter()
        Else
            Save = CreateNTAllotmentLetter()
        End If

    End Function

#End Region

End Class

#End Region

#Region "NT_PlotExtractHead"
Public Class NT_PlotExtractHead

    Private mlPlotExtactID As Long
    Private mlProposalID As Long
    Private miExtractType As Integer
    Private miNoOfPlot As Integer
    Private miNoOfExtract As Integer
    ''' <summary>
    ''' Holds NT_PlotExtractDetails objects. SaveDetails loops over it with a typed For Each, so an
    ''' element of any other type throws an InvalidCastException there.
    ''' </summary>
    Private mAlPlotExtractDetails As New ArrayList

    ''' <summary>
    ''' Stored as integers in the ExtractType column. GetPlotExtract treats BothExtractType (0) as
    ''' "no filter on type".
    ''' </summary>
    Public Enum enExtractType
        BothExtractType = 0
        A712Extract = 1
        PRC = 2
    End Enum

    Public Property objPlotExtractDetails() As ArrayList
        Get
            Return mAlPlotExtractDetails
        End Get
        Set(ByVal Value As ArrayList)
            mAlPlotExtractDetails = Value
        End Set
    End Property

    Public Property PlotExtactID() As Long
        Get
            Return mlPlotExtactID
        End Get
        Set(ByVal Value As Long)
            mlPlotExtactID = Value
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
    ''' Kept as an Integer and cast back in the getter, so any integer read from the database is
    ''' accepted with no range check.
    ''' </summary>
    Public Property ExtractType() As enExtractType
        Get
            Return CType(miExtractType, enExtractType)
        End Get

        Set(ByVal Value As enExtractType)
            miExtractType = Value
        End Set
    End Property

    Public Property NoOfPlot() As Integer
        Get
            Return miNoOfPlot
        End Get
        Set(ByVal Value As Integer)
            miNoOfPlot = Value
        End Set
    End Property

    Public Property NoOfExtract() As Integer
        Get
            Return miNoOfExtract
        End Get
        Set(ByVal Value As Integer)
            miNoOfExtract = Value
        End Set
    End Property

    Public Sub Save()
        Dim lblnCreateTrans As Boolean
        Dim sSQL As String
        ' Keeps the key from before the call, so a failed save can put it back.
        Dim llPlotExtactID As Long = Me.PlotExtactID

        Try
            lblnCreateTrans = clsDataAccessFunctions.BeginTrans()


            ' A key of 0 or below means insert. The new key is assigned before SaveDetails runs,
            ' so each detail receives the parent key.
            If Me.PlotExtactID <= 0 Then
                sSQL = "INSERT INTO NT_PlotExtractHead (ProposalID,ExtractType,NoOfPlot,NoOfExtract) VALUES  (" & ProposalID & "," & CInt(ExtractType) & "," & Me.NoOfPlot & "," & Me.NoOfExtract & ")"
                PlotExtactID = AddData(sSQL, "NT_PlotExtractHead")
            Else
                sSQL = "UPDATE NT_PlotExtractHead SET ProposalID =" & Me.ProposalID & ",ExtractType =" & CInt(Me.ExtractType) & ",NoOfPlot =" & Me.NoOfPlot & ",NoOfExtract =" & Me.NoOfExtract & " WHERE PlotExtactID =" & Me.PlotExtactID
                UpdateData(sSQL)

            End If

            ' Runs before CommitTrans, after the head row has been inserted or updated.
            SaveDetails()

            clsDataAccessFunctions.CommitTrans(lblnCreateTrans)

        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnCreateTrans)
            ' Restoring the key means a failed first save leaves it at its old value rather than a
            ' key from a rolled-back insert. Throw then passes the error on to the caller.
            PlotExtactID = llPlotExtactID
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "NT_PlotExtractHead", "Save", ex.Message)
            Throw
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Fills Me rather than returning a new object. Rows are appended to the current detail list
    ''' without clearing it first.
    ''' </summary>
    Public Sub GetPlotExtract(ByVal piProposalID As Long, ByVal piExtractType As enExtractType)
        Dim sSQL As String
        Dim oDT As DataTable
        Dim oDR As DataRow
        Dim oPlotExtractDetails As NT_PlotExtractDetails

        Try
            ' The alias gives FillData the head's NoOfExtract under a name of its own, apart from
            ' whatever columns the two * lists return.
            sSQL = " SELECT NT_PlotExtractDetails.*, PEHead.*,PEHead.NoOfExtract as NoOfExtractPEHead FROM NT_PlotExtractDetails " _
                    & " Left Outer join NT_PlotExtractHead PEHead on PEHead.PlotExtactID = NT_PlotExtractDetails.PlotExtactID " _
                    & " WHERE ProposalID = " & piProposalID
            ' For example, PRC appends AND ExtractType = 2, while BothExtractType adds no type
            ' filter.
            If piExtractType <> NT_PlotExtractHead.enExtractType.BothExtractType Then
                sSQL = sSQL & " AND ExtractType = " & piExtractType

            End If
            oDT = GetData(sSQL).Tables(0)
            ' Head fields come from the first row only. With no rows they keep their previous
            ' values and no details are added.
            If (oDT.Rows.Count <> 0) Then
                FillData(oDT.Rows(0))
            End If
            For Each oDR In oDT.Rows
                oPlotExtractDetails = New NT_PlotExtractDetails
                oPlotExtractDetails.FillData(oDR)
                mAlPlotExtractDetails.Add(oPlotExtractDetails)
                oPlotExtractDetails = Nothing
            Next
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "NT_PlotExtractHead", "GetPlotExtract", ex.Message)
        Finally
            oDT = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Maps the joined columns onto the head's properties. ExtractType is assigned from an Object
    ''' and converted to the enum.
    ''' </summary>
    Friend Sub FillData(ByVal dtPlotExtract As DataRow)
        Try
            Me.PlotExtactID = dtPlotExtract("PlotExtactID")
            Me.ProposalID = dtPlotExtract("ProposalID")
            Me.ExtractType = dtPlotExtract("ExtractType")
            Me.NoOfPlot = dtPlotExtract("NoOfPlot")
            Me.NoOfExtract = dtPlotExtract("NoOfExtractPEHead")

        Catch ex As Exception
            Err.Raise(Err.Number, Err.Source, Err.Description)
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "NT_PlotExtractHead", "FillData", ex.Message)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Stamps the head's current key on each detail before saving it, so details of a newly
    ''' inserted head point to the new row.
    ''' </summary>
    Private Sub SaveDetails()
        Dim lobjPlotExtractDetails As NT_PlotExtractDetails

        For Each lobjPlotExtractDetails In mAlPlotExtractDetails
            lobjPlotExtractDetails.PlotExtactID = PlotExtactID
            lobjPlotExtractDetails.Save()
        Next
    End Sub
    ''' <summary>
    ''' The default of -1 deletes every head row for the proposal. For example, (15) removes all of
    ''' proposal 15's heads, and (15, 3) removes only PlotExtactID 3. Only NT_PlotExtractHead is
    ''' touched, and no transaction is opened. On an exception the result stays at the Boolean
    ''' default, False.
    ''' </summary>
    Public Function DeletePlotExtractByID(ByVal plProposalID As Long, Optional ByVal plPlotExtractID As Long = -1) As Boolean
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append(" DELETE FROM NT_PlotExtractHead WHERE Proposalid = ").Append(plProposalID)

            If plPlotExtractID <> -1 Then
                lsSQL.Append(" AND PlotExtactID = ").Append(plPlotExtractID)
            End If

            DeletePlotExtractByID = DeleteData(lsSQL.ToString)

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NT_PlotExtractHead", "DeletePRCByID", ex.Message)
        Finally
        End Try
    End Function


End Class
#End Region
