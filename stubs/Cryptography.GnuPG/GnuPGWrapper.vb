' Stand-in for the outside GnuPG wrapper library (Cryptography.GnuPG.GnuPGWrapper): runs the
' machine's gpg (/usr/bin/gpg, Debian's gnupg package) on the given text with the given home
' directory, passphrase, originator (signing key) and recipient.
Imports System.Diagnostics
Imports System.IO
Imports System.Text

Namespace Cryptography.GnuPG

    ''' <summary>
    ''' What ExecuteCommand does with the input text.
    ''' </summary>
    Public Enum Commands
        SignAndEncrypt
    End Enum

    Public Class GnuPGWrapper

        Public Property homedirectory As String = ""
        Public Property passphrase As String = ""
        Public Property originator As String = ""
        Public Property recipient As String = ""
        Public Property command As Commands = Commands.SignAndEncrypt

        Private _exitcode As Integer

        ''' <summary>
        ''' gpg's exit code from the last ExecuteCommand (0 on success).
        ''' </summary>
        Public ReadOnly Property exitcode As Integer
            Get
                Return _exitcode
            End Get
        End Property

        ''' <summary>
        ''' Runs gpg on inputText and gives its ASCII-armoured output in outputText.
        ''' </summary>
        Public Sub ExecuteCommand(ByVal inputText As String, ByRef outputText As String)
            Dim args As New StringBuilder()
            args.Append("--batch --yes --armor --trust-model always --pinentry-mode loopback")
            If Not String.IsNullOrEmpty(homedirectory) Then args.Append(" --homedir ").Append(Quote(homedirectory))
            If Not String.IsNullOrEmpty(passphrase) Then args.Append(" --passphrase-fd 0")
            Select Case command
                Case Commands.SignAndEncrypt
                    If Not String.IsNullOrEmpty(originator) Then args.Append(" --local-user ").Append(Quote(originator))
                    args.Append(" --recipient ").Append(Quote(recipient))
                    args.Append(" --sign --encrypt")
            End Select

            Dim info As New ProcessStartInfo("gpg", args.ToString())
            info.UseShellExecute = False
            info.CreateNoWindow = True
            info.RedirectStandardInput = True
            info.RedirectStandardOutput = True
            info.RedirectStandardError = True

            Using proc As Process = Process.Start(info)
                Dim outTask = proc.StandardOutput.ReadToEndAsync()
                Dim errTask = proc.StandardError.ReadToEndAsync()
                Dim stdin As Stream = proc.StandardInput.BaseStream
                ' The passphrase comes first on stdin, one line, then the text itself.
                If Not String.IsNullOrEmpty(passphrase) Then
                    Dim pass As Byte() = Encoding.Default.GetBytes(passphrase & vbLf)
                    stdin.Write(pass, 0, pass.Length)
                End If
                Dim data As Byte() = Encoding.Default.GetBytes(If(inputText, ""))
                stdin.Write(data, 0, data.Length)
                stdin.Flush()
                proc.StandardInput.Close()
                proc.WaitForExit()
                outputText = outTask.Result
                errTask.Wait()
                _exitcode = proc.ExitCode
            End Using
        End Sub

        Private Shared Function Quote(ByVal value As String) As String
            Return """" & value.Replace("\", "\\").Replace("""", "\""") & """"
        End Function

    End Class

End Namespace
