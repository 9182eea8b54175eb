' A StringWriter that reports UTF-8 as its Encoding, so XML written through it declares utf-8.
Imports System.IO
Imports System.Text

Public Class Utf8StringWriter
    Inherits StringWriter
    Public Overrides ReadOnly Property Encoding() As Encoding
        Get
            Return System.Text.Encoding.UTF8
        End Get
    End Property
End Class
