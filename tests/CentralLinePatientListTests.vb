Imports Xunit

' The page's jobs, through the site that ./start.sh serves.
Public Class CentralLinePatientListTests

    Private Shared Function NewPatient() As String
        ' A 13-character patient number, "T" plus 12 hex digits, so each test sees only the rows
        ' it saved itself.
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    <Fact>
    Public Sub Open_ListsOnlyThatPatientsSavedEntries()
        Dim ptNo As String = NewPatient()
        Dim page As New PageClient(ptNo)
        Assert.Equal(0, page.RowCount())
        ' Adding only changes the page's list; nothing reaches the database until btnSave posts.
        page.AddItem("02/11/2026 07:45:00 AM")
        page.PostBack("btnSave")

        ' A fresh GET, so the row shown here must come from the database and not from page state.
        Dim reopened As New PageClient(ptNo)
        Assert.Equal(1, reopened.RowCount())
        Assert.Contains("02/11/2026 07:45:00 AM", reopened.Html)
        Dim other As New PageClient(NewPatient())
        Assert.Equal(0, other.RowCount())
    End Sub

    <Fact>
    Public Sub Save_StoresEntriesAndUpdatesThemOnTheNextSave()
        Dim ptNo As String = NewPatient()
        Dim page As New PageClient(ptNo)
        page.AddItem("01/12/2026 08:30:00 AM")
        ' A second row that has a removal date, to check the stored removal text comes back.
        page.AddItem("05/12/2026 02:15:00 PM", "10/12/2026 09:00:00 AM")
        page.PostBack("btnSave")
        Assert.Contains("ShowError('Info','Data Saved');", page.Html)

        page = New PageClient(ptNo)
        Assert.Equal(2, page.RowCount())
        Assert.Contains("05/12/2026 02:15:00 PM", page.Html)
        Assert.Contains("10/12/2026 09:00:00 AM", page.Html)

        ' Edit row 0, then add it again with the same insert date. That changes row 0 instead of
        ' appending, and the save then updates the same serial, so the count stays 2.
        page.ClickEdit(0)
        page.AddItem("01/12/2026 08:30:00 AM", "03/12/2026 11:00:00 AM")
        page.PostBack("btnSave")
        page = New PageClient(ptNo)
        Assert.Equal(2, page.RowCount())
        Assert.Contains("03/12/2026 11:00:00 AM", page.Html)
    End Sub

    <Fact>
    Public Sub Save_WithNoEntries_Warns()
        Dim page As New PageClient(NewPatient())
        page.PostBack("btnSave")
        Assert.Contains("ShowError('Warning','Please select date of Insertion');", page.Html)
    End Sub

    <Fact>
    Public Sub Add_AppendsTheRowAndEmptiesTheFooter_ButNotWithoutAnInsertDate()
        Dim page As New PageClient(NewPatient())
        ' A blank insert date is refused and no row is added.
        page.AddItem("")
        Assert.Contains("ShowError('Warning','Insertion date cannot be blank ');", page.Html)
        Assert.Equal(0, page.RowCount())

        page.AddItem("03/10/2026 12:05:00 PM", "04/10/2026 12:10:00 AM")
        Assert.Equal(1, page.RowCount())
        Assert.Contains("03/10/2026 12:05:00 PM", page.Html)
        Assert.Contains("04/10/2026 12:10:00 AM", page.Html)
        ' After a good add, the insert box is rendered with no value attribute, so the footer is
        ' empty again.
        Assert.DoesNotMatch("name=""[^""]*txtInsertDate""[^>]* value=", page.Html)
    End Sub

    <Fact>
    Public Sub Edit_FillsTheFooterAndChangesTheSameRow()
        Dim page As New PageClient(NewPatient())
        page.AddItem("06/09/2026 09:00:00 AM")
        page.AddItem("07/09/2026 10:00:00 AM")
        ' Editing row 1 loads its insert date into the footer box.
        page.ClickEdit(1)
        Assert.Matches("name=""[^""]*txtInsertDate""[^>]* value=""07/09/2026 10:00:00 AM""", page.Html)

        ' Adding again after an edit replaces row 1 with the new removal date; the row count stays
        ' 2.
        page.AddItem("07/09/2026 10:00:00 AM", "08/09/2026 06:30:00 PM")
        Assert.Equal(2, page.RowCount())
        Assert.Contains("08/09/2026 06:30:00 PM", page.Html)
    End Sub

    <Fact>
    Public Sub Close_ClosesTheWindow()
        Dim page As New PageClient(NewPatient())
        page.PostBack("btnClose")
        Assert.Contains("window.close();", page.Html)
    End Sub

End Class
