' The start: plays the host program's part for the Offers Report plug-in form. It creates the
' form, runs it, and asks CloseQuery when the form closes, as the host does.
Public Module Program
    Sub Main()
        Dim report As New OffersReport.Form1
        AddHandler report.FormClosing, Sub(sender, e) e.Cancel = Not report.CloseQuery()
        Application.Run(report)
    End Sub
End Module
