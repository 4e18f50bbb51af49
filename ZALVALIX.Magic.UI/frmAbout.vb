' Fills an about dialog with fixed text when it loads. Three text blocks are built by string
' concatenation and assigned to two labels and a text box. A version label is set from the running
' application's product version. The OK button's click handler only closes the form. Layout stays
' suspended while the controls are filled and is resumed at the end of the load handler.
Imports ZALVALIX.Magic.Common

''' <summary>
''' Display information related to MAGIC System
''' </summary>
''' <remarks></remarks>
Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Suspending layout stops the form from recomputing control positions after each of the
        ' four text assignments below, so the ResumeLayout call at the end of this method must
        ' stay paired with it.
        Me.SuspendLayout()

        Dim strWarningContent, strAboutContent, strDisclaimerContent As String

        strWarningContent = "This software program is protected by copyright law and intellectual property rights. "
        strWarningContent += "Unauthorized reproduction or distribution of this program, or any portion of it, "
        strWarningContent += "may result in civil and/or criminal actions, claims and proceedings."

        strAboutContent = """COMSUITE Conversion Tool"" is an intelligent data conversion tool, which enables you to convert "
        strAboutContent += "payment data file in Text, Excel, SWIFT or Unstructured format to the Bank's "
        strAboutContent += "payment file format."

        ' On Windows, vbNewLine and vbCrLf both insert a carriage return plus line feed, so each
        ' pair of them starts a new paragraph after one blank line; the final pair leaves trailing
        ' empty lines at the end of the block.
        strDisclaimerContent = "Disclaimer" + vbNewLine + vbNewLine
        strDisclaimerContent += "While every effort has been made to ensure high quality of COMSUITE Conversion Tool, "
        strDisclaimerContent += "Contoso Financial Corp. is not responsible for "
        strDisclaimerContent += "any errors or omissions in COMSUITE Conversion Tool. No part of COMSUITE Conversion Tool may be reproduced, "
        strDisclaimerContent += "transmitted, transcribed, stored in a retrieval system "
        strDisclaimerContent += "in any form, by any means, without the prior permission of Contoso Financial Corp. "
        strDisclaimerContent += "Contoso Financial Corp. makes no warranty for damages resulting from corrupted or loss data due to "
        strDisclaimerContent += "the operation or use of COMSUITE Conversion Tool. "

        strDisclaimerContent += vbCrLf + vbCrLf
        strDisclaimerContent += "Contoso Financial Corp. makes no guarantees of any kind with regards to the COMSUITE Conversion Tool, files or any "
        strDisclaimerContent += "other materials to which COMSUITE Conversion Tool relates. COMSUITE Conversion Tool, files and any other "
        strDisclaimerContent += "materials are supplied ""as is""."
        strDisclaimerContent += vbCrLf + vbCrLf
        strDisclaimerContent += "Contoso Financial Corp. disclaims all warranties expressed or implied, including without limitation, "
        strDisclaimerContent += "implied warranties of merchantability, fitness for a particular purpose and "
        strDisclaimerContent += "non-infringement. Contoso Financial Corp. shall not be held liable for errors contained in COMSUITE Conversion Tool "
        strDisclaimerContent += "or for loss of profits, loss of business, loss of contract, loss of revenue, "
        strDisclaimerContent += "loss of anticipated savings, loss of goodwill, loss of opportunities, consequential "
        strDisclaimerContent += "or incidental damages of any nature whatsoever incurred as a result of acting on "
        strDisclaimerContent += "the operation or use of COMSUITE Conversion Tool or any other matters whatsoever."
        strDisclaimerContent += vbCrLf + vbCrLf

        Me.WarningContentLabel.Text = strWarningContent
        Me.AboutContentLabel.Text = strAboutContent
        ' The disclaimer is the only block placed in a text box; the warning and description go to
        ' labels.
        Me.DisclaimerTextBox.Text = strDisclaimerContent

        Me.MagicVersionLabel.Text = "Version " + Application.ProductVersion

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' The OK button only closes the form; the texts built at load are not stored anywhere else.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
