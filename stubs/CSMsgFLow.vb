' Stand-in for the maker's CSMsgFLow library (a person's messages), which can't be had here.
Namespace CSMsgFLow

    Public Class Message
        Public Enum enMessageMode
            None = 0
        End Enum
    End Class

    Public Class VMsgDocument
        Public Function GetMessageDocument(ByVal plArg1 As Long, ByVal plArg2 As Long, ByVal plArg3 As Long, ByVal plArg4 As Long, _
                ByVal plArg5 As Long, ByVal plArg6 As Long, ByVal piPersonID As Integer, ByVal psStatus As String, _
                ByVal psArg9 As String, ByVal psArg10 As String, ByVal plArg11 As Long, ByVal plArg12 As Long, _
                ByVal psSortColumn As String, ByVal pbAscending As Boolean, ByVal psArg15 As String, ByVal pdArg16 As Date, _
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
            Return Nothing
        End Function
    End Class

End Namespace
