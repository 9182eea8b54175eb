Imports System.IO

Public Class IOUtility
    Public Shared Function File_Exists(ByVal pFilePath As String) As Boolean
        Return File.Exists(pFilePath)
    End Function

    Public Shared Sub File_Delete(ByVal pFilePath As String)
        File.Delete(pFilePath)
    End Sub

    ''' <summary>
    ''' Writes the text as it is, with no line break added, replacing any existing file.
    ''' </summary>
    Public Shared Sub File_SaveTextToFile(ByVal pFilePath As String, ByVal pText As String)
        File.WriteAllText(pFilePath, pText)
    End Sub

    ''' <summary>
    ''' Writes each element on a line of its own; a Nothing element gives an empty line.
    ''' </summary>
    Public Shared Sub File_SaveTextToFile(ByVal pFilePath As String, ByVal pLines() As String)
        File.WriteAllLines(pFilePath, pLines)
    End Sub

    Public Shared Function File_ReadTextInFile(ByVal pFilePath As String) As String
        Return File.ReadAllText(pFilePath)
    End Function

    Public Shared Function File_ReadLineByLine(ByVal pFilePath As String) As String()
        Return File.ReadAllLines(pFilePath)
    End Function

    ''' <summary>
    ''' Returns the first line that contains pText, ignoring case, or "" when none does.
    ''' </summary>
    Public Shared Function File_FindTextInFile(ByVal pFilePath As String, ByVal pText As String) As String
        For Each line As String In File.ReadLines(pFilePath)
            If line.IndexOf(pText, StringComparison.OrdinalIgnoreCase) <> -1 Then
                Return line
            End If
        Next
        Return ""
    End Function
End Class
