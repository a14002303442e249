' Stand-in for the maker's CoServer library (its VError error holder), which can't be had here.
' SetErrorMsg keeps the error number and text and hands them on to the DataAccess error log.
Namespace CoServer

    Public Class VError
        Private mlErrNo As Long
        Private msErrMsg As String

        ''' <summary>Keeps the error and writes it to the error log.</summary>
        Public Sub SetErrorMsg(ByVal plErrNo As Long, ByVal psErrMsg As String)
            mlErrNo = plErrNo
            msErrMsg = psErrMsg
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "CoServer", "VError", "SetErrorMsg", plErrNo & ": " & psErrMsg)
        End Sub
    End Class

End Namespace
