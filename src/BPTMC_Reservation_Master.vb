Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports RALNETEC.DataAccess
''' <summary>
''' Holds one reservation's ID, name and short name, reads reservation rows, and inserts or updates
''' a row from those fields; create and update report failures through VErr rather than by throwing.
''' </summary>
Public Class BPTMC_Reservation_Master

#Region "Class Level Variables"
	'******************************************************
	Private mlReservationID As Long = 0
	Private msReservationName As String
    Private msResShortName As String
	'******************************************************
	Public VErr As CoServer.VError
#End Region

#Region "Property Procedures"
	'******************************************************
	Property ResId() As Long
		Get
			ResId = mlReservationID
		End Get
		Set(ByVal Value As Long)
			mlReservationID = Value
		End Set
	End Property
	'******************************************************
    'Reservation Name
	'******************************************************
	Property ReservationName() As String
		Get
			ReservationName = msReservationName
		End Get
		Set(ByVal Value As String)
			msReservationName = Value
		End Set
	End Property
    '******************************************************
    'Reservation Short Name
    '******************************************************
    Property ResShortName() As String
		Get
			ResShortName = msResShortName
		End Get
		Set(ByVal Value As String)
            msResShortName = Value
		End Set
	End Property
#End Region

#Region "Functions And Methods"
    ''' <summary>
    ''' Each filter is optional, and a filter left at its default adds no condition, so calling with
    ''' no arguments returns every row of the table.
    ''' </summary>
    Public Function GetListOfReservation( _
                                    Optional ByVal plResID As Long = 0, _
                                    Optional ByVal psReservationName As String = "", _
                                    Optional ByVal psResShortName As String = "") As DataTable
        '*********************************************************************************'
        ' Function Name         :   GetListOfReservation
        ' Procedure Type        :   public Function
        ' Parameters            :   plResID -   Reservation ID
        '                           psReservationName   -   Reservation Name
        '                           psResShortName  -   ResShortName
        ' Purpose               :   Gets Reservation details from DAO
        '*********************************************************************************'
        Dim strSQL As String
        Dim mdtReservationDetails As DataTable
        Try

            ' The constant true condition lets each optional filter below be appended with " And "
            ' without tracking whether it is the first condition.
            strSQL = "SELECT * from BPMST_Reservation WHERE 1=1"

            ' Zero or a negative ID skips the ID filter, because IDs are matched only when greater
            ' than zero.
            If plResID > 0 Then
                strSQL = strSQL & " And Id = " & plResID
            End If

            ' A name made only of spaces counts as empty and adds no filter.
            If Trim(psReservationName) <> "" Then
                ' ToUpper applies to the whole quoted value and Upper to the column, so the match
                ' ignores case; for example a psReservationName of "ab" compares
                ' Upper(Reservation_Name) against the quoted "AB".
                strSQL = strSQL & " And  Upper(Reservation_Name) like " & clsFunctions.GetQuote(psReservationName, False).ToUpper
            End If

            If Trim(psResShortName) <> "" Then
                strSQL = strSQL & " And  Upper(ResShortName) like " & clsFunctions.GetQuote(psResShortName, False).ToUpper
            End If

            ' Only the first table of the returned DataSet is used.
            mdtReservationDetails = clsDataAccessFunctions.GetData(strSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

            GetListOfReservation = mdtReservationDetails

        Catch ex As Exception
            ' Errors are logged and not rethrown, so on failure the function returns Nothing and
            ' callers must check for that before reading rows.
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPMST_Reservation", "GetListOfReservation", ex.Message)

        Finally
            ' Clearing the local after the return value is assigned does not affect the table
            ' already handed back to the caller.
            mdtReservationDetails = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Unlike GetListOfReservation, the ID is always added to the query, so an ID of 0 produces a
    ''' query for a row whose Id is 0.
    ''' </summary>
    Public Function GetReservation(ByVal plResID As Long) As DataTable
        '*********************************************************************************'
        ' Function Name         :   GetReservation
        ' Procedure Type        :   public Function
        ' Parameters            :  ID of the reservation to be fetched
        '                          
        ' Purpose               :   Gets Reservation details from DAO
        '*********************************************************************************'
        Dim strSQL As String
        Dim mdtReservationDetails As DataTable
        Try

            strSQL = "SELECT * from BPMST_Reservation WHERE Id = " & plResID

            mdtReservationDetails = clsDataAccessFunctions.GetData(strSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

            GetReservation = mdtReservationDetails

        Catch ex As Exception
            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPMST_Reservation", "GetReservation", ex.Message)

        Finally
            mdtReservationDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks whether any other row already uses this name; the row whose ID equals the current
    ''' ResId is excluded, so an update does not clash with its own stored name.
    ''' </summary>
    Private Function DuplicateName(ByVal psReservationName As String) As Boolean
        '*********************************************************************************'
        ' Function Name         :   DuplicateName
        ' Procedure Type        :   private Function
        ' Parameters            :   psReservationName   -   Reservation Name
        ' Purpose               :   Finds if a given Reservation name occurs more than once
        '*********************************************************************************'

        Dim strSQL As String
        Dim dr As DataRow
        Try

            ' The comparison is an exact equality, not the case-folded like used in
            ' GetListOfReservation.
            strSQL = "SELECT ID FROM BPMST_Reservation WHERE " & _
                        " Reservation_Name = " & clsFunctions.GetQuote(psReservationName, False) & " AND " & _
                        " ID <> " & ResId & " "

            ' Rows(0) throws IndexOutOfRangeException when no row matches, and that exception is
            ' how the no-duplicate case is detected.
            dr = clsDataAccessFunctions.GetData(strSQL, "", Nothing, "TCDataSource", Nothing).Tables(0).Rows(0)

            If Not dr Is Nothing Then
                DuplicateName = True
                Exit Function
            End If

            DuplicateName = False
        Catch ex As IndexOutOfRangeException
            ' An empty result reaches here and means the name is free.
            DuplicateName = False
        Catch ex As Exception
            ' Any other failure, such as a query error, is passed to the caller, which in Create
            ' and Update lands in their Catch and triggers the rollback.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same scheme as DuplicateName, applied to the short name column and again excluding the row
    ''' with the current ResId.
    ''' </summary>
    Private Function DuplicateShortName(ByVal psReservationShortName As String) As Boolean
        '*********************************************************************************'
        ' Function Name         :   DuplicateShortName
        ' Procedure Type        :   private Function
        ' Parameters            :   psReservationShortName   -   ShortName
        ' Purpose               :   Finds if a given Short name of reservation is unique or not
        '*********************************************************************************'

        Dim strSQL As String
        Dim dr As DataRow
        Try

            strSQL = "SELECT ID FROM BPMST_Reservation WHERE " & _
                        " ResShortName = " & clsFunctions.GetQuote(psReservationShortName, False) & " AND " & _
                        " ID <> " & ResId & " "

            dr = clsDataAccessFunctions.GetData(strSQL, "", Nothing, "TCDataSource", Nothing).Tables(0).Rows(0)

            If Not dr Is Nothing Then
                DuplicateShortName = True
                Exit Function
            End If

            DuplicateShortName = False
        Catch ex As IndexOutOfRangeException
            ' No matching row means the short name is unused.
            DuplicateShortName = False
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Has no declared return type, so under Option Strict Off it returns Object: the new ID on
    ''' success, and Nothing on failure, where the error is left in VErr instead.
    ''' </summary>
    Public Function CreateReservation()
        '*********************************************************************************'
        ' Function Name         :   CreateReservation
        ' Procedure Type        :   Public Function
        ' Parameters            :   
        ' Purpose               :   Creates a new Reservation
        '*********************************************************************************'

        Dim bTransStarted As Boolean
        Dim strSQL As String
        ' Both uniqueness checks run after the transaction begins, so a duplicate throws into the
        ' Catch and the rollback runs before anything is inserted.
        Try
            'Start Transaction
            bTransStarted = clsDataAccessFunctions.BeginTrans("DataSource")

            'Check for uniqueness of Reservation name
            If DuplicateName(ReservationName) Then
                'If duplicate raise the error
                Throw New Exception("ERROR_DUPLICATE_RESERVATIONNAME")
            End If

            'Check for Uniqueness of shortname
            If DuplicateShortName(ResShortName) Then
                'If duplicate then raise the error saying Short name duplicate
                Throw New Exception("ERROR_DUPLICATE_RESERVATIONSHORTNAME")
            End If

            'Prepare the query
            strSQL = "INSERT INTO BPMST_Reservation(Reservation_Name,ResShortName "
            ' The insert supplies only the two name columns; the ID comes back from AddData.
            strSQL = strSQL & ")" & vbCrLf & "VALUES(" & _
                     clsFunctions.GetQuote(msReservationName, False) & "," & _
                     clsFunctions.GetQuote(msResShortName, False)

            strSQL = strSQL & ")" & vbCrLf

            'Execute
            mlReservationID = clsDataAccessFunctions.AddData(strSQL, "BPMST_Reservation", "TCDataSource", Nothing)

            ' Commit happens only after AddData returns, so any failure in the insert skips the
            ' commit and goes to the rollback in Catch.
            clsDataAccessFunctions.CommitTrans(True, "DataSource")

            CreateReservation = mlReservationID

        Catch ex As Exception

            ' The exception message is used as an error code below, so the two duplicate messages
            ' thrown above must match the Case labels exactly.
            clsDataAccessFunctions.RollBackTrans(True, "DataSource")

            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPMST_Reservation", "CreateReservation", ex.Message)

            VErr = New CoServer.VError
            Dim strErrMsg As String
            strErrMsg = ex.Message

            Dim lErrNo As Long
            ' Duplicate name maps to 5 and duplicate short name to 6; any other exception matches
            ' no case and leaves lErrNo at 0, which is still passed to GetErrorMessage.
            Select Case strErrMsg
                Case "ERROR_DUPLICATE_RESERVATIONNAME"
                    'If duplicate raise the error
                    lErrNo = 5
                Case "ERROR_DUPLICATE_RESERVATIONSHORTNAME"
                    'If duplicate raise the error
                    lErrNo = 6
            End Select
            Dim strMessage As String
            strMessage = ModVariables.GetErrorMessage(lErrNo)
            VErr.SetErrorMsg(lErrNo, strMessage)

        Finally


        End Try
    End Function
    ''' <summary>
    ''' Writes the current name fields to the row whose Id equals the current ResId; it never
    ''' assigns its return value, so it returns Nothing, and success or failure must be judged by
    ''' VErr.
    ''' </summary>
    Public Function UpdateReservation()
        '*********************************************************************************'
        ' Function Name         :   UpdateReservation
        ' Procedure Type        :   Public Function
        ' Parameters            :   
        ' Purpose               :   Updates the Reservation with the values set
        '*********************************************************************************'

        Dim bTransStarted As Boolean
        Dim strSQL As String
        ' The duplicate checks exclude the current ResId, so keeping the same name on the same row
        ' passes, while taking another row's name throws.
        Try
            'Start Transaction
            bTransStarted = clsDataAccessFunctions.BeginTrans("DataSource")

            'Check for uniqueness of Reservation name
            If DuplicateName(ReservationName) Then
                'If duplicate raise the error
                Throw New Exception("ERROR_DUPLICATE_RESERVATIONNAME")
            End If

            'Check for Uniqueness of shortname
            If DuplicateShortName(ResShortName) Then
                'If duplicate then raise the error saying short name duplicate
                Throw New Exception("ERROR_DUPLICATE_RESERVATIONSHORTNAME")
            End If

            'Prepare the query
            strSQL = "UPDATE BPMST_Reservation SET "
            strSQL = strSQL & " Reservation_Name = " & clsFunctions.GetQuote(msReservationName, False) & ","
            strSQL = strSQL & " ResShortName = " & clsFunctions.GetQuote(msResShortName, False)

            ' With ResId still 0 the WHERE clause matches only a row whose Id is 0.
            strSQL = strSQL & " WHERE Id = " & mlReservationID

            'Execute
            clsDataAccessFunctions.UpdateData(strSQL, "TCDataSource", Nothing)

            ' Reached only when the update call did not throw; every failure path goes to the
            ' rollback instead.
            clsDataAccessFunctions.CommitTrans(True, "DataSource")


        Catch ex As Exception

            clsDataAccessFunctions.RollBackTrans(True, "DataSource")

            Call clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "BPMST_Reservation", "UpdateReservation", ex.Message)

            VErr = New CoServer.VError
            Dim strErrMsg As String
            strErrMsg = ex.Message
            Dim lErrNo As Long
            ' Uses the same message-to-number mapping as CreateReservation, 5 for name and 6 for
            ' short name, with 0 for any other error.
            Select Case strErrMsg
                Case "ERROR_DUPLICATE_RESERVATIONNAME"
                    'If duplicate raise the error
                    lErrNo = 5
                Case "ERROR_DUPLICATE_RESERVATIONSHORTNAME"
                    lErrNo = 6
            End Select

            Dim strMessage As String
            strMessage = ModVariables.GetErrorMessage(lErrNo)
            VErr.SetErrorMsg(lErrNo, strMessage)

        Finally


        End Try
    End Function

#End Region

End Class
