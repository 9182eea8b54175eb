' Keeps class-wide shared state for the partial DSR class: two error-text strings and a column
' count, each read without an instance.
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.Office.Core
Imports System.Security.Cryptography
Imports Microsoft.Office.Tools

Partial Public Class DSR


    ''' <summary>
    ''' Shared fields hold one value for the whole program; with no initializer this starts as
    ''' Nothing.
    ''' </summary>
    Public Shared schemaValidationErrors As String
    Public Shared customValidationErrors As String

    ''' <summary>
    ''' Starts at 30 but is not constant, so any assignment changes it for every caller.
    ''' </summary>
    Public Shared totalColumn As Integer = 30




End Class
