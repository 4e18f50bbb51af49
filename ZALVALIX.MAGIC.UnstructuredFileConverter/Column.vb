''' <summary>
''' One output column of a definition, read from the lines of identifier IDNo: by Start and
''' ColLength on line ColLineNo (fixed width) or by field DelimColNo (delimited and Excel).
''' ColDataType is "T", "N", "D", "M" or "S"; Repeat is "0" to "3".
''' </summary>
<Serializable()> Public Class Column

    ''' <summary>
    ''' Serialized with the class, so these private field names are part of any binary-serialized
    ''' Column, and renaming one stops older serialized data from restoring into it.
    ''' </summary>
    Private _curColName As String
    Private _curColNo As String
    Private _curColDataType As String
    Private _curDataFormat As String
    Private _curMultiLineEnd As String
    Private _curRepeat As String
    Private _curIDNo As String
    Private _curColLineNo As String
    ''' <summary>
    ''' Start, ColLength, ColLineNo, ColNo and DelimColNo hold numbers as text; no property here
    ''' converts or checks them, so values such as "abc", "" or Nothing are kept exactly as
    ''' assigned.
    ''' </summary>
    Private _curStart As String
    Private _curColLength As String
    Private _curDelimColNo As String
    Private _curDelimiter As String
    Private _curTextQualifier As String

    Public Property ColName() As String
        Get
            Return Me._curColName
        End Get
        Set(ByVal Value As String)
            Me._curColName = Value
        End Set
    End Property

    Public Property ColNo() As String
        Get
            Return Me._curColNo
        End Get
        Set(ByVal Value As String)
            Me._curColNo = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores any string; the "T", "N", "D", "M" or "S" codes are not enforced by this
    ''' property.
    ''' </summary>
    Public Property ColDataType() As String
        Get
            Return Me._curColDataType
        End Get
        Set(ByVal Value As String)
            Me._curColDataType = Value
        End Set
    End Property

    Public Property DataFormat() As String
        Get
            Return Me._curDataFormat
        End Get
        Set(ByVal Value As String)
            Me._curDataFormat = Value
        End Set
    End Property

    Public Property MultiLineEnd() As String
        Get
            Return Me._curMultiLineEnd
        End Get
        Set(ByVal Value As String)
            Me._curMultiLineEnd = Value
        End Set
    End Property

    ''' <summary>
    ''' Likewise any string is stored, and values outside "0" to "3" are not rejected here.
    ''' </summary>
    Public Property Repeat() As String
        Get
            Return Me._curRepeat
        End Get
        Set(ByVal Value As String)
            Me._curRepeat = Value
        End Set
    End Property

    Public Property IDNo() As String
        Get
            Return Me._curIDNo
        End Get
        Set(ByVal Value As String)
            Me._curIDNo = Value
        End Set
    End Property

    Public Property ColLineNo() As String
        Get
            Return Me._curColLineNo
        End Get
        Set(ByVal Value As String)
            Me._curColLineNo = Value
        End Set
    End Property

    Public Property Start() As String
        Get
            Return Me._curStart
        End Get
        Set(ByVal Value As String)
            Me._curStart = Value
        End Set
    End Property

    Public Property ColLength() As String
        Get
            Return Me._curColLength
        End Get
        Set(ByVal Value As String)
            Me._curColLength = Value
        End Set
    End Property

    ''' <summary>
    ''' Positional settings (Start, ColLength) and delimited settings can both be filled at once;
    ''' assigning one set never clears the other.
    ''' </summary>
    Public Property DelimColNo() As String
        Get
            Return Me._curDelimColNo
        End Get
        Set(ByVal Value As String)
            Me._curDelimColNo = Value
        End Set
    End Property

    Public Property Delimiter() As String
        Get
            Return Me._curDelimiter
        End Get
        Set(ByVal Value As String)
            Me._curDelimiter = Value
        End Set
    End Property

    ''' <summary>
    ''' Delimiter and TextQualifier are kept per column, so two columns of one definition may carry
    ''' different values, and nothing here makes them agree.
    ''' </summary>
    Public Property TextQualifier() As String
        Get
            Return Me._curTextQualifier
        End Get
        Set(ByVal Value As String)
            Me._curTextQualifier = Value
        End Set
    End Property

End Class
