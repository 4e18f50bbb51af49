' Records the user's answer to a validation prompt on one of three conversion forms, picked by
' callerform. The caller must set prompt_status and callerform before the form loads, because Load
' reads prompt_status to decide whether continue is allowed. Continue writes 2 and skip writes 1
' into the caller's IFSC and bank-holiday selection counters, based on which codes prompt_status
' contains. Both choices also set the caller's nbFrmValOptionFormShow to 1. Two links open
' reference pages in Internet Explorer.
Imports ZALVALIX.MAGIC.Common
Public Class frmValOptions
    ''' <summary>
    ''' Matched case-insensitively for "IFSC" and "BHDY", but the "FNE" prefix check on load is
    ''' case-sensitive, so "fne..." leaves continue enabled.
    ''' </summary>
    Public prompt_status As String = ""
    ''' <summary>
    ''' Upper-cased and matched against "TXT", "XLS" or "SFT"; any other value updates no caller,
    ''' yet the message still shows and the form closes.
    ''' </summary>
    Public callerform As String = ""

    ''' <summary>
    ''' Both OK_Button and Button1 run this handler. With rbSelection checked, no caller values are
    ''' written before the message and close.
    ''' </summary>
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click, Button1.Click
        If rbSelection.Checked = True Then
        ElseIf rbContinue.Checked = True Then
            ' The two Contains checks are independent, so a prompt_status of "IFSC BHDY" with
            ' caller "txt" sets both counters on the text form to 2.
            Select Case callerform.ToUpper()
                Case "TXT"
                    If prompt_status.ToUpper().Contains("IFSC") Then
                        frmConvertCommonTransactionText.nbIFSCSelectoin.Number = 2
                    End If
                    If prompt_status.ToUpper().Contains("BHDY") Then
                        frmConvertCommonTransactionText.nbBKHolidaySelection.Number = 2
                    End If
                    ' Written whether or not either code matched.
                    frmConvertCommonTransactionText.nbFrmValOptionFormShow.Number = 1
                Case "XLS"
                    If prompt_status.ToUpper().Contains("IFSC") Then
                        frmConvertCommonTransactionExcel.nbIFSCSelectoin.Number = 2
                    End If
                    If prompt_status.ToUpper().Contains("BHDY") Then
                        frmConvertCommonTransactionExcel.nbBKHolidaySelection.Number = 2
                    End If
                    frmConvertCommonTransactionExcel.nbFrmValOptionFormShow.Number = 1
                Case "SFT"
                    If prompt_status.ToUpper().Contains("IFSC") Then
                        frmConvertCommonTransactionSWIFT.nbIFSCSelectoin.Number = 2
                    End If
                    If prompt_status.ToUpper().Contains("BHDY") Then
                        frmConvertCommonTransactionSWIFT.nbBKHolidaySelection.Number = 2
                    End If
                    frmConvertCommonTransactionSWIFT.nbFrmValOptionFormShow.Number = 1
            End Select
        ElseIf rbSkip.Checked = True Then
            ' Same layout as the continue branch, but it writes 1 instead of 2, so the caller can
            ' tell skip from continue.
            Select Case callerform.ToUpper()
                Case "TXT"
                    If prompt_status.ToUpper().Contains("IFSC") Then
                        frmConvertCommonTransactionText.nbIFSCSelectoin.Number = 1
                    End If
                    If prompt_status.ToUpper().Contains("BHDY") Then
                        frmConvertCommonTransactionText.nbBKHolidaySelection.Number = 1
                    End If
                    frmConvertCommonTransactionText.nbFrmValOptionFormShow.Number = 1
                Case "XLS"
                    If prompt_status.ToUpper().Contains("IFSC") Then
                        frmConvertCommonTransactionExcel.nbIFSCSelectoin.Number = 1
                    End If
                    If prompt_status.ToUpper().Contains("BHDY") Then
                        frmConvertCommonTransactionExcel.nbBKHolidaySelection.Number = 1
                    End If
                    frmConvertCommonTransactionExcel.nbFrmValOptionFormShow.Number = 1
                Case "SFT"
                    If prompt_status.ToUpper().Contains("IFSC") Then
                        frmConvertCommonTransactionSWIFT.nbIFSCSelectoin.Number = 1
                    End If
                    If prompt_status.ToUpper().Contains("BHDY") Then
                        frmConvertCommonTransactionSWIFT.nbBKHolidaySelection.Number = 1
                    End If
                    frmConvertCommonTransactionSWIFT.nbFrmValOptionFormShow.Number = 1
            End Select
        End If
        MessageBox.Show("Please click on 'Preview' button to continue with the conversion process.", "COMSUITE Conversion Tool", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Me.Close()
    End Sub

    Private Sub frmValOptions_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Defaulting to rbSelection means OK without a change writes no counters.
        rbSelection.Checked = True
        If prompt_status.StartsWith("FNE") = True Then
            rbContinue.Enabled = False
        Else
            rbContinue.Enabled = True
        End If
    End Sub

    Private Sub llbIFSC_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llbIFSC.LinkClicked
        llbIFSC.LinkVisited = True
        ' Uses IFSCURL when it is non-blank after trimming, otherwise a fixed fallback address.
        System.Diagnostics.Process.Start("iexplore.exe", IIf(IFSCURL.Trim <> "", IFSCURL, "www.google.com"))
    End Sub

    Private Sub llbBkHolidays_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llbBkHolidays.LinkClicked
        llbBkHolidays.LinkVisited = True
        ' Same choice as the IFSC link, using BKHOLIDAYSURL.
        System.Diagnostics.Process.Start("iexplore.exe", IIf(BKHOLIDAYSURL.Trim <> "", BKHOLIDAYSURL, "www.google.com"))
    End Sub
End Class
