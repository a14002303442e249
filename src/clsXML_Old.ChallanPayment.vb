' Reads a payment-detail XML file at msXMLPath and turns the first row of its PAYMENTDETAIL table
' into a table of ID, Area, Rate and Amount rows, with one row per recognised charge.
' readChallanPaymentAMC depends on CreateDataTablePaymentDetailsAMC to rebuild the shared
' dtPaymentDetailsAMC field before any rows are added. The remaining helpers escape markup
' characters, set an attribute on a named element and save the file back, and look up an EnumId
' from Mst_ProposalMaster by type and name.
Imports System.Xml
Imports System.data.oledb
Imports System.Xml.XPath




Partial Public Class clsXML_Old
    'variable declaration

#Region "Challan Payment Gateway"
    ''' <summary>
    ''' Only the first row of PAYMENTDETAIL is read. Rows are added in the file's column order, not
    ''' in ID order. Columns that match no case are skipped, and each rate or amount column is read
    ''' only from the case for its area column, so each charge yields one row. If the file has no
    ''' PAYMENTDETAIL element, mDataTable is Nothing. If that table has no rows, Rows(0) throws.
    ''' </summary>
    Public Function readChallanPaymentAMC() As DataTable
        Dim mDataSet As New DataSet
        Dim mDataTable As DataTable
        Dim mDataColumn As DataColumn
        Dim mdr_PaymentDtls As DataRow
        ' ReadXml infers a table from each repeated element name, so PAYMENTDETAIL must appear as
        ' an element for the lookup below to find it.
        mDataSet.ReadXml(msXMLPath)
        mDataTable = mDataSet.Tables("PAYMENTDETAIL")
        ' Each call assigns a new empty table to dtPaymentDetailsAMC, so rows from an earlier call
        ' do not carry over. The call must come before the With block, which binds to the table
        ' the field holds at that moment.
        CreateDataTablePaymentDetailsAMC()
        Dim mdblTmpVal As Double
        With dtPaymentDetailsAMC
            For Each mDataColumn In mDataTable.Columns
                ' Val keeps only the leading number of the text. For example, "12.5 sqm" gives
                ' 12.5 and "abc" gives 0.
                mdblTmpVal = Val(mDataTable.Rows(0)(mDataColumn.ColumnName))
                ' UCase makes the match case-insensitive, so a column named "areadevresi" also
                ' matches.
                Select Case UCase(mDataColumn.ColumnName)
                    ' For example, AREADEVRESI "100", RATEDEVRESI "5" and AMTDEVRESI "500" give a
                    ' row with ID 7, Area 100, Rate 5 and Amount 500. The amount is taken as
                    ' stored, not computed from area times rate. If the paired rate or amount
                    ' column is absent, the lookup by name throws.
                    Case "AREADEVRESI"
                        mdr_PaymentDtls = .NewRow()
                        mdr_PaymentDtls.BeginEdit()
                        ' The ID column has type String, so the number 7 is stored as "7".
                        mdr_PaymentDtls.Item("ID") = 7
                        mdr_PaymentDtls.Item("Area") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("RATEDEVRESI"))
                        mdr_PaymentDtls.Item("Rate") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("AMTDEVRESI"))
                        mdr_PaymentDtls.Item("Amount") = mdblTmpVal
                        .Rows.Add(mdr_PaymentDtls)
                        ' AcceptChanges leaves the row Unchanged, so the returned table reports no
                        ' pending additions.
                        mdr_PaymentDtls.AcceptChanges()
                    Case "AREADEVCOM"
                        mdr_PaymentDtls = .NewRow()
                        mdr_PaymentDtls.BeginEdit()
                        mdr_PaymentDtls.Item("ID") = 8
                        mdr_PaymentDtls.Item("Area") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("RATEDEVCOM"))
                        mdr_PaymentDtls.Item("Rate") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("AMTDEVCOM"))
                        mdr_PaymentDtls.Item("Amount") = mdblTmpVal
                        .Rows.Add(mdr_PaymentDtls)
                        mdr_PaymentDtls.AcceptChanges()
                    Case "AREADEVIND"
                        mdr_PaymentDtls = .NewRow()
                        mdr_PaymentDtls.BeginEdit()
                        mdr_PaymentDtls.Item("ID") = 9
                        mdr_PaymentDtls.Item("Area") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("RATEDEVIND"))
                        mdr_PaymentDtls.Item("Rate") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("AMTDEVIND"))
                        mdr_PaymentDtls.Item("Amount") = mdblTmpVal
                        .Rows.Add(mdr_PaymentDtls)
                        mdr_PaymentDtls.AcceptChanges()
                    Case "AREASCRUTINYRESI"
                        mdr_PaymentDtls = .NewRow()
                        mdr_PaymentDtls.BeginEdit()
                        mdr_PaymentDtls.Item("ID") = 2
                        mdr_PaymentDtls.Item("Area") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("RATESCRUTINYRESI"))
                        mdr_PaymentDtls.Item("Rate") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("AMTSCRUTINYRESI"))
                        mdr_PaymentDtls.Item("Amount") = mdblTmpVal
                        .Rows.Add(mdr_PaymentDtls)
                        mdr_PaymentDtls.AcceptChanges()
                    Case "AREASCRUTINYCOM"
                        mdr_PaymentDtls = .NewRow()
                        mdr_PaymentDtls.BeginEdit()
                        mdr_PaymentDtls.Item("ID") = 3
                        mdr_PaymentDtls.Item("Area") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("RATESCRUTINYCOM"))
                        mdr_PaymentDtls.Item("Rate") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("AMTSCRUTINYCOM"))
                        mdr_PaymentDtls.Item("Amount") = mdblTmpVal
                        .Rows.Add(mdr_PaymentDtls)
                        mdr_PaymentDtls.AcceptChanges()
                    Case "AREASCRUTINYIND"
                        mdr_PaymentDtls = .NewRow()
                        mdr_PaymentDtls.BeginEdit()
                        mdr_PaymentDtls.Item("ID") = 4
                        mdr_PaymentDtls.Item("Area") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("RATESCRUTINYIND"))
                        mdr_PaymentDtls.Item("Rate") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("AMTSCRUTINYIND"))
                        mdr_PaymentDtls.Item("Amount") = mdblTmpVal
                        .Rows.Add(mdr_PaymentDtls)
                        mdr_PaymentDtls.AcceptChanges()
                    ' COMPUNDFEES and OTHER are flat charges: the column's own value becomes the
                    ' amount, and Area and Rate are set to 0.
                    Case "COMPUNDFEES"
                        mdr_PaymentDtls = .NewRow()
                        mdr_PaymentDtls.BeginEdit()
                        mdr_PaymentDtls.Item("ID") = 5
                        mdr_PaymentDtls.Item("Area") = 0
                        mdr_PaymentDtls.Item("Rate") = 0
                        mdr_PaymentDtls.Item("Amount") = mdblTmpVal
                        .Rows.Add(mdr_PaymentDtls)
                        mdr_PaymentDtls.AcceptChanges()
                    Case "OTHER"
                        mdr_PaymentDtls = .NewRow()
                        mdr_PaymentDtls.BeginEdit()
                        mdr_PaymentDtls.Item("ID") = 52
                        mdr_PaymentDtls.Item("Amount") = mdblTmpVal
                        mdr_PaymentDtls.Item("Area") = 0
                        mdr_PaymentDtls.Item("Rate") = 0
                        .Rows.Add(mdr_PaymentDtls)
                        mdr_PaymentDtls.AcceptChanges()
                    ' The hyphenated columns form a second set of scrutiny charges, with IDs 16 to
                    ' 18 and their own rate and amount columns.
                    Case "AREA-SCRUT-RESI-2"
                        mdr_PaymentDtls = .NewRow()
                        mdr_PaymentDtls.BeginEdit()
                        mdr_PaymentDtls.Item("ID") = 16
                        mdr_PaymentDtls.Item("Area") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("RATE-SCRUT-RESI-2"))
                        mdr_PaymentDtls.Item("Rate") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("AMOUNT-SCRUT-RESI-2"))
                        mdr_PaymentDtls.Item("Amount") = mdblTmpVal
                        .Rows.Add(mdr_PaymentDtls)
                        mdr_PaymentDtls.AcceptChanges()
                    Case "AREA-SCRUT-COMM-2"
                        mdr_PaymentDtls = .NewRow()
                        mdr_PaymentDtls.BeginEdit()
                        mdr_PaymentDtls.Item("ID") = 17
                        mdr_PaymentDtls.Item("Area") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("RATE-SCRUT-COMM-2"))
                        mdr_PaymentDtls.Item("Rate") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("AMOUNT-SCRUT-COMM-2"))
                        mdr_PaymentDtls.Item("Amount") = mdblTmpVal
                        .Rows.Add(mdr_PaymentDtls)
                        mdr_PaymentDtls.AcceptChanges()
                    Case "AREA-SCRUT-IND-2"
                        mdr_PaymentDtls = .NewRow()
                        mdr_PaymentDtls.BeginEdit()
                        mdr_PaymentDtls.Item("ID") = 18
                        mdr_PaymentDtls.Item("Area") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("RATE-SCRUT-IND-2"))
                        mdr_PaymentDtls.Item("Rate") = mdblTmpVal
                        mdblTmpVal = Val(mDataTable.Rows(0)("AMOUNT-SCRUT-IND-2"))
                        mdr_PaymentDtls.Item("Amount") = mdblTmpVal
                        .Rows.Add(mdr_PaymentDtls)
                        mdr_PaymentDtls.AcceptChanges()
                End Select
            Next mDataColumn
        End With
        ' A later call puts a new table in the field, so a table already returned to a caller is
        ' not changed by that call.
        Return dtPaymentDetailsAMC
    End Function
    ''' <summary>
    ''' Its only effect is replacing dtPaymentDetailsAMC. The Double values assigned later are
    ''' converted into the three Decimal columns.
    ''' </summary>
    Private Function CreateDataTablePaymentDetailsAMC()
        dtPaymentDetailsAMC = New DataTable
        With dtPaymentDetailsAMC
            .Columns.Add(New DataColumn("ID", System.Type.GetType("System.String")))
            .Columns.Add(New DataColumn("Area", System.Type.GetType("System.Decimal")))
            .Columns.Add(New DataColumn("Rate", System.Type.GetType("System.Decimal")))
            .Columns.Add(New DataColumn("Amount", System.Type.GetType("System.Decimal")))
        End With
    End Function
#End Region
    ''' <summary>
    ''' Only &amp;, &lt; and &gt; are replaced, and quotes and apostrophes are left as they are. For
    ''' example, "a&gt;b" becomes "a&amp;gt;b".
    ''' </summary>
    Public Function chkForExcapeSequence(ByVal msStr As String) As String

        ' The ampersand must be replaced first, or the entities made by the next two lines would
        ' be escaped again. For example, "A&B<C" gives "A&amp;B&lt;C", not "A&amp;B&amp;lt;C".
        msStr = Replace(msStr, "&", "&amp;")
        msStr = Replace(msStr, "<", "&lt;")
        msStr = Replace(msStr, ">", "&gt;")
        Return msStr
    End Function


    'This function is used for add attribute
    Public Sub addAttribute(ByVal RootName As String, ByVal AttributeName As String, ByVal AttributeValue As String, Optional ByVal indexOfNode As Integer = 0)
        Try
            Dim OXMLDocument As Xml.XmlDocument
            Dim XMLNode As Object

            'This is set to Xml file node where have to save
            OXMLDocument = New Xml.XmlDocument()
            ' Load throws if the file is missing or is not well-formed XML, and the Catch below
            ' passes that exception on.
            OXMLDocument.Load(msXMLPath)

            Dim OXMLDocument1 As Xml.XmlDocument
            OXMLDocument1 = New Xml.XmlDocument()
            ' The edit is made on a second document parsed from the first one's text, and that
            ' second document is what overwrites msXMLPath.
            OXMLDocument1.LoadXml(OXMLDocument.InnerXml)
            ' GetElementsByTagName collects every element with this name anywhere in the document,
            ' in document order, and indexOfNode chooses among them.
            XMLNode = OXMLDocument1.GetElementsByTagName(RootName)

            'Here node is set to that attribute
            Dim xmlElem As Xml.XmlElement
            ' indexOfNode is zero-based. If it is out of range, xmlElem is Nothing, SetAttribute
            ' throws, the Catch passes the exception on, and the file is not saved.
            xmlElem = XMLNode.Item(indexOfNode)

            'Attribute is set to that node

            xmlElem.SetAttribute(AttributeName, AttributeValue)
            OXMLDocument1.Save(msXMLPath)
            Exit Sub
        Catch ex As Exception
            ' Throw with no argument rethrows the original exception with its stack trace intact.
            Throw
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' The return type is undeclared, so the result is an Object holding the first matching row's
    ''' EnumId. isnull turns a null EnumId into 0. If no row matches, Rows(0) throws.
    ''' </summary>
    Public Function GetEnumValues(ByVal miEnum_Value As Integer, ByVal Base_Enum_Text As String)
        ' miEnum_Value is joined into the SQL text as a number, and Base_Enum_Text is passed
        ' through GetQuote first. The Upper calls on both sides make the name match
        ' case-insensitive.
        Dim mstrSQL As String = "SELECT isnull(EnumId,0) as EnumId FROM Mst_ProposalMaster " & _
                          "WHERE EnumType = " & miEnum_Value & " And Upper(Name)= Upper(" & RALNETEC.DataAccess.clsFunctions.GetQuote(Base_Enum_Text, False) & ")"
        Return RALNETEC.DataAccess.clsDataAccessFunctions.GetData(mstrSQL.ToString, "", Nothing, "DataSource", Nothing).Tables(0).Rows(0)("EnumId")
    End Function

End Class
