Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports System.Xml.Serialization

Module ModConfigXML
    ''' <summary>
    ''' Name/value entries as read from or written to the configuration file; in output mode the
    ''' array grows by one slot per appended field.
    ''' </summary>
    Friend XMLConfSet_Array() As XMLConfSet     'Configurazioni
    ''' <summary>
    ''' -1 means nothing has been appended yet, so the first append lands at index 0; lookups also
    ''' overwrite it with the position where they stopped.
    ''' </summary>
    Friend XMLConfSet_Index As Integer = -1     'Punta all'ultimo elemento inserito
#Region "Public Functions"
    ''' <summary>
    ''' Output rebuilds the entry list from the globals and writes it encrypted. Input loads the
    ''' file, converting a plain file to the encrypted form, then copies matching entries into the
    ''' globals. Esito counts failed fields, so the result is True only when no field failed and
    ''' nothing threw.
    ''' </summary>
    Friend Function SetGlobalVarList(TIPO As GlobalIOMode) As Boolean
        Dim Esito As Integer = 0
        Try

            ' Clearing here makes output start from an empty list, so entries left by a previous
            ' call never reach the next write or lookup.
            XMLConfSet_Array = Nothing
            XMLConfSet_Index = -1

            If TIPO = GlobalIOMode.Output Then
                intermedia(Esito, TIPO)
                If Not XMLSerialize(True) Then Esito += 1
            Else
                ' A Base64 file is treated as the encrypted form that XMLSerialize(True) writes.
                If ClassCrypt.IsFileBase64(CP_Const.sPathConfig) Then
                    XMLDeserialize(True)
                Else
                    ' A plain XML file that reads successfully is rewritten encrypted, so later
                    ' loads take the Base64 branch.
                    If XMLDeserialize(False) Then XMLSerialize(True)
                End If
                ' This has to follow deserialization, because the lookups search the array that
                ' was just loaded.
                intermedia(Esito, TIPO)
            End If
        Catch ex As Exception
            Esito = 1
        End Try
        SetGlobalVarList = (Esito = 0)
    End Function

    ''' <summary>
    ''' Both directions go through the same ten fields. In output this order becomes the entry order
    ''' in the file. Each failing field adds 1, so two failures give e = 2 and a False result.
    ''' </summary>
    Private Sub intermedia(ByRef e As Integer, TIPO As GlobalIOMode)
        e += XMLConfSet_Element(TIPO, "COMPANY_NAME", COMPANY_NAME)
        e += XMLConfSet_Element(TIPO, "COMPANY_ADDRESS", COMPANY_ADDRESS)
        e += XMLConfSet_Element(TIPO, "COMPANY_CAP", COMPANY_CAP)
        e += XMLConfSet_Element(TIPO, "COMPANY_CITY", COMPANY_CITY)
        e += XMLConfSet_Element(TIPO, "COMPANY_PROV", COMPANY_PROV)
        e += XMLConfSet_Element(TIPO, "COMPANY_EMAIL", COMPANY_EMAIL)
        e += XMLConfSet_Element(TIPO, "COMPANY_TEL", COMPANY_TEL)
        e += XMLConfSet_Element(TIPO, "COMPANY_FAX", COMPANY_FAX)
        e += XMLConfSet_Element(TIPO, "COMPANY_PIVA", COMPANY_PIVA)
        e += XMLConfSet_Element(TIPO, "COMPANY_CFISC", COMPANY_CFISC)
    End Sub
#End Region
#Region "Private functions"
    ''' <summary>
    ''' Input does a case-insensitive linear search and leaves FIELDVALUE unchanged when no entry
    ''' matches, while output appends one entry. Any error returns 1 instead of propagating.
    ''' </summary>
    Private Function XMLConfSet_Element(TIPO As GlobalIOMode, FIELDNAME As String, ByRef FIELDVALUE As String) As Integer
        Try
            Dim DatiUtenti As XMLConfSet = New XMLConfSet
            If TIPO = GlobalIOMode.Input Then
                If Not XMLConfSet_Array Is Nothing Then
                    For i As Integer = 0 To XMLConfSet_Array.Length - 1
                        XMLConfSet_Index = i
                        If XMLConfSet_Array(XMLConfSet_Index).FieldName.ToUpper = FIELDNAME.ToUpper Then
                            DatiUtenti = XMLConfSet_Array(XMLConfSet_Index)
                            Exit For
                        End If
                    Next
                End If
                If DatiUtenti.FieldName.ToUpper = FIELDNAME.ToUpper Then
                    FIELDVALUE = DatiUtenti.Fieldvalue.ToString
                End If
            Else
                ' The index is raised before the resize, so starting from -1 the first entry goes
                ' to slot 0 and the array length stays index + 1.
                XMLConfSet_Index += 1
                ReDim Preserve XMLConfSet_Array(XMLConfSet_Index)
                DatiUtenti.FieldName = FIELDNAME
                DatiUtenti.Fieldvalue = FIELDVALUE
                XMLConfSet_Array(XMLConfSet_Index) = DatiUtenti
            End If
            XMLConfSet_Element = 0
        Catch
            XMLConfSet_Element = 1
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the file both opened and parsed, and XMLConfSet_Array is replaced
    ''' only in that case.
    ''' </summary>
    Private Function XMLDeserialize(Optional ByVal useEncryption As Boolean = False) As Boolean
        XMLDeserialize = False
        Dim returnValue As Object = Nothing
        ' The one-element array is there so that GetType yields XMLConfSet(), which tells the
        ' serializer what root to expect.
        ReDim XMLConfSet_Array(0)
        returnValue = XMLConfSet_Array
        Dim fs As FileStream = Nothing
        'Open the stream and read it back.
        Try
            'Provo 10 volte aprendo il file
            For i As Integer = 1 To 10
                Try
                    ' Makes up to ten attempts 100 ms apart, about a second in all, before giving
                    ' up with fs still Nothing.
                    fs = New System.IO.FileStream(CP_Const.sPathConfig, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    Exit For
                Catch ex As Exception
                    Threading.Thread.Sleep(100)
                End Try
            Next

            If Not fs Is Nothing Then
                Dim serializer As XmlSerializer = New XmlSerializer(returnValue.GetType)
                Try
                    If useEncryption Then
                        ' The read chain reverses the write: the Base64 text is decoded first,
                        ' then decrypted, then parsed.
                        Using stream1 As New CryptoStream(fs, New System.Security.Cryptography.FromBase64Transform, CryptoStreamMode.Read)
                            Using stream As New CryptoStream(stream1, ClassCrypt.CreateDESDecryptor(), CryptoStreamMode.Read)
                                returnValue = serializer.Deserialize(stream)
                            End Using
                        End Using
                    Else
                        returnValue = serializer.Deserialize(fs)
                    End If
                Catch ex As Exception
                    ' On a parse error the array stays the one-element placeholder, and Finally
                    ' still disposes the file stream.
                    Return False
                End Try
                serializer = Nothing
                XMLConfSet_Array = CType(returnValue, XMLConfSet())
                XMLDeserialize = True
            End If
        Finally
            If Not (fs Is Nothing) Then
                fs.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns False when the array is Nothing or when any write step throws; the exception is
    ''' swallowed.
    ''' </summary>
    Private Function XMLSerialize(Optional ByVal useEncryption As Boolean = False) As Boolean
        XMLSerialize = False
        Dim returnValue As Object = Nothing
        If Not XMLConfSet_Array Is Nothing Then
            returnValue = XMLConfSet_Array
            Try
                Using writeStream As New FileStream(CP_Const.sPathConfig, System.IO.FileMode.Create)
                    If Not (writeStream Is Nothing) Then
                        Dim serializer As XmlSerializer = New XmlSerializer(returnValue.GetType)
                        If useEncryption Then
                            ' Serializer output is encrypted, then Base64-encoded. Disposing the
                            ' inner stream first pushes the final cipher block through the Base64
                            ' layer before the file closes.
                            Using stream1 As New CryptoStream(writeStream, New System.Security.Cryptography.ToBase64Transform(), CryptoStreamMode.Write)
                                Using stream As New CryptoStream(stream1, ClassCrypt.CreateDESEncryptor(), CryptoStreamMode.Write)
                                    serializer.Serialize(stream, returnValue)
                                End Using
                            End Using
                        Else
                            serializer.Serialize(writeStream, returnValue)
                            writeStream.Flush()
                            serializer = Nothing
                        End If
                        XMLSerialize = True
                    End If
                End Using
            Catch ex As Exception
            End Try
        End If
    End Function

#End Region
End Module
