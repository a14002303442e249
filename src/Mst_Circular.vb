' Holds one circular record (id, description, date, file name, physical path and category) as
' settable properties, and reads the whole circular table for display. The properties are plain
' field wrappers with no validation. Only GetCircular touches the database, and it returns rows
' instead of filling the instance, so the fields and the query work independently of each other.
Option Explicit On
Imports RALNETEC.DataAccess

Public Class Mst_Circular

    '''''' Class Mst_Circular

    ' Primary key
    ''''''''''''''''''''''''''''''''
    '''''''''''primary key''''''''''
    ''''''''''''''''''''''''''''''''

    Private miId As Integer

    Public Property Id() As Integer
        Get
            Return miId
        End Get
        Set(ByVal Value As Integer)
            miId = Value
        End Set
    End Property

    ''' <summary>
    ''' These are the Type column numbers. GetCircular sorts on them, so DCR (1) rows come first,
    ''' then Amendments_GR (2), then Circulars (3), then Notifications (4).
    ''' </summary>
    Public Enum enCircularType
        DCR = 1
        Amendments_GR = 2
        Circulars = 3
        Notifications = 4
    End Enum

    Private msCircularDesc As String
    ''' <summary>
    ''' Starts at 1 January 1900, so an instance whose date was never set reports that date.
    ''' </summary>
    Private mdtCircularDate As Date = #1/1/1900#
    Private msFileName As String
    Private msPhysicalPath As String
    Private miType As Mst_Circular.enCircularType

    Public Property CircularDesc() As String
        Get
            Return msCircularDesc
        End Get
        Set(ByVal Value As String)
            msCircularDesc = Value
        End Set
    End Property

    Public Property CircularDate() As Date
        Get
            Return mdtCircularDate
        End Get
        Set(ByVal Value As Date)
            mdtCircularDate = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return msFileName
        End Get
        Set(ByVal Value As String)
            msFileName = Value
        End Set
    End Property

    Public Property PhysicalPath() As String
        Get
            Return msPhysicalPath
        End Get
        Set(ByVal Value As String)
            msPhysicalPath = Value
        End Set
    End Property

    Public Property Type() As Mst_Circular.enCircularType
        Get
            Return miType
        End Get
        Set(ByVal Value As Mst_Circular.enCircularType)
            miType = Value
        End Set
    End Property

#Region " Data Functions "


    Public Function GetCircular() As DataSet

        Dim lsSQL As String
        Dim lds As New DataSet
        Try

            lsSQL = "SELECT  Id, CircularDesc, CircularDate, FileName, PhysicalPath, Type "
            ' Rows are grouped by type, with the newest first inside each group: a later-dated DCR
            ' row comes before an earlier one, and both come before any Circulars row.
            lsSQL = lsSQL & " FROM Mst_Circular Order by  Type, CircularDate DESC "
            lds = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource", Nothing)
            Return lds

        Catch oExp As Exception
            ' On failure the error is logged and no Return is reached, so the function yields
            ' Nothing and callers must check for it.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS", "Mst_Circular", "GetCircular", oExp.Message)

        Finally
        End Try

    End Function


#End Region

End Class
