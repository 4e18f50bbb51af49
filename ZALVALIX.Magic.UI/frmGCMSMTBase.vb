' Hosts the offline GCMS-MT data-entry module in one form that swaps between three user controls:
' a main menu, a transaction list and a transaction detail. On load it fixes its working folders
' under the application's startup folder and reads the INI settings. It then creates any missing
' folders and reads the master files into one GCMSMTMaster, which it hands to the detail control
' for binding. That order matters: the charges type from the INI is needed to build the master
' object, and the Master folder must exist before it is searched. The child controls get this form
' as their container and call back into its navigation, close-confirmation and path properties.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.GCMS_MT
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports System.Resources

Public Class frmGCMSMTBase

#Region " Variables Declarations "
    Public Enum eRecordState
        ENTRY = 0
        EDIT = 1
    End Enum

    Public Enum eMainModeState
        CREATE = 0
        EDIT = 1
    End Enum

    Public Enum eMasterType
        CURRENCY = 0
        BENE_BANK = 1
        BENE_CUST = 2
        SETTLEMENT = 3
        TEMPLATE = 4
    End Enum

    ''' <summary>
    ''' Built by LoadMasterFiles and shared with the detail control through SettingBinding and with
    ''' other callers through PGCMSMTMaster. Each call to LoadMasterFiles replaces it.
    ''' </summary>
    Private objMaster As GCMSMTMaster
    ''' <summary>
    ''' Looks up message texts by code, such as E04000010. Load creates it before any other step,
    ''' because every error and information message built below reads from it.
    ''' </summary>
    Private msgReader As ResourceManager
    Private _editFileName As String
    Private _editFilePath As String
    Private _recordState As String   'Record state @eRecordState()
    Private _modeState As String             'Main screen mode @eMainModeState()
    Private _masterFilePath As String
    Private _savedFilePath As String
    Private _uploadFilePath As String
    Private _archiveFilePath As String
    Private _chargesType As String
    Private _filenamePrefix As String
    Private _iniFilePath As String
    Private Const INI_FILE As String = "Offline.ini"
    Private Const MST_TEMPLATE As String = "Offline_template00001"
    Private Const MST_SETTLE As String = "Offline_settlement000"
    Private Const MST_CURR As String = "Offline_remitcurrency"
    Private Const MST_BENE_BANK As String = "Offline_benebank00001"
    Private Const MST_BENE_CUST As String = "Offline_beneficiary00"
    Private Const EXT_HTML As String = ".html"
    Private Const EXT_CSV As String = ".csv"
    Private Const EXT_TXT As String = ".txt"
    Private Const D_OPTION_TEMP As String = "D"
    Private Const C_OPTION_TEMP As String = "C"
    Private Const A_OPTION_TEMP As String = "A"
    Private Const D_OPTION_SAVED As String = "D:"
    Private Const C_OPTION_SAVED As String = "C:"
    Private Const A_OPTION_SAVED As String = "A:"

#End Region

#Region " Properties "
    Public Property PRecordState() As String
        Get
            Return _recordState
        End Get
        Set(ByVal value As String)
            _recordState = value
        End Set
    End Property

    Public Property PModeState() As String
        Get
            Return _modeState
        End Get
        Set(ByVal value As String)
            _modeState = value
        End Set
    End Property

    Public Property PEditFilePath() As String
        Get
            Return _editFilePath
        End Get
        Set(ByVal value As String)
            _editFilePath = value
        End Set
    End Property

    Public Property PEditFileName() As String
        Get
            Return _editFileName
        End Get
        Set(ByVal value As String)
            _editFileName = value
        End Set
    End Property

    Public Property PSavedFilePath() As String
        Get
            Return _savedFilePath
        End Get
        Set(ByVal value As String)
            _savedFilePath = value
        End Set
    End Property

    Public Property PUploadFilePath() As String
        Get
            Return _uploadFilePath
        End Get
        Set(ByVal value As String)
            _uploadFilePath = value
        End Set
    End Property

    Public Property PArchiveFilePath() As String
        Get
            Return _archiveFilePath
        End Get
        Set(ByVal value As String)
            _archiveFilePath = value
        End Set
    End Property

    Public Property PMasterFilePath() As String
        Get
            Return _masterFilePath
        End Get
        Set(ByVal value As String)
            _masterFilePath = value
        End Set
    End Property

    Public Property PChargesType() As String
        Get
            Return _chargesType
        End Get
        Set(ByVal value As String)
            _chargesType = value
        End Set
    End Property

    Public Property PSaveFilePrefix() As String
        Get
            Return _filenamePrefix
        End Get
        Set(ByVal value As String)
            _filenamePrefix = value
        End Set
    End Property

    Public Property PINIFilePath() As String
        Get
            Return _iniFilePath
        End Get
        Set(ByVal value As String)
            _iniFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' The fixed INI file name, looked up inside PINIFilePath.
    ''' </summary>
    Public ReadOnly Property PINIFileName() As String
        Get
            Return INI_FILE
        End Get
    End Property

    ''' <summary>
    ''' These prefixes are matched against the start of file names in the Master folder by
    ''' ReadMasterFile; any suffix after the prefix is accepted.
    ''' </summary>
    Public ReadOnly Property PMasterTemplateFileNamePrefix() As String
        Get
            Return MST_TEMPLATE
        End Get
    End Property

    Public ReadOnly Property PMasterSettlementFileNamePrefix() As String
        Get
            Return MST_SETTLE
        End Get
    End Property

    Public ReadOnly Property PMasterCurrencyFileNamePrefix() As String
        Get
            Return MST_CURR
        End Get
    End Property
    Public ReadOnly Property PMasterBeneBankFileNamePrefix() As String
        Get
            Return MST_BENE_BANK
        End Get
    End Property

    Public ReadOnly Property PMasterBeneCustFileNamePrefix() As String
        Get
            Return MST_BENE_CUST
        End Get
    End Property

    Public ReadOnly Property PTxtFileExt() As String
        Get
            Return EXT_TXT
        End Get
    End Property

    Public ReadOnly Property PHtmlFileExt() As String
        Get
            Return EXT_HTML
        End Get
    End Property

    Public ReadOnly Property PCsvFileExt() As String
        Get
            Return EXT_CSV
        End Get
    End Property
    Public ReadOnly Property PTemplateOption_D() As String
        Get
            Return D_OPTION_TEMP
        End Get
    End Property

    Public ReadOnly Property PTemplateOption_C() As String
        Get
            Return C_OPTION_TEMP
        End Get
    End Property

    Public ReadOnly Property PTemplateOption_A() As String
        Get
            Return A_OPTION_TEMP
        End Get
    End Property

    ''' <summary>
    ''' The saved-file options are the template option letters followed by a colon.
    ''' </summary>
    Public ReadOnly Property PSavedOption_D() As String
        Get
            Return D_OPTION_SAVED
        End Get
    End Property

    Public ReadOnly Property PSavedOption_C() As String
        Get
            Return C_OPTION_SAVED
        End Get
    End Property

    Public ReadOnly Property PSavedOption_A() As String
        Get
            Return A_OPTION_SAVED
        End Get
    End Property

    ''' <summary>
    ''' Typed as Object, so callers must cast it back to GCMSMTMaster to reach its tables.
    ''' </summary>
    Public ReadOnly Property PGCMSMTMaster() As Object
        Get
            Return objMaster
        End Get
    End Property

    ''' <summary>
    ''' Declared with no type, so it returns Object; callers cast it to ResourceManager.
    ''' </summary>
    Public ReadOnly Property PMessageReader()
        Get
            Return msgReader
        End Get
    End Property

#End Region

#Region " Form Events Handlers "
    ''' <summary>
    ''' Runs the whole start-up sequence; a MagicException from any step aborts the rest and closes
    ''' the form.
    ''' </summary>
    Private Sub frmGCMSMTBase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.SuspendLayout()

        Try
            ' Messages live in the resource set of the assembly that holds
            ' ZALVALIXExceptionManager; this must run first because LoadINIFile and the folder
            ' checks read from it.
            msgReader = New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

            ' Each path gets a trailing separator; for example, a startup folder C:\App gives the
            ' master path C:\App\GCMS-MT\Master\.
            Me.PINIFilePath = IO.Path.Combine(Application.StartupPath, "default") & IO.Path.DirectorySeparatorChar         'Set file paths
            Me.PMasterFilePath = IO.Path.Combine(Application.StartupPath, "GCMS-MT", "Master") & IO.Path.DirectorySeparatorChar
            Me.PSavedFilePath = IO.Path.Combine(Application.StartupPath, "GCMS-MT", "Save") & IO.Path.DirectorySeparatorChar
            Me.PUploadFilePath = IO.Path.Combine(Application.StartupPath, "GCMS-MT", "Upload") & IO.Path.DirectorySeparatorChar
            Me.PArchiveFilePath = IO.Path.Combine(Application.StartupPath, "GCMS-MT", "Archive") & IO.Path.DirectorySeparatorChar

            ' Must come before LoadMasterFiles, because the GCMSMTMaster constructor takes the
            ' charges type read here.
            LoadINIFile()                                                   'Read INI file

            ' Must come before LoadMasterFiles, because Directory.GetFiles on a missing Master
            ' folder would throw.
            CheckFoldersExistance()                                  'Check file paths existence

            LoadMasterFiles()                                              'Read Master files

            'Pass Container Form to UCs
            Me.UcGCMSMTMainMenu1.ContainerForm = Me
            ' The child controls use ContainerForm to reach this form's navigation methods and
            ' shared properties.
            Me.UcGCMSMTTransList1.ContainerForm = Me
            Me.UcGCMSMTTransDetail1.ContainerForm = Me

            Me.ShowMainMenu()
            ' Binds the detail control only after LoadMasterFiles has filled objMaster.
            Me.UcGCMSMTTransDetail1.SettingBinding(Me.objMaster)

            '----Position to Center of the screen----
            Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
            ' The form is centred horizontally on the primary screen and sits 25 pixels below the
            ' top; for example, a 1920-pixel screen and a 1000-pixel form give Left = 460.
            Me.Top = 25
            Me.UcGCMSMTMainMenu1.MagicVersionLabel.Text = "Version " & Application.ProductVersion

        Catch mex As MagicException
            System.Windows.Forms.MessageBox.Show(mex.Message, "COMSUITE Conversion Tool - Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            ' Closing is posted through BeginInvoke, so it runs after the Load handler returns and
            ' not inside it.
            BeginInvoke(New MethodInvoker(AddressOf CloseForm))
        Finally

        End Try

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' The target of the deferred close queued by the Load handler.
    ''' </summary>
    Private Sub CloseForm()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when the visible screen holds unsaved changes; the main menu and
    ''' config views close without a prompt.
    ''' </summary>
    Private Sub frmGCMSMTBase_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try

            If Me.UcGCMSMTTransDetail1.Visible Then

                ' The record currently shown is the Current item of the detail control's binding
                ' source; it may be Nothing when the source is empty.
                Dim ObjGCMSMTDetail As GCMSMTTransactionDetail = DirectCast(Me.UcGCMSMTTransDetail1.GCMSMTTransactionDetailBindingSource.Current, GCMSMTTransactionDetail)

                If Not ObjGCMSMTDetail Is Nothing Then

                    ' Validate runs before the IsDirty check, so the dirty state reflects the
                    ' current content of the record.
                    ObjGCMSMTDetail.Validate()

                    If ObjGCMSMTDetail.IsDirty Then
                        If Not ConfirmToClose() Then
                            e.Cancel = True
                        End If
                    End If

                End If

            ElseIf UcGCMSMTTransList1.Visible Then
                ' In list view, the list control's own PColDirty flag decides whether to prompt.
                If UcGCMSMTTransList1.PColDirty Then
                    If Not ConfirmToClose() Then
                        e.Cancel = True
                    End If
                End If
            End If
        Catch ex As Exception

            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' Any error during the check keeps the form open, so a failed validation cannot lose
            ' data without a prompt.
            e.Cancel = True
        Finally

        End Try


    End Sub

#End Region

#Region " Methods Implementations "
    ''' <summary>
    ''' Each Show method makes at most one of the three controls visible and docked to Fill, and
    ''' sets the others to hidden and undocked.
    ''' </summary>
    Public Sub ShowMainMenu()
        Me.UcGCMSMTMainMenu1.Visible = True
        Me.UcGCMSMTTransList1.Visible = False
        Me.UcGCMSMTTransDetail1.Visible = False
        Me.UcGCMSMTMainMenu1.Dock = DockStyle.Fill
        Me.UcGCMSMTTransList1.Dock = DockStyle.None
        Me.UcGCMSMTTransDetail1.Dock = DockStyle.None
    End Sub

    Public Sub ShowTransactionList(ByVal strMode As String)
        Me.UcGCMSMTTransList1.Visible = True
        Me.UcGCMSMTMainMenu1.Visible = False
        Me.UcGCMSMTTransDetail1.Visible = False


        Me.UcGCMSMTTransList1.Dock = DockStyle.Fill
        Me.UcGCMSMTMainMenu1.Dock = DockStyle.None
        Me.UcGCMSMTTransDetail1.Dock = DockStyle.None


    End Sub

    Public Sub ShowTransactionDetail(ByVal strMode As String)
        Me.UcGCMSMTTransDetail1.Visible = True
        Me.UcGCMSMTMainMenu1.Visible = False
        Me.UcGCMSMTTransList1.Visible = False

        Me.UcGCMSMTTransDetail1.Dock = DockStyle.Fill
        Me.UcGCMSMTMainMenu1.Dock = DockStyle.None
        Me.UcGCMSMTTransList1.Dock = DockStyle.None

    End Sub

    ''' <summary>
    ''' Hides all three controls and leaves the form area free for other content.
    ''' </summary>
    Public Sub ShowConfig()
        Me.UcGCMSMTMainMenu1.Visible = False
        Me.UcGCMSMTTransList1.Visible = False
        Me.UcGCMSMTTransDetail1.Visible = False

        Me.UcGCMSMTMainMenu1.Dock = DockStyle.None
        Me.UcGCMSMTTransList1.Dock = DockStyle.None
        Me.UcGCMSMTTransDetail1.Dock = DockStyle.None

    End Sub

    ''' <summary>
    ''' Goes through the normal close path, so FormClosing still asks about unsaved data.
    ''' </summary>
    Public Sub ExitApplication()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns True only when the user presses OK; Cancel, or closing the box, gives False. The
    ''' default button is Cancel, so pressing Enter keeps the module open.
    ''' </summary>
    Public Function ConfirmToClose() As Boolean
        Dim res As DialogResult = Windows.Forms.DialogResult.None
        res = MessageBox.Show("Data has not been saved. Do you want to close the module?", "Confirmation", MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

        If res = Windows.Forms.DialogResult.OK Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 1. Check if @Master, @Save, @Upload and @Archive folders exist; otherwise, create them.
    ''' </summary>
    ''' <remarks>
    ''' Throw MagicException
    ''' </remarks>
    Public Sub CheckFoldersExistance()
        ' Collects one line for each folder created here; it stays empty when all four folders
        ' already exist.
        Dim strFiles As String = ""
        Dim newFolderPath As String

        Try
            newFolderPath = Me.PSavedFilePath
            If Not IO.Directory.Exists(newFolderPath) Then
                IO.Directory.CreateDirectory(newFolderPath)
                strFiles &= msgReader.GetString("E04000010") & vbCrLf   'Saved folder not found, created successfully.
            End If

            newFolderPath = Me.PUploadFilePath
            If Not IO.Directory.Exists(newFolderPath) Then
                IO.Directory.CreateDirectory(newFolderPath)
                strFiles &= msgReader.GetString("E04000020") & vbCrLf   'Upload folder not found, created successfully.
            End If

            newFolderPath = Me.PArchiveFilePath
            If Not IO.Directory.Exists(newFolderPath) Then
                IO.Directory.CreateDirectory(newFolderPath)
                strFiles &= msgReader.GetString("E04000030") & vbCrLf   'Archive folder not found, created successfully.
            End If

            newFolderPath = Me.PMasterFilePath
            If Not IO.Directory.Exists(newFolderPath) Then
                IO.Directory.CreateDirectory(newFolderPath)
                strFiles &= msgReader.GetString("E04000040") & vbCrLf   'Master folder not found, created successfully.
            End If

            ' Shows one information box listing every folder created, and nothing when none was
            ' created.
            If strFiles.Trim <> "" Then
                MessageBox.Show(strFiles, "MAGIC Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            ' Any I/O failure, such as a denied folder creation, is rewrapped, so Load shows it
            ' and closes the form.
            Throw New MagicException(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' 1. Check if the INI folder and file exist;
    ''' 2. Read the charges type and the saved file name prefix.
    ''' </summary>
    ''' <remarks>
    ''' Throw MagicException
    ''' </remarks>
    Public Sub LoadINIFile()
        Try

            ' The folder is checked before the file so that the user gets the more specific
            ' message; both messages add the path that was tried.
            If Not IO.Directory.Exists(Me.PINIFilePath) Then
                Throw New MagicException(msgReader.GetString("E04000060") & vbCrLf & " (" & Me.PINIFilePath & ")")   'No INI folder found.
            End If

            If Not IO.File.Exists(Me.PINIFilePath & Me.PINIFileName) Then
                Throw New MagicException(msgReader.GetString("E04000050") & vbCrLf & " (" & Me.PINIFilePath & Me.PINIFileName & ")")   'No INI file found.
            End If

            ' Both keys come from the SETUP section and default to an empty string when absent, so
            ' a missing key does not stop start-up.
            Dim fileIni As New INIFile(Me.PINIFilePath & Me.PINIFileName)
            Me.PChargesType = fileIni.GetString("SETUP", "chargeselection", "")
            Me.PSaveFilePrefix = fileIni.GetString("SETUP", "prefix", "")


        Catch ex As IO.DirectoryNotFoundException
            Throw New MagicException(msgReader.GetString("E04000060") & vbCrLf & " (" & Me.PINIFilePath & ")")   'No INI folder found.

        Catch ex As IO.FileNotFoundException
            Throw New MagicException(msgReader.GetString("E04000050") & vbCrLf & " (" & Me.PINIFilePath & Me.PINIFileName & ")")   'No INI file found.

        Catch ex As MagicException
            Throw New MagicException(ex.Message)

        Catch ex As Exception
            Throw New MagicException(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' 1. Check if Master files exist;
    ''' 2. Validate file content;
    ''' 3. Load all valid contents to GCMSMTMaster object.
    ''' </summary>
    ''' <remarks>
    ''' Throw MagicException
    ''' </remarks>
    Public Sub LoadMasterFiles()
        ' Passed by reference to every ReadMasterFile call, so the notices about missing optional
        ' files build up in one string and are shown in one box.
        Dim fileNotFoundMessage = ""

        Try
            ' A fresh master object is built for each load, using the charges type read from the
            ' INI.
            objMaster = New GCMSMTMaster(Me.PChargesType)

            'Populate the different master file types to their corresponding tables...
            Call ReadMasterFile(objMaster, MST_CURR, eMasterType.CURRENCY, fileNotFoundMessage)
            Call ReadMasterFile(objMaster, MST_SETTLE, eMasterType.SETTLEMENT, fileNotFoundMessage)
            Call ReadMasterFile(objMaster, MST_BENE_BANK, eMasterType.BENE_BANK, fileNotFoundMessage)
            Call ReadMasterFile(objMaster, MST_BENE_CUST, eMasterType.BENE_CUST, fileNotFoundMessage)
            Call ReadMasterFile(objMaster, MST_TEMPLATE, eMasterType.TEMPLATE, fileNotFoundMessage)

            'Currency compulsory as currency field is required for first entry...
            If objMaster.PCurrencyDT.Rows.Count = 0 Then
                Throw New MagicException(msgReader.GetString("E04000140"))
            End If
            'Settlement compulsory as settle instructions field is required for first entry...
            If objMaster.PSettlementDT.Rows.Count = 0 Then
                Throw New MagicException(msgReader.GetString("E04000110"))
            End If

            'Display master files not found messages (if any)...
            If Not HelperModule.IsNothingOrEmptyString(fileNotFoundMessage) Then
                MessageBox.Show(fileNotFoundMessage, "MAGIC Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As MagicException
            Throw New MagicException(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' 1. Check if Master files exist;
    ''' 2. Validate file content;
    ''' 3. Load all valid contents to GCMSMTMaster object.
    ''' </summary>
    ''' <remarks>
    ''' Throw MagicException
    ''' </remarks>
    Public Sub ReadMasterFile(ByRef objMaster As GCMSMTMaster, _
                                    ByVal masterFileNamePartial As String, _
                                    ByVal masterFileType As String, _
                                    ByRef masterFileNotFoundMessage As String)

        Dim arrLines() As String
        Dim line As String = ""
        Dim existingFilePath As String = ""
        Dim isFirstLine As Boolean = True

        Try

            ' The search pattern is the prefix followed by a wildcard, so
            ' Offline_remitcurrency_01.csv matches the currency prefix. Only the first path
            ' returned that contains the prefix is used, and any further matching files are
            ' ignored.
            Dim allfiles() As String = IO.Directory.GetFiles(Me.PMasterFilePath, masterFileNamePartial & "*")

            For Each f As String In allfiles
                If f.Contains(masterFileNamePartial) Then
                    existingFilePath = f.Trim
                    Exit For
                End If
            Next

            ' masterFileType arrives as the text of the enum value, for example "0" for CURRENCY,
            ' and is compared numerically against eMasterType.
            If masterFileType = eMasterType.CURRENCY And existingFilePath = "" Then
                Throw New MagicException(msgReader.GetString("E04000120"))            'No currency files found. Please fill in the currency data.
            End If

            ' Currency and settlement files are compulsory: a missing file stops the load with an
            ' error. The beneficiary bank, beneficiary customer and template files only add a
            ' notice.
            If masterFileType = eMasterType.SETTLEMENT And existingFilePath = "" Then
                Throw New MagicException(msgReader.GetString("E04000090"))            'No settlement instruction files found. Please fill in the settlement data.
            End If

            If masterFileType = eMasterType.BENE_BANK And existingFilePath = "" Then
                masterFileNotFoundMessage &= msgReader.GetString("E04000150") & vbCrLf
                'No beneficiary bank data files found. Strongly advise to insert the beneficiary bank data for efficient data entry.
            ElseIf masterFileType = eMasterType.BENE_CUST And existingFilePath = "" Then
                masterFileNotFoundMessage &= msgReader.GetString("E04000170") & vbCrLf
                'No beneficiary customer data files found. Strongly advise to insert the beneficiary customer data for efficient data entry.
            ElseIf masterFileType = eMasterType.TEMPLATE And existingFilePath = "" Then
                masterFileNotFoundMessage &= msgReader.GetString("E04000070") & vbCrLf
                'No template data files found. Strongly advise to insert the template data for efficient data entry.
            ElseIf existingFilePath = "" Then
                Exit Sub
            End If

            ' Ends the read for the three optional types after their notice has been added.
            If existingFilePath = "" Then
                Exit Sub
            End If

            ' The whole file is read into memory, one array element per line.
            arrLines = IO.File.ReadAllLines(existingFilePath)

            For Each line In arrLines
                ' Blank or whitespace-only lines are skipped, and they do not count as the first
                ' line.
                If line.Trim <> "" Then
                    If masterFileType = eMasterType.CURRENCY Then
                        'Adding a blank row for populating the blank record in the custom combobox component
                        If isFirstLine Then
                            ' The currency row method also takes the isFirstLine flag: it is True
                            ' only for this blank row and False for every line from the file.
                            objMaster.PopuplateCurrencyRow("", Me.PMessageReader, isFirstLine)
                            isFirstLine = False
                        End If
                        objMaster.PopuplateCurrencyRow(line, Me.PMessageReader, isFirstLine)
                    ElseIf masterFileType = eMasterType.SETTLEMENT Then
                        'Adding a blank row for populating the blank record in the custom combobox component
                        If isFirstLine Then
                            ' Eleven commas give twelve empty fields for the blank settlement row.
                            objMaster.PopuplateSettlementRow(",,,,,,,,,,,", Me.PMessageReader)
                            isFirstLine = False
                        End If
                        objMaster.PopuplateSettlementRow(line, Me.PMessageReader)
                    ElseIf masterFileType = eMasterType.BENE_BANK Then
                        'Adding a blank row for populating the blank record in the custom combobox component
                        If isFirstLine Then
                            ' Seven commas give eight empty fields for the blank beneficiary bank
                            ' row.
                            objMaster.PopuplateBeneficiaryBankRow(",,,,,,,", Me.PMessageReader)
                            isFirstLine = False
                        End If
                        objMaster.PopuplateBeneficiaryBankRow(line, Me.PMessageReader)
                    ElseIf masterFileType = eMasterType.BENE_CUST Then
                        'Adding a blank row for populating the blank record in the custom combobox component
                        If isFirstLine Then
                            ' Ten commas give eleven empty fields for the blank beneficiary
                            ' customer row.
                            objMaster.PopuplateBeneficiaryCustRow(",,,,,,,,,,", Me.PMessageReader)
                            isFirstLine = False
                        End If
                        objMaster.PopuplateBeneficiaryCustRow(line, Me.PMessageReader)
                    ElseIf masterFileType = eMasterType.TEMPLATE Then
                        'Adding a blank row for populating the blank record in the custom combobox component
                        If isFirstLine Then
                            ' An all-comma line gives an empty template row with every field
                            ' blank.
                            objMaster.PopuplateTemplateRow(",,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,", Me.PMessageReader)
                            isFirstLine = False
                        End If
                        objMaster.PopuplateTemplateRow(line, Me.PMessageReader)
                    End If
                End If
            Next

        Catch ex As IO.DirectoryNotFoundException
            Throw New MagicException(ex.Message)

        Catch ex As IO.FileNotFoundException
            Throw New MagicException(ex.Message)

        Catch ex As MagicException
            Throw New MagicException(ex.Message)

        Catch ex As Exception
            Throw New MagicException(ex.Message)

        Finally

        End Try
    End Sub
#End Region

End Class
