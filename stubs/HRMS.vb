' Stand-in for the maker's HRMS library (persons and their posts), which can't be had here.
Namespace HRMS

    Public Class Person
        Public Enum PersonType
            None = 0
        End Enum
    End Class

    Public Class Expert
        Public Function GetExperts(ByVal plArg1 As Long, ByVal psArg2 As String, ByVal psArg3 As String, ByVal psArg4 As String, _
                ByVal psArg5 As String, ByVal psArg6 As String, ByVal piDesignationID As Integer, ByVal psArg8 As String, _
                ByVal psArg9 As String, ByVal psArg10 As String, ByVal psSortColumn As String, ByVal pbArg12 As Boolean, _
                ByVal psArg13 As String, ByVal plArg14 As Long, ByVal psArg15 As String, ByVal psArg16 As String, _
                ByVal psArg17 As String, ByVal psArg18 As String, ByVal psArg19 As String, ByVal psArg20 As String, _
                ByVal psArg21 As String, ByVal psArg22 As String, ByVal pbArg23 As Boolean, ByVal psArg24 As String, _
                ByVal psArg25 As String, ByVal psArg26 As String) As DataTable
            Return Nothing
        End Function
    End Class

End Namespace
