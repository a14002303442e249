''' <summary>
''' Two sort directions; unnumbered, so ASCENDING is 0 and DESCENDING 1.
''' </summary>
Public Enum SortOrderEnum
    ASCENDING
    DESCENDING
End Enum
