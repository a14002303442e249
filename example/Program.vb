Imports RALNETEC.BPAMS
Imports RALNETEC.DataAccess

''' <summary>
''' Records a site-progress entry of a proposal with two attachments, reads them back and removes
''' one attachment, as the calling program does. Run against the database of src/Database.
''' </summary>
Module Program

    Sub Main()
        ' The inspector who attaches the files must be a Person (GetDetailByParentId joins on it).
        Dim lobjParams As New SortedList From {{"@Name", New DBParameter("@Name", DbType.String, "Site$Inspector")}}
        Dim liInspector As Integer = clsDataAccessFunctions.GetData("INSERT INTO Person (Name) VALUES (@Name) RETURNING PersonId", "", Nothing, "TCDataSource", lobjParams).Tables(0).Rows(0)(0)

        Dim lobjProgress As New B_SiteProgress With {.ProposalID = 101, .Type = 1, .SerialNo = 1, .AttachDate = Today,
            .AttachBy = liInspector, .Remarks = "Plinth level checked", .PlannedDate = Today, .ActualDate = Today}
        lobjProgress.Save()

        For Each lsFile As String In {"north.jpg", "south.jpg"}
            Dim lobjFile As New B_SiteProgressLibrary With {.ParentId = lobjProgress.ID, .AttachmentType = 1, .FileName = lsFile,
                .AttachmentPath = "/uploads/101/" & lsFile, .Direction = If(lsFile.StartsWith("north"), B_SiteProgressLibrary.enDirection.North, B_SiteProgressLibrary.enDirection.South)}
            lobjFile.Save()
        Next

        Dim lobjRead As New B_SiteProgress
        lobjRead.GetMyDetails(lobjProgress.ID)
        Console.WriteLine("Site progress {0} of proposal {1}: {2:yyyy-MM-dd} {3}", lobjRead.ID, lobjRead.ProposalID, lobjRead.AttachDate, lobjRead.Remarks)

        Dim lobjLibrary As New B_SiteProgressLibrary
        Dim lobjRows = lobjLibrary.GetDetailByParentId(lobjProgress.ID).Tables(0).Rows
        For Each lyRow As DataRow In lobjRows
            Console.WriteLine("  attachment {0}: {1} ({2}) by {3}", lyRow("Id"), lyRow("FileName"), CType(lyRow("Direction"), B_SiteProgressLibrary.enDirection), lyRow("AttachByName"))
        Next

        lobjLibrary.DeleteByID(lobjRows(0)("Id"))
        Console.WriteLine("After deleting attachment {0}: {1} attachment(s) left", lobjRows(0)("Id"), lobjLibrary.GetDetailByParentId(lobjProgress.ID).Tables(0).Rows.Count)
    End Sub

End Module
