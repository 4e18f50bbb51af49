#Region " Imports "

Imports System.Text

#End Region ' Imports

''' <summary>
''' Keeps, per property, the rules registered for it and the rules now failing, both keyed
''' by rule name. A property's error dictionary stays in place once emptied, so callers test
''' Count rather than ContainsKey.
''' </summary>
Public Class ValidationEngine

#Region " Constants & Enums & Variables "

	' The reason to use a Dictionary instead of List in Dictionary(Of) is to make it is easier for searching.
	' Holds the errorInfo for current database object
	Private _errorInfoCollection As Dictionary(Of String, Dictionary(Of String, ErrorInfo))

	' Holds the validationMethod depending on each property of the database object	 
	Private _validationMethodCollection As Dictionary(Of String, Dictionary(Of String, IValidationMethod))

	' Holds the reference of the database object
	Private _target As Object

	''' <summary>
	''' When False, Validate does nothing and existing errors stay as they are, so IsValid
	''' and RetrieveError report the last result.
	''' </summary>
	Private _enableValidationEngine As Boolean = True

#End Region ' Constants & Enums & Variables

#Region " Constructor "

	Public Sub New(ByVal target As Object)

		_target = target
		_errorInfoCollection = New Dictionary(Of String, Dictionary(Of String, ErrorInfo))
		_validationMethodCollection = New Dictionary(Of String, Dictionary(Of String, IValidationMethod))

	End Sub

#End Region ' Constructor

#Region " Methods "

	''' <summary>
	''' Adds the validation rules.
	''' </summary>
	''' <param name="handler">The handler.</param>
	''' <param name="args">The args.</param>
	Public Sub AddValidationRule(ByVal handler As ValidationHandler, ByVal args As ValidationArgs)

		' If there are no methods for this propertyName yet
		If Not _validationMethodCollection.ContainsKey(args.PropertyName) Then
			_validationMethodCollection.Add(args.PropertyName, New Dictionary(Of String, IValidationMethod))
		End If

		' Gets the methods collection of the propertyName
		Dim validationMethodColl As Dictionary(Of String, IValidationMethod) = _validationMethodCollection(args.PropertyName)
		' The rule name is built from the handler's method name and args.ToString(), so
		' two rules sharing both count as the same rule.
		Dim validationMethod As New ValidationMethod(handler, args)

		' Registering the same rule twice for one property is rejected; the same rule on
		' different properties is allowed.
		If validationMethodColl.ContainsKey(validationMethod.ValidationName) Then
			Throw New Exception(String.Format("Validation Name: {0} has already existed", validationMethod.ValidationName))
		End If

		validationMethodColl.Add(validationMethod.ValidationName, validationMethod)

	End Sub

	''' <summary>
	''' Only properties that have rules are run; error entries for other properties are
	''' never touched.
	''' </summary>
	Public Sub Validate()

		For Each propertyName As String In _validationMethodCollection.Keys

			Validate(propertyName)

		Next

	End Sub

	''' <summary>
	''' Validates the specified propertyName.
	''' </summary>
	''' <param name="propertyName">Name of the property.</param>
	Public Sub Validate(ByVal propertyName As String)

		' Make sure that validation engine is allowed to run
		If Not _enableValidationEngine Then
			Exit Sub
		End If

		' make sure there is methods for this propertyName
		If Not _validationMethodCollection.ContainsKey(propertyName) Then
			'we might not have any rules for this property
			Exit Sub
		End If

		' Get method collection
		Dim validationMethods As Dictionary(Of String, IValidationMethod) = _validationMethodCollection(propertyName)

		' Validate target 
		For Each validation As IValidationMethod In validationMethods.Values

			' A failing rule that is already recorded is not added again, so repeated
			' validation keeps one entry per rule.
			If Not validation.Invoke(_target) Then
				' If error existed, then add error into collection
				If Not _errorInfoCollection.ContainsKey(propertyName) OrElse Not _errorInfoCollection(propertyName).ContainsKey(validation.ValidationName) Then
					If Not _errorInfoCollection.ContainsKey(propertyName) Then
						_errorInfoCollection.Add(propertyName, New Dictionary(Of String, ErrorInfo))
					End If
					_errorInfoCollection(propertyName).Add(validation.ValidationName, New ErrorInfo(validation))
				End If
			Else
				' If no error, then remove previous wrong info from the collection
				If _errorInfoCollection.ContainsKey(propertyName) AndAlso _errorInfoCollection(propertyName).ContainsKey(validation.ValidationName) Then
					' The property's dictionary stays in place even when it becomes empty.
					_errorInfoCollection(propertyName).Remove(validation.ValidationName)
				End If
			End If

		Next

	End Sub

	''' <summary>
	''' Retrieves the error.
	''' </summary>
	''' <returns>Error Message</returns>
	Public Function RetrieveError() As String

		Dim errorMessage As New StringBuilder
		Dim propertyError As String

		' Each property's messages end with a line break, so two failing rules on one
		' property and one on another give three lines.
		For Each propertyName As String In _errorInfoCollection.Keys
			propertyError = RetrieveError(propertyName)
			If propertyError.Trim.Length > 0 Then
				errorMessage.Append(propertyError)
			End If
		Next

		Return errorMessage.ToString
	End Function

	''' <summary>
	''' Retrieves the error.
	''' </summary>
	''' <param name="propertyName">Name of the property.</param>
	''' <returns>Error Message</returns>
	Public Function RetrieveError(ByVal propertyName As String) As String

		' If there is no item for this propertyName, don't show anything.
		Dim errorMessage As New StringBuilder
		If _errorInfoCollection.ContainsKey(propertyName) AndAlso _errorInfoCollection(propertyName).Count > 0 Then
			For Each errorInfo As ErrorInfo In _errorInfoCollection(propertyName).Values
				errorMessage.AppendLine(errorInfo.Description)
			Next
			Return errorMessage.ToString
		Else
			Return String.Empty
		End If

	End Function

	''' <summary>
	''' Determines whether this instance is valid.
	''' </summary>
	''' <returns>
	''' 	<c>true</c> if this instance is valid; otherwise, <c>false</c>.
	''' </returns>
	Public Function IsValid() As Boolean
		Dim valid As Boolean = True

		' Short cut for an object whose rules have never failed.
		If _errorInfoCollection.Count = 0 Then
			Return True
		End If

		' Properties whose errors were all cleared keep an empty dictionary and count as
		' valid.
		For Each errorInfoList As Dictionary(Of String, ErrorInfo) In _errorInfoCollection.Values
			If errorInfoList.Count > 0 Then
				valid = False
				Exit For
			End If
		Next

		Return valid
	End Function

#End Region ' Methods

#Region " Properties "

	Public Property EnableValidationEngine() As Boolean
		Get
			Return _enableValidationEngine
		End Get
		Set(ByVal value As Boolean)
			_enableValidationEngine = value
		End Set
	End Property
#End Region ' Properties

End Class

''' <summary>
''' This class contains validation info of a field in a database object.
''' </summary>
Friend Class ValidationMethod
	Implements IValidationMethod

#Region " Variables "

	' Holds the reference of the Validation (Rules) method
	Private _handler As ValidationHandler

	' Holds the reference of the Validation (Rules) name
	Private _validationName As String = ""

	' Holds the reference of the argument for validation method
	Private _args As ValidationArgs

#End Region ' Variables

#Region " Methods "

	''' <summary>
	''' Return the &lt;ValidationName&gt;.
	''' </summary>
	''' <returns>The validation name.</returns>
	Public Overrides Function ToString() As String

		Return _validationName

	End Function

#End Region ' Methods

#Region " Properties "

	''' <summary>
	''' Gets the <see cref="IValidationMethod.ValidationName">Validation Name</see>
	''' </summary>
	Public ReadOnly Property ValidationName() As String Implements IValidationMethod.ValidationName
		Get
			Return _validationName
		End Get
	End Property

	''' <summary>
	''' Gets Argument
	''' </summary>
	Public ReadOnly Property ValidationArgs() As ValidationArgs Implements IValidationMethod.ValidationArgs
		Get
			Return _args
		End Get
	End Property

#End Region ' Properties

#Region " Constructor "

	''' <summary>
	''' Initializes a new instance of the <see cref="ValidationMethod"/> class.
	''' </summary>
	''' <param name="handler">Rule function</param>
	''' <param name="args">Args for the validation as input to the function.</param>
	Public Sub New(ByVal handler As ValidationHandler, ByVal args As ValidationArgs)

		_handler = handler
		_args = args

		' We need a unique name for each rule
		' rule://rulename/args
		' rulename is the name of the rule method
		' args is the string form of the args

		_validationName = String.Format("rule://{0}/{1}", _handler.Method.Name, _args.ToString())

	End Sub

#End Region ' Constructor

	Public Function Invoke(ByVal target As Object) As Boolean Implements IValidationMethod.Invoke
		' The same args instance is passed on every call.
		Return _handler.Invoke(target, _args)
	End Function

End Class

''' <summary>
''' Holds the reference of the method for adding validation rules, in order to validate database object.
''' </summary>
''' <remarks>The function defined for validation, must return Boolean datatype.</remarks>
Public Delegate Function ValidationHandler(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

''' <summary>
''' Typed form of ValidationHandler; AddValidationRule accepts only the untyped delegate.
''' </summary>
Public Delegate Function ValidationHandler(Of T, R As ValidationArgs)(ByVal target As T, ByVal e As R) As Boolean

''' <summary>
''' Lets the engine hold rules without depending on ValidationMethod directly.
''' </summary>
Friend Interface IValidationMethod

	ReadOnly Property ValidationName() As String

	ReadOnly Property ValidationArgs() As ValidationArgs

	Function Invoke(ByVal target As Object) As Boolean

End Interface
