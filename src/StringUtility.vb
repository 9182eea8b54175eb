''' <summary>
''' Static text helpers for fixed-width output. They trim strings that may be missing, pad a message
''' to a width with left, centre or right alignment using spaces or a given filler, replace each
''' character that is not an ASCII letter, digit, dot or underscore, and take the last characters of
''' a string. The methods share no state and can be called in any order.
''' </summary>
Public Class StringUtility
    ''' <summary>
    ''' Nothing becomes an empty string, so the result is trimmed text and never Nothing.
    ''' </summary>
    Public Shared Function nullToEmptyString(ByVal inString As String)
        If inString Is Nothing Then
            inString = ""
        End If
        Return inString.Trim()
    End Function

    ''' <summary>
    ''' Pads pMessage with spaces to pCount characters: a negative pPosition left-aligns, zero
    ''' centres and a positive value right-aligns. A message already pCount long or longer is
    ''' returned unchanged rather than cut, and a Nothing message throws.
    ''' </summary>
    Public Shared Function MergeString(ByVal pMessage As String, ByVal pCount As Integer, Optional ByVal pPosition As Integer = 0) As String
        Dim MasterString As String = ""
        Dim RetString As String = ""
        Dim i As Integer = 0
        Dim j As Integer

        For i = 0 To pCount - 1
            MasterString = MasterString & " "
        Next

        If pMessage.Length >= pCount Then
            RetString = pMessage
        Else
            If pPosition < 0 Then
                RetString = (pMessage & MasterString).Substring(0, pCount)
            End If
            ' Centre justified 
            'Currently Middle Alignnment is bit tricky. Assumption is that the output file is opened in Notepad.
            If pPosition = 0 Then
                If pMessage.Length > pCount Then
                    RetString = pMessage.Substring(0, pCount)
                End If
                If pMessage.Length <= pCount Then
                    ' The left gap is half the width minus half the message length rounded up, so
                    ' any odd extra space goes to the right: 'abc' in 8 gives j = 4 - 2 = 2 and '
                    ' abc   ', while 'ab' in 8 gives j = 3 and '   ab   '.
                    j = (pCount \ 2) - ((pMessage.Length \ 2) + (pMessage.Length Mod 2))
                    RetString = (MasterString.Substring(0, j) & pMessage & MasterString).Substring(0, pCount)
                End If
            End If
            If pPosition > 0 Then
                If pMessage.Length > pCount Then
                    RetString = pMessage.Substring(0, pCount)
                End If
                If pMessage.Length <= pCount Then
                    ' Right alignment: 'abc' in 8 gives five spaces, then 'abc'.
                    RetString = MasterString.Substring(0, pCount - pMessage.Length) & pMessage
                End If
            End If
        End If
        Return RetString
    End Function

    ''' <summary>
    ''' Same alignment rules as the overload above, but the filler is pReplace repeated pCount times
    ''' and cut by characters, so right-aligning 'ab' in 4 with '-*' gives '-*ab'.
    ''' </summary>
    Public Shared Function MergeString(ByVal pMessage As String, ByVal pCount As Integer, ByVal pPosition As Integer, ByVal pReplace As String) As String
        Dim MasterString As String = ""
        Dim RetString As String = ""
        Dim i As Integer = 0
        Dim j As Integer

        For i = 0 To pCount - 1
            MasterString = MasterString & pReplace
        Next

        If pMessage.Length >= pCount Then
            RetString = pMessage
        Else
            If pPosition < 0 Then
                RetString = (pMessage & MasterString).Substring(0, pCount)
            End If
            ' Centre justified 
            'Currently Middle Alignnment is bit tricky. Assumption is that the output file is opened in Notepad.
            If pPosition = 0 Then
                If pMessage.Length > pCount Then
                    RetString = pMessage.Substring(0, pCount)
                End If
                If pMessage.Length <= pCount Then
                    j = (pCount \ 2) - ((pMessage.Length \ 2) + (pMessage.Length Mod 2))
                    RetString = (MasterString.Substring(0, j) & pMessage & MasterString).Substring(0, pCount)
                End If
            End If
            If pPosition > 0 Then
                If pMessage.Length > pCount Then
                    RetString = pMessage.Substring(0, pCount)
                End If
                If pMessage.Length <= pCount Then
                    RetString = MasterString.Substring(0, pCount - pMessage.Length) & pMessage
                End If
            End If
        End If
        Return RetString
    End Function
    ''' <summary>
    ''' Keeps the length: each character outside 0-9, A-Z, a-z, '.' and '_' becomes one space, so
    ''' 'a-b é!' becomes 'a b   '.
    ''' </summary>
    Public Shared Function ReplaceSpecialCharacters(ByVal str As String) As String
        Dim builder As New System.Text.StringBuilder()
        For Each c As Char In str
            If (c >= "0"c AndAlso c <= "9"c) OrElse (c >= "A"c AndAlso c <= "Z"c) OrElse (c >= "a"c AndAlso c <= "z"c) OrElse c = "."c OrElse c = "_"c Then
                builder.Append(c)
            Else
                builder.Append(" ")
            End If
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Each rejected character becomes the whole pReplace string, so the length changes when
    ''' pReplace is not exactly one character.
    ''' </summary>
    Public Shared Function ReplaceSpecialCharacters(ByVal str As String, ByVal pReplace As String) As String
        Dim builder As New System.Text.StringBuilder()
        For Each c As Char In str
            If (c >= "0"c AndAlso c <= "9"c) OrElse (c >= "A"c AndAlso c <= "Z"c) OrElse (c >= "a"c AndAlso c <= "z"c) OrElse c = "."c OrElse c = "_"c Then
                builder.Append(c)
            Else
                builder.Append(pReplace)
            End If
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' length must lie between 0 and value.Length, or Substring throws ArgumentOutOfRangeException;
    ''' 'abcdef' with 2 gives 'ef'.
    ''' </summary>
    Public Shared Function Right(ByVal value As String, ByVal length As Integer) As String
        Return value.Substring(value.Length - length)
    End Function
End Class
