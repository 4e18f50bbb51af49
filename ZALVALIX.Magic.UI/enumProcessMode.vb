''' <summary>
''' The mode the GCMS-MT transaction list was opened in from the main menu; kept in
''' frmGCMSMTBase.PModeState.
''' </summary>
Public Enum enumProcessMode
    CREATE = 0
    EDIT_DELETE = 1
End Enum
