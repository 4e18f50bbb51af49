' Turns a previewed conversion into one or more output files for a chosen bank output format, and
' supplies the value-date helpers the conversion screens use. GenerateFile builds a default output
' name for the format, runs format-specific checks and row splits on the shared preview table, and
' asks before converting again a source that the convert log shows was already converted. It then
' loads the fixed or non-fixed master template and calls the preview's own GenerateFile. Split
' choices reach the format types through shared SplitFile flags, which must be set before
' generation runs. A successful run appends to the activity log and to the convert log that the
' next run's duplicate check reads, while GetValueDate, ValueDateChecked, DisableValueDateControl
' and IsValueDateMapped decide how a value date is shifted, shown or required.
Imports System.Text
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.IO
Module ConversionModule

#Region "CODE ADDED IN JUNE 2017 - GCMS POST AUTO LOADING PROJECT"
    ''' <summary>
    ''' Declared without a type, so the public field is an Object holding a one-element String
    ''' array, and it is module-wide state any caller can read or replace.
    ''' </summary>
    Public GCMSFields = New String() {"Settlement Account No"}

    ''' <summary>
    ''' Returns True only when the bank field that carries the value date for this output format has
    ''' at least one mapped source field. The name is chosen per format: "Value Date" for the first
    ''' group, "PayDate" for VPS and "Date" for iFTS. Any other format yields an empty name, so the
    ''' loop is skipped and the result is False.
    ''' </summary>
    Public Function IsValueDateMapped(ByVal ObjDataModel As ZALVALIX.MAGIC.CommonTemplate.ICommonTemplate, ByVal ObjMasterTemplateList As ZALVALIX.MAGIC.MasterTemplate.MasterTemplateList) As Boolean

        Dim bFieldName As String = String.Empty
        Dim bFlag As Boolean = False
        Select Case ObjMasterTemplateList.OutputFormat
            Case GCMSFormat.OutputFormatString, EPSFormat.OutputFormatString, BULKVNFormat.OutputFormatString, _
            iRTMSCIFormat.OutputFormatString, OiRTMSCIFormat.OutputFormatString, iRTMSGCFormat.OutputFormatString, OiRTMSGCFormat.OutputFormatString, _
            iRTMSGDFormat.OutputFormatString, OiRTMSGDFormat.OutputFormatString, iRTMSRMFormat.OutputFormatString, OiRTMSRMFormat.OutputFormatString, _
            MalaysiaGIROFormat.OutputFormatString, OMAKASEFormatII.OutputFormatString, GCMSPlusFormat.OutputFormatString, GCMSPlusISOFormat.OutputFormatString, CMSSFormat.OutputFormatString
                bFieldName = "Value Date"
            Case VPSFormat.OutputFormatString
                bFieldName = "PayDate"
            Case iFTSFormat.OutputFormatString
                bFieldName = "Date"
            Case Else
                bFieldName = ""
        End Select

        If bFieldName <> "" Then
            For Each fld As MapBankField In ObjDataModel.MapBankFields
                ' Names are compared upper-cased, so "value date" matches "Value Date". Because
                ' And does not short-circuit, MappedSourceFields.Count is read even when the name
                ' differs. A matching field with no mapped sources does not end the loop, so a
                ' later field with the same name and a mapping can still make the result True.
                If fld.BankField.ToUpper = bFieldName.ToUpper And fld.MappedSourceFields.Count > 0 Then
                    bFlag = True
                    Exit For
                End If
            Next
        End If

        Return bFlag

    End Function
#End Region

    ''' <summary>
    ''' Returns True only when output was written. Every early Exit Function returns False, because
    ''' the function's result is assigned from Success only on the last line. The steps run in a
    ''' fixed order: default name, quick-conversion checks or a name prompt, the already-converted
    ''' check, template load, per-format data corrections, generation, then logging. Most stops show
    ''' a dialog explaining why.
    ''' </summary>
    Public Function GenerateFile(ByVal ObjDataModel As ZALVALIX.MAGIC.CommonTemplate.ICommonTemplate, ByVal ObjMasterTemplateList As ZALVALIX.MAGIC.MasterTemplate.MasterTemplateList, ByVal IsQuickConversion As Boolean, ByVal ObjPreview As BaseFileFormat) As Boolean

        Dim fileName As String
        Dim Success As Boolean = False
        Dim Msg As String = String.Empty
        Dim OutputFileName As String = String.Empty
        Dim InputOutputSheetName As String = String.Empty
        Dim SaveLocation As String = String.Empty
        Dim Encrypt As Boolean
        Dim extension As String
        Dim generatedhash As String = String.Empty
        Dim CreateHashFile As Boolean = False

        Dim paymentfilename As String = ""

        Dim DecryptedFilename As String = String.Empty
        ' Hashing is switched on only for the GCMS output format, and only when the GCMSHashing
        ' setting holds the exact text "True". The hash file itself is written later, in the
        ' non-fixed template branch, after a successful generation.
        If ObjMasterTemplateList.OutputFormat = GCMSFormat.OutputFormatString Then
            If My.Settings.GCMSHashing = "True" Then
                CreateHashFile = True
            End If
        End If

        ' The save folder is created up front so that the later File.Exists checks and the file
        ' writers have a directory to work in.
        If Not Directory.Exists(ObjPreview.SaveLocation) Then
            Directory.CreateDirectory(ObjPreview.SaveLocation)
        End If


        ' Chooses the default output name, without extension, for each format. No Try covers this
        ' block, so a missing column in the first preview row, or a non-numeric value read here,
        ' raises to the caller. Most names end in a yyyyMMddHHmmss stamp built from separate Now
        ' reads, with the year written in en-US digits through HelperModule.enUSCulture.
        Select Case ObjMasterTemplateList.OutputFormat
            Case VPSFormat.OutputFormatString
                ' The name is the last six characters of the first row's ACNO, then "F1-", then
                ' that row's PayDate with its hyphens removed. An ACNO of "0012345678" gives a
                ' name starting "345678F1-".
                OutputFileName = String.Format("{0}F1-{1}", Microsoft.VisualBasic.Right(ObjPreview.PreviewDataTable.Rows(0)("ACNO").ToString(), 6), ObjPreview.PreviewDataTable.Rows(0)("PayDate").ToString().Replace("-", ""))
            Case BACHOFormat.OutputFormatString
                ' Joins the format string itself, the first row's Input Source and the time stamp,
                ' with no separators between them.
                OutputFileName = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}", BACHOFormat.OutputFormatString, ObjPreview.PreviewDataTable.Rows(0)("Input Source").ToString(), Now.Year.ToString("0000", HelperModule.enUSCulture), Now.Month.ToString("00"), Now.Day.ToString("00"), Now.Hour.ToString("00"), Now.Minute.ToString("00"), Now.Second.ToString("00"))
            Case OmakaseFundsTransferFormat.OutputFormatString, OmakaseCustomDuty.OutputFormatString, OmakaseFundsTransferInvFormat.OutputFormatString
                ' These Omakase formats share the "_OMA_" prefix. Unlike most formats, an
                ' underscore separates the date part from the time part.
                OutputFileName = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}", "_OMA_", Now.Year.ToString("0000", HelperModule.enUSCulture), Now.Month.ToString("00"), Now.Day.ToString("00"), "_", Now.Hour.ToString("00"), Now.Minute.ToString("00"), Now.Second.ToString("00"))
            Case IndiaNACHFormat.OutputFormatString
                OutputFileName = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}", "_INDIA_NACH_", Now.Year.ToString("0000", HelperModule.enUSCulture), Now.Month.ToString("00"), Now.Day.ToString("00"), "_", Now.Hour.ToString("00"), Now.Minute.ToString("00"), Now.Second.ToString("00"))
            Case MalaysiaGIROFormat.OutputFormatString, MYGIROEmail.OutputFormatString
                Dim GIROAccNo As String
                ' Val drops leading zeros and anything after the digits, so the account number is
                ' padded back to at least six digits. "00123" becomes "000123" and gives a name
                ' starting "IBG000123_", while "12345678" stays as it is.
                If Val(ObjPreview.PreviewDataTable.Rows(0)("AccNo")).ToString.Length > 6 Then
                    GIROAccNo = Val(ObjPreview.PreviewDataTable.Rows(0)("AccNo")).ToString()
                Else
                    GIROAccNo = Val(ObjPreview.PreviewDataTable.Rows(0)("AccNo")).ToString().PadLeft(6, "0")
                End If
                OutputFileName = String.Format("IBG{0}_{1}{2}{3}{4}{5}{6}", GIROAccNo.ToString(), Now.Year.ToString("0000", HelperModule.enUSCulture), Now.Month.ToString("00"), Now.Day.ToString("00"), Now.Hour.ToString("00"), Now.Minute.ToString("00"), Now.Second.ToString("00"))
            Case MYGIROReconciliation.OutputFormatString
                Dim Filenamefromdata As String = ObjPreview.PreviewDataTable.Rows(0)("File Name").ToString()
                ' The reconciliation output reuses the file name carried in the first preview row,
                ' prefixed with "Recon_", and gets no time stamp.
                OutputFileName = String.Format("Recon_{0}", Filenamefromdata)
            Case EPSFormat.OutputFormatString
                ' Only the first row's Transaction Code decides the suffix. A code of 13 gives
                ' "DD" and any other number gives "DC". A non-numeric code makes CDbl throw.
                If (CDbl(ObjPreview.PreviewDataTable.Rows(0)("Transaction Code").ToString().Trim()) = 13) Then
                    paymentfilename = ObjMasterTemplateList.OutputFormat & "DD"
                Else
                    paymentfilename = ObjMasterTemplateList.OutputFormat & "DC"
                End If
                OutputFileName = String.Format("{0}{1}{2}{3}{4}{5}{6}", paymentfilename, Now.Year.ToString("0000", HelperModule.enUSCulture), Now.Month.ToString("00"), Now.Day.ToString("00"), Now.Hour.ToString("00"), Now.Minute.ToString("00"), Now.Second.ToString("00"))
            Case GCPFormat.OutputFormatString, G3BulkFormat.OutputFormatString, CWS2_Format.OutputFormatString, CWS2B2_Format.OutputFormatString, GCPInvoiceFormat.OutputFormatString
                ' These formats use the output format string itself, then an underscore, then the
                ' stamp. G3 realtime below uses the fixed prefix "G3FAST" instead.
                OutputFileName = String.Format("{0}_{1}{2}{3}{4}{5}{6}", ObjMasterTemplateList.OutputFormat, Now.Year.ToString("0000", HelperModule.enUSCulture), Now.Month.ToString("00"), Now.Day.ToString("00"), Now.Hour.ToString("00"), Now.Minute.ToString("00"), Now.Second.ToString("00"))
            Case G3RealtimeFormat.OutputFormatString
                OutputFileName = String.Format("{0}_{1}{2}{3}{4}{5}{6}", "G3FAST", Now.Year.ToString("0000", HelperModule.enUSCulture), Now.Month.ToString("00"), Now.Day.ToString("00"), Now.Hour.ToString("00"), Now.Minute.ToString("00"), Now.Second.ToString("00"))
            Case OmakaseCheque.OutputFormatString
                ' The "OMACheque" part of the format string is replaced by "_OMAMCHQ_" to form the
                ' prefix placed before the stamp.
                paymentfilename = ObjMasterTemplateList.OutputFormat.Replace("OMACheque", "_OMAMCHQ_")
                If ObjMasterTemplateList.OutputFormat.Equals(OMAKASEFormatII.OutputFormatString) Then
                    paymentfilename = "_OMAMCHQ_"
                End If
                OutputFileName = String.Format("{0}{1}{2}{3}{4}{5}{6}", paymentfilename, Now.Year.ToString("0000", HelperModule.enUSCulture), Now.Month.ToString("00"), Now.Day.ToString("00"), Now.Hour.ToString("00"), Now.Minute.ToString("00"), Now.Second.ToString("00"))
            Case OmakaseCheque2.OutputFormatString
                ' Same naming as the cheque case above, but the text replaced in the format string
                ' is "OMACheque2".
                paymentfilename = ObjMasterTemplateList.OutputFormat.Replace("OMACheque2", "_OMAMCHQ_")
                If ObjMasterTemplateList.OutputFormat.Equals(OMAKASEFormatII.OutputFormatString) Then
                    paymentfilename = "_OMAMCHQ_"
                End If
                OutputFileName = String.Format("{0}{1}{2}{3}{4}{5}{6}", paymentfilename, Now.Year.ToString("0000", HelperModule.enUSCulture), Now.Month.ToString("00"), Now.Day.ToString("00"), Now.Hour.ToString("00"), Now.Minute.ToString("00"), Now.Second.ToString("00"))
            Case Else
                ' Any format not listed above falls here. "Mr.Omakase India" inside the format
                ' string becomes "_OMA_", an OMAKASEFormatII format becomes exactly "_OMA_", and
                ' any other format string is used unchanged as the prefix before the stamp.
                paymentfilename = ObjMasterTemplateList.OutputFormat.Replace("Mr.Omakase India", "_OMA_")
                If ObjMasterTemplateList.OutputFormat.Equals(OMAKASEFormatII.OutputFormatString) Then
                    paymentfilename = "_OMA_"
                End If
                OutputFileName = String.Format("{0}{1}{2}{3}{4}{5}{6}", paymentfilename, Now.Year.ToString("0000", HelperModule.enUSCulture), Now.Month.ToString("00"), Now.Day.ToString("00"), Now.Hour.ToString("00"), Now.Minute.ToString("00"), Now.Second.ToString("00"))
        End Select

        ' Quick conversion resets the three SplitFile flags that the non-fixed generation branch
        ' reads later, so a split chosen in an earlier run does not carry over. A non-blank
        ' OutputFileName already set on the preview replaces the generated default.
        If IsQuickConversion Then
            GCMSPlusFormat.SplitFile = False
            GCMSPlusISOFormat.SplitFile = False
            CMSSFormat.SplitFile = False
            If Not HelperModule.IsNothingOrEmptyString(ObjPreview.OutputFileName) Then
                OutputFileName = ObjPreview.OutputFileName.Trim()
            End If
            fileName = Path.Combine(ObjPreview.SaveLocation, OutputFileName)
            ' Each size check compares the preview row count with that format's limit. Yes sets
            ' the format's shared SplitFile flag so generation writes several files; No shows
            ' guidance and returns False. For GCMS Plus, 1001 rows trigger the prompt and 1000
            ' rows do not.
            If ObjMasterTemplateList.OutputFormat = GCMSPlusFormat.OutputFormatString AndAlso ObjPreview.PreviewDataTable.Rows.Count > 1000 Then
                If MessageBox.Show("Number of records in source file exceeds 1000 records acceptable by GCMS Plus. Output file will be split into several files." & vbCrLf & "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    GCMSPlusFormat.SplitFile = True
                Else
                    MessageBox.Show("Number of records in source file exceeds 1000 records acceptable by GCMS Plus. Please split the files and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    GCMSPlusFormat.SplitFile = False
                    Exit Function
                End If
            End If
            If ObjMasterTemplateList.OutputFormat = GCMSPlusISOFormat.OutputFormatString AndAlso ObjPreview.PreviewDataTable.Rows.Count > 5000 Then
                If MessageBox.Show("Number of records in source file exceeds 5000 records acceptable by GCMS Plus ISO. Output file will be split into several files." & vbCrLf & "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    GCMSPlusISOFormat.SplitFile = True
                Else
                    MessageBox.Show("Number of records in source file exceeds 5000 records acceptable by GCMS Plus ISO. Please split the files and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    GCMSPlusISOFormat.SplitFile = False
                    Exit Function
                End If
            End If

            If ObjMasterTemplateList.OutputFormat = CMSSFormat.OutputFormatString AndAlso ObjPreview.PreviewDataTable.Rows.Count > 5000 Then
                If MessageBox.Show("Number of records in source file exceeds 5000 records acceptable by CMSS. Output file will be split into several files." & vbCrLf & "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    CMSSFormat.SplitFile = True
                Else
                    MessageBox.Show("Number of records in source file exceeds 5000 records acceptable by CMSS. Please split the files and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    CMSSFormat.SplitFile = False
                    Exit Function
                End If
            End If

            Dim validateOption1 As String = "None"
            ' For the India country setting, the first pass rewrites a sector of "2" to
            ' "DOMESTIC". It also looks for a row whose Option 1 is "1" while its amount is below
            ' GCMSPLUS_IN_AMT or its sector is not domestic, and asks the user once, at the first
            ' such row. validateOption1 records the outcome: "Yes" clears the flag on offending
            ' rows, "No" returns False, and "None" means no row matched.
            If GCMSPLUSCOUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                'check rtgs flag for 2-cheque
                For Each row As DataRow In ObjPreview.PreviewDataTable.Rows
                    If (row("Payment Type/Sector Selection").ToString.Trim() = "2") Then
                        row("Payment Type/Sector Selection") = "DOMESTIC"
                    End If
                    If (row("Option 1").ToString = "1" AndAlso (Convert.ToDouble(row("Remittance Amount").ToString()) < GCMSPLUS_IN_AMT Or row("Payment Type/Sector Selection").ToString.ToUpper <> "DOMESTIC")) Then
                        If MessageBox.Show("'Option 1' (RTGS Flag) should not be '1' when 'Remittance Amount' is less than INR 200,000 OR 'Payment Type/Sector Selection is NOT 'Domestic'. System will clear RTGS Flags for those transactions automatically. Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            validateOption1 = "Yes"
                        Else
                            validateOption1 = "No"
                        End If
                        Exit For
                    End If
                Next
                If validateOption1 = "Yes" Then
                    ' The second pass applies the same test to every row, so offending rows after
                    ' the one that raised the question are cleared too.
                    For Each row As DataRow In ObjPreview.PreviewDataTable.Rows
                        If (row("Option 1").ToString = "1" AndAlso (Convert.ToDouble(row("Remittance Amount").ToString()) < GCMSPLUS_IN_AMT Or row("Payment Type/Sector Selection").ToString.ToUpper <> "DOMESTIC")) Then
                            row("Option 1") = ""
                        End If
                    Next
                ElseIf validateOption1 = "No" Then
                    MessageBox.Show("System will not allow 'Option 1' (RTGS Flag) value '1' when 'Remittance Amount' is less than INR 200,000 OR 'Payment Type/Sector Selection is NOT 'Domestic'. Please correct the 'Option 1' values manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Function
                ElseIf validateOption1 = "None" Then
                    'no rows fail validation
                End If
            End If
            ' A non-zero Invoice Line Limit sample value switches this check on, and any row whose
            ' Total Invoice Data Record exceeds it stops the conversion. With a limit of 50, a row
            ' with 51 invoices fails and rows with a blank count are skipped. Val turns a
            ' non-numeric limit into 0, which leaves the check off.
            If ObjMasterTemplateList.OutputFormat = CWS2_Format.OutputFormatString OrElse ObjMasterTemplateList.OutputFormat = CWS2B2_Format.OutputFormatString Then
                If Not Val(ObjPreview.TblBankFields("Invoice Line Limit").BankSampleValue) = 0 Then
                    Dim noinvexceeded As Boolean = False
                    For Each row As DataRow In ObjPreview.PreviewDataTable.Rows
                        If Not row("Total Invoice Data Record").ToString() = "" Then
                            If Val(row("Total Invoice Data Record").ToString()) > Val(ObjPreview.TblBankFields("Invoice Line Limit").BankSampleValue) Then
                                noinvexceeded = True
                                Exit For
                            End If
                        End If
                    Next
                    If noinvexceeded Then
                        MessageBox.Show("Maximum number of Invoices per Detail/Check record is " & Val(ObjPreview.TblBankFields("Invoice Line Limit").BankSampleValue) & ". One or more Detail records have more than " & Val(ObjPreview.TblBankFields("Invoice Line Limit").BankSampleValue) & " Invoices. Please split the transactions manually and perform the conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Function
                    End If
                End If
            End If
            ' The cheque checks compare the line count each Omakase format already holds, not the
            ' preview row count. Above 2500 lines, Yes sets the format's SplitFile flag and No
            ' returns False.
            If ObjMasterTemplateList.OutputFormat = OmakaseCheque.OutputFormatString AndAlso OmakaseCheque.OutputFileLineCount > 2500 Then
                If MessageBox.Show("Number of records in source file exceeds 2500 records acceptable by Mr. Omakase System. Output file will be split into several files." & vbCrLf & "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    OmakaseCheque.SplitFile = True
                Else
                    MessageBox.Show("Number of records in source file exceeds 2500 records acceptable by Mr. Omakase System. Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    OmakaseCheque.SplitFile = False
                    Exit Function
                End If
            End If
            If ObjMasterTemplateList.OutputFormat = OmakaseCheque2.OutputFormatString AndAlso OmakaseCheque2.OutputFileLineCount > 2500 Then
                If MessageBox.Show("Number of records in source file exceeds 2500 records acceptable by Mr. Omakase System. Output file will be split into several files." & vbCrLf & "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    OmakaseCheque2.SplitFile = True
                Else
                    MessageBox.Show("Number of records in source file exceeds 2500 records acceptable by Mr. Omakase System. Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    OmakaseCheque2.SplitFile = False
                    Exit Function
                End If
            End If
            ' MYGIROEmail splits without asking whenever its line count passes its own
            ' FileSplittingLimit.
            If ObjMasterTemplateList.OutputFormat = MYGIROEmail.OutputFormatString AndAlso MYGIROEmail.OutputFileLineCount > MYGIROEmail.FileSplittingLimit Then
                MYGIROEmail.SplitFile = True
            End If
            If ObjMasterTemplateList.OutputFormat = OmakaseFundsTransferInvFormat.OutputFormatString AndAlso OmakaseFundsTransferInvFormat.OutputFileLineCount > OmakaseFundsTransferInvFormat.FileSplittingLimit Then
                If MessageBox.Show("Number of records in source file exceeds " & OmakaseFundsTransferInvFormat.FileSplittingLimit.ToString() & " records acceptable by Mr. Omakase System. Output file will be split into several files." & vbCrLf & "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    OmakaseFundsTransferInvFormat.SplitFile = True
                Else
                    MessageBox.Show("Number of records in source file exceeds " & OmakaseFundsTransferInvFormat.FileSplittingLimit.ToString() & " records acceptable by Mr. Omakase System. Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    OmakaseFundsTransferInvFormat.SplitFile = False
                    Exit Function
                End If
            End If
            ' The INDIA-NACH line count is compared with twice the limit plus one. With a limit of
            ' 1000, the prompt appears only above 2001 lines, while the message quotes 1000.
            If ObjMasterTemplateList.OutputFormat = IndiaNACHFormat.OutputFormatString AndAlso IndiaNACHFormat.OutputFileLineCount > (IndiaNACHFormat.FileSplittingLimit * 2 + 1) Then
                If MessageBox.Show("Number of records in source file exceeds " & IndiaNACHFormat.FileSplittingLimit.ToString() & " records acceptable by INDIA-NACH Output file will be split into several files." & vbCrLf & "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    IndiaNACHFormat.SplitFile = True
                Else
                    MessageBox.Show("Number of records in source file exceeds " & IndiaNACHFormat.FileSplittingLimit.ToString() & " records acceptable by INDIA-NACH Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    IndiaNACHFormat.SplitFile = False
                    Exit Function
                End If
            End If
            ' Group/Confidential Payment uses the preview row count with a limit of 5000 and its
            ' own SplitFile flag.
            If ObjMasterTemplateList.OutputFormat = GCPFormat.OutputFormatString AndAlso ObjPreview.PreviewDataTable.Rows.Count > 5000 Then
                If MessageBox.Show("Number of records in source file exceeds 5,000 records acceptable by Group/Confidential Payment. Output file will be split into several files." & vbCrLf & "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    GCPFormat.SplitFile = True
                Else
                    MessageBox.Show("Number of records in source file exceeds 5,000 records acceptable by Group/Confidential Payment. Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    GCPFormat.SplitFile = False
                    Exit Function
                End If
            End If
            ' Malaysia GIRO above 5000 rows needs only confirmation and sets no flag. Later steps
            ' treat more than 5000 rows as an automatic split: they skip the overwrite prompt and
            ' report the number of files.
            If ObjMasterTemplateList.OutputFormat = MalaysiaGIROFormat.OutputFormatString AndAlso ObjPreview.PreviewDataTable.Rows.Count > 5000 Then
                If MessageBox.Show("Number of detail records in source file exceeds 5000 records. Output file will be split into several files automatically. Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    Exit Function
                End If
            End If
        Else
            ' Outside quick conversion, the GIRO family uses the generated name as it is. Every
            ' other format asks for a name, with the generated one as the default. A blank answer,
            ' or a name that fails IsValidFileName, returns False. No extension is added yet; it
            ' comes from the loaded template.
            If ObjMasterTemplateList.OutputFormat = MalaysiaGIROFormat.OutputFormatString OrElse ObjMasterTemplateList.OutputFormat = MYGIROEmail.OutputFormatString OrElse ObjMasterTemplateList.OutputFormat = MYGIROReconciliation.OutputFormatString Then
                fileName = Path.Combine(ObjPreview.SaveLocation, OutputFileName)
            Else
                InputOutputSheetName = InputBox("Enter file name : ", "Input", OutputFileName)
                If InputOutputSheetName.Trim = String.Empty Then Exit Function
                If Not IsValidFileName(InputOutputSheetName) Then
                    MessageBox.Show("File name contains invalid character", "Convert Common Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Function
                Else
                    fileName = Path.Combine(ObjPreview.SaveLocation, InputOutputSheetName)
                End If
            End If
        End If

        Dim logFile As String
        ' The log file depends on the template type. Excel and text common templates use
        ' ConvertCommon.log, and any other template uses ConvertSWIFT.log; both sit beside the
        ' executable.
        If TypeOf ObjDataModel Is CommonTemplateExcelDetail Or TypeOf ObjDataModel Is CommonTemplateTextDetail Then
            logFile = "ConvertCommon.log"
        Else
            logFile = "ConvertSWIFT.log"
        End If
        logFile = Path.Combine(Application.StartupPath, logFile)

        ' A source counts as already converted when the log has a row with the same path, creation
        ' time and last-write time. The comparison is between strings in the same ToString form
        ' that WriteConvertLog receives at the end of a successful run. Apostrophes are removed
        ' from the path so the RowFilter literal stays well formed. Declining to convert again
        ' returns False.
        If IO.File.Exists(logFile) Then
            Dim data As DataTable = ReadConvertLog(Application.StartupPath, logFile)
            Dim view As DataView = data.DefaultView
            Dim fInfo As New FileInfo(ObjPreview.SourceFileName)
            view.RowFilter = "FileName='" & ObjPreview.SourceFileName.Replace("'", "") & "' AND " & _
                                        "DateCreated='" & fInfo.CreationTime.ToString & "' AND " & _
                                        "DateModified='" & fInfo.LastWriteTime.ToString & "'"
            If view.Count > 0 Then
                If MessageBox.Show("Source File has already been converted. Do you want to convert it again?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    Return False
                End If
            End If
        End If

        If ObjMasterTemplateList.IsFixed Then
            Dim _masterTemplateFixed As New MasterTemplateFixed
            ' Fixed-width templates are loaded as MasterTemplateFixed from the template view
            ' folder by template name. The template supplies the extension appended to the chosen
            ' name, so "PAY" with "txt" becomes "PAY.txt".
            _masterTemplateFixed = _masterTemplateFixed.LoadFromFile2(Path.Combine(MasterTemplateViewFolder, ObjMasterTemplateList.TemplateName) & MasterTemplateFileExtension)
            If _masterTemplateFixed.EncryptCustomerOutputFile Then
                Encrypt = True
            Else
                Encrypt = False
            End If
            extension = _masterTemplateFixed.CustomerOutputExtension
            fileName = fileName & "." & extension
            Try
                If IsQuickConversion = False Then
                    If File.Exists(fileName) Then
                        If MessageBox.Show("File exists.  Do you want to overwrite?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                            Exit Function
                        End If
                    End If
                Else
                    ' In quick conversion, a Malaysia GIRO run over 5000 rows skips the overwrite
                    ' prompt because its output is split into several files. Every other case asks
                    ' before overwriting an existing file and returns False on No.
                    If ObjMasterTemplateList.OutputFormat = MalaysiaGIROFormat.OutputFormatString AndAlso ObjPreview.PreviewDataTable.Rows.Count > 5000 Then
                        'Output file is split automatically
                    Else
                        If File.Exists(fileName) Then
                            If MessageBox.Show("File exists.  Do you want to overwrite?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                                Exit Function
                            End If
                        End If
                    End If
                End If
                'Create new record at index i+1 if payment amount exceeds max


                If ObjMasterTemplateList.OutputFormat = MalaysiaGIROFormat.OutputFormatString Then
                    ' The bank field's sample value is the per-transaction maximum, kept as a
                    ' digit string; a blank value leaves it "0" and turns the split off. Each row
                    ' above the maximum is split in place. The row keeps the maximum, and copies
                    ' are inserted after it: countToDup = amount \ max - 1 copies at the maximum,
                    ' plus one copy with the remainder, which is dropped when zero. With max
                    ' 1000000 and amount 2500000, rows of 1000000, 1000000 and 0000500000 replace
                    ' the original.
                    Dim MYGIROmaxamt As String = "0"
                    If Not HelperModule.IsNothingOrEmptyString(ObjPreview.TblBankFields("Payment Amount").BankSampleValue) Then
                        MYGIROmaxamt = ObjPreview.TblBankFields("Payment Amount").BankSampleValue
                    End If

                    If CULng(MYGIROmaxamt) > 0 Then
                        Dim v As Short = 0
                        Dim r As Integer = 0
                        ' Rows.Count is read again on each pass, so inserted rows are visited too;
                        ' they never exceed the maximum and are left alone. v tracks progress: 0
                        ' means the user has not been asked yet, 1 means the current row needs
                        ' splitting, and 2 means a split was done and the prompt will not show
                        ' again.
                        While r < ObjPreview.PreviewDataTable.Rows.Count
                            If CULng(MYGIROmaxamt) < CULng(ObjPreview.PreviewDataTable.Rows(r).Item("Payment Amount")) Then
                                If v = 0 Then
                                    ' The message drops the last two digits of the maximum before
                                    ' formatting it, so a sample value of "1000000" is shown as
                                    ' "10,000 MYR".
                                    If MessageBox.Show("Maximum Payment Amount allowed per transaction is " & CULng(Left(MYGIROmaxamt, MYGIROmaxamt.Length - 2)).ToString("###,###,###") & " MYR." & vbCrLf & "One or more transaction records exceeded the maximum amount!" & vbCrLf & "System will split these transactions automatically." & vbCrLf & "Please click 'OK' to confirm or 'Cancel' to stop the process.", "Convert Common Transaction", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel Then
                                        Exit Function
                                    End If
                                End If
                                v = 1
                            End If

                            If v = 1 Then
                                Dim countToDup As Integer = CInt((CULng(ObjPreview.PreviewDataTable.Rows(r).Item("Payment Amount")) \ CULng(MYGIROmaxamt)) - 1)

                                ' GrandNo on the first row grows by the number of rows added. An
                                ' exact multiple adds countToDup, because its zero-remainder copy
                                ' is not inserted; otherwise it adds countToDup plus one. Against
                                ' 1000000, both 3000000 and 2500000 add 2. The total is then
                                ' padded back to six digits.
                                If CULng(ObjPreview.PreviewDataTable.Rows(r).Item("Payment Amount")) Mod CULng(MYGIROmaxamt) = 0 Then
                                    ObjPreview.PreviewDataTable.Rows(0)("GrandNo") = Val(ObjPreview.PreviewDataTable.Rows(0)("GrandNo").ToString()) + countToDup
                                Else
                                    ObjPreview.PreviewDataTable.Rows(0)("GrandNo") = Val(ObjPreview.PreviewDataTable.Rows(0)("GrandNo").ToString()) + countToDup + 1
                                End If
                                ObjPreview.PreviewDataTable.Rows(0)("GrandNo") = ObjPreview.PreviewDataTable.Rows(0)("GrandNo").ToString().PadLeft(6, "0")

                                For e As Integer = 0 To countToDup
                                    Dim newRow As DataRow = ObjPreview.PreviewDataTable.NewRow()
                                    For c As Integer = 0 To ObjPreview.PreviewDataTable.Columns.Count - 1
                                        newRow(c) = ObjPreview.PreviewDataTable.Rows(r).Item(c)
                                    Next

                                    If e = countToDup Then
                                        ' The last copy carries the remainder, written as ten
                                        ' digits; earlier copies carry the maximum string exactly
                                        ' as entered.
                                        newRow.Item("Payment Amount") = (CULng(ObjPreview.PreviewDataTable.Rows(r).Item("Payment Amount")) Mod CULng(MYGIROmaxamt)).ToString("0000000000")
                                    Else
                                        newRow.Item("Payment Amount") = MYGIROmaxamt
                                    End If
                                    If Not Val(newRow.Item("Payment Amount").ToString()) = 0 Then
                                        ' Inserting at r + e + 1 keeps the copies in order
                                        ' directly after the source row. Zero-amount copies are
                                        ' never inserted.
                                        ObjPreview.PreviewDataTable.Rows.InsertAt(newRow, (r + e + 1))
                                    End If

                                    newRow = Nothing
                                Next

                                ' The source row is capped last, after every copy has read its
                                ' full amount.
                                ObjPreview.PreviewDataTable.Rows(r).Item("Payment Amount") = MYGIROmaxamt
                                v = 2
                            End If
                            r += 1
                        End While
                    End If
                End If
                'end dup row
                If ObjMasterTemplateList.OutputFormat = IndiaNACHFormat.OutputFormatString Then
                    ' INDIA-NACH repeats the same split on Transaction Amount, but does not change
                    ' the first row's GrandNo. With max 500000 and amount 1200000, countToDup is
                    ' 1, giving rows of 500000, 500000 and 0000200000.
                    Dim INDIAmaxamt As String = "0"
                    If Not HelperModule.IsNothingOrEmptyString(ObjPreview.TblBankFields("Transaction Amount").BankSampleValue) Then
                        INDIAmaxamt = ObjPreview.TblBankFields("Transaction Amount").BankSampleValue
                    End If

                    If CULng(INDIAmaxamt) > 0 Then
                        Dim v As Short = 0
                        Dim r As Integer = 0
                        While r < ObjPreview.PreviewDataTable.Rows.Count
                            If CULng(INDIAmaxamt) < CULng(ObjPreview.PreviewDataTable.Rows(r).Item("Transaction Amount")) Then
                                If v = 0 Then
                                    ' As for GIRO, the last two digits of the maximum are dropped
                                    ' in the message, which quotes the amount in INR. Cancel
                                    ' returns False.
                                    If MessageBox.Show("Maximum Transaction Amount allowed per transaction is " & CULng(Left(INDIAmaxamt, INDIAmaxamt.Length - 2)).ToString("###,###,###") & " INR." & vbCrLf & "One or more transaction records exceeded the maximum amount!" & vbCrLf & "System will split these transactions automatically." & vbCrLf & "Please click 'OK' to confirm or 'Cancel' to stop the process.", "Convert Common Transaction", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel Then
                                        Exit Function
                                    End If
                                End If
                                v = 1
                            End If

                            If v = 1 Then
                                Dim countToDup As Integer = CInt((CULng(ObjPreview.PreviewDataTable.Rows(r).Item("Transaction Amount")) \ CULng(INDIAmaxamt)) - 1)
                                Dim e As Integer
                                Dim newRow As DataRow


                                For e = 0 To countToDup
                                    newRow = ObjPreview.PreviewDataTable.NewRow()
                                    Dim c As Integer
                                    For c = 0 To ObjPreview.PreviewDataTable.Columns.Count - 1
                                        newRow(c) = ObjPreview.PreviewDataTable.Rows(r).Item(c)
                                    Next

                                    If e = countToDup Then
                                        newRow.Item("Transaction Amount") = (CULng(ObjPreview.PreviewDataTable.Rows(r).Item("Transaction Amount")) Mod CULng(INDIAmaxamt)).ToString("0000000000")
                                    Else
                                        newRow.Item("Transaction Amount") = INDIAmaxamt
                                    End If
                                    If Not Val(newRow.Item("Transaction Amount").ToString()) = 0 Then
                                        ObjPreview.PreviewDataTable.Rows.InsertAt(newRow, (r + e + 1))
                                    End If
                                    newRow = Nothing
                                Next
                                ObjPreview.PreviewDataTable.Rows(r).Item("Transaction Amount") = INDIAmaxamt
                                v = 2
                            End If
                            r += 1
                        End While
                    End If
                End If

                ' When validation reported a cheque amount that differs from its invoice totals,
                ' Yes rebuilds the totals. OmakaseChequeTotals is cleared, then every row with a
                ' Consolidate Field is passed to SetCheckTotals, while ungrouped rows copy their
                ' own non-blank Net Amount-I into Net Amount-D. No returns False.
                If ObjMasterTemplateList.OutputFormat = OmakaseCheque.OutputFormatString AndAlso (ObjPreview.ValidationErrorExists("must be equal to the Total Net Amount-I") OrElse ObjPreview.ValidationErrorExists("must be equal to Net Amount-I")) Then
                    Dim outMessage As String = "There are data with Net Amount-D being different from its Invoices' total Net Amount-I." & vbCrLf & "Would you like to replace Net Amount-D?" & vbCrLf & vbCrLf & vbTab & "'Yes', Net Amount-D for Cheque is replaced by its Invoices' total Net Amount-I" & vbCrLf & vbTab & "'No',  Modify data manually*." & vbCrLf & vbCrLf & "* If the particular field is set to 'editable'."

                    If MessageBox.Show(outMessage, "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        OmakaseCheque.OmakaseChequeTotals = Nothing
                        For Each row As DataRow In ObjPreview.PreviewDataTable.Rows
                            If row("Consolidate Field").trim <> "" Then
                                OmakaseCheque.SetCheckTotals(CStr(row("Consolidate Field")), 0, True, CDec(row("Net Amount-D")), OmakaseCheque.IsNullDec(row("Net Amount-I"), 0))
                            Else
                                If row("Net Amount-I") <> "" Then
                                    row("Net Amount-D") = row("Net Amount-I")
                                End If
                            End If
                        Next

                        'now set Net Amount-D = total Net Amount-I
                        If Not OmakaseCheque.OmakaseChequeTotals Is Nothing Then
                            Dim chkstr1 As String
                            Dim selectedRows1() As DataRow

                            ' Each grouping total is applied to every preview row whose trimmed
                            ' Consolidate Field matches, with quotes doubled for the Select
                            ' filter. A zero total leaves Net Amount-D unchanged. Using disposes
                            ' the totals table once it has been applied.
                            Using chequeTotals As DataTable = OmakaseCheque.OmakaseChequeTotals
                                For r As Integer = 0 To chequeTotals.Rows.Count - 1
                                    chkstr1 = CStr(chequeTotals.Rows(r).Item("CHECK_GROUPING")).Trim
                                    selectedRows1 = ObjPreview.PreviewDataTable.Select("TRIM([Consolidate Field]) = '" & chkstr1.Replace("'", "''") & "'")
                                    For r2 As Integer = 0 To selectedRows1.Length - 1
                                        If OmakaseCheque.IsNullDec(chequeTotals.Rows(r).Item("NET_AMT_I"), 0) <> 0 Then
                                            If selectedRows1(r2).Item("Net Amount-D") <> chequeTotals.Rows(r).Item("NET_AMT_I") Then
                                                selectedRows1(r2).Item("Net Amount-D") = chequeTotals.Rows(r).Item("NET_AMT_I")
                                            End If
                                        End If
                                    Next
                                Next
                            End Using
                        End If
                    Else
                        Exit Function
                    End If
                End If

                ' OmakaseCheque2 repeats the same correction, working through its own shared
                ' totals table.
                If ObjMasterTemplateList.OutputFormat = OmakaseCheque2.OutputFormatString AndAlso (ObjPreview.ValidationErrorExists("must be equal to the Total Net Amount-I") OrElse ObjPreview.ValidationErrorExists("must be equal to Net Amount-I")) Then
                    Dim outMessage As String = "There are data with Net Amount-D being different from its Invoices' total Net Amount-I." & vbCrLf & "Would you like to replace Net Amount-D?" & vbCrLf & vbCrLf & vbTab & "'Yes', Net Amount-D for Cheque is replaced by its Invoices' total Net Amount-I" & vbCrLf & vbTab & "'No',  Modify data manually*." & vbCrLf & vbCrLf & "* If the particular field is set to 'editable'."

                    If MessageBox.Show(outMessage, "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        OmakaseCheque2.OmakaseChequeTotals = Nothing
                        For Each row As DataRow In ObjPreview.PreviewDataTable.Rows
                            If row("Consolidate Field").trim <> "" Then
                                OmakaseCheque2.SetCheckTotals(CStr(row("Consolidate Field")), 0, True, CDec(row("Net Amount-D")), OmakaseCheque2.IsNullDec(row("Net Amount-I"), 0))
                            Else
                                If row("Net Amount-I") <> "" Then
                                    row("Net Amount-D") = row("Net Amount-I")
                                End If
                            End If
                        Next

                        'now set Net Amount-D = total Net Amount-I
                        If Not OmakaseCheque2.OmakaseChequeTotals Is Nothing Then
                            Dim chkstr1 As String
                            Dim selectedRows1() As DataRow

                            Using chequeTotals As DataTable = OmakaseCheque2.OmakaseChequeTotals
                                For r As Integer = 0 To chequeTotals.Rows.Count - 1
                                    chkstr1 = CStr(chequeTotals.Rows(r).Item("CHECK_GROUPING")).Trim
                                    selectedRows1 = ObjPreview.PreviewDataTable.Select("TRIM([Consolidate Field]) = '" & chkstr1.Replace("'", "''") & "'")
                                    For r2 As Integer = 0 To selectedRows1.Length - 1
                                        If OmakaseCheque2.IsNullDec(chequeTotals.Rows(r).Item("NET_AMT_I"), 0) <> 0 Then
                                            If selectedRows1(r2).Item("Net Amount-D") <> chequeTotals.Rows(r).Item("NET_AMT_I") Then
                                                selectedRows1(r2).Item("Net Amount-D") = chequeTotals.Rows(r).Item("NET_AMT_I")
                                            End If
                                        End If
                                    Next
                                Next
                            End Using
                        End If
                    Else
                        Exit Function
                    End If
                End If


                'Amount validation for OFT-I
                If ObjMasterTemplateList.OutputFormat = OmakaseFundsTransferInvFormat.OutputFormatString AndAlso (ObjPreview.ValidationErrorExists("Please correct the Amounts or Override")) Then
                    Dim oflmessage As String = "There are data with Transaction Amount being different from its Invoices' Total Net Amount." & vbCrLf & "Would you like to replace Transaction Amount?" & vbCrLf & vbCrLf & "     'Yes', Transaction Amount is replaced by its Invoices' Total Net Amount" & vbCrLf & "     'No',  Modify data manually*." & vbCrLf & vbCrLf & "* If the particular field is set to 'editable'."
                    If MessageBox.Show(oflmessage, "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        For Each row As DataRow In ObjPreview.PreviewDataTable.Rows
                            If ObjPreview.PreviewDataTable.Columns.Contains("TOTAL_NET_AMOUNT") Then
                                If row("TOTAL_NET_AMOUNT") <> "" Then
                                    row("Transaction Amount") = row("TOTAL_NET_AMOUNT")
                                End If
                            Else
                                If row("Net Amount") <> "" Then
                                    row("Transaction Amount") = row("Net Amount")
                                End If
                            End If
                        Next
                    Else
                        Exit Function
                    End If
                End If


            Catch ex As Exception
                ' Any failure in these checks or corrections, such as a non-numeric amount in
                ' CULng, is shown as a plain message. The function then returns False before any
                ' file is written.
                MessageBox.Show(ex.Message.ToString)
                Exit Function
            End Try
            If fileName <> String.Empty Then
                ' The chosen path is stored on the preview before generation. When an intermediary
                ' file is set, it is used as input in place of the original source.
                ObjPreview.OutputFileName = fileName

                If HelperModule.IsNothingOrEmptyString(ObjPreview.IntermediaryFileName) Then
                    Success = ObjPreview.GenerateFile(frmLogin.GsUserName, ObjPreview.SourceFileName, fileName, _masterTemplateFixed)
                Else
                    Success = ObjPreview.GenerateFile(frmLogin.GsUserName, ObjPreview.IntermediaryFileName, fileName, _masterTemplateFixed)
                End If

                ' MYGIROEmail decides its own output path during generation, so the reported name
                ' is read back from it.
                If ObjMasterTemplateList.OutputFormat.Equals(MYGIROEmail.OutputFormatString) Then
                    fileName = MYGIROEmail.MYGIROEmailOutputFile
                End If

                If Success = True Then
                    If ObjMasterTemplateList.OutputFormat = MalaysiaGIROFormat.OutputFormatString AndAlso ObjPreview.PreviewDataTable.Rows.Count > 5000 Then
                        'Output file is split automatically
                        Dim nooffilesgenerated As Integer = 1
                        If ObjPreview.PreviewDataTable.Rows.Count > 0 Then
                            ' The file count shown is rows / 5000 rounded up, so 12001 rows report
                            ' 3 files. It is counted after the GIRO row splits, so added rows are
                            ' included.
                            nooffilesgenerated = CInt(Math.Ceiling(ObjPreview.PreviewDataTable.Rows.Count / 5000))
                        End If
                        MessageBox.Show(String.Format("Conversion has been successfully done to {0} file(s) in {1} folder.", nooffilesgenerated, ObjPreview.SaveLocation), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ElseIf ObjMasterTemplateList.OutputFormat = MYGIROEmail.OutputFormatString Then
                        'If output files are split, display the folder and the number of files
                        If MYGIROEmail.MYGIROEmailNumFiles > 1 Then
                            MessageBox.Show(String.Format("Conversion has been successfully done to {0} file(s) in {1} folder.", MYGIROEmail.MYGIROEmailNumFiles, ObjPreview.SaveLocation), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show(String.Format("Conversion has been successfully done to {0}.", fileName), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    Else
                        MessageBox.Show(String.Format("Conversion has been successfully done to {0}.", fileName), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Else
                    ' A failed generation reports the intended path and returns False without
                    ' writing either log.
                    MessageBox.Show(String.Format("Error while generating the Output File : {0}.", fileName), "Failure", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Function
                End If
            End If
        Else
            Dim _masterTemplateNonFixed As New MasterTemplateNonFixed
            ' Non-fixed templates follow the same pattern with MasterTemplateNonFixed. The hash
            ' path is built before the extension is added: a chosen name "PAY" with extension
            ' "txt" gives "PAY.txt" and "PAYHASH.txt" side by side.
            _masterTemplateNonFixed = _masterTemplateNonFixed.LoadFromFile2(Path.Combine(MasterTemplateViewFolder, ObjMasterTemplateList.TemplateName) & MasterTemplateFileExtension)
            If _masterTemplateNonFixed.EncryptCustomerOutputFile Then
                Encrypt = True
            Else
                Encrypt = False
            End If
            extension = _masterTemplateNonFixed.CustomerOutputExtension
            Dim FileNameHashWithoutExt As String = fileName & "HASH.txt"
            fileName = fileName & "." & extension

            Try
                ' In this branch, the overwrite prompt appears only outside quick conversion.
                If IsQuickConversion = False Then
                    If File.Exists(fileName) Then
                        If MessageBox.Show("File exists.  Do you want to overwrite?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                            Exit Function
                        End If
                    End If
                End If

                ' The invoice limit check runs again here, inside the Try, for both quick and
                ' regular conversion of CWS2 templates.
                If ObjMasterTemplateList.OutputFormat = CWS2_Format.OutputFormatString OrElse ObjMasterTemplateList.OutputFormat = CWS2B2_Format.OutputFormatString Then
                    If Not Val(ObjPreview.TblBankFields("Invoice Line Limit").BankSampleValue) = 0 Then
                        Dim noinvexceeded As Boolean = False
                        For Each row As DataRow In ObjPreview.PreviewDataTable.Rows
                            If Not row("Total Invoice Data Record").ToString() = "" Then
                                If Val(row("Total Invoice Data Record").ToString()) > Val(ObjPreview.TblBankFields("Invoice Line Limit").BankSampleValue) Then
                                    noinvexceeded = True
                                    Exit For
                                End If
                            End If
                        Next
                        If noinvexceeded Then
                            MessageBox.Show("Maximum number of Invoices per Detail/Check record is " & Val(ObjPreview.TblBankFields("Invoice Line Limit").BankSampleValue) & ". One or more Detail records have more than " & Val(ObjPreview.TblBankFields("Invoice Line Limit").BankSampleValue) & " Invoices. Please split the transactions manually and perform the conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Function
                        End If
                    End If
                End If
                If fileName <> String.Empty Then
                    ' Split output for GCMS Plus, GCMS Plus ISO and CMSS depends on the SplitFile
                    ' flags set by the quick-conversion prompts. The base name is cut at the first
                    ' ".txt", so these splits expect that extension. An underscore followed by one
                    ' final character is removed before "_1", "_2" and so on are added, so a
                    ' chosen "PAY_1.txt" yields "PAY_1.txt" and "PAY_2.txt". Success is
                    ' overwritten on each pass and ends up holding the last file's result.
                    If ObjMasterTemplateList.OutputFormat.Equals(GCMSPlusFormat.OutputFormatString) AndAlso GCMSPlusFormat.SplitFile Then
                        Dim fileInfo As StringBuilder
                        ' One file is written per 1000 rows or part of them. For example, 2500 rows
                        ' gives NumFiles 2, so files _1, _2 and _3 are written, and 2000 rows only _1
                        ' and _2. Math.Floor returns a Double that is narrowed to Short.
                        Dim NumFiles As Short = Math.Floor((ObjPreview.PreviewDataTable.Rows.Count - 1) / 1000)
                        Dim CurrentFileCount As Short = 0

                        For CurrentFileCount = 0 To NumFiles
                            fileInfo = New StringBuilder(fileName.Substring(0, fileName.IndexOf(".txt")))
                            If fileInfo.ToString.LastIndexOf("_") = (fileInfo.ToString.Length - 2) Then
                                fileInfo.Remove((fileInfo.ToString.Length - 2), 2)
                            End If
                            fileInfo = fileInfo.Append("_" & (CurrentFileCount + 1).ToString)
                            ObjPreview.OutputFileName = fileInfo.ToString & ".txt"

                            If HelperModule.IsNothingOrEmptyString(ObjPreview.IntermediaryFileName) Then
                                Success = ObjPreview.GenerateFile(frmLogin.GsUserName, ObjPreview.SourceFileName, ObjPreview.OutputFileName, _masterTemplateNonFixed)
                            Else
                                Success = ObjPreview.GenerateFile(frmLogin.GsUserName, ObjPreview.IntermediaryFileName, ObjPreview.OutputFileName, _masterTemplateNonFixed)
                            End If

                            ' OutputFileName collects the bare names, joined by ", ", for the
                            ' success message. After the loop, fileName becomes the folder plus
                            ' that list, such as "out\PAY_1.txt, PAY_2.txt". IIf evaluates both
                            ' branches, which only builds strings here.
                            OutputFileName = IIf(CurrentFileCount = 0, ObjPreview.OutputFileName.Substring(ObjPreview.OutputFileName.LastIndexOf("\") + 1), (OutputFileName & ", " & ObjPreview.OutputFileName.Substring(ObjPreview.OutputFileName.LastIndexOf("\") + 1)))
                        Next
                        fileName = fileName.Substring(0, fileName.LastIndexOf("\") + 1) & OutputFileName

                    ElseIf ObjMasterTemplateList.OutputFormat.Equals(GCMSPlusISOFormat.OutputFormatString) AndAlso GCMSPlusISOFormat.SplitFile Then
                        Dim fileInfo As StringBuilder
                        ' Same loop as GCMS Plus but per 5000 rows: 12000 rows give NumFiles 2 and
                        ' files _1 to _3, while 10000 rows give only _1 and _2.
                        Dim NumFiles As Short = Math.Floor((ObjPreview.PreviewDataTable.Rows.Count - 1) / 5000)
                        Dim CurrentFileCount As Short = 0

                        For CurrentFileCount = 0 To NumFiles
                            fileInfo = New StringBuilder(fileName.Substring(0, fileName.IndexOf(".txt")))
                            If fileInfo.ToString.LastIndexOf("_") = (fileInfo.ToString.Length - 2) Then
                                fileInfo.Remove((fileInfo.ToString.Length - 2), 2)
                            End If
                            fileInfo = fileInfo.Append("_" & (CurrentFileCount + 1).ToString)
                            ObjPreview.OutputFileName = fileInfo.ToString & ".txt"

                            If HelperModule.IsNothingOrEmptyString(ObjPreview.IntermediaryFileName) Then
                                Success = ObjPreview.GenerateFile(frmLogin.GsUserName, ObjPreview.SourceFileName, ObjPreview.OutputFileName, _masterTemplateNonFixed)
                            Else
                                Success = ObjPreview.GenerateFile(frmLogin.GsUserName, ObjPreview.IntermediaryFileName, ObjPreview.OutputFileName, _masterTemplateNonFixed)
                            End If

                            OutputFileName = IIf(CurrentFileCount = 0, ObjPreview.OutputFileName.Substring(ObjPreview.OutputFileName.LastIndexOf("\") + 1), (OutputFileName & ", " & ObjPreview.OutputFileName.Substring(ObjPreview.OutputFileName.LastIndexOf("\") + 1)))
                        Next
                        fileName = fileName.Substring(0, fileName.LastIndexOf("\") + 1) & OutputFileName
                    ElseIf ObjMasterTemplateList.OutputFormat.Equals(CMSSFormat.OutputFormatString) AndAlso CMSSFormat.SplitFile Then
                        Dim fileInfo As StringBuilder
                        ' CMSS uses the same 5000-row split and name building.
                        Dim NumFiles As Short = Math.Floor((ObjPreview.PreviewDataTable.Rows.Count - 1) / 5000)
                        Dim CurrentFileCount As Short = 0

                        For CurrentFileCount = 0 To NumFiles
                            fileInfo = New StringBuilder(fileName.Substring(0, fileName.IndexOf(".txt")))
                            If fileInfo.ToString.LastIndexOf("_") = (fileInfo.ToString.Length - 2) Then
                                fileInfo.Remove((fileInfo.ToString.Length - 2), 2)
                            End If
                            fileInfo = fileInfo.Append("_" & (CurrentFileCount + 1).ToString)
                            ObjPreview.OutputFileName = fileInfo.ToString & ".txt"

                            If HelperModule.IsNothingOrEmptyString(ObjPreview.IntermediaryFileName) Then
                                Success = ObjPreview.GenerateFile(frmLogin.GsUserName, ObjPreview.SourceFileName, ObjPreview.OutputFileName, _masterTemplateNonFixed)
                            Else
                                Success = ObjPreview.GenerateFile(frmLogin.GsUserName, ObjPreview.IntermediaryFileName, ObjPreview.OutputFileName, _masterTemplateNonFixed)
                            End If

                            OutputFileName = IIf(CurrentFileCount = 0, ObjPreview.OutputFileName.Substring(ObjPreview.OutputFileName.LastIndexOf("\") + 1), (OutputFileName & ", " & ObjPreview.OutputFileName.Substring(ObjPreview.OutputFileName.LastIndexOf("\") + 1)))
                        Next
                        fileName = fileName.Substring(0, fileName.LastIndexOf("\") + 1) & OutputFileName
                    Else
                        ' Without a split, the single output goes to the chosen path, which is
                        ' stored on the preview first.
                        ObjPreview.OutputFileName = fileName

                        If HelperModule.IsNothingOrEmptyString(ObjPreview.IntermediaryFileName) Then
                            Success = ObjPreview.GenerateFile(frmLogin.GsUserName, ObjPreview.SourceFileName, fileName, _masterTemplateNonFixed)
                        Else
                            Success = ObjPreview.GenerateFile(frmLogin.GsUserName, ObjPreview.IntermediaryFileName, fileName, _masterTemplateNonFixed)
                        End If
                    End If

                    If Success Then

                        If CreateHashFile = True Then
                            ' The hash covers the whole written file, read back as text and passed
                            ' to ComputeHashAsHexString with the name "SHA512". It is written as
                            ' one line to the HASH file, replacing any earlier contents.
                            Dim hashdata As String = File.ReadAllText(fileName)
                            generatedhash = ComputeHashAsHexString(hashdata, "SHA512")
                            Dim writer As StreamWriter = New StreamWriter(FileNameHashWithoutExt, False)
                            writer.WriteLine(generatedhash)
                            writer.Close()
                        End If
                        If CreateHashFile = True Then
                            MessageBox.Show(String.Format("Conversion has been successfully done to {0}." & vbCrLf & "Output Hash File : {1}", fileName, FileNameHashWithoutExt), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            If _masterTemplateNonFixed.OutputFormat = OMAKASEFormat.OutputFormatString Then
                                If Encrypt Then
                                    If fileName.Length > extension.Length Then
                                        ' For encrypted Omakase output, the message also names a
                                        ' companion file with "FYI" inserted before the extension,
                                        ' so "PAY.txt" is reported together with "PAYFYI.txt".
                                        ' Only the name is built here.
                                        DecryptedFilename = fileName.Substring(0, fileName.Length - (extension.Length + 1)) & "FYI" & "." & extension
                                    Else
                                        DecryptedFilename = "FYI" & "." & extension
                                    End If
                                    MessageBox.Show(String.Format("Conversion has been successfully done to {0}." & vbCrLf & "Decrypted Output File : {1}", fileName, DecryptedFilename), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Else
                                    MessageBox.Show(String.Format("Conversion has been successfully done to {0}.", fileName), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                            Else
                                ' For these formats, the reported list assumes one file per 5000
                                ' rows. With 12000 rows, counter is 3 and the message names
                                ' "out\PAY_1.txt,PAY_2.txt,PAY_3.txt". The preview's
                                ' OutputFileName is reset to the bare name, and that is the value
                                ' the activity log records afterwards.
                                If ObjMasterTemplateList.OutputFormat.Equals(OmakaseFundsTransferFormat.OutputFormatString) Or _
                                    ObjMasterTemplateList.OutputFormat.Equals(OmakaseCustomDuty.OutputFormatString) Or _
                                    ObjMasterTemplateList.OutputFormat.Equals(GCPFormat.OutputFormatString) Or ObjMasterTemplateList.OutputFormat.Equals(IndiaNACHFormat.OutputFormatString) Then
                                    Dim counter As Short
                                    counter = Math.Ceiling(ObjPreview.PreviewDataTable.Rows.Count / 5000)
                                    If counter > 1 Then
                                        OutputFileName = fileName.Substring(0, fileName.LastIndexOf("\") + 1)
                                        ObjPreview.OutputFileName = fileName.Substring(fileName.LastIndexOf("\") + 1)
                                        For j As Integer = 0 To counter - 1
                                            fileName = ObjPreview.OutputFileName
                                            If j > 0 Then
                                                OutputFileName += ","
                                            End If
                                            fileName = fileName.Replace(".txt", "_" & (j + 1).ToString() & ".txt")
                                            OutputFileName += fileName
                                        Next
                                        fileName = OutputFileName
                                    End If
                                End If
                                ' These formats choose their own output path during generation, so
                                ' the reported name is read back from each format's shared
                                ' property.
                                If ObjMasterTemplateList.OutputFormat.Equals(OmakaseCheque.OutputFormatString) Then
                                    fileName = OmakaseCheque.OmakaseChequeOutputFile
                                ElseIf ObjMasterTemplateList.OutputFormat.Equals(OmakaseCheque2.OutputFormatString) Then
                                    fileName = OmakaseCheque2.OmakaseChequeOutputFile
                                ElseIf ObjMasterTemplateList.OutputFormat.Equals(OmakaseFundsTransferInvFormat.OutputFormatString) Then
                                    fileName = OmakaseFundsTransferInvFormat.OmakaseFTOutputFile
                                ElseIf ObjMasterTemplateList.OutputFormat.Equals(CWS2_Format.OutputFormatString) OrElse ObjMasterTemplateList.OutputFormat.Equals(CWS2B2_Format.OutputFormatString) Then
                                    ' CWS2 adds a split note only when the row count exceeds a
                                    ' positive File Split Index. GCPInvoice relies on its own
                                    ' SplitFile flag instead.
                                    If Val(ObjPreview.TblBankFields("File Split Index").BankSampleValue) > 0 Then
                                        fileName = IIf(ObjPreview.PreviewDataTable.Rows.Count > Val(ObjPreview.TblBankFields("File Split Index").BankSampleValue), fileName & "." & vbCrLf & "(*split into multiple files)", fileName)
                                    End If
                                ElseIf ObjMasterTemplateList.OutputFormat.Equals(GCPInvoiceFormat.OutputFormatString) Then
                                    fileName = IIf(GCPInvoiceFormat.SplitFile, fileName & "." & vbCrLf & "(*split into multiple files)", fileName)
                                End If
                                MessageBox.Show(String.Format("Conversion has been successfully done to {0}.", fileName), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    Else
                        MessageBox.Show(String.Format("Error while generating the Output File : {0}.", fileName), "Failure", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Function
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString)
                Exit Function
            End Try
        End If

        If Success Then
            ' Both logs are written only after a successful run. The activity log receives the
            ' preview's current OutputFileName, and the convert log receives the same path and
            ' timestamp strings that the already-converted check filters on.
            ObjPreview.WriteActivityLog(frmLogin.GsUserName, ObjPreview.SourceFileName, ObjPreview.OutputFileName)

            Dim fInfo As New FileInfo(ObjPreview.SourceFileName)
            WriteConvertLog(ObjPreview.SourceFileName, fInfo.CreationTime.ToString(), fInfo.LastWriteTime.ToString(), logFile)
        End If
        ' Success becomes the function's result here; every earlier exit leaves it False.
        GenerateFile = Success
    End Function

    ''' <summary>
    ''' Adds ValueDate days to today and moves a weekend result forward to Monday after asking.
    ''' Sunday always asks and adds one day. Saturday is kept as a working day for the listed
    ''' formats, some of them only when the template name contains "India" in any case; otherwise it
    ''' asks and adds two days. Declining returns the marker "RESET". Dates are returned as strings
    ''' in the current culture.
    ''' </summary>
    Public Function GetValueDate(ByVal ValueDate As Integer, ByVal ObjMasterTemplateName As String, _
                                 ByVal _masterTemplateList As String) As String
        Dim strValueDate As Date
        ' Weekday with FirstDayOfWeek.Sunday numbers Sunday 1 and Saturday 7, which the branches
        ' below test. A negative ValueDate moves the date back. For example, a Thursday with
        ' ValueDate 3 lands on Sunday, so Yes returns the following Monday.
        strValueDate = Date.Today.AddDays(ValueDate)
        ' Sunday, hence move date 1 day
        If Weekday(strValueDate, FirstDayOfWeek.Sunday) = 1 Then
            If MessageBox.Show("Quick conversion Value Date setting falls on non-working day. System will shift the date value to following Monday automatically." & vbCrLf & _
                    "Please click ‘Yes’ to proceed or ‘No’ to stop the conversion process.", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                GetValueDate = CStr(strValueDate.AddDays(1))
            Else
                GetValueDate = "RESET"
            End If
        ElseIf Weekday(strValueDate, FirstDayOfWeek.Sunday) = 7 Then
            ' This India name test uses OrdinalIgnoreCase, unlike ValueDateChecked, where the test
            ' is case-sensitive.
            If ((_masterTemplateList = GCMSPlusFormat.OutputFormatString) And (ObjMasterTemplateName.IndexOf("India", StringComparison.OrdinalIgnoreCase) >= 0)) OrElse _
            ((_masterTemplateList = GCMSPlusISOFormat.OutputFormatString) And (ObjMasterTemplateName.IndexOf("India", StringComparison.OrdinalIgnoreCase) >= 0)) OrElse _
            ((_masterTemplateList = GCPFormat.OutputFormatString) And (ObjMasterTemplateName.IndexOf("India", StringComparison.OrdinalIgnoreCase) >= 0)) OrElse _
            ((_masterTemplateList = GCPInvoiceFormat.OutputFormatString) And (ObjMasterTemplateName.IndexOf("India", StringComparison.OrdinalIgnoreCase) >= 0)) OrElse _
                                _masterTemplateList = OmakaseCheque2.OutputFormatString OrElse _masterTemplateList = IndiaNACHFormat.OutputFormatString OrElse _
                                 _masterTemplateList = OmakaseCustomDuty.OutputFormatString _
                                 OrElse _masterTemplateList = OmakaseFundsTransferInvFormat.OutputFormatString Then
                ' Nothing to do, Saturday is a working day also
                GetValueDate = strValueDate.ToString()
            Else
                If MessageBox.Show("Quick conversion Value Date setting falls on non-working day. System will shift the date value to following Monday automatically." & vbCrLf & _
                    "Please click ‘Yes’ to proceed or ‘No’ to stop the conversion process.", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    GetValueDate = CStr(strValueDate.AddDays(2))
                Else
                    GetValueDate = "RESET"
                End If
            End If
        Else
            GetValueDate = strValueDate.ToString()
        End If
    End Function

    ''' <summary>
    ''' Returns ReadConvertLog's table for the given folder and log name unchanged.
    ''' </summary>
    Public Function GetConvertLog(ByVal filepath As String, ByVal filename As String) As DataTable
        Dim data As DataTable
        data = ReadConvertLog(filepath, filename)
        GetConvertLog = data
    End Function

    ''' <summary>
    ''' Returns True when the format equals "MTS" or "CWS" ignoring case. The match covers the whole
    ''' string, so "cws" matches but "CWS2" does not.
    ''' </summary>
    Public Function DisableValueDateControl(ByVal format As String) As Boolean
        Dim NoValueDate() As String
        NoValueDate = New String() {"MTS", "CWS"}

        For Each str As String In NoValueDate
            If str.Equals(format, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' True for the four Omakase formats listed, and for GCMS Plus or GCMS Plus ISO templates whose
    ''' name contains "India". IndexOf here is case-sensitive, so a name containing only "INDIA"
    ''' does not match.
    ''' </summary>
    Public Function ValueDateChecked(ByVal oMasterTemplate As MasterTemplateList) As Boolean
        If (oMasterTemplate.OutputFormat = OmakaseFundsTransferFormat.OutputFormatString OrElse _
           oMasterTemplate.OutputFormat = OmakaseCustomDuty.OutputFormatString OrElse _
           oMasterTemplate.OutputFormat = OmakaseCheque.OutputFormatString OrElse _
           oMasterTemplate.OutputFormat = OmakaseCheque2.OutputFormatString OrElse _
           (oMasterTemplate.OutputFormat = GCMSPlusISOFormat.OutputFormatString And oMasterTemplate.TemplateName.IndexOf("India") >= 0)) _
           OrElse (oMasterTemplate.OutputFormat = GCMSPlusFormat.OutputFormatString And oMasterTemplate.TemplateName.IndexOf("India") >= 0) Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
