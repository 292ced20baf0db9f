' One short test for each job of the report, driven through its ribbon and grid as a user does.
Public Class JobTests
    Inherits ReportTest

    <Fact>
    Public Sub OpensOnThisWeek()
        Dim grid = Find(Of DataGridView)()
        ' Monday is today less (DayOfWeek + 6) Mod 7 days. On a Wednesday (3) that is 9 Mod 7 = 2
        ' days back, so the default range runs from that Monday to the Sunday six days later.
        Assert.Equal(Monday, Find(Of DateTimePicker)(0).Value.Date)
        Assert.Equal(Monday.AddDays(6), Find(Of DateTimePicker)(1).Value.Date)
        Assert.Equal({"anna", "annabel", "bob", "o'neil"}, Find(Of ComboBox).Items.Cast(Of String))
        Assert.True(Find(Of CheckBox).Checked)
        Assert.Equal({"o1", "o2", "o3", "o4"}, Listed)
        Assert.False(grid.Columns("OfferId").Visible)
        Assert.Equal("dd MMM yyyy", grid.Columns("DateOffered").DefaultCellStyle.Format)
        Assert.Equal(DataGridViewSelectionMode.FullRowSelect, grid.SelectionMode)
        ' Opening the report raises no message box or offer form, since the Answerer would have
        ' noted its caption in Shown.
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub PickingAConsultantFiltersByPrefix()
        Find(Of ComboBox).SelectedItem = "anna"
        Assert.Equal({"o1", "o2"}, Listed)
        ' Picking one consultant unchecks the all-consultants box, so the two filters never both
        ' apply.
        Assert.False(Find(Of CheckBox).Checked)
    End Sub

    <Fact>
    Public Sub AllConsultantsListsEveryone()
        Find(Of ComboBox).SelectedItem = "bob"
        Assert.Equal({"o3"}, Listed)
        Find(Of CheckBox).Checked = True
        Assert.True(Find(Of CheckBox).Checked)
        Assert.Equal({"o1", "o2", "o3", "o4"}, Listed)
        ' Checking the box again clears the combo's selection (index -1) and restores the full
        ' week's list.
        Assert.Equal(-1, Find(Of ComboBox).SelectedIndex)
    End Sub

    <Fact>
    Public Sub ChangingTheDatesRequeries()
        ' Moving the start to Tuesday drops o1, and moving the end to Wednesday then drops o2, so
        ' each change requeries the grid at once.
        Find(Of DateTimePicker)(0).Value = Monday.AddDays(1)
        Assert.Equal({"o2", "o3", "o4"}, Listed)
        Find(Of DateTimePicker)(1).Value = Monday.AddDays(2)
        Assert.Equal({"o3", "o4"}, Listed)
    End Sub

    <Fact>
    Public Sub DeleteItemsDeletesTheSelectedOffersOnYes()
        SelectOffers("o3", "o4")
        Answers.Enqueue(Reply(DialogResult.Yes))
        DeleteItems()
        Assert.Equal({"Delete Offer Records|Are you sure you want to delete the selected records ?"}, Shown)
        Assert.Equal({"o1", "o2"}, Listed)
        ' The server held six offers before (see RuleTests), so deleting o3 and o4 leaves 4. The
        ' grid shows only the two still inside the range.
        Assert.Equal(4L, Scalar("SELECT COUNT(*) FROM Offers"))
    End Sub

    <Fact>
    Public Sub DoubleClickOpensTheOfferFormAndSavesItsEdits()
        ' The queued answer runs on the offer form itself: it edits the first row's Position and
        ' closes the form, whose closing handler commits the grid edit into the shared data set.
        Answers.Enqueue(Sub(form)
                            Find(Of DataGridView)(0, form).Rows(0).Cells("Position").Value = "Lead Developer"
                            form.Close()
                        End Sub)
        DoubleClickOffer("o1")
        ' The offer form is a plain form, so no message text is found and only its caption is
        ' noted.
        Assert.Equal({"Offer|"}, Shown)
        Assert.Equal("Lead Developer", Scalar("SELECT Position FROM Offers WHERE OfferId = 'o1'"))
        Assert.Equal("Lead Developer", Find(Of DataGridView).Rows.Cast(Of DataGridViewRow).Single(Function(r) r.DataBoundItem("OfferId") = "o1").DataBoundItem("Position"))
        Assert.Equal(2, Data.Tables("CandidatesList2").Rows.Count)
        ' After the save, the server, the report's grid and the shared data set all agree, and
        ' nothing is left pending.
        Assert.False(Data.HasChanges)
    End Sub

    <Fact>
    Public Sub ClosingAsksCloseQueryAndCloses()
        Dim ticks = 0
        ' The first tick (about 300 ms in) makes a pending edit and closes the report. Tick 20
        ' (about 6 s) ends the message loop, so a report that refuses to close fails the assert
        ' below instead of hanging.
        Dim closer As New Timer With {.Interval = 300}
        AddHandler closer.Tick, Sub()
                                    ticks += 1
                                    If ticks = 1 Then
                                        Data.Tables("CandidatesList2").Rows.Add("s1", "c1", "Acme", "o1").AcceptChanges()
                                        Data.Merge(RSObjectModel.Application.DataService.DataServer.SelectFromTable("Offers", "OfferId = 'o1'"))
                                        Data.Tables("Offers").Rows(0)("Position") = "Lead Developer"
                                        Application.OpenForms.Cast(Of Form).First.Close()
                                    End If
                                    If ticks = 20 Then Application.ExitThread()
                                End Sub
        closer.Start()
        Answers.Enqueue(Reply(DialogResult.Yes))
        ' Main wires FormClosing to CloseQuery, so the close runs through the same prompt a host
        ' would show.
        Example.Program.Main()
        closer.Stop()
        Assert.True(ticks < 20, "the report did not close")
        Assert.Empty(Data.Tables("CandidatesList2").Rows)
        ' Answering Yes to the save prompt writes the pending Position to the server and empties
        ' CandidatesList2.
        Assert.Equal({"Save Changes|Do you want to save the changes to the Offers ?"}, Shown)
        Assert.Equal("Lead Developer", Scalar("SELECT Position FROM Offers WHERE OfferId = 'o1'"))
    End Sub
End Class
