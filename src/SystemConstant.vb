''' <summary>
''' Holds shared separator and line-break values and builds the per-user schema folder by joining
''' the user profile path, a backslash and a fixed relative path.
''' </summary>
Public Class SystemConstant
    'SystemConstant class contains system level constant, system level variable
    Public Shared ColumnSeparator As Object = Chr(2)
    Public Shared RowSeparator As Object = Chr(1)
    Public Shared newLine As Object = vbCrLf


    Public Shared Function SchemaDirectory() As String

        'Local variable
        Dim userProfileDirectory As String = ""
        Dim loSchemaDirectory As String = ""

        Try

            'Create SchemaDirectory
            userProfileDirectory = Environment.GetEnvironmentVariable("UserProfile").Trim()

            If userProfileDirectory.EndsWith("\") = False Then

                userProfileDirectory = userProfileDirectory + "\"

            End If

            loSchemaDirectory = "bot\DMS\OBTAFEN\Schemas\"

            If loSchemaDirectory.EndsWith("\") = False Then

                loSchemaDirectory = loSchemaDirectory + "\"

            End If

            SchemaDirectory = userProfileDirectory.Trim() + loSchemaDirectory
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
