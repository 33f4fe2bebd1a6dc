' Shows a text report in its own window and prints it. ShowReport trims the title and body, stores
' them in shared fields and starts a 10 ms timer whose tick, OpenReport, builds and shows a new
' Report form from them. Load and Resize lay out the label, Print button and text box. The Print
' button splits the text into lines, and PrintPage draws them page by page, keeping its position
' in instance fields between pages.
Imports System.Drawing.Printing

Public Class Report
    Private Shared frmReport As Report = Nothing
    Private Shared tmrReport As Timer

    Private Shared sTitle_Bar As String = ""
    Private Shared sTitle_Report As String = ""
    Private Shared sReport As String = ""

    ''' <summary>
    ''' The ByRef arguments are only read; they are copied into the shared fields.
    ''' </summary>
    Public Shared Sub ShowReport(ByRef sReport_ As String, ByRef sTitle_Report_ As String, ByRef sTitle_Bar_ As String)

        sTitle_Bar = sTitle_Bar_

        sTitle_Report = sTitle_Report_
        ' Each pass drops two characters, the length of vbNewLine, so a title ending in two line
        ' breaks loses both.
        While sTitle_Report.EndsWith(vbNewLine)
            sTitle_Report = sTitle_Report.Substring(0, sTitle_Report.Length - 2)
        End While

        sReport = sReport_
        While sReport.StartsWith(vbNewLine)
            sReport = sReport.Substring(2)
        End While

        ' The window is created on the first tick, after the caller returns. OpenReport stops the
        ' timer so this happens once, and a second call before that tick replaces the timer.
        ClearTimer(tmrReport)
        tmrReport = New Timer
        AddHandler tmrReport.Tick, AddressOf OpenReport
        tmrReport.Interval = 10
        tmrReport.Start()

    End Sub

    Private Shared Sub OpenReport(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The timer is stopped first so it cannot tick again and open a second window.
        tmrReport.Stop()
        tmrReport.Dispose()
        frmReport = New Report
        frmReport.Text = sTitle_Bar
        frmReport.lblReport.Text = sTitle_Report
        frmReport.tbReport.Text = sReport
        frmReport.Show()
        frmReport.lblReport.Focus()
    End Sub

    Private Sub Report_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Widens the window to fit the label, the Print button, a 10-pixel gap and equal side
        ' margins, but never narrower than the text box's design width.
        ClientSize = New System.Drawing.Size(Math.Max(lblReport.Width + btnPrint.Width + 10 + tbReport.Location.X * 2, tbReport.Width), ClientSize.Height)
        ResizeReport(Nothing, Nothing)
    End Sub

    Private Sub ResizeReport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Dim size As Size = ClientSize

        ' Both side margins equal the text box's left offset.
        size.Width -= tbReport.Location.X + tbReport.Location.X

        ' Centres the label and button pair in the free width; with 576 usable, label 200 and
        ' button 80, x = 12 + (576 - 200 - 80 - 10) \ 2 = 155 when the margin is 12.
        Dim x As Integer = tbReport.Location.X + (size.Width - lblReport.Size.Width - btnPrint.Width - 10) \ 2
        lblReport.Location = New Point(x, lblReport.Location.Y)

        ' Leaves the space above the text box and a 12-pixel bottom margin.
        size.Height -= tbReport.Location.Y + 12
        tbReport.Size = size

        ' Right-aligns the button with the text box and centres it vertically in the strip above
        ' it.
        btnPrint.Location = New Point( _
            tbReport.Location.X + tbReport.Width - btnPrint.Width, _
            (tbReport.Location.Y - btnPrint.Height) \ 2 _
        )

    End Sub

    Private Sub Report_Closed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' These fields carry the next line index and page number across PrintPage calls, one call per
    ''' page.
    ''' </summary>
    Private i_PrintPage As Integer
    Private nPage_PrintPage As Integer
    Private lines_PrintPage() As String
    Private font_PrintPage As Font
    Private font_PrintPage_Title As Font
    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        Dim nTopMargin As Integer = 40
        Dim nLeftMargin As Integer = 50
        Dim nPrintCount As Integer
        Dim nDeltaY As Integer
        Dim nLineHeight As Integer
        Dim nMaxLines As Integer

        nLineHeight = CInt(font_PrintPage.GetHeight(e.Graphics))
        ' Uses 80 pixels for margins, and CInt rounds the quotient; a page 1100 high with 15-pixel
        ' lines gives 1020 / 15 = 68 line slots.
        nMaxLines = CInt((e.PageBounds.Height - 80) / nLineHeight)
        ' Slots 0 and 1 hold the title and a blank line, so the body starts at slot 2.
        nPrintCount = 2

        nDeltaY = nTopMargin
        If nPage_PrintPage = 1 Then
            e.Graphics.DrawString(Me.Text, font_PrintPage_Title, Brushes.Black, nLeftMargin + 25, nDeltaY)
            If lblReport.Text <> "" Then
                e.Graphics.DrawString(lblReport.Text, font_PrintPage, Brushes.Black, nLeftMargin, nTopMargin + nPrintCount * nLineHeight)
                nPrintCount += 2
            End If
        Else
            e.Graphics.DrawString(Me.Text & " (con't)", font_PrintPage_Title, Brushes.Black, nLeftMargin + 25, nDeltaY)
        End If
        ' With 68 slots, page 1 with a label holds 64 report lines (slots 4 to 67), and later
        ' pages hold 66.
        Do While (i_PrintPage <= lines_PrintPage.GetUpperBound(0)) And (nPrintCount < nMaxLines)
            e.Graphics.DrawString(lines_PrintPage(i_PrintPage), font_PrintPage, Brushes.Black, nLeftMargin, nTopMargin + nPrintCount * nLineHeight)
            nPrintCount += 1
            i_PrintPage += 1
        Loop

        nPage_PrintPage += 1
        ' While this is True the print system calls PrintPage again, resuming at i_PrintPage.
        e.HasMorePages = (i_PrintPage <= lines_PrintPage.GetUpperBound(0))

    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click

        ' Resets the page state so each print starts at the first line and page 1.
        i_PrintPage = 0
        nPage_PrintPage = 1

        lines_PrintPage = Split(tbReport.Text, vbNewLine)
        font_PrintPage = New Font("Arial", 9, FontStyle.Regular)
        font_PrintPage_Title = New Font("Arial", 10, FontStyle.Bold)
        ' Print runs the whole page loop before returning, so the fonts are still in use until the
        ' next lines dispose them.
        PrintDocument1.Print()
        font_PrintPage.Dispose()
        font_PrintPage_Title.Dispose()

    End Sub


End Class
