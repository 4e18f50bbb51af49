Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Module GlobalModule

    'To hold instance of Config Class
    Public GBLConfigurationMaster As ConfigurationMaster
    Public GBLNEWConfigurationMaster As QuickConversionConfigMaster

    'Hash algorithm of the users' password files
    Public Const PasswordHashAlgorithm As String = "SHA256"

    'Password file of each user; a user name that is none of the four has no file
    Public Function GetPasswordFile(ByVal userName As String) As String
        Select Case UCase(userName)
            Case "BKMASTER"
                Return HelperModule.GetFilePasswordAdmin()
            Case "SUPER"
                Return HelperModule.GetFilePasswordSuperUser()
            Case "COMMON"
                Return HelperModule.GetFilePasswordCommonUser()
            Case "COMMON2"
                Return HelperModule.GetFilePasswordCommon2User()
            Case Else
                Return ""
        End Select
    End Function

    'True when the password matches the hash kept in the user's password file
    Public Function IsValidPassword(ByVal userName As String, ByVal password As String) As Boolean
        Dim passwordFile As String = GetPasswordFile(userName)
        If passwordFile = "" OrElse Not System.IO.File.Exists(passwordFile) Then Return False
        Return HelperModule.VerifyHash(password, PasswordHashAlgorithm, System.IO.File.ReadAllText(passwordFile).Trim())
    End Function

    'Replaces the user's password file with the hash of the new password
    Public Sub SavePassword(ByVal userName As String, ByVal password As String)
        System.IO.File.WriteAllText(GetPasswordFile(userName), HelperModule.ComputeHash(password, PasswordHashAlgorithm, Nothing))
    End Sub

    Public Function IsValidFileName(ByVal fileName As String) As Boolean
        Dim lValidCharsIndex As Integer

        Try
            'Checks if the File Name contains any of these reserved characters

            lValidCharsIndex = fileName.IndexOfAny(".;!,@#$%^&*+=/\?'|:<>`~""".ToCharArray)

            If Not HelperModule.IsNothingOrEmptyString(fileName) AndAlso lValidCharsIndex <> -1 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try


    End Function

    'Mono's DataGridView, entering a grid's new row, adds two items and drops the typing: the
    'grid's CellEnter hands on here, and the item is added through the grid's BindingSource and
    'the cell moved onto it, with the new row off meanwhile. An edit begun on the row above is
    'cancelled, else it would be written there, and the list is reset, as not every list raises
    'change events. Only the user's key or click adds so: Mono also enters the row as it binds,
    'and a row the list already holds is left to the grid.
    Public Sub AddFromNewRow(ByVal grid As DataGridView, ByVal e As DataGridViewCellEventArgs)
        Dim source As BindingSource = CType(grid.DataSource, BindingSource)
        Dim clicked As Boolean = Control.MouseButtons <> MouseButtons.None AndAlso grid.ClientRectangle.Contains(grid.PointToClient(Control.MousePosition))
        If e.RowIndex = grid.NewRowIndex AndAlso source.Count = e.RowIndex AndAlso (grid.ContainsFocus OrElse clicked) AndAlso Type.GetType("Mono.Runtime") IsNot Nothing Then
            grid.AllowUserToAddRows = False
            grid.CancelEdit()
            source.AddNew()
            source.ResetBindings(False)
            grid.CurrentCell = grid.Item(e.ColumnIndex, e.RowIndex)
            grid.AllowUserToAddRows = True
        End If
    End Sub

    'The template editors turn their setting grids' new rows off while they point the grids at
    'another template's lists: Mono's grid would make a new row current that the list does not have.
    Public Sub AllowNewRows(ByVal allowed As Boolean, ByVal ParamArray grids() As DataGridView)
        For Each grid As DataGridView In grids
            grid.AllowUserToAddRows = allowed
        Next
    End Sub

    'The template editors' setting grids show the template's own lists, which raise no change
    'events: a reset of the template's source (after a setting is deleted or moved) is passed on to
    'them, with their new rows off meanwhile, since Mono's grid would make them current. A grid
    'still bound through that source (no template put in yet) is left to it.
    Public Sub ResetSettingGrids(ByVal e As System.ComponentModel.ListChangedEventArgs, ByVal templateSource As BindingSource, ByVal ParamArray grids() As DataGridView)
        If e.ListChangedType <> System.ComponentModel.ListChangedType.Reset Then Exit Sub
        For Each grid As DataGridView In grids
            If grid.DataSource Is templateSource Then Continue For
            grid.AllowUserToAddRows = False
            CType(grid.DataSource, BindingSource).ResetBindings(False)
            grid.AllowUserToAddRows = True
        Next
    End Sub

End Module
