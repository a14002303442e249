' Stand-in for the maker's HRMS library (persons, the posts they hold and their designations), which
' can't be had here. Expert.GetExperts lists the persons of a designation with the posts they hold, from
' the project's Person table (PersonID, Name, PostID, DesignID, and the SiteVisitLastAssignee flag its
' caller reads), sorted on the column named.
Imports System.Collections
Imports System.Data
Imports RALNETEC.DataAccess

Namespace HRMS

    Public Class Person
        ''' <summary>Kind of person (stored as its number, e.g. B_ProjectDetails.InitiatorType);
        ''' numbered as the project's own B_User_OTP.enPersonType.</summary>
        Public Enum PersonType
            None = 0
            Employee = 1
            Consultant = 2
            Developer = 3
        End Enum
    End Class

    Public Class Expert
        ''' <summary>
        ''' The persons of designation piDesignationID, with the posts they hold:
        ''' PersonID, Name, PostID, DesignID and SiteVisitLastAssignee, ordered by psSortColumn
        ''' (e.g. "P.PostID"; P is Person). The other arguments are accepted and not used.
        ''' </summary>
        Public Function GetExperts(ByVal plArg1 As Long, ByVal psArg2 As String, ByVal psArg3 As String, ByVal psArg4 As String, _
                ByVal psArg5 As String, ByVal psArg6 As String, ByVal piDesignationID As Integer, ByVal psArg8 As String, _
                ByVal psArg9 As String, ByVal psArg10 As String, ByVal psSortColumn As String, ByVal pbSortAscending As Boolean, _
                ByVal psArg13 As String, ByVal plArg14 As Long, ByVal psArg15 As String, ByVal psArg16 As String, _
                ByVal psArg17 As String, ByVal psArg18 As String, ByVal psArg19 As String, ByVal psArg20 As String, _
                ByVal psArg21 As String, ByVal psArg22 As String, ByVal pbArg23 As Boolean, ByVal psArg24 As String, _
                ByVal psArg25 As String, ByVal psArg26 As String) As DataTable
            Dim lsSQL As String = "SELECT P.PersonID, P.Name, P.PostID, P.DesignID, P.SiteVisitLastAssignee FROM Person P WHERE P.DesignID = @DesignID"
            Dim lobjParams As New SortedList
            lobjParams.Add("@DesignID", New DBParameter("@DesignID", DbType.Int32, piDesignationID))
            If Trim(psSortColumn) <> "" Then lsSQL &= " ORDER BY " & psSortColumn & If(pbSortAscending, " ASC", " DESC")
            Return clsDataAccessFunctions.GetData(lsSQL, "Person", Nothing, "DataSource", lobjParams).Tables(0)
        End Function
    End Class

End Namespace
