' Builds a text view of the daily activity logs ending on a chosen date and can print that text.
' The display button puts the log for each day in the text box, under its file name, with the
' chosen date first. Printing copies the box's text into StringToPrint. The page handler then
' draws and removes one page of that text per page.
Imports ZALVALIX.MAGIC.Common
Imports System.Drawing.Printing

Public Class frmLogActivitySuper
    ''' <summary>
    ''' Text still waiting to be printed; it is set before printing and shortened after each page.
    ''' </summary>
    Dim StringToPrint As String

    Private Sub DisplayButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayButton.Click
        Dim PrtStr As String = ""
        Dim FileNameStr As String

        Dim vNoOfLogFiles As Short = Convert.ToInt16(NoLogNumericUpDown.Value)
        For i As Short = vNoOfLogFiles To 1 Step -1
            ' With 3 files and the picker on the 10th, i runs 3, 2, 1, giving offsets 0, -1 and -2
            ' for the 10th, 9th and 8th. A count of 0 skips the loop and empties the box.
            FileNameStr = DatePicker.Value.AddDays(i - vNoOfLogFiles).ToString("yyyyMMdd") & ".log"
            PrtStr &= "File Name: " & FileNameStr & vbCrLf
            PrtStr &= HelperModule.ReadActivityLog(FileNameStr, False, frmLogin.GsUserName) & vbCrLf
        Next

        ActivityTextBox.Text = PrtStr

    End Sub

    Private Sub frmLogActivitySuper_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DatePicker.Value = Now()
    End Sub

    Private Sub PrintButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrintButton.Click
        PrintDialog1.Document = PrintDocument1
        StringToPrint = ActivityTextBox.Text
        If (PrintDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            PrintDocument1.Print()
        End If
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim printFont As Font = ActivityTextBox.Font
        Dim linesPerPage As Integer = 0
        Dim charsPerPage As Integer = 0
        Dim printStringPerPage As String
        Dim stringFormat As New StringFormat
        Dim rectFromPrint As New RectangleF(e.MarginBounds.Left, e.MarginBounds.Top, e.MarginBounds.Width, e.MarginBounds.Height)
        ' Measuring space is one font line shorter than the margin height.
        Dim sizeFromPrint As New SizeF(e.MarginBounds.Width, e.MarginBounds.Height - printFont.GetHeight(e.Graphics))

        stringFormat.Trimming = StringTrimming.Word
        ' Sets charsPerPage and linesPerPage to how much of the remaining text fits, trimmed at
        ' word breaks.
        e.Graphics.MeasureString(StringToPrint, printFont, sizeFromPrint, stringFormat, charsPerPage, linesPerPage)
        printStringPerPage = StringToPrint.Substring(0, charsPerPage)
        e.Graphics.DrawString(printStringPerPage, printFont, Brushes.Black, rectFromPrint, stringFormat)

        ' While text remains, PrintPage is raised again with the shortened StringToPrint.
        If charsPerPage < StringToPrint.Length Then
            StringToPrint = StringToPrint.Substring(charsPerPage)
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If

    End Sub


End Class
