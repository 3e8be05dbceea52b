Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

''' <summary>
''' Links the configured company VAT number to a stored or typed password to decide whether the user
''' may log in. Accepted passwords are kept encrypted under cartellaNascosta, one per numbered
''' subfolder. Separately, a token is obtained from the web API and cached in shared fields, and
''' table data fetched with it is cached too.
''' </summary>
Public Class ClassCrypt

    ''' <summary>
    ''' Its ASCII bytes become the Rijndael key in EncryptString, so its length must be 16, 24 or 32
    ''' characters; 32 characters give a 256-bit key.
    ''' </summary>
    Dim keyRijndael As String = "REPLACE_WITH_32_CHARACTER_KEY___"
    Dim cartellaNascosta As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\clerk_ws"

    ''' <summary>
    ''' Shared by every instance and passed to AddClerkUser on each login attempt. Its RemoveUser,
    ''' AsconautoOnly and OEOnly flags are read with ?. so a Nothing value counts as False.
    ''' </summary>
    Public Shared aui As net.telvodorsrl.AbsoluteSecurity.AbsoluteUserAuthenticated = Nothing

#Region "Constants"
    ''' <summary>
    ''' decriptaPw and EncryptFile derive the same key and IV from these five values. Changing any
    ''' of them makes passwords already stored unreadable, and decriptaPw then returns "" for them.
    ''' </summary>
    Private Const CRYPT_PASSPHRASE As String = "<CRYPT_PASSPHRASE>"
    Private Const CRYPT_SALTVALUE As String = "<CRYPT_SALTVALUE>"
    Private Const CRYPT_HASHALGORITHM As String = "SHA1"
    Private Const CRYPT_PWITERATIONS As Short = 2
    ''' <summary>
    ''' Its ASCII bytes are the CBC IV for stored passwords, so it must be 16 characters to match
    ''' Rijndael's default 128-bit block.
    ''' </summary>
    Private Const CRYPT_INITVECTOR As String = "REPLACE_IV_16CHR"
    Private Const CRYPT_KEYSIZE As Short = 256
    ''' <summary>
    ''' Used only by SetKey, which hashes it into the DES key and IV for the encrypted configuration
    ''' file.
    ''' </summary>
    Private Const CRYPT_CONFIG_PASSPHRASE As String = "<CRYPT_CONFIG_PASSPHRASE>"
#End Region

#Region "Crypto Methods"
    ''' <summary>
    ''' Each call builds a new provider keyed through SetKey, so an encryptor and a decryptor made
    ''' separately still share the same key and IV; trovaInXML relies on the decryptor.
    ''' </summary>
    Friend Shared Function CreateDESEncryptor() As ICryptoTransform
        Dim desServiceProvider As New DESCryptoServiceProvider
        SetKey(desServiceProvider)
        CreateDESEncryptor = desServiceProvider.CreateEncryptor()
    End Function

    Friend Shared Function CreateDESDecryptor() As ICryptoTransform
        Dim desServiceProvider As New DESCryptoServiceProvider
        SetKey(desServiceProvider)
        CreateDESDecryptor = desServiceProvider.CreateDecryptor()
    End Function

    ''' <summary>
    ''' SHA-1 yields 20 bytes (160 bits). DES accepts only a 64-bit key, so the loop steps 160, 152,
    ''' … down to 64 and the key becomes the first 8 hash bytes.
    ''' </summary>
    Private Shared Sub SetKey(ByRef cryptService As DESCryptoServiceProvider)
        Dim key As Byte() = Encoding.ASCII.GetBytes(CRYPT_CONFIG_PASSPHRASE)
        Dim hashService As SHA1 = New SHA1CryptoServiceProvider
        Dim fullKey As Byte() = hashService.ComputeHash(key)
        ' Build a key with correct length
        ' Get the current key size
        Dim keysize As Integer = fullKey.Length * 8
        ' Try a smaller keysize from the one specified
        Do While Not cryptService.ValidKeySize(keysize)
            keysize -= 8
        Loop
        ' Convert to bytes and try again
        keysize = CInt(keysize / 8)
        ' VB declares the upper bound here, so keysize - 1 gives an array of exactly keysize bytes
        ' (8 for DES).
        Dim trimmedKey(keysize - 1) As Byte
        Array.Copy(fullKey, 0, trimmedKey, 0, keysize)
        ' Assign the key
        cryptService.Key = trimmedKey
        ' The IV is taken from the other end of the hash. With a 20-byte hash and an 8-byte IV,
        ' bytes 12 to 19 are copied and then reversed. Encryption and decryption both pass through
        ' here, so this order must stay the same on both sides.
        Dim ivLength As Integer = cryptService.IV.Length
        Dim trimmedIV(ivLength - 1) As Byte
        Array.Copy(fullKey, fullKey.Length - ivLength, trimmedIV, 0, ivLength) ' <-- used end of array fix my problem
        Array.Reverse(trimmedIV)
        cryptService.IV = trimmedIV
    End Sub

    ''' <summary>
    ''' Cheap rejections come first: Nothing, empty, a length that is not a multiple of 4, or any
    ''' space, tab, CR or LF. Only then is a real decode tried. For example, "QUJD" passes, while
    ''' the same text followed by a line break fails, so such a file is treated as plain XML.
    ''' </summary>
    Friend Shared Function IsBase64(base64String As String) As Boolean
        If base64String Is Nothing OrElse base64String.Length = 0 OrElse base64String.Length Mod 4 <> 0 _
            OrElse base64String.Contains(" ") OrElse base64String.Contains(vbTab) OrElse base64String.Contains(vbCr) OrElse base64String.Contains(vbLf) Then
            Return False
        End If
        Try
            Convert.FromBase64String(base64String)
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' A missing file or any read error yields False, and the whole file is read into memory.
    ''' trovaInXML uses this result to choose between decrypting and plain loading.
    ''' </summary>
    Public Shared Function IsFileBase64(fileName As String) As Boolean
        If Not System.IO.File.Exists(fileName) Then
            Return False
        End If
        Try
            Dim fileContent As String = System.IO.File.ReadAllText(fileName)
            Return IsBase64(fileContent)
        Catch ex As Exception
        End Try
        Return False
    End Function

#End Region

    ''' <summary>
    ''' il metodo verifica che: 1 la password per accedere al programma sia presente sul pc: vedi takeConfXML per il dettaglio dei vari casi
    ''' </summary>
    Friend Function controlliPreliminari(sPathDatiPass As String, sPassPass As String, ByRef sPassReturn As String, ByRef bContabilitaReturn As Boolean) As Boolean
        ' Public entry point; all the work is in controlliPreliminari2.
        Return controlliPreliminari2(sPathDatiPass, sPassPass, sPassReturn, bContabilitaReturn)
    End Function

    ''' <summary>
    ''' il metodo verifica che: 1 la password per accedere al programma sia presente sul pc: vedi takeConfXML per il dettaglio dei vari casi
    ''' </summary>
    Private Function controlliPreliminari2(sPathDatiPass As String, sPassPass As String, ByRef sPassReturn As String, ByRef bContabilitaReturn As Boolean) As Boolean
        ' Stays False when the config file is missing, when the VAT number is empty, or when
        ' provaLogin returns early without touching it.
        Dim retVal As Boolean = False
        Try

            ' sPathDatiPass is passed on only when no config path is set yet; otherwise it is
            ' ignored.
            If CP_Const.sPathConfig = "" Then
                CP_Const.valorizzaPath(sPathDatiPass, True)
            End If
            Dim fileInfo As New IO.FileInfo(CP_Const.sPathConfig)
            ' sPassReturn is set to "manca" when the config file is missing and to "leggi" when a
            ' VAT number exists but no password was accepted. In every other case, including an
            ' empty VAT number or an exception, it is left as the caller passed it.
            If fileInfo.Exists Then
                'verifica che il file di configurazione della partita iva sia corretto ed esista
                Dim sCompanyPIva As String = ""
                Dim sPassOK As String = ""
                ' With DecryptFile True, the config can be either the DES-encrypted Base64 form or
                ' plain XML.
                sCompanyPIva = trovaInXML(fileInfo.FullName, "XMLConfSet", "COMPANY_PIVA", True).Trim()
                If sCompanyPIva <> "" Then 'la partita iva esiste
                    'verifiche se la password corrente è ancora buona
                    Dim sCPivaEnc(1) As String : sCPivaEnc(0) = "" : sCPivaEnc(1) = ""
                    Dim sPassEnc(1) As String : sPassEnc(0) = "" : sPassEnc(1) = ""
                    ' Returns {""} when the hidden folder does not exist, so the loop below finds
                    ' nothing to try.
                    Dim sPassToTry() As String = trovaPw()
                    ' One encrypts the company VAT number string
                    bContabilitaReturn = getContabilita()
                    ' Encrypted once with a fresh random IV and reused for every password attempt
                    ' below.
                    EncryptString(sCPivaEnc, sCompanyPIva)
                    'provo le password e passo quella giusta
                    'la passo solo se nella pagina pass ci scrivono qualche cosa
                    If sPassPass <> "" Then
                        EncryptString(sPassEnc, sPassPass)
                        provaLogin(sCPivaEnc, sPassEnc, retVal)
                        If retVal Then
                            sPassOK = sPassPass
                        End If
                    Else
                        ' Stored passwords are tried in folder order, and the first one the
                        ' service accepts wins. Empty entries, such as those decriptaPw could not
                        ' decrypt, are skipped.
                        For index = 0 To sPassToTry.Length - 1
                            If Not sPassToTry(index) = "" Then
                                sPassEnc(0) = "" : sPassEnc(1) = ""
                                EncryptString(sPassEnc, sPassToTry(index))
                                provaLogin(sCPivaEnc, sPassEnc, retVal)
                                If retVal Then
                                    sPassOK = sPassToTry(index)
                                    Exit For
                                End If
                                ' After a rejected attempt, a RemoveUser flag on aui stops further
                                ' tries.
                                If aui?.RemoveUser Then
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    'è buona quindi
                    If retVal Then
                        'se la cartella nascosta non esiste la creo 
                        'se non ho trovato password nella cartella nascosta crypto e salvo la password attuale
                        If Not Directory.Exists(cartellaNascosta) OrElse Not sPassToTry.Contains(sPassOK) Then
                            ' Saves the accepted password when the hidden folder is new or the
                            ' password is not yet stored. For example, if the typed "x" is
                            ' accepted and the stored list is {"y"}, "x" goes into the next
                            ' numbered subfolder.
                            EncryptFile(sPassOK)
                        End If
                    Else
                        'non è buona
                        sPassReturn = "leggi"
                    End If
                End If
            Else
                sPassReturn = "manca"
            End If

        Catch ex As Exception
            ' Any exception, for example an unreadable config file, ends as a failed check.
            retVal = False
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Produces the same encrypted VAT/password pairs that provaLogin sends, using the first entry
    ''' from trovaPw. Without a config path, it defaults to DATI\CONFIG.XML beside the executing
    ''' assembly.
    ''' </summary>
    Public Sub GetCredential(ByRef user As String(), ByRef passwd As String())
        If CP_Const.sPathConfig = "" Then
            Dim pathas As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            CP_Const.sPathDati = pathas + "\DATI"
            CP_Const.sPathConfig = CP_Const.sPathDati + "\CONFIG.XML"
        End If
        Dim sPassEnc() As String = {"", ""}
        Dim sCPivaEnc() As String = {"", ""}
        EncryptString(sPassEnc, trovaPw()(0))
        Dim fileInfo As New IO.FileInfo(CP_Const.sPathConfig)
        Dim sCompanyPIva As String = trovaInXML(fileInfo.FullName, "XMLConfSet", "COMPANY_PIVA", True).Trim()
        EncryptString(sCPivaEnc, sCompanyPIva)

        user = sCPivaEnc
        passwd = sPassEnc
    End Sub


    ''' <param name="sUser">crypto vat number</param>
    ''' <param name="sPass">crypto passwd</param>
    Private Sub provaLogin(sUser As String(), sPass As String(), ByRef bResponse As Boolean)
        ' An early return leaves bResponse unchanged, so the caller keeps whatever value it had
        ' before.
        If sUser Is Nothing OrElse sUser(0) = "" OrElse sPass Is Nothing OrElse sPass(0) = "" Then Return
        ' The service receives both encrypted pairs, the version number and aui.
        bResponse = A4Library.A4TecdocService2.AddClerkUser(sUser, sPass, CP_Const.sNumVer, aui)
        If bResponse Then
            ' These flags are only ever set to True here; a later login never clears them.
            If aui?.AsconautoOnly Then
                Clerk_Parts_Main.isAsconauto = True
            End If
            If aui?.OEOnly Then
                Clerk_Parts_Main.isSoloOriginali = True
                CF.valorizzaCrossMarcheEurotax()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads and decrypts the passwords stored in the hidden folder
    ''' </summary>
    Friend Function trovaPw() As String()
        ' The one-element default means callers indexing (0) get "" when no folder exists.
        Dim sPw As String() = {""}
        If Directory.Exists(cartellaNascosta) Then
            ' Each subfolder path is replaced in place by the password decrypted from its
            ' user.config.
            sPw = Directory.GetDirectories(cartellaNascosta)
            If sPw.Length > 0 Then
                For index = 0 To sPw.Length - 1
                    If File.Exists(sPw(index) + "\1.0.0.0\user.config") Then
                        ' Without a name filter, trovaInXML returns the inner text of the first
                        ' grandchild, which is the <value> element written by EncryptFile.
                        sPw(index) = trovaInXML(sPw(index) + "\1.0.0.0\user.config", "clerk_ws.Properties.Settings")
                        ' Failed decryption gives "", which the login loop skips.
                        sPw(index) = decriptaPw(sPw(index))
                    End If
                Next
            End If
        End If
        Return sPw
    End Function

    ''' <summary>
    ''' to controll if a user's still right
    ''' </summary>
    ''' <param name="userName">may be the company Partita IVA</param>
    Public Function GetLicenceDaysLeft(userName As String) As Long
        ' The first stored password is encrypted and sent with userName; the number returned comes
        ' straight from the service.
        Dim sCPivaEnc() As String = {"", ""}
        EncryptString(sCPivaEnc, trovaPw()(0))
        Return A4Library.A4TecdocService2.GetLicenceExpiration(userName, sCPivaEnc)
    End Function

    ''' <summary>
    ''' il metodo verifica che esista il file kcm.xml nella cartella nascosta e legge l'attributo ccq del tag kcm
    ''' se l'attributo ccq è uguale al codice atteso l'utente può usufruire della contabilita
    ''' </summary>
    Friend Function getContabilita() As Boolean
        ' True only when kcm.xml exists and the first attribute of its first ccq element equals
        ' the expected code. trovaValueInXML returns "" on any error, which counts as False.
        Dim retVal As Boolean = False
        Dim sPathConfigContab As String = cartellaNascosta + "\kcm.xml"
        If File.Exists(sPathConfigContab) Then
            Dim sCcqOrder As String = trovaValueInXML(sPathConfigContab, "ccq")
            If sCcqOrder = "<CCQ_UNLOCK_CODE>" Then
                retVal = True
            End If
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Shared lookup in two modes. With sCa empty, it returns the first grandchild's text of each
    ''' element tagged sTa. Otherwise it finds an element whose first child's text equals sCa and
    ''' returns its second child's text. For example, an XMLConfSet element with children
    ''' COMPANY_PIVA and 123 gives "123". The last match wins, no match gives "", and load errors
    ''' propagate to the caller.
    ''' </summary>
    Private Shared Function trovaInXML(sPa As String, sTa As String, Optional sCa As String = "", Optional DecryptFile As Boolean = False) As String
        Dim sValToReturn As String = ""
        Dim xml_doc As New XmlDocument
        If DecryptFile And IsFileBase64(sPa) Then
            ' The chain decodes Base64 and then DES-decrypts while XmlDocument reads, so no
            ' plaintext copy is kept in memory.
            Using fsIn As New FileStream(sPa, FileMode.Open)
                Using fsFromBase64 As New CryptoStream(fsIn, New FromBase64Transform, CryptoStreamMode.Read)
                    Using fsDecrypted As New CryptoStream(fsFromBase64, CreateDESDecryptor(), CryptoStreamMode.Read)
                        xml_doc.Load(fsDecrypted)
                    End Using
                End Using
            End Using
        Else
            ' Plain path, used when decryption is not asked for or the file is not pure Base64.
            xml_doc.Load(sPa)
        End If

        Dim attList As XmlNodeList = xml_doc.GetElementsByTagName(sTa)
        For Each xNo As XmlNode In attList

            If sCa = "" Then
                sValToReturn = xNo.FirstChild.FirstChild.InnerText.ToString

            Else 'invece se cercco per name
                If xNo.HasChildNodes AndAlso xNo.FirstChild.InnerText = sCa Then
                    sValToReturn = xNo.ChildNodes.Item(1).InnerText.ToString
                End If
            End If
        Next

        Return sValToReturn
    End Function

    ''' <summary>
    ''' Returns the first attribute of the first element named sTag. A missing file, tag or
    ''' attribute, or malformed XML, gives "".
    ''' </summary>
    Private Function trovaValueInXML(sPath As String, sTag As String) As String
        Dim sValToReturn As String = ""
        Try
            Dim xml_document As New XmlDocument
            xml_document.Load(sPath)
            Dim xNode As XmlNode = xml_document.GetElementsByTagName(sTag)(0)
            sValToReturn = xNode.Attributes.Item(0).Value
            xml_document = Nothing
        Catch ex As Exception

        End Try

        Return sValToReturn
    End Function

#Region "Server side password encryption expressions"
    ''' <summary>
    ''' BASEURL is the root for every API request. APPKEY supplies both the keyid and the AES key
    ''' material for token exchange. PREFIX starts the daily salt. AESbit and IVsize give a 32-byte
    ''' key and a 16-byte IV and block.
    ''' </summary>
    Private Const BASEURL As String = "http://webapi.wdbdata.net/v1/a4a"
    Private Const APPKEY As String = "00000000-0000-0000-0000-000000000000"
    Private Const PREFIX As String = "A4A-WDB-"
    Private Const AESbit As Integer = 256
    Private Const IVsize As Integer = 128
#End Region
#Region "Decriptazione Password Crypto"
    ''' <summary>
    ''' metodo che prende in ingresso un'argomento che si suppone essere la password per l'accesso all'applicativo (CipherText)
    ''' </summary>
    ''' <param name="cipherText"></param>
    Private Function decriptaPw(cipherText As String) As String
        ' Reverses EncryptFile using the same constant salt, passphrase and IV, so the same stored
        ' text always decrypts to the same password.
        Try

            Dim InitVectorBytes As Byte()
            Dim SaltValueBytes As Byte()
            Dim CipherTextBytes As Byte()
            Dim DerivedPassword As PasswordDeriveBytes = Nothing
            Dim KeyBytes As Byte()

            InitVectorBytes = Encoding.ASCII.GetBytes(CRYPT_INITVECTOR)
            SaltValueBytes = Encoding.ASCII.GetBytes(CRYPT_SALTVALUE)
            ' Invalid Base64 throws here and ends in the catch, returning "".
            CipherTextBytes = Convert.FromBase64String(cipherText)

            DerivedPassword = New PasswordDeriveBytes(CRYPT_PASSPHRASE, SaltValueBytes, CRYPT_HASHALGORITHM, CRYPT_PWITERATIONS)
            ' 256 / 8 gives the 32 bytes of a 256-bit Rijndael key.
            KeyBytes = DerivedPassword.GetBytes(Convert.ToInt32(CRYPT_KEYSIZE / 8))

            Dim ToDecrypt As String = ""
            Using SymmetricKey As New RijndaelManaged
                SymmetricKey.Mode = CipherMode.CBC
                Using Decryptor As ICryptoTransform = SymmetricKey.CreateDecryptor(KeyBytes, InitVectorBytes)
                    Dim memoryStream As MemoryStream = Nothing
                    Try
                        memoryStream = New MemoryStream(CipherTextBytes)

                        Using cryptoStream As CryptoStream = New CryptoStream(memoryStream, _
                                                                              Decryptor, _
                                                                              CryptoStreamMode.Read)
                            ' VB's upper bound makes this buffer one byte longer than the
                            ' ciphertext. Plaintext after PKCS7 padding removal is shorter than
                            ' the ciphertext, so it fits.
                            Dim PlainTextBytes As Byte() = New Byte(CipherTextBytes.Length) {}
                            ' A count above 32767 would overflow Int16 and land in the catch,
                            ' returning "".
                            Dim decryptedByteCount As Short = Convert.ToInt16(cryptoStream.Read(PlainTextBytes, _
                                                                                                               0, _
                                                                                                               PlainTextBytes.Length))
                            ToDecrypt = Encoding.UTF8.GetString(PlainTextBytes, _
                                                                0, _
                                                                decryptedByteCount)
                        End Using
                    Finally
                        If memoryStream IsNot Nothing Then
                            memoryStream.Dispose()
                        End If
                    End Try
                End Using
            End Using

            Return ToDecrypt

        Catch ex As Exception
            ' Any failure yields "", which trovaPw and the login loop treat as no password.
            Return ""
        End Try
    End Function
#End Region

#Region "Crypto password setting"
    ''' <summary>
    ''' This method crypts the password so the user can login
    ''' </summary>
    ''' <param name="plainText"></param>
    Private Sub EncryptFile(plainText As String)
        ' Encrypts with the same derived key and IV as decriptaPw, Base64-encodes the result, and
        ' writes it into a new numbered subfolder. Any failure is swallowed, and nothing is
        ' stored.
        Try

            Dim InitVectorBytes As Byte()
            Dim SaltValueBytes As Byte()
            Dim PlainTextBytes As Byte()
            Dim DerivedPassword As PasswordDeriveBytes = Nothing
            Dim KeyBytes As Byte()


            InitVectorBytes = Encoding.ASCII.GetBytes(CRYPT_INITVECTOR)
            SaltValueBytes = Encoding.ASCII.GetBytes(CRYPT_SALTVALUE)
            PlainTextBytes = Encoding.UTF8.GetBytes(plainText)

            DerivedPassword = New PasswordDeriveBytes(CRYPT_PASSPHRASE, SaltValueBytes, CRYPT_HASHALGORITHM, CRYPT_PWITERATIONS)
            KeyBytes = DerivedPassword.GetBytes(Convert.ToInt32(CRYPT_KEYSIZE / 8))

            Dim CipherText As String = ""

            Using SymmetricKey As New RijndaelManaged()
                SymmetricKey.Mode = CipherMode.CBC

                Using Encryptor As ICryptoTransform = SymmetricKey.CreateEncryptor(KeyBytes, InitVectorBytes)
                    Dim memoryStream As MemoryStream = Nothing

                    Try
                        memoryStream = New MemoryStream()

                        Using cryptoStream As CryptoStream = New CryptoStream(memoryStream, Encryptor,
                                                                            CryptoStreamMode.Write)

                            cryptoStream.Write(PlainTextBytes, 0, _
                                               PlainTextBytes.Length)
                            ' The final padded block has to be flushed before ToArray, or the
                            ' stored ciphertext would be truncated and decriptaPw would fail.
                            cryptoStream.FlushFinalBlock()

                            Dim CipherTextBytes As Byte() = memoryStream.ToArray()
                            CipherText = Convert.ToBase64String(CipherTextBytes)
                        End Using
                    Finally
                        If memoryStream IsNot Nothing Then
                            memoryStream.Dispose()
                        End If
                    End Try
                End Using
            End Using
            ' Stays 0 when no numbered folder exists, so the first one created is clerk_ws_1dir.
            Dim i As Integer = 0

            If Not Directory.Exists(cartellaNascosta) Then
                Directory.CreateDirectory(cartellaNascosta)
            Else
                Dim sDirs As String() = Directory.GetDirectories(cartellaNascosta)
                Dim iDirs As New List(Of Integer)
                If sDirs.Length > 0 Then
                    For index = 0 To sDirs.Length - 1
                        ' Only folders ending in "dir" count. All non-digits are stripped from the
                        ' path, so a path ending in clerk_ws_3dir yields 3.
                        If sDirs(index).EndsWith("dir") Then
                            iDirs.Add(CInt(System.Text.RegularExpressions.Regex.Replace(sDirs(index), "\D*", "")))
                        End If
                    Next
                End If
                If iDirs.Count > 0 Then
                    ' The new folder number is the highest existing one plus one. For example,
                    ' folders 1dir and 3dir lead to 4dir.
                    i = iDirs.Max()
                End If
            End If
            ' The layout must match what trovaPw reads: the setting element's first child is
            ' value, which holds the Base64 ciphertext.
            Dim userConf As String = String.Format("<?xml version=""1.0"" encoding=""utf-8""?>{0}<configuration>{0}<userSettings>{0}<clerk_ws.Properties.Settings>{0}<setting name=""absolutePW"" serializeAs=""String"">{0}<value>{1}</value>{0}</setting>{0}</clerk_ws.Properties.Settings>{0}</userSettings>{0}</configuration>", Environment.NewLine, CipherText)
            Dim sPath As String = String.Format("{0}\clerk_ws_{1}dir\1.0.0.0", cartellaNascosta, (i + 1).ToString())

            Directory.CreateDirectory(sPath)
            Using sWriter As StreamWriter = File.CreateText(sPath + "\user.config")
                sWriter.Write(userConf)
                sWriter.Flush()
            End Using
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Fills sInvio(0) with the Base64 ciphertext and sInvio(1) with the Base64 IV. A new random IV
    ''' is used on every call, so the same input gives different output each time, and the receiver
    ''' needs both elements.
    ''' </summary>
    Private Sub EncryptString(ByRef sInvio As String(), s As String)
        'va configurato in modo da non dover settate tutte quelle variabili
        Using Symm As RijndaelManaged = New RijndaelManaged()
            ' Set the symmetric key and initial values.
            Symm.Mode = CipherMode.CBC
            Dim key As Byte() = Encoding.ASCII.GetBytes(keyRijndael)
            Symm.Key = key
            ' The IV is read before CreateEncryptor, which uses the current Key and IV, so the IV
            ' sent matches the one used.
            sInvio(1) = Convert.ToBase64String(Symm.IV)
            Using Encryptor As ICryptoTransform = Symm.CreateEncryptor()
                Dim memoryStream As MemoryStream = Nothing
                Try
                    memoryStream = New MemoryStream()
                    Dim cryptoStream As CryptoStream = Nothing
                    Try
                        ' ... Then pass it through the CryptoStream.
                        cryptoStream = New CryptoStream(memoryStream, Encryptor, CryptoStreamMode.Write)
                        Using writer As New StreamWriter(cryptoStream)
                            ' WriteLine appends Environment.NewLine, so the encrypted plaintext is
                            ' s plus a line break.
                            writer.WriteLine(s)
                        End Using
                    Finally
                        If cryptoStream IsNot Nothing Then
                            cryptoStream.Dispose()
                        End If
                    End Try
                    ' Read after the CryptoStream is closed, so the final padded block is
                    ' included; MemoryStream.ToArray still works after disposal.
                    Dim encryptedValueByteArray As Byte() = memoryStream.ToArray()
                    sInvio(0) = Convert.ToBase64String(encryptedValueByteArray)

                Finally
                    If memoryStream IsNot Nothing Then
                        memoryStream.Dispose()
                    End If
                End Try
            End Using
            Symm.Clear()
        End Using

    End Sub
#End Region

#Region "wdb"
    ''' <summary>
    ''' Fetched lazily. GetToken returns "" on failure, so the next access tries again.
    ''' </summary>
    Private Shared ReadOnly Property tokenWDB As String
        Get
            If _tokenWDB = "" Then
                _tokenWDB = GetToken()
            End If
            Return _tokenWDB
        End Get
    End Property

    ''' <summary>
    ''' Cached for all instances. If the lookup throws, the field stays Nothing and the next access
    ''' retries.
    ''' </summary>
    Private Shared _xeCrossGA_WDB_Code As net.telvodorsrl.functions.A4WdbCrossGA() = Nothing
    Friend Shared ReadOnly Property xeCrossGA_WDB_Code As net.telvodorsrl.functions.A4WdbCrossGA()
        Get
            If _xeCrossGA_WDB_Code Is Nothing Then
                Dim crosses As net.telvodorsrl.functions.A4WdbCrossGA() = Nothing
                Try
                    crosses = A4Library.Originals.Eurotax.EurotaxFunctions.GetGAListFromWDBCode("")
                Catch ex As Exception
                End Try

                _xeCrossGA_WDB_Code = crosses
            End If
            Return _xeCrossGA_WDB_Code
        End Get
    End Property


#Region "client side encryption and decryption"

    ''' <summary>
    ''' Shared across instances; APICall replaces it when a gateway timeout triggers a token
    ''' renewal.
    ''' </summary>
    Private Shared _tokenWDB As String = ""
    Private Shared _xeControlli As IEnumerable(Of XElement) = Nothing
    Private Shared _xeVerifiche As IEnumerable(Of XElement) = Nothing

    Friend Shared ReadOnly Property xeControlli As IEnumerable(Of XElement)
        Get
            ' The table is parsed once per process. An empty response leaves the cache at Nothing,
            ' so the next access calls the API again.
            If _xeControlli Is Nothing Then
                Dim response As String = APICall("tables/TCONTROLLO.ado")
                If response <> "" Then _xeControlli = XElement.Parse(response).Descendants(XName.Get("row"))
            End If
            Return _xeControlli
        End Get
    End Property

    Friend Shared ReadOnly Property xeVerifiche As IEnumerable(Of XElement)
        Get
            If _xeVerifiche Is Nothing Then
                Dim response As String = APICall("tables/TVERIFICA.ado")
                If response <> "" Then _xeVerifiche = XElement.Parse(response).Descendants(XName.Get("row"))
            End If
            Return _xeVerifiche
        End Get
    End Property

    ''' <summary>
    ''' Convert an input byte() to an HEX string
    ''' </summary>
    ''' <param name="b">input byte array</param>
    ''' <returns>HEX string</returns>
    Private Shared Function HEX(b As Byte()) As String
        ' Writes two uppercase hex digits per byte; for example, {171, 1} becomes "AB01".
        Dim sb As New StringBuilder(b.Length * 2)
        For i As Integer = 0 To b.Length - 1
            sb.Append(String.Format("{0:X2}", b(i)))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Convert a HEX string to a byte() array
    ''' </summary>
    ''' <param name="h">input HEX string</param>
    ''' <returns>output byte array</returns>
    Private Shared Function BIN(h As String) As Byte()
        ' Reverse of HEX: "AB01" gives an array of 2 bytes, {171, 1}. The string is read two
        ' characters at a time.
        Dim riv(Convert.ToInt32(Math.Truncate(h.Length / 2) - 1)) As Byte
        For c As Integer = 0 To h.Length - 1 Step 2
            riv(Convert.ToInt32(c / 2)) = Convert.ToByte(h.Substring(c, 2), 16)
        Next
        Return riv
    End Function

    ''' <summary>
    ''' Builds &lt;user id=VAT&gt;&lt;name&gt;company&lt;/name&gt;&lt;/user&gt; without formatting
    ''' and encrypts it with the first half of the app key. The request sends it as hex in the query
    ''' string. The quoted hex reply is decrypted with the other half. Any web or crypto failure
    ''' returns "".
    ''' </summary>
    Private Shared Function GetToken() As String
        Try
            Dim fileInfo As New IO.FileInfo(CP_Const.sPathConfig)

            Dim userInfo As XElement
            userInfo = <user id=<%= trovaInXML(fileInfo.FullName, "XMLConfSet", "COMPANY_PIVA", True).Trim() %>><name><%= trovaInXML(fileInfo.FullName, "XMLConfSet", "COMPANY_NAME", True).Trim() %></name></user>
            Dim xmlUserInfo As String = userInfo.ToString(SaveOptions.DisableFormatting)

            'Get the keyid
            Dim keyid As String = New Guid(APPKEY).GetHashCode().ToString()

            'crypt with client side AES encryption
            Dim cryptedUserInfo As String = HEX(AESCrypt(APPKEY, xmlUserInfo))

            ' Hex text and a decimal hash code need no URL escaping in the query string.
            Dim request As WebRequest = WebRequest.Create(BASEURL & "/auth/gettoken?keyid=" & keyid & "&userinfo=" & cryptedUserInfo)

            'get the response as a straigh text string
            'simple text encloset in quotes, may be the token or an error message
            Dim rToken As String = ReadContent(request.GetResponse).Replace("""", "")

            Return AESDecrypt(APPKEY, BIN(rToken))

        Catch ex As WebException
            Dim httpresponse As HttpWebResponse = CType(ex.Response, HttpWebResponse)
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' On a gateway timeout the token is renewed and the call is made once more.
    ''' </summary>
    Friend Shared Function APICall(urlResource As String, Optional bRiprova As Boolean = True) As String
        ' Requests BASEURL/token/resource. Without a token, the thrown exception falls through to
        ' return "".
        Try
            If tokenWDB <> "" Then
                Dim request As WebRequest = WebRequest.Create(BASEURL + "/" + tokenWDB + "/" + urlResource)
                Using reader As New StreamReader(request.GetResponse().GetResponseStream())
                    Return reader.ReadToEnd()
                End Using
            Else
                Throw New Exception
            End If
        Catch ex As WebException
            Dim httpresponse As HttpWebResponse = CType(ex.Response, HttpWebResponse)
            ' Only an HTTP 504 on the first attempt renews the token and retries. Passing False
            ' limits this to one retry; every other error returns "".
            If bRiprova AndAlso httpresponse IsNot Nothing AndAlso httpresponse.StatusCode = HttpStatusCode.GatewayTimeout Then
                _tokenWDB = GetToken()
                Return APICall(urlResource, False)
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Disposing the reader closes the response stream once the body is read.
    ''' </summary>
    Private Shared Function ReadContent(response As WebResponse) As String
        Using reader As New StreamReader(response.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' The 32 hex characters of the GUID are split in two. The client encrypts with characters 0 to
    ''' 15, and AESDecrypt uses 16 to 31.
    ''' </summary>
    Private Shared Function AESCrypt(guidAppKey As String, xmlUserInfo As String, Optional clientSide As Boolean = True) As Byte()
        Dim utcNow As DateTime = DateTime.UtcNow

        Dim key As String = HEX(New Guid(guidAppKey).ToByteArray()).Substring(If(clientSide, 0, 16), 16)
        Dim salt As Byte() = Encoding.ASCII.GetBytes(PREFIX & utcNow.ToString("ddMMyyyy"))
        ' The salt and the iteration count change with each UTC day; day 32 of the year, for
        ' example, gives 1032 iterations. Both sides must therefore use the same UTC date.
        Dim weakSecret As New Rfc2898DeriveBytes(key, salt, 1000 + utcNow.DayOfYear)
        Dim AESkey As Byte() = weakSecret.GetBytes(Convert.ToInt32(AESbit / 8))
        ' Taken from the same derive stream right after the 32-byte key, so the order of the two
        ' GetBytes calls matters.
        Dim IV As Byte() = weakSecret.GetBytes(Convert.ToInt32(IVsize / 8))

        ' Encoding.Default follows the machine's code page on .NET Framework, and AESDecrypt
        ' decodes the reply the same way.
        Dim UserInfoUncrypted As Byte() = System.Text.Encoding.Default.GetBytes(xmlUserInfo)

        Using aes As RijndaelManaged = New RijndaelManaged
            aes.BlockSize = IVsize
            aes.KeySize = AESbit
            aes.Padding = PaddingMode.PKCS7
            aes.Mode = CipherMode.CBC
            aes.IV = IV
            aes.Key = AESkey
            ' One-shot CBC encryption with PKCS7 padding, so the output length is a multiple of 16
            ' bytes.
            Return aes.CreateEncryptor().TransformFinalBlock(UserInfoUncrypted, 0, UserInfoUncrypted.Length)
        End Using
    End Function

    ''' <summary>
    ''' Mirror of AESCrypt with the key halves swapped. A wrong date, wrong key or damaged data
    ''' throws, and GetToken catches it.
    ''' </summary>
    Private Shared Function AESDecrypt(guidAppKey As String, encripted As Byte(), Optional clientSide As Boolean = True) As String
        Dim utcNow As DateTime = DateTime.UtcNow

        Dim key As String = HEX(New Guid(guidAppKey).ToByteArray()).Substring(If(clientSide, 16, 0), 16)
        Dim salt As Byte() = Encoding.ASCII.GetBytes(PREFIX & utcNow.ToString("ddMMyyyy"))
        Dim weakSecret As New Rfc2898DeriveBytes(key, salt, 1000 + utcNow.DayOfYear)

        Dim AESkey As Byte() = weakSecret.GetBytes(Convert.ToInt32(AESbit / 8))
        Dim IV As Byte() = weakSecret.GetBytes(Convert.ToInt32(IVsize / 8))

        Using aes As RijndaelManaged = New RijndaelManaged
            aes.BlockSize = IVsize
            aes.KeySize = AESbit
            aes.Padding = PaddingMode.PKCS7
            aes.Mode = CipherMode.CBC
            aes.IV = IV
            aes.Key = AESkey
            Dim Plain As Byte() = aes.CreateDecryptor().TransformFinalBlock(encripted, 0, encripted.Length)
            Return Encoding.Default.GetString(Plain)
        End Using
    End Function

#End Region

#End Region

End Class
