' Defines the contract a translation template exposes: read-only collections of row filters,
' source and bank field mappings, and translator, editable, lookup, calculated-field and
' string-manipulation settings, plus amount, date and number formatting options, advice-record
' options and file names. Translator settings reach their owning template through this interface
' to read its MapBankFields and TranslatorSettings. Because the collection properties have no
' setter, callers change a collection's contents rather than replace it.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.Data.OleDb
Public Interface ICommonTemplate
    ReadOnly Property Filters() As RowFilterCollection
    ReadOnly Property MapSourceFields() As MapSourceFieldCollection
    ReadOnly Property MapBankFields() As MapBankFieldCollection
    ReadOnly Property TranslatorSettings() As TranslatorSettingCollection
    ReadOnly Property EditableSettings() As EditableSettingCollection
    ReadOnly Property LookupSettings() As LookupSettingCollection
    ReadOnly Property CalculatedFields() As CalculatedFieldCollection
    ReadOnly Property StringManipulations() As StringManipulationCollection

    Property IsAmountInDollars() As Boolean
    Property IsAmountInCents() As Boolean
    Property TransactionReferenceField1() As String
    Property TransactionReferenceField2() As String
    Property TransactionReferenceField3() As String
    Property DateSeparator() As String
    Property DateType() As String
    Property DecimalSeparator() As String
    Property ThousandSeparator() As String
    Property IsFilterConditionAND() As Boolean
    Property OutputTemplateName() As String
    Property DefinitionFile() As String


    'New Properties for dealing with Zero In Date,Zero In Amount,Advice Logic etc
    Property IsZerosInDate() As Boolean
    Property IsAdviceRecordForEveryRow() As Boolean
    Property IsAdviceRecordAfterChar() As Boolean
    Property IsAdviceRecordDelimited() As Boolean
    Property AdviceRecordChar() As String
    Property AdviceRecordDelimiter() As String

#Region "Preview Implementation changes for Excel and Swift"

    ''' <summary>
    ''' Every parameter is optional and defaults to an empty string or zero, so a caller passes only
    ''' the values its source format needs.
    ''' </summary>
    Sub PrepareForPreview(Optional ByVal strOutputFileFormat As String = "", Optional ByVal SourceFile As String = "", Optional ByVal WorksheetName As String = "", Optional ByVal TransactionEndRow As Integer = 0, Optional ByVal RemoveRowsFromEnd As Integer = 0)
    ReadOnly Property SourceData() As System.Data.DataTable
    ReadOnly Property FilteredSourceData() As System.Data.DataView

#End Region

End Interface
