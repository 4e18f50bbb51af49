' A serializable record made of a table name and ten column strings, used both as a lookup request
' and as one result row. ReadLookupItemsFromFile builds one from an XML file with XmlSerializer.
' LookupReportItemList takes one instance as its request, reading Table and the column codes, and
' returns one new instance per database row with the cell text in the matching columns. The
' constructor starts every property at an empty string, so unset values read as "" rather than
' Nothing.
Imports ZALVALIX.MAGIC.Common

<Serializable()> _
Public Class LookupReportItem

    ''' <summary>
    ''' In a request, names the database table that LookupReportItemList reads all rows from.
    ''' </summary>
    Private _table As String
    ''' <summary>
    ''' Column1 to Column10 play two roles. In a request, each holds a code whose last two
    ''' characters pick a source column C01 to C30. In a result, each holds that cell's text, or ""
    ''' when nothing matched.
    ''' </summary>
    Private _column1 As String
    Private _column2 As String
    Private _column3 As String
    Private _column4 As String
    Private _column5 As String
    Private _column6 As String
    Private _column7 As String
    Private _column8 As String
    Private _column9 As String
    Private _column10 As String

    ''' <summary>
    ''' Shared, so it is built once and reused. It reads message texts by key from the resources of
    ''' the assembly that contains ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared _msgReader As Resources.ResourceManager = New Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

    ''' <summary>
    ''' XmlSerializer creates objects through this parameterless constructor, so any element missing
    ''' from the XML leaves its property as "" instead of Nothing.
    ''' </summary>
    Public Sub New()
        Me.Table = ""
        Me.Column1 = ""
        Me.Column2 = ""
        Me.Column3 = ""
        Me.Column4 = ""
        Me.Column5 = ""
        Me.Column6 = ""
        Me.Column7 = ""
        Me.Column8 = ""
        Me.Column9 = ""
        Me.Column10 = ""
    End Sub

    Public Property Table() As String
        Get
            Return _table
        End Get
        Set(ByVal value As String)
            _table = value
        End Set
    End Property

    Public Property Column1() As String
        Get
            Return _column1
        End Get
        Set(ByVal value As String)
            _column1 = value
        End Set
    End Property

    Public Property Column2() As String
        Get
            Return _column2
        End Get
        Set(ByVal value As String)
            _column2 = value
        End Set
    End Property

    Public Property Column3() As String
        Get
            Return _column3
        End Get
        Set(ByVal value As String)
            _column3 = value
        End Set
    End Property

    Public Property Column4() As String
        Get
            Return _column4
        End Get
        Set(ByVal value As String)
            _column4 = value
        End Set
    End Property

    Public Property Column5() As String
        Get
            Return _column5
        End Get
        Set(ByVal value As String)
            _column5 = value
        End Set
    End Property

    Public Property Column6() As String
        Get
            Return _column6
        End Get
        Set(ByVal value As String)
            _column6 = value
        End Set
    End Property

    Public Property Column7() As String
        Get
            Return _column7
        End Get
        Set(ByVal value As String)
            _column7 = value
        End Set
    End Property

    Public Property Column8() As String
        Get
            Return _column8
        End Get
        Set(ByVal value As String)
            _column8 = value
        End Set
    End Property

    Public Property Column9() As String
        Get
            Return _column9
        End Get
        Set(ByVal value As String)
            _column9 = value
        End Set
    End Property

    Public Property Column10() As String
        Get
            Return _column10
        End Get
        Set(ByVal value As String)
            _column10 = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the item read from fileName. A missing file raises an exception whose message is
    ''' resource E00000003 formatted with the file name. Errors from deserialization, such as
    ''' malformed XML or a different root element, propagate to the caller.
    ''' </summary>
    Public Shared Function ReadLookupItemsFromFile(ByVal fileName As String) As LookupReportItem
        ' The serializer expects the root element to be LookupReportItem, the default name
        ' XmlSerializer takes from the type.
        Dim xmlser As New System.Xml.Serialization.XmlSerializer(GetType(LookupReportItem))
        Try
            If IO.File.Exists(fileName) = True Then
                Dim res As LookupReportItem

                ' The file's raw bytes are handed to the serializer, so the byte-order mark or
                ' the XML declaration decides how the text is decoded.
                Dim ms As New IO.MemoryStream(IO.File.ReadAllBytes(fileName))
                Try
                    res = xmlser.Deserialize(ms)
                Catch ex As Exception
                    Throw ex
                Finally
                    ' Runs whether or not Deserialize succeeded, so the memory stream is closed on
                    ' both paths.
                    ms.Close()
                End Try

                Return res
            Else
                ' throw new exception cannot find file
                Throw New Exception(String.Format(_msgReader.GetString("E00000003"), fileName))
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
