' Base of the tests: puts the sample data back, opens the report as a host does, drives its
' ribbon's controls and grid as a user does, and answers every modal window that opens (a message
' box or the host's offer form) with the next queued answer, or OK where none is queued, noting
' its caption and message in Shown.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public MustInherit Class ReportTest
    Implements IDisposable

    Protected ReadOnly Shown As New List(Of String)
    Protected ReadOnly Answers As New Queue(Of Action(Of Form))
    Private WithEvents Answerer As New Timer With {.Interval = 200}
    Private answered As Form
    Private opened As OffersReport.Form1

    Protected Sub New()
        Execute(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample-data.sql")))
        Answerer.Start()
    End Sub

    Protected Shared Sub Execute(sql As String)
        RSObjectModel.Application.DataService.Datasave.SQLNonQuery(sql)
    End Sub

    Protected Shared Function Monday() As Date
        Return Date.Today.AddDays(-((Date.Today.DayOfWeek + 6) Mod 7))
    End Function

    ''' <summary>The report, opened on first use.</summary>
    Protected ReadOnly Property Report As OffersReport.Form1
        Get
            If opened Is Nothing Then
                opened = New OffersReport.Form1
                opened.Show()
            End If
            Return opened
        End Get
    End Property

    ''' <summary>The report's index-th control of type T, in the order the ribbon shows them.</summary>
    Protected Function Find(Of T As Control)(Optional index As Integer = 0, Optional parent As Control = Nothing) As T
        Dim found As New List(Of T)
        Dim walk As Action(Of Control) = Sub(c)
                                             If TypeOf c Is T Then found.Add(c)
                                             For Each child As Control In c.Controls
                                                 walk(child)
                                             Next
                                         End Sub
        walk(If(parent, Report))
        Return found(index)
    End Function

    ''' <summary>The OfferIds the grid lists, sorted.</summary>
    Protected Function Listed() As String()
        Return Find(Of DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) r.DataBoundItem("OfferId").ToString).OrderBy(Function(id) id).ToArray
    End Function

    ''' <summary>Selects the grid's rows of these offers alone.</summary>
    Protected Sub SelectOffers(ParamArray offerIds As String())
        Dim grid = Find(Of DataGridView)()
        grid.ClearSelection()
        For Each row As DataGridViewRow In grid.Rows
            row.Selected = offerIds.Contains(row.DataBoundItem("OfferId").ToString)
        Next
    End Sub

    Protected Sub DoubleClickOffer(offerId As String)
        SelectOffers(offerId)
        Dim grid = Find(Of DataGridView)()
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {EventArgs.Empty})
    End Sub

    Protected Sub DeleteItems()
        Find(Of Button).PerformClick()
    End Sub

    ''' <summary>The data set the report shares with the host.</summary>
    Protected Shared Function Data() As DataSet
        Return RSObjectModel.Application.ActiveDocument.DataObject.GetDataSet()
    End Function

    Protected Shared Function Scalar(sql As String) As Object
        Return RSObjectModel.Application.DataService.DataServer.SQLQuery(sql).Rows(0)(0)
    End Function

    Private Sub Answer(sender As Object, e As EventArgs) Handles Answerer.Tick
        Dim modal = Application.OpenForms.Cast(Of Form).ToArray.FirstOrDefault(Function(f) f.Modal AndAlso f IsNot answered)
        If modal Is Nothing Then Return
        answered = modal
        Dim message = modal.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Shown.Add(modal.Text & "|" & If(message Is Nothing, "", message.GetValue(modal)))
        If Answers.Count > 0 Then
            Answers.Dequeue()(modal)
        ElseIf message Is Nothing Then
            modal.Close()
        Else
            modal.DialogResult = DialogResult.OK
        End If
    End Sub

    Protected Shared Function Reply(answer As DialogResult) As Action(Of Form)
        Return Sub(box) box.DialogResult = answer
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Answerer.Stop()
        opened?.Dispose()
    End Sub
End Class
