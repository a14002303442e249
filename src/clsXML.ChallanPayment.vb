' Turns the payment figures in an XML file into a DataTable of fee lines, and adds helpers that
' escape text for XML, set an attribute on an element in that same file, and look up an enum id in
' the database. readChallanPaymentAMC first rebuilds the shared dtPaymentDetailsAMC field through
' CreateDataTablePaymentDetailsAMC, then fills it from the first PAYMENTDETAIL row. Both
' readChallanPaymentAMC and addAttribute work on the file named by msXMLPath, which must point at
' a readable XML file before either is called.
Imports Microsoft.VisualBasic
Imports System.Xml
Imports System.Data
Imports RALNETEC.BL
Imports RALNETEC.DataAccess
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports RALNETEC.Utility.clsDataBase
Imports RALNETEC.Utility

Partial Public Class clsXML


#Region "for the readChallanPayment"


    ''' <summary>
    ''' Only row 0 of PAYMENTDETAIL is read. Each recognised area column becomes one output row
    ''' whose Area is that column's value and whose Rate and Amount come from its matching RATE and
    ''' AMT or AMOUNT columns. COMPUNDFEES and OTHER give rows with only an Amount. Rows are added
    ''' in the order the columns appear in the XML, not by ID, and unrecognised columns are skipped.
    ''' </summary>
    Public Function readChallanPaymentAMC() As DataTable
        Dim dcLoop As DataColumn
        Dim drLoop As DataRow
        Dim ds As New DataSet
        Dim dtPayment As DataTable
        Dim dAmt As Double
        Dim strType As String

        ' A missing PAYMENTDETAIL table leaves dtPayment as Nothing, and a table with no rows
        ' makes Rows(0) throw, so the file must hold at least one PAYMENTDETAIL element.
        ds.ReadXml(msXMLPath)
        dtPayment = ds.Tables("PAYMENTDETAIL")
        ' Replaces the dtPaymentDetailsAMC field with a new empty table, so rows from an earlier
        ' call are not carried over.
        CreateDataTablePaymentDetailsAMC()
        With dtPaymentDetailsAMC
            For Each dcLoop In dtPayment.Columns
                ' Val reads the leading number of the text and gives 0 when there is none, so text
                ' such as "abc" becomes 0 rather than an error.
                dAmt = Val(dtPayment.Rows(0)(dcLoop.ColumnName))
                ' Column names are compared in upper case, so a column spelled AreaDevResi in the
                ' XML also matches its case.
                strType = UCase(dcLoop.ColumnName)

                Select Case strType
                    Case "AREADEVRESI"
                        drLoop = dtPaymentDetailsAMC.NewRow
                        drLoop.BeginEdit()
                        drLoop("ID") = 7
                        drLoop("Area") = dAmt
                        ' Example: AREADEVRESI 120, RATEDEVRESI 15 and AMTDEVRESI 1800 give the
                        ' row ID "7", Area 120, Rate 15, Amount 1800. The amount is taken from the
                        ' file, not computed as area times rate. If the companion column is
                        ' absent, this lookup throws.
                        dAmt = Val(dtPayment.Rows(0)("RATEDEVRESI"))
                        drLoop("Rate") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("AMTDEVRESI"))
                        drLoop("Amount") = dAmt
                        dtPaymentDetailsAMC.Rows.Add(drLoop)
                        ' AcceptChanges marks the added row Unchanged, so GetChanges on the
                        ' returned table does not report it as an addition.
                        drLoop.AcceptChanges()
                    Case "AREADEVCOM"

                        drLoop = dtPaymentDetailsAMC.NewRow
                        drLoop.BeginEdit()
                        drLoop("ID") = 8
                        drLoop("Area") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("RATEDEVCOM"))
                        drLoop("Rate") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("AMTDEVCOM"))
                        drLoop("Amount") = dAmt
                        dtPaymentDetailsAMC.Rows.Add(drLoop)
                        drLoop.AcceptChanges()
                    Case "AREADEVIND"

                        drLoop = dtPaymentDetailsAMC.NewRow
                        drLoop.BeginEdit()
                        drLoop("ID") = 9
                        drLoop("Area") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("RATEDEVIND"))
                        drLoop("Rate") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("AMTDEVIND"))
                        drLoop("Amount") = dAmt
                        dtPaymentDetailsAMC.Rows.Add(drLoop)
                        drLoop.AcceptChanges()
                    Case "AREASCRUTINYRESI"

                        drLoop = dtPaymentDetailsAMC.NewRow
                        drLoop.BeginEdit()
                        drLoop("ID") = 2
                        drLoop("Area") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("RATESCRUTINYRESI"))
                        drLoop("Rate") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("AMTSCRUTINYRESI"))
                        drLoop("Amount") = dAmt
                        dtPaymentDetailsAMC.Rows.Add(drLoop)
                        drLoop.AcceptChanges()
                    Case "AREASCRUTINYCOM"
                        drLoop = dtPaymentDetailsAMC.NewRow
                        drLoop.BeginEdit()
                        drLoop("ID") = 3
                        drLoop("Area") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("RATESCRUTINYCOM"))
                        drLoop("Rate") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("AMTSCRUTINYCOM"))
                        drLoop("Amount") = dAmt
                        dtPaymentDetailsAMC.Rows.Add(drLoop)
                        drLoop.AcceptChanges()

                    Case "AREASCRUTINYIND"

                        drLoop = dtPaymentDetailsAMC.NewRow
                        drLoop.BeginEdit()
                        drLoop("ID") = 4
                        drLoop("Area") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("RATESCRUTINYIND"))
                        drLoop("Rate") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("AMTSCRUTINYIND"))
                        drLoop("Amount") = dAmt
                        dtPaymentDetailsAMC.Rows.Add(drLoop)
                        drLoop.AcceptChanges()
                    ' Case labels must match the column names as spelled in the file, including
                    ' COMPUNDFEES. Area and Rate are set to 0 because this line carries only an
                    ' amount.
                    Case "COMPUNDFEES"

                        drLoop = dtPaymentDetailsAMC.NewRow
                        drLoop.BeginEdit()
                        drLoop("ID") = 5
                        drLoop("Area") = 0
                        drLoop("Rate") = 0
                        drLoop("Amount") = dAmt
                        dtPaymentDetailsAMC.Rows.Add(drLoop)
                        drLoop.AcceptChanges()

                    Case "OTHER"

                        drLoop = dtPaymentDetailsAMC.NewRow
                        drLoop.BeginEdit()
                        drLoop("ID") = 52
                        drLoop("Amount") = dAmt
                        drLoop("Area") = 0
                        drLoop("Rate") = 0
                        dtPaymentDetailsAMC.Rows.Add(drLoop)
                        drLoop.AcceptChanges()

                    ' The second set of scrutiny columns uses hyphenated names, and its companion
                    ' amount column starts with AMOUNT rather than AMT.
                    Case "AREA-SCRUT-RESI-2"

                        drLoop = dtPaymentDetailsAMC.NewRow
                        drLoop.BeginEdit()
                        drLoop("ID") = 16
                        drLoop("Area") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("RATE-SCRUT-RESI-2"))
                        drLoop("Rate") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("AMOUNT-SCRUT-RESI-2"))
                        drLoop("Amount") = dAmt
                        dtPaymentDetailsAMC.Rows.Add(drLoop)
                        drLoop.AcceptChanges()
                    Case "AREA-SCRUT-COMM-2"
                        drLoop = dtPaymentDetailsAMC.NewRow
                        drLoop.BeginEdit()
                        drLoop("ID") = 17
                        drLoop("Area") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("RATE-SCRUT-COMM-2"))
                        drLoop("Rate") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("AMOUNT-SCRUT-COMM-2"))
                        drLoop("Amount") = dAmt
                        dtPaymentDetailsAMC.Rows.Add(drLoop)
                        drLoop.AcceptChanges()

                    Case "AREA-SCRUT-IND-2"

                        drLoop = dtPaymentDetailsAMC.NewRow
                        drLoop.BeginEdit()
                        drLoop("ID") = 18
                        drLoop("Area") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("RATE-SCRUT-IND-2"))
                        drLoop("Rate") = dAmt
                        dAmt = Val(dtPayment.Rows(0)("AMOUNT-SCRUT-IND-2"))
                        drLoop("Amount") = dAmt
                        dtPaymentDetailsAMC.Rows.Add(drLoop)
                        drLoop.AcceptChanges()

                End Select

            Next
        End With
        ' Returns the field itself. A later call replaces the field with a new table and leaves
        ' this returned object as it is.
        readChallanPaymentAMC = dtPaymentDetailsAMC

    End Function


    ''' <summary>
    ''' Declared as a Function with no return value and used for its side effect of building the
    ''' four-column schema. ID is text, so the numeric ids set by readChallanPaymentAMC are stored
    ''' as strings such as "7". Area, Rate and Amount are Decimal, so the Double values from Val are
    ''' converted on assignment.
    ''' </summary>
    Private Function CreateDataTablePaymentDetailsAMC()
        dtPaymentDetailsAMC = New DataTable
        With dtPaymentDetailsAMC
            .Columns.Add(New DataColumn("ID", Type.GetType("System.String")))
            .Columns.Add(New DataColumn("Area", Type.GetType("System.Decimal")))
            .Columns.Add(New DataColumn("Rate", Type.GetType("System.Decimal")))
            .Columns.Add(New DataColumn("Amount", Type.GetType("System.Decimal")))

        End With
    End Function


#End Region

#Region "Advertisement Tower"
    ''' <summary>
    ''' Example: "a&lt;b &amp; c" becomes "a&amp;lt;b &amp;amp; c".
    ''' </summary>
    Public Function chkForExcapeSequence(ByVal msStr As String) As String
        ' Ampersand must be replaced first; otherwise the "&" in "&lt;" would be escaped again
        ' into "&amp;lt;". Only &, < and > are replaced; quotes are left as they are.
        msStr = Replace(msStr, "&", "&amp;")
        msStr = Replace(msStr, "<", "&lt;")
        msStr = Replace(msStr, ">", "&gt;")

        chkForExcapeSequence = msStr
        Exit Function

    End Function
#End Region

    ''' <summary>
    ''' Finds every element named RootName anywhere in the document, in document order. It takes the
    ''' one at indexOfNode (0 means the first) and sets the attribute on it, replacing any existing
    ''' attribute of that name.
    ''' </summary>
    Public Sub addAttribute(ByVal RootName As String, ByVal AttributeName As String, ByVal AttributeValue As String, Optional ByVal indexOfNode As Integer = 0)

        Try
            Dim XmDoc1, XmlDoc2 As System.Xml.XmlDocument
            Dim oNodeList As Object
            Dim oNode As System.Xml.XmlElement
            XmlDoc2 = New System.Xml.XmlDocument
            XmlDoc2.Load(msXMLPath)
            XmDoc1 = New System.Xml.XmlDocument
            ' The loaded document is copied through its InnerXml into a second XmlDocument, and
            ' only that copy is edited and saved.
            XmDoc1.LoadXml(XmlDoc2.InnerXml)
            oNodeList = XmDoc1.GetElementsByTagName(RootName)
            ' An index past the last match gives Nothing here. SetAttribute then throws, so the
            ' file is not saved.
            oNode = oNodeList.Item(indexOfNode)
            oNode.SetAttribute(AttributeName, AttributeValue)
            ' The result overwrites the file it was loaded from. Any failure above leaves the
            ' file unchanged and is passed on to the caller.
            XmDoc1.Save(msXMLPath)
        Catch ex As Exception
            Throw
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Returns the EnumId of the first Mst_ProposalMaster row whose EnumType equals miEnum_Value
    ''' and whose Name equals Base_Enum_Text, compared in upper case on both sides.
    ''' </summary>
    Public Function GetEnumValues(ByVal miEnum_Value As Integer, ByVal Base_Enum_Text As String) As Object
        Dim strSql As String
        strSql = "SELECT isnull(EnumId,0) as EnumId FROM Mst_ProposalMaster WHERE EnumType = " & miEnum_Value & " And Upper(Name)= Upper(" & RALNETEC.DataAccess.clsFunctions.GetQuote(Base_Enum_Text, False) & ")"
        ' isnull turns a null EnumId into 0. When no row matches, Rows(0) throws instead of
        ' returning a value.
        Return RALNETEC.DataAccess.clsDataAccessFunctions.GetData(strSql.ToString(), "", Nothing, "DataSource", Nothing).Tables(0).Rows(0)("EnumId")
    End Function

End Class
