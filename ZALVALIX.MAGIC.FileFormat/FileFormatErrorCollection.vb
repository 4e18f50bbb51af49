' Gathers file format errors in a BindingList, which raises list-change events so bound views stay
' current.
Imports System.ComponentModel
Public Class FileFormatErrorCollection
    Inherits BindingList(Of FileFormatError)
End Class
