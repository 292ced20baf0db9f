' Lists offers from a join of Contacts, CandidatesList2 and Offers in a grid, filtered by a
' consultant-name prefix and an inclusive date range held in form fields. Load sets the range to
' the current Monday-to-Sunday week, fills the consultant combo from the Users table, styles the
' grid and runs the first query. Each later filter change calls ShowReport, which rebuilds the
' result table. Delete removes the selected offers by their hidden OfferId. A double-click merges
' the offer and its shortlist rows into the shared data set, opens the offer form, then saves
' pending changes and refreshes; CloseQuery detaches the handlers Load added.
Public Class Form1
    Dim startDate As Date
    Dim endDate As Date
    ''' <summary>
    ''' Placed before % in the Like filter, so the value acts as a username prefix; the All
    ''' Consultants check clears it.
    ''' </summary>
    Dim selectedUser As String = ""
    Dim Datasource As Object
    ''' <summary>
    ''' Receives the Offers and CandidatesList2 rows merged on double-click; CloseQuery clears
    ''' CandidatesList2 from it.
    ''' </summary>
    Dim dsData As DataSet
    Dim dtResults As DataTable

    Dim sqlQuery As String = "SELECT Contacts.DisplayName As Candidate, " &
    "CandidatesList2.Company, Offers.Position, Contacts.Company as CurrentCompany, Offers.DateOffered, Offers.Currency, " &
    "Offers.SalaryOffered, Offers.Benefits, Offers.OfferStatus, Offers.Username AS Consultant, Offers.OfferId " &
        " FROM Contacts INNER JOIN  CandidatesList2 ON Contacts.ContactId = CandidatesList2.ContactId " &
        "INNER JOIN Offers ON CandidatesList2.OfferId = Offers.OfferId "

    ''' <summary>
    ''' {0} is the prefix with quotes doubled, {1} is the start date and {2} the day after the end
    ''' date, both yyyy-MM-dd, so both end days count in full: a Monday-to-Sunday range runs from
    ''' Monday 00:00:00 up to, but not including, the next Monday 00:00:00.
    ''' </summary>
    Dim whereClause As String = "Where Offers.Username Like '{0}%' AND Offers.DateOffered >= '{1}T00:00:00' AND DateOffered < '{2}T00:00:00'"
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The data object and dsData must exist before any double-click, which merges server rows
        ' into dsData.
        Datasource = RSObjectModel.Application.Factory.GetDataObject
        dsData = Datasource.GetDataSet
        RSObjectModel.Application.ActiveDocument.DataObject = Datasource

        ' ThisWeek fills startDate and endDate before the first query below uses them.
        ThisWeek()

        Dim oView As New DataView(RSObjectModel.Application.CustomTables.Tables("Users"))
        oView.Sort = "Username ASC"

        For Each usr As DataRowView In oView
            CType(BarEditItem1.Edit, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).Items.Add(usr("Username").ToString)
        Next

        oView.Dispose()

        SetGrid()
        ShowReport()

        ' Attached only after the first report, so earlier changes to the combo or check item do
        ' not reach these handlers; CloseQuery removes the same two.
        AddHandler Me.BarEditItem1.EditValueChanged, AddressOf OnConsultantSelected
        AddHandler Me.BarCheckItem1.CheckedChanged, AddressOf BarCheckItem1_CheckedChanged
    End Sub

    ''' <summary>
    ''' Some properties are set twice below and the later value wins, so rows end up with the
    ''' FromArgb colour rather than white.
    ''' </summary>
    Private Sub SetGrid()
        With Me.DataGridView1
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = True
            .AutoResizeColumns()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.White
            .GridColor = Color.Gainsboro

            .AllowDrop = True

            .BackgroundColor = SystemColors.Window

            .ReadOnly = True

            .EnableHeadersVisualStyles = False
            .RowHeadersDefaultCellStyle.BackColor = Color.White
            .RowHeadersVisible = True
            .ColumnHeadersDefaultCellStyle.BackColor = Color.White
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.DimGray
            .ColumnHeadersDefaultCellStyle.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular)

            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .BackgroundColor = Color.White
            .RowsDefaultCellStyle.BackColor = Color.FromArgb(255, 244, 188)
            .GridColor = Color.FromArgb(208, 194, 159)
            .MultiSelect = True
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        End With
    End Sub

    Private Sub BarEditItem2_EditValueChanged(sender As Object, e As EventArgs) Handles BarEditItem2.EditValueChanged
        ' The new start date takes effect at once; a start later than the end leaves the query
        ' with no matching rows.
        startDate = BarEditItem2.EditValue
        ShowReport()
    End Sub

    Private Sub BarEditItem3_EditValueChanged(sender As Object, e As EventArgs) Handles BarEditItem3.EditValueChanged
        endDate = BarEditItem3.EditValue
        ShowReport()
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Dim offerId As String

        If DataGridView1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        If MessageBox.Show("Are you sure you want to delete the selected records ?", "Delete Offer Records", MessageBoxButtons.YesNo) = DialogResult.No Then
            Exit Sub
        End If
        Try
            Cursor.Current = Cursors.WaitCursor
            ' row.Index is used as the BindingSource position to read the hidden OfferId. Each
            ' offer gets its own statement, so an exception stops the loop with earlier deletes
            ' already done and skips the refresh.
            For Each row As DataGridViewRow In DataGridView1.SelectedRows
                Dim sqlCmd As String

                offerId = BindingSource1.Item(row.Index)("OfferId").ToString

                sqlCmd = String.Format("Delete From Offers Where OfferId = '{0}'", Replace(offerId, "'", "''"))
                RSObjectModel.Application.DataService.Datasave.SQLNonQuery(sqlCmd)
            Next
            ShowReport()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Finds the Monday of the current week and ends the range six days later. For example, on a
    ''' Thursday the difference is -3, giving that week's Monday to Sunday.
    ''' </summary>
    Sub ThisWeek()
        Dim difference As Integer

        Try
            Select Case Date.Today.DayOfWeek
                Case DayOfWeek.Monday
                    difference = 0
                Case DayOfWeek.Tuesday
                    difference = -1
                Case DayOfWeek.Wednesday
                    difference = -2
                Case DayOfWeek.Thursday
                    difference = -3
                Case DayOfWeek.Friday
                    difference = -4
                Case DayOfWeek.Saturday
                    difference = -5
                Case DayOfWeek.Sunday
                    difference = -6
            End Select


            startDate = Date.Today.AddDays(difference)
            endDate = startDate.AddDays(6)
            BarEditItem2.EditValue = startDate
            BarEditItem3.EditValue = endDate

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try

    End Sub
    Private Sub ShowReport()
        Try
            ' The previous result table is released before the query returns its replacement, and
            ' the binding source is then pointed at the new one.
            If dtResults IsNot Nothing Then
                dtResults.Dispose()
            End If
            Cursor.Current = Cursors.WaitCursor

            dtResults = RSObjectModel.Application.DataService.DataServer.SQLQuery(sqlQuery & String.Format(whereClause, Replace(selectedUser, "'", "''"), startDate.ToString("yyyy-MM-dd"), endDate.AddDays(1).ToString("yyyy-MM-dd")))

            BindingSource1.DataSource = dtResults
            DataGridView1.DataSource = BindingSource1
            ' These columns are looked up by the aliases in sqlQuery, so renaming an alias there
            ' makes this throw, which the Catch reports.
            DataGridView1.Columns("DateOffered").DefaultCellStyle.Format = "dd MMM yyyy"
            DataGridView1.Columns("Currency").Width = 70

            ' Hidden but kept in the bound data, because delete and double-click both read OfferId
            ' from it.
            DataGridView1.Columns("OfferId").Visible = False
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    Private Sub OnConsultantSelected(sender As Object, e As EventArgs)
        ' Picking a consultant clears All Consultants so the check item matches the prefix now
        ' used.
        BarCheckItem1.Checked = False
        selectedUser = BarEditItem1.EditValue
        ShowReport()
    End Sub

    Private Sub BarCheckItem1_CheckedChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)

        ' When checked, the prefix and the combo text are emptied, with the combo's handler
        ' detached so that it does not uncheck the item again; when unchecked, the combo's
        ' current value becomes the prefix again.
        If BarCheckItem1.Checked Then
            selectedUser = ""
            RemoveHandler Me.BarEditItem1.EditValueChanged, AddressOf OnConsultantSelected
            BarEditItem1.EditValue = String.Empty
            AddHandler Me.BarEditItem1.EditValueChanged, AddressOf OnConsultantSelected
        Else
            selectedUser = BarEditItem1.EditValue
        End If
        ShowReport()
    End Sub

    Private Sub DataGridView1_DoubleClick(sender As Object, e As EventArgs) Handles DataGridView1.DoubleClick
        Dim offerForm As Object
        Dim offerRow As DataRow
        Dim offerId As String

        Dim dt As DataTable

        Try
            If DataGridView1.SelectedRows.Count = 0 Then
                Exit Sub
            End If

            ' Only the first selected row is opened, even when several are selected.
            offerId = BindingSource1.Item(DataGridView1.SelectedRows(0).Index)("OfferId").ToString

            dt = RSObjectModel.Application.DataService.DataServer.SelectFromTable("Offers", String.Format("OfferId = '{0}'", Replace(offerId, "'", "''")))

            ' preserveChanges True keeps local edits over server values, and Ignore drops server
            ' columns not in dsData's schema.
            dsData.Merge(dt, True, MissingSchemaAction.Ignore)

            ' Rows.Find searches on the Offers table's primary key using the OfferId string.
            offerRow = dsData.Tables("Offers").Rows.Find(offerId)
            If offerRow Is Nothing Then
                MessageBox.Show("Error getting data from server")
                Exit Sub
            End If
            ' Loads the shortlist rows for the offer's ShortlistId so they are present in dsData
            ' before the offer form is built for that ShortlistId.
            dt = RSObjectModel.Application.DataService.DataServer.SelectFromTable("CandidatesList2", String.Format("ShortlistId = '{0}'", Replace(offerRow("ShortlistId").ToString, "'", "''")))
            dsData.Merge(dt, True, MissingSchemaAction.Ignore)
            dt.Dispose()

            offerForm = RSObjectModel.Application.Factory.GetOfferForm(offerRow("ShortlistId").ToString)

            offerForm.ShowDialog()
            offerForm.Dispose()

            ' HasChanges covers the whole data set, so any pending edits in other tables are also
            ' sent in this save.
            If dsData.HasChanges Then
                Try
                    Cursor.Current = Cursors.WaitCursor
                    RSObjectModel.Application.DataService.Datasave.SaveData(dsData.GetChanges)
                    ' Accepted only after SaveData returns; if saving throws, the changes stay
                    ' pending and CloseQuery still sees them.
                    dsData.AcceptChanges()
                    ShowReport()
                Catch ex As Exception
                    MessageBox.Show("Error saving changes")
                Finally
                    Cursor.Current = Cursors.Default
                End Try

            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    Public Function CloseQuery() As Boolean
        RemoveHandler Me.BarEditItem1.EditValueChanged, AddressOf OnConsultantSelected
        RemoveHandler Me.BarCheckItem1.CheckedChanged, AddressOf BarCheckItem1_CheckedChanged
        ' Clear removes the rows outright instead of marking them deleted, so unsaved
        ' CandidatesList2 edits no longer count toward HasChanges below.
        dsData.Tables("CandidatesList2").Clear()
        If dsData.HasChanges() Then
            ' Yes saves the pending changes as a double-click does.
            If MessageBox.Show("Do you want to save the changes to the Offers ?", "Save Changes", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                Try
                    RSObjectModel.Application.DataService.Datasave.SaveData(dsData.GetChanges)
                    dsData.AcceptChanges()
                Catch ex As Exception
                    MessageBox.Show("Error saving changes")
                End Try
            End If
        End If
        Return True
    End Function

End Class
