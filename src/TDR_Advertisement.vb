Imports RALNETEC.DataAccess

''' <summary>
''' Advertisement Details
''' </summary>
Public Class TDR_Advertisement

#Region "Class Variables"

    Private miID As Integer
    Private miFirmID As Integer
    Private mdtOffer_ValidityDate As Date
    Private mdtOfferDate As Date
    Private msRemarks As String
    Private mdSelling_Area As Double
    Private msDRCNo As String
    ''' <summary>
    ''' The value comes from TDR_TransactionSummary.enDRCType and is written to the table as its
    ''' number; GetAdvertisement's CASE turns 1, 2 and 3 into 'Reservation', 'Road' and 'BuiltUp',
    ''' and shows '-' for any other value.
    ''' </summary>
    Private miDRCType As TDR_TransactionSummary.enDRCType
    ''' <summary>
    ''' Stored as a plain Short, so enSellingType (Part = 1, Full = 2) is not enforced and any
    ''' number is saved as given.
    ''' </summary>
    Private miSelling_Type As Short
    Private miStatus As Short
    Public Enum enSellingType
        Part = 1
        Full = 2
    End Enum
#End Region

#Region "Properties"

    Public Property ID() As Integer
        Get
            Return miID
        End Get
        Set(ByVal value As Integer)
            miID = value
        End Set
    End Property
    Public Property FirmID() As Integer
        Get
            Return miFirmID
        End Get
        Set(ByVal value As Integer)
            miFirmID = value
        End Set
    End Property
    Public Property Offer_ValidityDate() As Date
        Get
            Return mdtOffer_ValidityDate
        End Get
        Set(ByVal value As Date)
            mdtOffer_ValidityDate = value
        End Set
    End Property
    Public Property OfferDate() As Date
        Get
            Return mdtOfferDate
        End Get
        Set(ByVal value As Date)
            mdtOfferDate = value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return msRemarks
        End Get
        Set(ByVal value As String)
            msRemarks = value
        End Set
    End Property
    Public Property Selling_Area() As Double
        Get
            Return mdSelling_Area
        End Get
        Set(ByVal value As Double)
            mdSelling_Area = value
        End Set
    End Property
    Public Property DRCNo() As String
        Get
            Return msDRCNo
        End Get
        Set(ByVal value As String)
            msDRCNo = value
        End Set
    End Property
    Public Property DRCType() As TDR_TransactionSummary.enDRCType
        Get
            Return miDRCType
        End Get
        Set(ByVal value As TDR_TransactionSummary.enDRCType)
            miDRCType = value
        End Set
    End Property
    Public Property Selling_Type() As Short
        Get
            Return miSelling_Type
        End Get
        Set(ByVal value As Short)
            miSelling_Type = value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Return miStatus
        End Get
        Set(ByVal value As Short)
            miStatus = value
        End Set
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Save the record
    ''' </summary>
    Public Function Save()
        ' Save inserts a new row and takes its ID from the insert; it never updates an existing
        ' row, so calling it twice writes two rows.
        Try

            Dim sSQL As String
            ' ID is not in the column list, so the row's ID comes from the insert, not from this
            ' object. Numeric fields and DRCType are joined in as numbers, while text and dates go
            ' through GetQuote.
            sSQL = "INSERT INTO TDR_Advertisement" & _
                   "(FirmId, DRCType, DRCNo, Selling_Type, Selling_Area, " & _
                   "OfferDate, Offer_ValidityDate, Remarks, Status )" & vbCrLf & _
                   "VALUES (" & miFirmID & "," & _
                              miDRCType & "," & _
                                GetQuote(msDRCNo, False) & "," & _
                              miSelling_Type & "," & _
                              Selling_Area & "," & _
                                GetQuote(mdtOfferDate, False) & "," & _
                              GetQuote(mdtOffer_ValidityDate, False) & "," & _
                              GetQuote(msRemarks, False) & "," & _
                              miStatus & ")"

            ' The value AddData returns is kept in miID, so after Save the ID property reflects
            ' the inserted row.
            miID = AddData(sSQL, "TDR_Advertisement", "TCDataSource", Nothing)
        Catch ex As Exception
            ' The error is logged and then rethrown, so the caller still sees the failure. Save
            ' has no Return and so yields Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "TDR_Advertisement", "Save", ex.Message)
            Throw
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Get the Advertisement details of specific DRC details
    ''' </summary>
    Public Function GetAdvertisement(Optional ByVal piFirmID As Long = 0, Optional ByVal piDRCType As Integer = 0, Optional ByVal psDRCNo As String = "") As DataTable
        Dim sSQL As String
        Dim dtData As DataTable
        Try
            ' Each advertisement row also carries the firm's name, mobile number, email and
            ' address from the join, plus a readable DRCTypeName.
            sSQL = "Select Id, TA.FirmId, DRCType, DRCNo, Selling_Type, Selling_Area, OfferDate, Offer_ValidityDate, Remarks, Status," & _
                    " FD.FirmName, FD.MobileNo, FD.EmailId, FD.Address, " & _
                    "CASE DRCTYPE WHEN 1 THEN 'Reservation'" & vbTab & "WHEN 2 THEN 'Road'" & _
                    vbTab & "WHEN 3 THEN 'BuiltUp' "

            ' The inner join leaves out advertisements whose FirmId has no B_FirmDetails row. "1 =
            ' 1" lets each optional filter below begin with AND. The validity filter compares
            ' against the current date and time, written in an invariant ISO-style format, so
            ' offers whose validity date has already passed are left out.
            sSQL = sSQL & vbTab & "ELSE '-' END AS DRCTypeName " & _
                                " From TDR_Advertisement TA" & _
                                " Inner Join B_FirmDetails FD On FD.FirmId=TA.FirmId" & _
                                " Where 1 = 1 " & _
                                   "  And Offer_ValidityDate >='" & Now.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"

            ' Zero, which is the default, or a negative value means no firm filter.
            ' GetAdvertisement(5) returns only current offers of firm 5, and GetAdvertisement()
            ' returns every current offer.
            If piFirmID > 0 Then
                sSQL = sSQL & " AND   TA.FirmId = " & piFirmID
            End If
            If piDRCType > 0 Then
                sSQL = sSQL & " AND   TA.DRCType = " & piDRCType
            End If
            ' A blank or all-space DRC number skips this filter. Single quotes are doubled, so A'1
            ' becomes 'A''1' inside the literal.
            If Trim(psDRCNo) <> "" Then
                sSQL = sSQL & " AND   TA.DRCNo ='" & Replace(psDRCNo, "'", "''") & "'"
            End If
            ' Only the first table of the returned DataSet is used.
            dtData = GetData(sSQL, "", Nothing, "TCDataSource", Nothing).Tables(0)

            Return dtData
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates.CALRERA", "TDR_TransactionSummary", "GetDetailById", ex.Message)
            Throw
        Finally
            ' The Finally block runs after Return has already handed back the table, so clearing
            ' these locals does not affect what the caller receives.
            sSQL = Nothing
            dtData = Nothing
        End Try
    End Function

#End Region
 
End Class
