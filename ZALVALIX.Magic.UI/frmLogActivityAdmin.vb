Imports System.Drawing.Printing
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate

Public Class frmLogActivityAdmin

    Dim StringToPrint As String

    Private Sub DisplayButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayButton.Click
        Dim DisplayMessage As String = ""
        Dim LogFileName As String
        Dim LogArchiveFlag As Boolean
        Dim NumberOfLogFile As Short = CShort(NoLogNumericUpDown.Value)
        Dim Index As Short

        ' Index 0 is "Current". Any other index, including -1 when nothing is selected, reads the
        ' archive folder.
        LogArchiveFlag = IIf(FolderComboBox.SelectedIndex = 0, False, True)
        For Index = NumberOfLogFile To 1 Step -1
            ' Files are listed newest first, ending at the chosen date. For example, with 3 files
            ' and the 10th chosen, the offsets are 0, -1 and -2, giving the 10th, 9th and 8th,
            ' each named yyyyMMdd.log.
            LogFileName = CDate(DatePicker.Value).AddDays(Index - NumberOfLogFile).ToString("yyyyMMdd") & ".log"
            DisplayMessage = DisplayMessage & "File Name: " & LogFileName & vbCrLf
            DisplayMessage = DisplayMessage & HelperModule.ReadActivityLog(LogFileName, LogArchiveFlag, frmLogin.GsUserName) & vbCrLf
        Next

        ActivityTextBox.Text = DisplayMessage

    End Sub

    Private Sub frmLogActivitySuper_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FolderComboBox.SelectedIndex = 0
        DatePicker.Value = Now
    End Sub

    Private Sub PrintButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintButton.Click
        PrintDialog1.Document = PrintDocument1
        ' PrintPage removes each printed page from StringToPrint, so it must be reloaded before
        ' every print job.
        StringToPrint = ActivityTextBox.Text
        If PrintDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            PrintDocument1.Print()
        End If
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        ' Make a RectangleF structure the size of the page's
        ' printable area.

        Dim liLinesFilled As Integer
        Dim liCharsFilled As Integer
        Dim lsPrintText As String
        Dim sf As New StringFormat()
        Dim f As Font = ActivityTextBox.Font
        Dim rf As New RectangleF(e.MarginBounds.Left, _
                                 e.MarginBounds.Top, _
                                 e.MarginBounds.Width, _
                                 e.MarginBounds.Height)
        ' The measuring area is one line shorter than the drawing rectangle, so every character
        ' counted fits on the page.
        Dim sz As New SizeF(e.MarginBounds.Width, _
            e.MarginBounds.Height - f.GetHeight(e.Graphics))

        ' Make a StringFormat object to tell how the
        ' text should be arranged.
        ' Make the wrapping at word boundaries.
        sf.Trimming = StringTrimming.Word

        ' Find out how many lines of text we can fit.
        e.Graphics.MeasureString(StringToPrint, f, sz, sf, _
            liCharsFilled, liLinesFilled)

        ' Draw the text we can fit on the page.
        lsPrintText = StringToPrint.Substring(0, liCharsFilled)
        e.Graphics.DrawString(lsPrintText, f, Brushes.Black, rf, sf)

        ' Update the starting point for the text to print
        ' on the next page.
        If liCharsFilled < StringToPrint.Length Then
            ' The remaining text carries over to the next page.
            StringToPrint = StringToPrint.Substring(liCharsFilled)
            e.HasMorePages = True
        Else
            ' We are completely done.
            e.HasMorePages = False
        End If


    End Sub
End Class
