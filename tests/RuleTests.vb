' The rules and error paths the jobs rest on.
Public Class RuleTests
    Inherits ReportTest

    <Fact>
    Public Sub AConsultantWithAQuoteIsFound()
        Find(Of ComboBox).SelectedItem = "o'neil"
        ' A quote in the consultant's name neither breaks the filter nor raises an error box.
        Assert.Equal({"o4"}, Listed)
        Assert.Empty(Shown)
    End Sub

    <Fact>
    Public Sub TheRangeCountsBothEndDaysInFullAndNothingWhenReversed()
        Find(Of DateTimePicker)(1).Value = Monday()
        ' With both ends on Monday, o1 is still listed, so the end day counts in full. A start
        ' after the end then lists nothing rather than failing.
        Assert.Equal({"o1"}, Listed)
        Find(Of DateTimePicker)(0).Value = Monday.AddDays(6)
        Assert.Empty(Listed)
        Find(Of DateTimePicker)(1).Value = Monday.AddDays(6)
        Assert.Equal({"o2"}, Listed)
    End Sub

    <Fact>
    Public Sub DeleteWithNoOrNothingSelectedChangesNothing()
        SelectOffers("o3")
        Answers.Enqueue(Reply(DialogResult.No))
        DeleteItems()
        Find(Of DataGridView).ClearSelection()
        ' With nothing selected, Delete asks nothing, so only the first prompt, answered No,
        ' appears in Shown.
        DeleteItems()
        Assert.Single(Shown)
        Assert.Equal({"o1", "o2", "o3", "o4"}, Listed)
        Assert.Equal(6L, Scalar("SELECT COUNT(*) FROM Offers"))
    End Sub

    <Fact>
    Public Sub AnOfferGoneFromTheServerOpensNoForm()
        ' The report loads o3 before the server row is removed, so the grid still lists an offer
        ' the server no longer has.
        Dim unused = Report
        Execute("DELETE FROM Offers WHERE OfferId = 'o3'")
        DoubleClickOffer("o3")
        Assert.Equal({"|Error getting data from server"}, Shown)
    End Sub

    <Fact>
    Public Sub AFailedSaveKeepsTheChangesForCloseQuery()
        Answers.Enqueue(Sub(form)
                            Find(Of DataGridView)(0, form).Rows(0).Cells("Position").Value = "Lead Developer"
                            ' Changing the server row while the form is open makes the save fail,
                            ' as the asserts show, and the edit stays pending.
                            Execute("UPDATE Offers SET Benefits = 'Car' WHERE OfferId = 'o1'")
                            form.Close()
                        End Sub)
        DoubleClickOffer("o1")
        Assert.Equal({"Offer|", "|Error saving changes"}, Shown)
        Assert.True(Data.HasChanges)
        Assert.Equal("Developer", Scalar("SELECT Position FROM Offers WHERE OfferId = 'o1'"))
        Answers.Enqueue(Reply(DialogResult.No))
        ' Answering No still lets the report close, and the pending edit is not written.
        Assert.True(Report.CloseQuery)
        Assert.Equal("Save Changes|Do you want to save the changes to the Offers ?", Shown.Last)
        Assert.Empty(Data.Tables("CandidatesList2").Rows)
        Find(Of ComboBox).SelectedItem = "bob"
        Find(Of CheckBox).Checked = False
        Assert.Equal(4, Listed.Length)
    End Sub
End Class
