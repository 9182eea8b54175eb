' Keeps local .xsd schema files in a configured directory and reads values out of them.
' UpdateSchema downloads a schema's bytes from the web service and writes them to the directory as
' the name plus ".xsd". The reader methods open that same path: the version and classification
' readers scan the raw text, while the two attribute readers load it as XML and query xs: nodes.
' Classification entries come back as "value: (description)" strings, and
' TextRow.removeDescription cuts that same suffix back off, so the two share that format.
Imports System.IO

''' <summary>
''' Holds one row of cell texts; both methods treat a Nothing cells array as nothing to do or no
''' match.
''' </summary>
Public Class TextRow
    Public cells() As String
    ''' <summary>
    ''' Cuts each cell at its first ": (" and trims the rest, so "A1: (Alpha)" becomes "A1"; cells
    ''' change in place and Me is returned so the call can be chained.
    ''' </summary>
    Public Function removeDescription() As TextRow
        If Not cells Is Nothing Then
            For index = 0 To cells.Count - 1
                Dim strCell = cells(index)
                Dim indexPos = -1

                If strCell.Trim.Contains(": (") Then
                    indexPos = strCell.IndexOf(": (")
                    Dim newValue = strCell.Substring(0, indexPos).Trim()
                    cells(index) = newValue
                End If
            Next
        End If

        Return Me
    End Function

    ''' <summary>
    ''' Compares cell by cell, ignoring surrounding spaces: {"a ","b"} against {"a","b"} gives True,
    ''' while rows of 2 and 3 cells give False at once.
    ''' </summary>
    Public Function isDuplicate(pTextRow As TextRow) As Boolean
        Dim isDuplicateStatus = True

        ' The flag starts True and any failed check clears it, so True survives only when both
        ' rows exist and every cell matches.
        If Not cells Is Nothing And Not pTextRow Is Nothing Then
            If cells.Length = pTextRow.cells.Length Then
                For index = 0 To cells.Count - 1
                    If cells(index).Trim <> pTextRow.cells(index).Trim Then
                        isDuplicateStatus = False
                        Exit For
                    End If
                Next
            Else
                isDuplicateStatus = False
            End If
        Else
            isDuplicateStatus = False
        End If

        Return isDuplicateStatus
    End Function
End Class

Public Class SchemaManager
    ''' <summary>
    ''' Creates the schema directory when it is missing and tells the user with a message box only
    ''' in that case; an existing directory is left silently.
    ''' </summary>
    Public Shared Sub CheckAndCreateSchemaDirectory()
        Dim XMLSchemaDirectory = SystemConstant.SchemaDirectory()

        If Not XMLSchemaDirectory.EndsWith("\") Then
            XMLSchemaDirectory = XMLSchemaDirectory + "\"
        End If

        Dim dir = New DirectoryInfo(XMLSchemaDirectory)

        If Not dir.Exists Then
            dir.Create

            MsgBox("XML Schema Directory NOT Exist and Created", MsgBoxStyle.Information, "XML Schema Directory Created")
        End If
    End Sub

    ''' <summary>
    ''' Fetches the named schema from the service and saves it, overwriting any older copy because
    ''' of FileMode.Create.
    ''' </summary>
    Public Shared Sub UpdateSchema(schemaFile As String)
        Dim fstream As FileStream = Nothing

        Try
            ' ServicePointManager is process-wide, so this forces TLS 1.2 for every later web
            ' request in the application, not just this one.
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            Dim pWS = New OBTAFENSchemaService.OBTAFENSchemaService()
            pWS.UseDefaultCredentials = True
            ' Timeout is in milliseconds, so the download gives up after 10 seconds.
            pWS.Timeout = 10000

            Dim fileBytes() As Byte
            fileBytes = Nothing

            fileBytes = pWS.DownLoadXmlSchema(schemaFile)

            Dim schemaFileName = schemaFile.Trim + ".xsd"

            ' The path is joined without adding a separator, so SchemaDirectory must already end
            ' with one for the file to land inside the directory.
            fstream = New FileStream(SystemConstant.SchemaDirectory + schemaFileName, FileMode.Create)
            fstream.Write(fileBytes, 0, fileBytes.Length)
            fstream.Close()

            ' Clearing the reference after the normal Close lets Finally close the stream only
            ' when an exception struck before this point.
            fstream = Nothing
        Catch ex As Exception
            Throw ex
        Finally
            If Not fstream Is Nothing Then
                fstream.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same name-plus-".xsd" path, adding a backslash when the directory lacks one. With
    ''' no As clause, the Boolean is returned as Object.
    ''' </summary>
    Public Shared Function isSchemaInDirectoryExis(pSchemaFile As String)
        Dim XMLSchemaDirectory = SystemConstant.SchemaDirectory()

        If Not XMLSchemaDirectory.EndsWith("\") Then
            XMLSchemaDirectory = XMLSchemaDirectory + "\"
        End If

        Dim pSchemaFileName As String = XMLSchemaDirectory + pSchemaFile + ".xsd"

        If File.Exists(pSchemaFileName) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Treats the service as reachable if a DS_SchemaVersion call returns. Any exception, including
    ''' the 10-second timeout, yields False, and the returned data is discarded.
    ''' </summary>
    Public Function IsConnected()
        Try
            Using ws As New OBTAFENSchemaService.OBTAFENSchemaService
                ws.UseDefaultCredentials = True
                ws.Timeout = 10000

                Dim ds = ws.DS_SchemaVersion()
                ws.Dispose()

                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Matching is exact and case-sensitive, so "mpi" or an unknown sheet name falls through to -1.
    ''' </summary>
    Public Shared Function GetTotalColumn(pSheetName As String) As Integer
        If pSheetName = "MPI" Then
            Return MPI.totalColumn
        ElseIf pSheetName = "RPI" Then
            Return RPI.totalColumn
        ElseIf pSheetName = "DSR" Then
            Return DSR.totalColumn
        ElseIf pSheetName = "ESR" Then
            Return ESR.totalColumn
        ElseIf pSheetName = "FFR" Then
            Return FFR.totalColumn
        ElseIf pSheetName = "OPI" Then
            Return OPI.totalColumn
        ElseIf pSheetName = "ISR" Then
            Return ISR.totalColumn
        ElseIf pSheetName = "OBTAFEN" Then
            Return OBTAFEN.totalColumn
        ElseIf pSheetName = "FCD" Then
            Return FCD.totalColumn
        ElseIf pSheetName = "HPI" Then
            Return HPI.totalColumn
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Data rows start on the row just below the workbook's content header row.
    ''' </summary>
    Public Shared Function GetStartRow() As Integer
        Return Globals.ThisWorkbook.contentHeaderRow + 1
    End Function

    Public Shared Function GetCurrentXMLSchemaVersion(schemaName As String) As String
        Dim schemaPath As String = SystemConstant.SchemaDirectory + schemaName.Trim + ".xsd"
        ' Only the matched text is used; when it comes back blank the method throws instead of
        ' returning an empty version.
        Dim stringContainingValueOfWord As String = IOUtility.File_FindTextInFile(schemaPath, "SCHEMAVERSION")

        Dim returnValue As String = ""


        If Not stringContainingValueOfWord.Trim() = "" Then
            ' Upper-casing does not change string length here, so the index found in the
            ' upper-cased copy is valid in the original text.
            Dim positionOfVersion = stringContainingValueOfWord.Trim.ToUpper.IndexOf("SCHEMAVERSION")
            stringContainingValueOfWord = stringContainingValueOfWord.Trim.Substring(positionOfVersion)

            Dim startGetSchemaVersion As Boolean = False
            Dim currentIndex As Integer = 0

            ' Advances just past the first double quote after the keyword. If no quote is found,
            ' the flag stays False and an empty string is returned.
            While Not startGetSchemaVersion And currentIndex < stringContainingValueOfWord.Length - 1
                Dim currentCharacter As String = stringContainingValueOfWord.Substring(currentIndex, 1)

                If currentCharacter = """" Then
                    startGetSchemaVersion = True
                End If

                currentIndex = currentIndex + 1
            End While

            If startGetSchemaVersion Then
                Dim stopGetSchemaVersion As Boolean = True

                ' Collects characters until the next quote and then collects nothing more. For
                ' example, schemaVersion="1.2" id="x" yields "1.2".
                For index = currentIndex To stringContainingValueOfWord.Length - 1
                    Dim currentCharacter As String = stringContainingValueOfWord.Substring(index, 1)
                    If currentCharacter = """" Then
                        stopGetSchemaVersion = False
                    End If

                    If stopGetSchemaVersion Then
                        returnValue = returnValue + currentCharacter
                    End If
                Next
            End If
        Else
            Throw New Exception("Schema Version NOT Specified")
        End If

        Return returnValue
    End Function

    Public Shared Function CheckExistingSchemaFile(schemaName As String) As Boolean
        Dim returnValue As Boolean = True
        Dim schemaPath = SystemConstant.SchemaDirectory + schemaName.Trim + ".xsd"

        If IOUtility.File_Exists(schemaPath) Then
            returnValue = True
        Else
            returnValue = False
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the enumeration values of one named type, or Nothing when none are found. Lines are
    ''' upper-cased with spaces removed, so &lt;xs:simpleType name="Colour"&gt; matches
    ''' TYPENAME="COLOUR". Because the name itself keeps its spaces, a name containing spaces never
    ''' matches.
    ''' </summary>
    Public Shared Function GetClassificationValueList(schemaName As String, classificationName As String) As String()
        Dim schemaPath As String = SystemConstant.SchemaDirectory + schemaName.Trim + ".xsd", startReadClassification As String
        Dim stream As StreamReader
        Dim currentLine As String
        Dim outputString As String = ""
        Dim outputStringSplitted() As String = Nothing

        startReadClassification = ""
        stream = Nothing

        Try
            stream = New StreamReader(schemaPath)
            ' Though declared String, the flag holds "True" or "False", and the If test converts
            ' it back to Boolean.
            startReadClassification = False

            Do
                currentLine = stream.ReadLine()
                If Not currentLine Is Nothing Then
                    Dim currentLineToUpper = currentLine.ToUpper.Replace(" ", "")

                    If currentLineToUpper.IndexOf("TYPENAME=""" + classificationName.ToUpper.Trim + """") <> -1 Then
                        startReadClassification = True
                    End If

                    If startReadClassification Then
                        ' Only lines inside the matched type count, from its opening line up to
                        ' the line containing /xs:restriction.
                        If currentLineToUpper.IndexOf("ENUMERATION") <> -1 And currentLineToUpper.IndexOf("VALUE") <> -1 Then
                            Dim currentLineValue = ""
                            Dim valueOnly = ""
                            Dim fullDescription = ""

                            If currentLineToUpper.IndexOf("VALUE") <> -1 Then
                                ' Takes the text between the first and last quote on the line. For
                                ' <xs:enumeration value="A1" desc="Alpha"/> this is A1"
                                ' desc="Alpha. Because quotes remain, the value becomes "A1" and
                                ' the description "Alpha", giving "A1: (Alpha)".
                                Dim startTextPosition As Integer = currentLine.IndexOf("""")
                                Dim startValuePosition As Integer = currentLine.LastIndexOf("""")
                                Dim stopValuePosition As Integer = -1
                                Dim stopTextPosition As Integer = -1

                                currentLineValue = currentLine.Substring(startTextPosition + 1, startValuePosition - startTextPosition - 1).Trim()

                                If currentLineValue.IndexOf("""") <> -1 Then
                                    startTextPosition = 0
                                    stopTextPosition = currentLineValue.Length
                                    startValuePosition = currentLineValue.IndexOf("""")
                                    stopValuePosition = currentLineValue.LastIndexOf("""") + 1

                                    valueOnly = currentLineValue.Substring(startTextPosition, startValuePosition - startTextPosition)
                                    fullDescription = currentLineValue.Substring(stopValuePosition, stopTextPosition - stopValuePosition)
                                Else
                                    valueOnly = currentLineValue
                                End If
                            End If

                            If fullDescription.Trim <> "" Then
                                ' Each entry is prefixed with "~", so the finished string starts
                                ' with a separator that is dropped before splitting.
                                outputString = outputString + "~" + valueOnly + ": (" + fullDescription + ")"
                            Else
                                outputString = outputString + "~" + valueOnly
                            End If
                        End If

                        If currentLineToUpper.IndexOf("/XS:RESTRICTION") <> -1 Then
                            startReadClassification = False
                        End If
                    End If
                End If
            Loop While Not currentLine Is Nothing

            stream.Close()
        Catch ex As Exception
            Throw ex
        Finally
            If Not stream Is Nothing Then
                stream.Close()
            End If
        End Try

        ' A value that itself contains "~" would split into extra entries.
        If Not IsNothing(outputString) And Not outputString.Trim() = "" Then
            outputString = outputString.Trim().Substring(1)
            outputStringSplitted = outputString.Split("~"c)
        End If

        Return outputStringSplitted
    End Function

    Public Shared Function GetAttributeValue(schemaName As String, pAttributeName As String, pAttributeValue As String) As String
        Dim returnValue As String = ""
        Dim schemaPath = SystemConstant.SchemaDirectory + schemaName.Trim + ".xsd"
        Dim target As String = schemaPath

        Dim xmlDoc As New Xml.XmlDocument
        ' With no resolver, loading does not fetch external DTDs or other referenced resources.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(schemaPath)

        Dim nsmgr As New Xml.XmlNamespaceManager(xmlDoc.NameTable) ' xmlDoc is the Xml.XmlDocument instance
        nsmgr.AddNamespace("xs", "http://www.w3.org/2001/XMLSchema")

        ' Finds every xs:attribute element whose name matches and reads its attribute named
        ' pAttributeValue. Exit For leaves only the inner loop, so when several nodes match, the
        ' last one wins.
        Dim nodeList As Xml.XmlNodeList = xmlDoc.SelectNodes("//xs:attribute[@name='" + pAttributeName + "']", nsmgr)
        Dim nodeListFound As Xml.XmlNode

        For Each nodeListFound In nodeList
            For Each selectedAttribute As Xml.XmlAttribute In nodeListFound.Attributes
                If selectedAttribute.LocalName = pAttributeValue Then
                    returnValue = selectedAttribute.Value.ToString
                    Exit For
                End If
            Next
        Next

        ' The Catch simply rethrows, so the net effect is an exception whenever no non-blank value
        ' was found.
        Try
            If returnValue.Trim() = "" Then
                Throw New Exception("Schema Version NOT Specified")
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return returnValue
    End Function

    Public Shared Function GetAttributeSchemaValue(schemaName As String, pTagName As String, pAttributeValue As String) As String
        Dim returnValue As String = ""
        Dim schemaPath = SystemConstant.SchemaDirectory + schemaName.Trim + ".xsd"
        Dim target As String = schemaPath

        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(schemaPath)

        Dim nsmgr As New Xml.XmlNamespaceManager(xmlDoc.NameTable) ' xmlDoc is the Xml.XmlDocument instance
        nsmgr.AddNamespace("xs", "http://www.w3.org/2001/XMLSchema")

        ' Selects every xs: element with the given tag anywhere in the document; for example,
        ' "schema" with "version" reads the root's version attribute.
        Dim nodeList As Xml.XmlNodeList = xmlDoc.SelectNodes("//xs:" + pTagName, nsmgr)
        Dim nodeListFound As Xml.XmlNode

        For Each nodeListFound In nodeList
            For Each selectedAttribute As Xml.XmlAttribute In nodeListFound.Attributes
                If selectedAttribute.LocalName = pAttributeValue Then
                    returnValue = selectedAttribute.Value.ToString
                    Exit For
                End If
            Next
        Next

        Try
            If returnValue.Trim() = "" Then
                Throw New Exception("Schema Version NOT Specified")
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return returnValue
    End Function
End Class
