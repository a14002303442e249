' Holds two helper classes without state that take their values as parameters rather than
' properties. RS_FirmDetail updates and reads one RS_FirmDetail row by ID, and RS_Applications
' sets the Status of the RS_Applications row matched by both RefId and ID. Both Update methods
' open a transaction, run the statement through clsDataAccessFunctions.UpdateData, then commit. On
' failure they roll back and log without rethrowing, so callers get no sign that the update
' failed.
Imports System.Globalization
Imports System.Text
Imports RALNETEC.DataAccess

Public Class RS_FirmDetail

#Region "Constants"

#End Region

#Region "Variables and Enumerations and HashMaps"

#End Region

#Region "Properties"

#End Region

#Region "Public Methods (like Save, Delete, GetById, GetAll etc.)"

#Region "Save"

#End Region

#Region "Update"

    ''' <summary>
    ''' Text and date values go through clsFunctions.GetQuote with False as the second argument. The
    ''' two status values arrive as strings and pass through ToSqlNumber, so only a plain integer
    ''' reaches the SQL. A status such as "3a", an empty string or Nothing throws before UpdateData
    ''' runs and lands in the Catch.
    ''' </summary>
    Public Function Update(ByVal piId As Integer, ByVal psAddress3 As String, ByVal psSanctionNo As String, ByVal psSysRegNo As String, ByVal psStatus As String, ByVal psPayStatus As String, ByVal dtRegDate As DateTime)

        Dim bCommitted As Boolean, msSQLUpdateString As String
        Try
            bCommitted = clsDataAccessFunctions.BeginTrans("DataSource")
            msSQLUpdateString = "UPDATE RS_FirmDetail SET "
            msSQLUpdateString = msSQLUpdateString & " Address3 = " & clsFunctions.GetQuote(psAddress3, False)
            msSQLUpdateString = msSQLUpdateString & ", SanctionNo = " & clsFunctions.GetQuote(psSanctionNo, False)
            msSQLUpdateString = msSQLUpdateString & ", SysRegNo = " & clsFunctions.GetQuote(psSysRegNo, False) & ""
            msSQLUpdateString = msSQLUpdateString & ", Status = " & ToSqlNumber(psStatus) & ""
            msSQLUpdateString = msSQLUpdateString & ", PayStatus = " & ToSqlNumber(psPayStatus) & ""
            msSQLUpdateString = msSQLUpdateString & ", RegDate = " & clsFunctions.GetQuote(dtRegDate, False) & ""

            msSQLUpdateString = msSQLUpdateString & " WHERE ID =" & piId

            clsDataAccessFunctions.UpdateData(msSQLUpdateString, "TCDataSource")
            ' CommitTrans and RollBackTrans receive True here whatever BeginTrans returned.
            bCommitted = True
            clsDataAccessFunctions.CommitTrans(bCommitted, "DataSource")
        Catch ex As Exception
            bCommitted = True
            clsDataAccessFunctions.RollBackTrans(bCommitted, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "RS_FirmDetail", "Update", ex.Message)
        Finally
            msSQLUpdateString = Nothing
        End Try

    End Function

    ''' <summary>
    ''' NumberStyles.Integer with InvariantCulture accepts only surrounding whitespace and a leading
    ''' sign, then the Long is reformatted. So " +007 " becomes "7" and "-5" stays "-5", while
    ''' decimals, thousands separators or values beyond the Long range throw.
    ''' </summary>
    Private Shared Function ToSqlNumber(ByVal psValue As String) As String
        Return Long.Parse(psValue.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

#End Region

#Region "GetFirmDetails"

    ''' <summary>
    ''' Selects one firm's row by ID. On an error the failure is logged, and since the Catch has no
    ''' Return the function gives back Nothing.
    ''' </summary>
    Public Function GetFirmDetails(ByVal piId As Integer) As DataSet
        Dim dsDataSet As DataSet
        Dim msSQLSelectString As StringBuilder = New StringBuilder()
        Try
            msSQLSelectString.Append(" Select ID, RegDate, Name, Address3, SanctionNo, SysRegNo, Status, PayStatus, FirmType From RS_FirmDetail ").Append(" Where Id = ").Append(piId)
            dsDataSet = clsDataAccessFunctions.GetData(msSQLSelectString.ToString, , , "TCDataSource")
            Return dsDataSet
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "B_GIFT_UtilityRemarks", "GetRemarksByProposalId", ex.Message)
        Finally
            If dsDataSet IsNot Nothing Then dsDataSet.Dispose()
            dsDataSet = Nothing
            msSQLSelectString = Nothing
        End Try
    End Function

#End Region

#End Region

End Class

Public Class RS_Applications

#Region "Constants"

#End Region

#Region "Variables and Enumerations and HashMaps"

#End Region

#Region "Properties"

#End Region

#Region "Public Methods (like Save, Delete, GetById, GetAll etc.)"

#Region "Save"

#End Region

#Region "Update"

    ''' <summary>
    ''' The row must match both RefId and ID, so a pair that does not belong together updates
    ''' nothing; piStatus is an Int16 and is appended as a bare number.
    ''' </summary>
    Public Function Update(ByVal piRefId As Integer, ByVal piId As Integer, ByVal piStatus As Int16)

        Dim bCommitted As Boolean, msSQLUpdateString As String
        Try
            bCommitted = clsDataAccessFunctions.BeginTrans("DataSource")
            msSQLUpdateString = "UPDATE RS_Applications SET "
            msSQLUpdateString = msSQLUpdateString & " Status = " & piStatus

            msSQLUpdateString = msSQLUpdateString & " WHERE RefId = " & piRefId & " And ID =" & piId

            clsDataAccessFunctions.UpdateData(msSQLUpdateString, "TCDataSource")
            bCommitted = True
            clsDataAccessFunctions.CommitTrans(bCommitted, "DataSource")
        Catch ex As Exception
            bCommitted = True
            clsDataAccessFunctions.RollBackTrans(bCommitted, "DataSource")
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS", "RS_Applications", "Update", ex.Message)
        Finally
            msSQLUpdateString = Nothing
        End Try

    End Function

#End Region

#End Region

End Class
