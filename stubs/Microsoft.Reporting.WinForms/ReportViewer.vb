' Stand-in for Microsoft.Reporting.WinForms (the ReportViewer control, a report renderer that this
' machine lacks): a plain control that keeps the report name, data sources and parameters it is
' given. It renders nothing.
Imports System.Collections.ObjectModel
Imports System.Windows.Forms

Namespace Microsoft.Reporting.WinForms

    Public Class ReportViewer
        Inherits UserControl

        Private _localReport As New LocalReport()

        Public ReadOnly Property LocalReport As LocalReport
            Get
                Return _localReport
            End Get
        End Property

        ''' <summary>
        ''' Drops the report definition, data sources and parameters.
        ''' </summary>
        Public Sub Reset()
            _localReport = New LocalReport()
        End Sub

        ''' <summary>
        ''' Nothing is rendered here: the report, its data sources and parameters stay as given.
        ''' </summary>
        Public Sub RefreshReport()
            Me.Invalidate()
        End Sub

    End Class

    Public Class LocalReport

        Private ReadOnly _dataSources As New ReportDataSourceCollection()
        Private ReadOnly _parameters As New List(Of ReportParameter)

        Public Property ReportEmbeddedResource As String

        Public ReadOnly Property DataSources As ReportDataSourceCollection
            Get
                Return _dataSources
            End Get
        End Property

        ''' <summary>
        ''' Keeps the given parameters; a parameter given again by name replaces the earlier one.
        ''' </summary>
        Public Sub SetParameters(ByVal parameters As IEnumerable(Of ReportParameter))
            For Each parameter As ReportParameter In parameters
                _parameters.RemoveAll(Function(p) String.Equals(p.Name, parameter.Name, StringComparison.OrdinalIgnoreCase))
                _parameters.Add(parameter)
            Next
        End Sub

        Public Function GetParameters() As ReadOnlyCollection(Of ReportParameter)
            Return _parameters.AsReadOnly()
        End Function

    End Class

    Public Class ReportDataSourceCollection
        Inherits Collection(Of ReportDataSource)
    End Class

    Public Class ReportDataSource

        Public Property Name As String
        Public Property Value As Object

    End Class

    Public Class ReportParameter

        Public Property Name As String
        Public ReadOnly Property Values As New List(Of String)

        Public Sub New(ByVal name As String, ByVal value As String)
            Me.Name = name
            Me.Values.Add(value)
        End Sub

    End Class

End Namespace
