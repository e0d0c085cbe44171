#Region " Imports "
Imports System.IO 'to handle files and such
Imports System.IO.IsolatedStorage 'to get access to the isolated storage files
Imports System.Convert
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.RijndaelManaged
Imports System.Text
Imports Microsoft.Win32
Imports System.Web
Imports System.Web.Services
#End Region

''' <summary>
''' Holds the registration and trial routines. Each registration value is kept in three copies, and
''' ReadXMLFile and WriteXMLFile keep them in step. The copies are the XML file at
''' gstrXMLFileLocation, values under the gstrRegistryLocation key in HKEY_CURRENT_USER, and a table
''' named after gobjDataColl.txtProductName inside the encrypted hidden file at
''' gstrHiddenFileLocation. Non-blank values go through the single-argument Encrypt and come back
''' through the single-argument Decrypt.
''' </summary>
Friend Class PublicMethods

#Region " Encrypt/Decrypt Functions "

#Region " Encryption Functions "
    ''' <summary>
    ''' Turns text into a Base64 string of its Rijndael ciphertext. The key is set outside the Try,
    ''' so a key of invalid length reaches the caller as an exception. Later failures are logged and
    ''' return the input text unchanged. An empty or Nothing input comes straight back, since VB
    ''' treats Nothing as equal to String.Empty.
    ''' </summary>
    Public Function Encrypt(ByVal EnCptText As String, ByVal Password As Byte()) As String
        ' The switch level comes from the application configuration entry named myTraceSwitch when
        ' one exists. TraceError is True only when that level is Error or higher, so the error
        ' line in the Catch is written only then.
        Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")

        'Make sure you have a String to encrypt and a Password. 
        If EnCptText = String.Empty Then Return EnCptText

        'Creates new instance of cypher when this program is run
        Dim RijndaelAlg As RijndaelManaged = InitializeRijndaelManaged(Password)

        'create encryption handlers
        Dim Encryptor As ICryptoTransform = RijndaelAlg.CreateEncryptor()
        ' Any failure inside returns the plain input, so the result alone does not show whether
        ' encryption happened.
        Try
            'Open a filestream to encrypt, create a variable to hold it
            Using tempFileStream As New MemoryStream()
                ' In write mode the CryptoStream encrypts whatever reaches it and passes the
                ' ciphertext into the memory stream. The StreamWriter on top turns the text into
                ' UTF-8 bytes without a byte-order mark.
                Using myCryptoStream As New CryptoStream(tempFileStream, Encryptor, CryptoStreamMode.Write)
                    Using sw As New StreamWriter(myCryptoStream)

                        'Encrypt the text
                        sw.Write(EnCptText)
                        ' Flush moves the writer's buffered characters into the CryptoStream.
                        ' FlushFinalBlock then adds PKCS7 padding and writes the last block, so
                        ' the memory stream holds the whole ciphertext before it is read back.
                        sw.Flush()
                        myCryptoStream.FlushFinalBlock()

                        ' Writing left the position at the end, so the stream is rewound before
                        ' the read.
                        tempFileStream.Position = 0
                        ' A VB array bound is the upper index, so this array is one byte longer
                        ' than the ciphertext and ends in a zero byte, which Decrypt skips. For
                        ' "False", the 5 UTF-8 bytes pad to one 32-byte block, the array is 33
                        ' bytes, and the Base64 result is 44 characters.
                        Dim returnvalue(ToInt32(tempFileStream.Length)) As Byte
                        tempFileStream.Read(returnvalue, 0, ToInt32(tempFileStream.Length))

                        ' Better to use a string friendly return
                        Return ToBase64String(returnvalue)
                    End Using
                End Using
            End Using

        Catch exn As Exception
            Trace.WriteLineIf(xCADC.TraceError, "Error occured in PublicMethods.Encrypt at " & Now.ToString & ": " & exn.Message)
            Return EnCptText
        End Try

    End Function

    ''' <summary>
    ''' Passes a newly created 32-byte array as the key. Its output therefore pairs with the
    ''' single-argument Decrypt, which builds the same kind of array.
    ''' </summary>
    Public Function Encrypt(ByVal EnCptText As String) As String

        Dim passwordBytes As Byte() = New Byte(31) {}

        Return Encrypt(EnCptText, passwordBytes)

    End Function
#End Region


#Region " Decryption Functions "
    ''' <summary>
    ''' Reverses Encrypt: it Base64-decodes the text, leaves out the trailing byte Encrypt appends,
    ''' decrypts, and rebuilds the text. Any exception, such as bad Base64, an invalid key length or
    ''' bad padding, ends as String.Empty rather than being thrown, so callers see unreadable values
    ''' as empty strings.
    ''' </summary>
    Public Function Decrypt(ByVal DeCptText As String, ByVal Password As Byte()) As String

        Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")

        'Make sure you have a String to decrypt and a Password. 
        If DeCptText = String.Empty Then Return DeCptText

        ' Unlike in Encrypt, the key setup sits inside this Try, so an invalid key length also
        ' ends as String.Empty.
        Try
            'Creates new instance of cypher when this program is run
            Dim RijndaelAlg As RijndaelManaged = InitializeRijndaelManaged(Password)

            'Convert the DeCptText var to bytes to decrypt.  
            Dim FromBase64String() As Byte

            Try
                ' Text that is not valid Base64 is treated as unreadable and yields String.Empty,
                ' not the text itself.
                FromBase64String = Convert.FromBase64String(DeCptText)
            Catch
                'If it can't convert then the string is just plain text so return
                Return String.Empty
            End Try

            'Open a filestream to encrypt, create a variable to hold it
            Using tempFileStream As New MemoryStream()

                Dim myCryptoStream As CryptoStream

                Try
                    'Create encryption handlers
                    Dim Decryptor As ICryptoTransform = RijndaelAlg.CreateDecryptor()

                    ' Decryption also runs in write mode: ciphertext is pushed in and plaintext
                    ' collects in tempFileStream.
                    myCryptoStream = New CryptoStream(tempFileStream, Decryptor, CryptoStreamMode.Write)

                    'Decrypts the text without the last byte
                    myCryptoStream.Write(FromBase64String, 0, FromBase64String.Length - 1)

                    ' The write above passes Length - 1 bytes, which leaves out the zero byte that
                    ' Encrypt's oversized array adds. A 44-character value from Encrypt decodes to
                    ' 33 bytes, of which 32 are decrypted. FlushFinalBlock then checks and strips
                    ' the PKCS7 padding and throws if the padding is invalid.
                    myCryptoStream.FlushFinalBlock()

                    ' The position is rewound so the plaintext can be read from the start.
                    tempFileStream.Position = 0

                    Dim Length As Integer = (Convert.ToInt32(tempFileStream.Length))
                    ' ReDim reuses the array variable to hold exactly the plaintext bytes.
                    ReDim FromBase64String(Length - 1)

                    ' Read the decrypted stream into the byte array
                    tempFileStream.Read(FromBase64String, 0, Length)

                    ' Convert the byte array into a string
                    Dim Count As Integer
                    ' Each byte becomes the character with the same code, which gives back the
                    ' text Encrypt received when that text is ASCII. The result builds up in the
                    ' function's own name, which starts as Nothing, so zero plaintext bytes return
                    ' Nothing.
                    For Count = 0 To Length - 1
                        Decrypt &= Convert.ToChar(FromBase64String(Count))
                    Next Count

                Catch exn As Exception

                    Trace.WriteLineIf(xCADC.TraceError, "Error occured in PublicMethods.Decrypt at " & Now.ToString & ": " & exn.Message)
                    Return String.Empty

                Finally

                    'Close off the filestream
                    myCryptoStream.Close()

                End Try
            End Using


        Catch exn As Exception
            ' Catches failures outside the inner block, such as an invalid key length, and also
            ' reports them as an empty string.
            Trace.WriteLineIf(xCADC.TraceError, "Error occured in PublicMethods.Decrypt at " & Now.ToString & ": " & exn.Message)
            Return String.Empty

        End Try

    End Function


    ''' <summary>
    ''' Builds the same kind of new 32-byte key array as the single-argument Encrypt, so it reads
    ''' back any value that overload wrote.
    ''' </summary>
    Public Function Decrypt(ByVal DeCptText As String) As String

        Dim passwordBytes As Byte() = New Byte(31) {}


        Return Decrypt(DeCptText, passwordBytes)

    End Function
#End Region

    ''' <summary>
    ''' Builds a cipher with a 256-bit block, PKCS7 padding, a fixed IV and the given key. Encrypt
    ''' and Decrypt both call it, so both directions use the same settings.
    ''' </summary>
    Private Function InitializeRijndaelManaged(ByVal Password As Byte()) As RijndaelManaged
        'Creates new instance of cypher when this program is run.

        Dim RijndaelAlg As New RijndaelManaged
        ' Rijndael with a 256-bit block needs a 32-byte IV, which is why the array below has 32
        ' entries; an IV of any other length throws when assigned.
        RijndaelAlg.BlockSize = 256
        ' PKCS7 pads the plaintext up to a whole number of 32-byte blocks. Five bytes become 32,
        ' and 32 bytes become 64, because a full block of padding is added when the length is
        ' already a multiple of 32.
        RijndaelAlg.Padding = PaddingMode.PKCS7

        ' Set the vector for encryption purposes
        With RijndaelAlg
            ' The IV is the same on every call and must stay unchanged, or values already stored
            ' can no longer be decrypted.
            .IV = New Byte(31) {&HF6, &H6C, &H7F, &HDB, &HBC, &H6D, &HA6, &HE2, &HB8, _
                                &H8E, &H12, &H2D, &HB8, &HC4, &H27, &HA8, &HF, &H33, _
                                &H96, &H43, &H6C, &H85, &H92, &HED, &H7C, &HBC, &HDA, &H17, _
                                &H11, &H8F, &H4D, &HBA}

            ' Key is required to be 32 bytes long, and is case sensitive, therefore is not a natural password. 

            ' Set the password with the one that is always on
            .Key = Password

        End With

        ' Key has been assigned by this point. RijndaelManaged accepts only 16-, 24- or 32-byte
        ' keys and throws on any other length; Encrypt and Decrypt handle that throw differently,
        ' as noted on each.
        Return RijndaelAlg

    End Function

#End Region

    ''' <summary>
    ''' Derives a code of at most eight characters from the text and gobjDataColl.txtProductName.
    ''' Each character of the text is XORed with the product-name character at the same position.
    ''' </summary>
    Public Function EnCode(ByVal strEncrypt As String) As String
        Dim intB As Integer
        Dim dblEncode As Double
        Dim tirm As Integer
        Dim Start As Integer

        ' Only text before the first hyphen is kept, so "ABCD-1234" becomes "ABCD".
        If InStr(strEncrypt, "-", CompareMethod.Binary) > 0 Then
            strEncrypt = strEncrypt.Substring(0, strEncrypt.IndexOf("-"))
        End If

        ' Cutting the text to the product name's length keeps the Mid calls on txtProductName in
        ' range; a shorter text simply uses fewer positions.
        If strEncrypt.Length > gobjDataColl.txtProductName.Length Then
            strEncrypt = strEncrypt.Substring(0, gobjDataColl.txtProductName.Length)
        End If

        dblEncode = 0
        ' Every code starts from 12345, so an empty text yields "12345".
        dblEncode = 12345
        For intB = 1 To strEncrypt.Length
            ' Odd positions add the XOR result to the number. Even positions append its decimal
            ' digits: Str puts a leading space before each number, and Val ignores spaces when it
            ' parses the joined text. With product name "AB" and text "AC", position 1 gives 65
            ' Xor 65 = 0, leaving 12345. Position 2 gives 67 Xor 66 = 1, and Val(" 12345 1") =
            ' 123451.
            If intB Mod 2 = 0 Then
                dblEncode = Val(Str(dblEncode) & Str(Asc(Mid(strEncrypt, intB, 1)) Xor Asc(Mid(gobjDataColl.txtProductName, intB, 1))))
            Else
                dblEncode = dblEncode + (Asc(Mid(strEncrypt, intB, 1)) Xor Asc(Mid(gobjDataColl.txtProductName, intB, 1)))
            End If
        Next

        ' Start and tirm pick the last eight characters, or the whole string when it is shorter.
        ' "123451" is kept whole, while "1234567890" gives "34567890". Once the number grows past
        ' 15 digits, its default string form switches to exponent notation with rounded digits,
        ' and the eight characters come from that form.
        If dblEncode.ToString.Length - 8 < 0 Then
            Start = 0
        Else
            Start = dblEncode.ToString.Length - 8
        End If

        If Not (dblEncode.ToString.Length < 8) Then
            tirm = 8
        Else
            tirm = dblEncode.ToString.Length
        End If

        EnCode = dblEncode.ToString.Substring(Start, tirm)

    End Function

#Region " Create XML File "
    ''' <summary>
    ''' Overwrites the main registration XML with a fresh trial record. It writes the registered
    ''' flag as encrypted "False" and, depending on gobjDataColl.strUsesType, either the encrypted
    ''' trial-use count or an encrypted end date. Any failure is logged and returns False.
    ''' </summary>
    Public Function CreateXMLRegistrationFile() As Boolean
        Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")

        Dim shtch1 As StreamWriter
        Dim PublicMethods As New PublicMethods
        Try
            shtch1 = File.CreateText(gstrXMLFileLocation)

            ' Element order matters. ReadXMLFile and WriteXMLFile address columns by the numeric
            ' value of XMLRowNumber, and these child elements become the columns in this order.
            ' The columns in CreateHiddenXMLRegistrationFile must follow the same order.
            shtch1.WriteLine("<?xml version='1.0' encoding='utf-8' ?>")
            shtch1.WriteLine("<CYVETODetails>")
            shtch1.WriteLine("<CompanyName></CompanyName>")
            shtch1.WriteLine("<CompanyAddress>" & PublicMethods.Encrypt("False") & "</CompanyAddress>")

            ' For a use-count trial, CompanyPhone holds the remaining uses; otherwise it stays
            ' empty.
            If gobjDataColl.strUsesType = enumRegisterType.Uses Then
                shtch1.WriteLine("<CompanyPhone>" & PublicMethods.Encrypt(gobjDataColl.intNoOfTrialUses.ToString) & "</CompanyPhone>")
            Else
                shtch1.WriteLine("<CompanyPhone></CompanyPhone>")
            End If

            If gobjDataColl.strUsesType = enumRegisterType.Days Then
                ' The end date is now plus intNoOfTrialUses days, stored as its culture-dependent
                ' string. ToDateTime in ReadXMLFile and UsesRemaining parses it back under the
                ' current culture.
                Dim RegistrationEndingDate As DateTime = DateTime.Now.AddDays(gobjDataColl.intNoOfTrialUses)
                shtch1.WriteLine("<CompanyFax>" & PublicMethods.Encrypt(RegistrationEndingDate.ToString) & "</CompanyFax>")
            ElseIf gobjDataColl.strUsesType = enumRegisterType.Uses Then
                shtch1.WriteLine("<CompanyFax></CompanyFax>")
            Else
                ' A uses type that is neither Days nor Uses shows this message and writes no
                ' CompanyFax element at all.
                MsgBox("Logic Error")
            End If

            shtch1.WriteLine("<CompanyProfile></CompanyProfile>")
            shtch1.WriteLine("<CompanyEmail></CompanyEmail>")
            shtch1.WriteLine("</CYVETODetails>")
            shtch1.Close()

            Return True
        Catch exn As Exception
            Trace.WriteLineIf(xCADC.TraceError, "Error occured in PublicMethods.CreateXMLRegistrationFile at " & Now.ToString & ": " & exn.Message)
            Return False
        End Try

    End Function
#End Region

#Region "Hidden Registration File Functions"
    ''' <summary>
    ''' Adds this product's table to the encrypted hidden file, creating the file if needed. Tables
    ''' for other products are kept, and an existing table for this product is left as it is. The
    ''' whole data set is rewritten either way.
    ''' </summary>
    Public Function CreateHiddenXMLRegistrationFile() As Boolean
        Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")

        Dim RegistrationData As New DataSet
        Try
            ' The file is decrypted into memory before parsing. If it cannot be decrypted, the
            ' empty stream makes ReadXml throw, and the method returns False without writing.
            If File.Exists(gstrHiddenFileLocation) Then RegistrationData.ReadXml(HiddenXMLRegistrationFileRead)

            If RegistrationData.Tables(gobjDataColl.txtProductName) Is Nothing Then
                'Create a table for each product
                Dim ProductTable As New DataTable(gobjDataColl.txtProductName)

                ' These columns follow the main file's order, so each XMLRowNumber index points at
                ' the same field in both.
                ProductTable.Columns.Add(New DataColumn("CompanyName", GetType(String)))
                ProductTable.Columns.Add(New DataColumn("CompanyAddress", GetType(String)))
                ProductTable.Columns.Add(New DataColumn("CompanyPhone", GetType(String)))
                ProductTable.Columns.Add(New DataColumn("CompanyFax", GetType(String)))
                ProductTable.Columns.Add(New DataColumn("CompanyProfile", GetType(String)))
                ProductTable.Columns.Add(New DataColumn("CompanyEmail", GetType(String)))

                'make one row for the table.
                Dim ProductTableRow As DataRow = ProductTable.NewRow
                'set the IsRegistered status to false
                ProductTableRow("CompanyAddress") = Encrypt("False")

                ' The same rule as the main file applies: a uses count for a Uses trial, an end
                ' date for a Days trial, and the other columns left null.
                If gobjDataColl.strUsesType = enumRegisterType.Uses Then
                    ProductTableRow("CompanyPhone") = Encrypt(gobjDataColl.intNoOfTrialUses.ToString)
                End If

                If gobjDataColl.strUsesType = enumRegisterType.Days Then
                    Dim RegistrationEndingDate As DateTime = DateTime.Now.AddDays(gobjDataColl.intNoOfTrialUses)
                    ProductTableRow("CompanyFax") = Encrypt(RegistrationEndingDate.ToString)
                End If

                ProductTable.Rows.Add(ProductTableRow)
                RegistrationData.Tables.Add(ProductTable)
            End If

            ' The XML is built in memory and handed to HiddenXMLRegistrationFileWrite, which
            ' encrypts the whole text and replaces the file.
            Dim memoryStream As New MemoryStream
            RegistrationData.WriteXml(memoryStream)
            HiddenXMLRegistrationFileWrite(memoryStream)
            Return True

        Catch exn As Exception
            Trace.WriteLineIf(xCADC.TraceError, "Error occured in PublicMethods.CreateHiddenXMLRegistrationFile at " & Now.ToString & ": " & exn.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes only this product's table from the hidden file and rewrites the rest with its
    ''' schema. Returns False when the file is absent or reading it fails.
    ''' </summary>
    Public Function ClearFromHiddenXMLRegistrationFile() As Boolean
        Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")

        If Not File.Exists(gstrHiddenFileLocation) Then Return False

        Try
            'Create Dataset that get the dataset from the XML file and gets it ready for updating
            Dim RegistrationData As New DataSet

            ' XmlReadMode.Auto uses an inline schema when the XML has one and infers the structure
            ' otherwise.
            RegistrationData.ReadXml(HiddenXMLRegistrationFileRead, XmlReadMode.Auto)

            ' Make sure the dataset is set correctly and has enough items in the collection
            If Not RegistrationData.Tables(gobjDataColl.txtProductName) Is Nothing Then RegistrationData.Tables.Remove(gobjDataColl.txtProductName)

            Dim memoryStream As New MemoryStream
            RegistrationData.WriteXml(memoryStream, XmlWriteMode.WriteSchema)
            HiddenXMLRegistrationFileWrite(memoryStream)
            Return True

        Catch exn As Exception
            Trace.WriteLineIf(xCADC.TraceError, "Error occured in PublicMethods.ClearFromHiddenXMLRegistrationFile at " & Now.ToString & ": " & exn.Message)
            Return False
        End Try
    End Function
#End Region

#Region " Create/Clear Registry keys"
    ''' <summary>
    ''' Creates or opens the subkey and sets every value to a fresh trial state. It returns False
    ''' only when CreateSubKey gives Nothing; registry exceptions are not caught here.
    ''' </summary>
    Public Function CreateRegistryKeys() As Boolean
        Dim key As RegistryKey

        key = Registry.CurrentUser.CreateSubKey(gstrRegistryLocation)

        If key Is Nothing Then
            Return False
        Else
            ' Value names are the XMLRowNumber values converted to text, the same conversion
            ' ReadXMLFile and WriteXMLFile use, so the names match. IsRegistered is stored blank,
            ' which does not convert to a Boolean and so never counts as registered in
            ' ReadXMLFile.
            key.SetValue(XMLRowNumber.IsRegistered, "")

            key.SetValue(XMLRowNumber.HasRegisteredOnCYVETODatabase, Encrypt("False"))

            If gobjDataColl.strUsesType = enumRegisterType.Uses Then
                key.SetValue(XMLRowNumber.UsesLeft, Encrypt(gobjDataColl.intNoOfTrialUses.ToString))
            Else
                key.SetValue(XMLRowNumber.UsesLeft, "")
            End If

            If gobjDataColl.strUsesType = enumRegisterType.Days Then
                Dim RegistrationEndingDate As DateTime = DateTime.Now.AddDays(gobjDataColl.intNoOfTrialUses)
                key.SetValue(XMLRowNumber.DaysLeft, Encrypt(RegistrationEndingDate.ToString))
            Else
                key.SetValue(XMLRowNumber.DaysLeft, "")
            End If

            key.SetValue(XMLRowNumber.RegistrationKey, "")
            key.SetValue(XMLRowNumber.RegisteredTo, "")

            key.Close()

            Return True
        End If

    End Function

    ''' <summary>
    ''' DeleteSubKey throws when the key is missing or has subkeys; both cases are logged and return
    ''' False.
    ''' </summary>
    Public Function ClearRegistryKeys() As Boolean
        Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
        Try
            Registry.CurrentUser.DeleteSubKey(gstrRegistryLocation)
            Return True
        Catch exn As Exception
            Trace.WriteLineIf(xCADC.TraceError, "Error occured in PublicMethods.ClearRegistryKeys at " & Now.ToString & ": " & exn.Message)
            Return False
        End Try
    End Function
#End Region

#Region " CheckAndCreateFiles "
    ''' <summary>
    ''' Returns False only when the main XML file is missing or cannot be opened for writing; in
    ''' both cases the user is told and Registration.strIsRegistered is set to "Unregistered". It
    ''' then makes sure the registry key and the hidden file exist, without resetting values already
    ''' there. Failures in those later steps are only logged, and the result is still True.
    ''' </summary>
    Public Function IsRequiredFilesExisting() As Boolean
        Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")

        If File.Exists(gstrXMLFileLocation) Then
            Try
                Dim sw As StreamWriter
                ' Opening for append and closing at once tests write access without changing the
                ' file's contents.
                sw = New StreamWriter(gstrXMLFileLocation, True)
                sw.Close()
            Catch XMLFileReadOnly As UnauthorizedAccessException
                Trace.WriteLineIf(xCADC.TraceError, "Error occured in Registration.IsRegistered at " & Now.ToString & ": " & XMLFileReadOnly.Message)
                MessageBox.Show("You do not have enough permissions to the directory '" & Path.GetDirectoryName(gstrXMLFileLocation) & "'." & ControlChars.CrLf & "Read, Write and modify privileges are required to run in this directory." & ControlChars.CrLf & ControlChars.CrLf & "Please ask your administrator to provide you with sufficient privileges for this directory.", "Insufficient privileges", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Registration.strIsRegistered = "Unregistered"
                Return False
            Catch exn As Exception
                ' Other errors from the test are logged, and the method carries on as if the file
                ' were usable.
                Trace.WriteLineIf(xCADC.TraceError, "Error occured in Registration.IsRegistered at " & Now.ToString & ": " & exn.Message)
            End Try
        Else
            MessageBox.Show("Cannot continue as a required file is missing. Please re-install the application." & ControlChars.CrLf & ControlChars.CrLf & "Note: You can download from www.vendor.example/download", gobjDataColl.txtProductName & " – Setup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Registration.strIsRegistered = "Unregistered"
            Return False
        End If

        'see if we can create the registry keys
        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey(gstrRegistryLocation, False)
            ' Keys are created only when the subkey is absent, so an existing trial count or date
            ' is not reset here.
            If key Is Nothing Then
                CreateRegistryKeys()
            Else
                key.Close()
            End If
        Catch ex As Exception
            Trace.WriteLineIf(xCADC.TraceError, "Error attempting to create registry keys in PublicMethods.IsRequiredFilesExisting at " & Now.ToString & ": " & ex.Message)
        End Try

        'see if we can create the hidden XML file
        Try
            If Not File.Exists(gstrHiddenFileLocation) Then
                ' The hidden file gets a fresh table for this product if the file is absent, or if
                ' it is present without that table.
                CreateHiddenXMLRegistrationFile()
            Else
                Try
                    Dim HiddenFileDataSet As New DataSet
                    ' ReadSchema loads the tables described by the XML's inline schema. When this
                    ' product's table is not found, CreateHiddenXMLRegistrationFile is called to
                    ' add it.
                    HiddenFileDataSet.ReadXml(HiddenXMLRegistrationFileRead, XmlReadMode.ReadSchema)
                    If HiddenFileDataSet.Tables(gobjDataColl.txtProductName) Is Nothing Then CreateHiddenXMLRegistrationFile()
                Catch ex As Exception
                    Trace.WriteLineIf(xCADC.TraceError, "Error occured in PublicMethods.IsRequiredFilesExisting at " & Now.ToString & ": " & ex.Message)
                    If File.Exists(gstrHiddenFileLocation) Then
                        Dim hiddenFile As New FileInfo(gstrHiddenFileLocation)
                        ' A zero-length file decrypts to an empty string and can never be parsed,
                        ' so it is deleted and rebuilt. A non-empty file that fails to load is
                        ' left untouched.
                        If hiddenFile.Length = 0 Then
                            File.Delete(gstrHiddenFileLocation)
                            CreateHiddenXMLRegistrationFile()
                        End If
                    End If
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLineIf(xCADC.TraceError, "Error attempting to create Hidden XML file in PublicMethods.IsRequiredFilesExisting at " & Now.ToString & ": " & ex.Message)
        End Try

        ' This return is reached whether or not the registry and hidden-file steps succeeded.
        Return True
    End Function
#End Region

#Region " Hidden Folders Read/Write "

    ''' <summary>
    ''' Returns the hidden file's decrypted XML in a memory stream positioned at the start. The file
    ''' is read as the single Base64 string HiddenXMLRegistrationFileWrite writes. When decryption
    ''' fails the stream is empty, and the caller's ReadXml throws.
    ''' </summary>
    Private Function HiddenXMLRegistrationFileRead() As MemoryStream

        Dim sr As New StreamReader(gstrHiddenFileLocation)
        Dim memoryStream As New MemoryStream
        ' The writer is flushed but not closed, because closing it would also close the
        ' MemoryStream handed back to the caller.
        Dim memoryStreamWriter As New StreamWriter(memoryStream)
        memoryStreamWriter.Write(Decrypt(sr.ReadToEnd))
        sr.Close()
        memoryStreamWriter.Flush()
        memoryStream.Flush()
        ' The stream is rewound so DataSet.ReadXml starts at the first byte.
        memoryStream.Position = 0
        Return memoryStream

    End Function

    ''' <summary>
    ''' Encrypts the full XML in the stream and replaces the hidden file with it, returning False
    ''' after logging any failure. The stream may arrive at any position, since it is rewound here.
    ''' </summary>
    Private Function HiddenXMLRegistrationFileWrite(ByVal memoryStream As MemoryStream) As Boolean
        Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")

        Try
            memoryStream.Position = 0
            Dim sr As New StreamReader(memoryStream)
            ' Append set to False truncates the file, so after a successful write it holds only
            ' the newest encrypted text.
            Dim sw As New StreamWriter(gstrHiddenFileLocation, False)
            sw.Write(Encrypt(sr.ReadToEnd))
            sw.Close()

            Return True
        Catch exn As Exception
            Trace.WriteLineIf(xCADC.TraceError, "Error occured in PublicMethods.HiddenXMLRegistrationFileWrite at " & Now.ToString & ": " & exn.Message)
            Return False
        End Try

    End Function

#End Region

#Region " Uses Remaining Functions "
    ''' <summary>
    ''' For Days, counts the days from now to the stored end date, which goes negative once that
    ''' date has passed; for Uses, it returns the stored count. Any failure reading or converting
    ''' the value gives 0. Any other register type also yields 0, because the function then ends
    ''' without a Return.
    ''' </summary>
    Public Function UsesRemaining(ByVal RegisterType As enumRegisterType) As Integer
        Try
            If RegisterType = enumRegisterType.Days Then
                ' ReadXMLFile returns the reconciled value, so this counts to the earliest end
                ' date among the three copies.
                Return ToInt32(DateDiff(DateInterval.Day, DateTime.Now, ToDateTime(ReadXMLFile(XMLRowNumber.DaysLeft))))
            ElseIf RegisterType = enumRegisterType.Uses Then
                ' Likewise this is the lowest use count among the three copies.
                Return ToInt32(ReadXMLFile(XMLRowNumber.UsesLeft))
            End If
        Catch
            Return 0
        End Try
    End Function
#End Region

#Region " Registration Check Functions "
    ' Checks to see if the XMLRegistrationFile has been registered
    Public Function RegisteredCheck() As Boolean

        Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")

        Dim XMLRegCheck As Boolean
        Try
            ' ReadXMLFile returns True if any copy claims registration. An empty or non-Boolean
            ' value makes ToBoolean throw, which is only logged.
            XMLRegCheck = ToBoolean(ReadXMLFile(XMLRowNumber.IsRegistered))
        Catch exn As Exception
            Trace.WriteLineIf(xCADC.TraceError, "Error occured in PublicMethods.RegisteredCheck at " & Now.ToString & ": " & exn.Message)
        End Try

        ' XMLRegCheck starts False, so any failure reports the product as unregistered.
        Return XMLRegCheck
    End Function
#End Region

#Region " ReadXMLFile "
    ''' <summary>
    ''' Reads one field from all three stores, decrypts each copy and picks a winner per field. When
    ''' the copies disagree, it writes the winner back to all of them through WriteXMLFile and
    ''' returns the decrypted winner. A missing main file is the one case that throws to the caller;
    ''' other read failures are logged.
    ''' </summary>
    Public Function ReadXMLFile(ByVal RowNumber As XMLRowNumber) As String

        If Not File.Exists(gstrXMLFileLocation) Then
            Throw New Exception("Cannot find the file: " & gstrXMLFileLocation)
        End If

        Dim PublicMethods As New PublicMethods
        Dim RegistryData As RegistryKey
        Dim TempData, ReturnData, FinalData As String

        'Read Data in from the XML file
        Try
            Dim XMLDataSet As New DataSet
            XMLDataSet.ReadXml(gstrXMLFileLocation)
            ' Values come from the first row of the first table, in the column given by the
            ' numeric value of RowNumber; CreateXMLRegistrationFile fixes the column order.
            Dim dr As DataRow = XMLDataSet.Tables(0).Rows(0)
            FinalData = dr.ItemArray(RowNumber).ToString

        Catch HiddenFileReadOnly As UnauthorizedAccessException
            Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
            Trace.WriteLineIf(xCADC.TraceError, "Error occurred trying to read the XML file because there is no permissions in PublicMethods.ReadXMLFile at " & Now.ToString & ": " & HiddenFileReadOnly.Message)
            MessageBox.Show("You do not have enough permissions to the directory '" & Path.GetDirectoryName(gstrXMLFileLocation) & "'." & ControlChars.CrLf & "Read, Write and modify privileges are required to run in this directory." & ControlChars.CrLf & ControlChars.CrLf & "Please ask your administrator to provide you with sufficient privileges for this directory.", "Insufficient privileges", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Registration.strIsRegistered = "Unregistered"
        Catch exn As Exception
            Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
            Trace.WriteLineIf(xCADC.TraceError, "Error occurred trying to read the XML file in PublicMethods.ReadXMLFile at " & Now.ToString & ": " & exn.Message)
        End Try

        ' The registry and hidden copies start as the main file's value. A store whose read fails
        ' therefore agrees with the main file and does not by itself trigger a write-back.
        TempData = FinalData
        ReturnData = FinalData

        'Read the data in from the registery
        Try
            RegistryData = Registry.CurrentUser.OpenSubKey(gstrRegistryLocation, False)

            If Not RegistryData Is Nothing Then
                ' A missing value name gives an empty string, unlike a missing key, which leaves
                ' the main file's value in place.
                TempData = System.Convert.ToString(RegistryData.GetValue(RowNumber, ""))

            End If

        Catch exn As Exception
            Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
            Trace.WriteLineIf(xCADC.TraceError, "Error occurred trying to read from the registry key in PublicMethods.ReadXMLFile at " & Now.ToString & ": " & exn.Message)

        Finally
            If Not RegistryData Is Nothing Then RegistryData.Close()

        End Try

        If File.Exists(gstrHiddenFileLocation) Then
            Try
                'Try appending to file to see if it works
                Dim sw As StreamWriter
                ' Opening for append first means a read-only hidden file fails here with
                ' UnauthorizedAccessException, and its copy keeps the main file's value.
                sw = New StreamWriter(gstrHiddenFileLocation, True)
                sw.Close()

                Dim HiddenFileDataSet As New DataSet
                HiddenFileDataSet.ReadXml(HiddenXMLRegistrationFileRead, XmlReadMode.Auto)

                'and then calculate lowest
                Dim dr As DataRow = HiddenFileDataSet.Tables(gobjDataColl.txtProductName).Rows(0)
                ' Reads the same column from this product's table. A missing table makes the Rows
                ' lookup throw, which is logged.
                ReturnData = dr.ItemArray(RowNumber).ToString
            Catch HiddenFileReadOnly As UnauthorizedAccessException
                Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
                Trace.WriteLineIf(xCADC.TraceError, "Error occurred trying to read the hidden XML file because there is no permissions in PublicMethods.ReadXMLFile at " & Now.ToString & ": " & HiddenFileReadOnly.Message)
            Catch exn As Exception
                Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
                Trace.WriteLineIf(xCADC.TraceError, "Error occurred trying to read the hidden XML file in PublicMethods.ReadXMLFile at " & Now.ToString & ": " & exn.Message)
            End Try
        End If

        'Decrypt the data
        FinalData = PublicMethods.Decrypt(FinalData)
        ' Decrypt returns an empty string for anything unreadable. An empty value on either side
        ' of a conversion below makes it throw, so that comparison is skipped and FinalData stays
        ' as it was.
        TempData = PublicMethods.Decrypt(TempData)
        ReturnData = PublicMethods.Decrypt(ReturnData)

        ' XMLData keeps the main file's decrypted value for the write-back test, since FinalData
        ' may change below.
        Dim XMLData As String = FinalData

        ' See if it is even necessary to choose a file other then the XML file.
        Try
            Select Case RowNumber
                ' For both flag fields, a copy that converts to True wins, so one store claiming
                ' True is enough. The registry is checked before the hidden file.
                Case XMLRowNumber.IsRegistered
                    FinalData = FinalData

                    ' If we are checking to see if it is registered, then only need to find one file 
                    ' which claims to be registered, so we dont need to see an option in Reg or Hidden files

                    'Check to see if the registry is set to Registered
                    Try
                        If ToBoolean(TempData) Then
                            FinalData = TempData
                        End If

                    Catch exn As Exception
                        'Dont need to worry
                    End Try

                    'Check to see if the hidden file is registered
                    Try
                        If ToBoolean(ReturnData) Then
                            FinalData = ReturnData
                        End If
                    Catch exn As Exception
                        'Dont need to worry
                    End Try

                ' The lowest count wins. With main 5, registry 3 and hidden 4 the result is 3, and
                ' because 3 differs from 5 and 4, all three stores are then rewritten to 3.
                Case XMLRowNumber.UsesLeft

                    FinalData = FinalData

                    'Check to see if the registry has the lowest uses
                    Try
                        If ToInt32(TempData) < ToInt32(FinalData) Then
                            FinalData = TempData
                        End If

                    Catch exn As Exception
                        'Dont need to worry
                    End Try

                    'Check to see if the hidden file has the lowest uses
                    Try
                        If ToInt32(ReturnData) < ToInt32(FinalData) Then
                            FinalData = ReturnData
                        End If
                    Catch exn As Exception
                        'Dont need to worry
                    End Try

                ' The earliest end date wins, so the earliest date held in any store is the one
                ' kept.
                Case XMLRowNumber.DaysLeft

                    FinalData = FinalData

                    'Check to see if the registry has the lowest date
                    Try
                        If ToDateTime(TempData) < ToDateTime(FinalData) Then
                            FinalData = TempData
                        End If

                    Catch exn As Exception
                        'Dont need to worry
                    End Try

                    'Check to see if the hidden file has the lowest date
                    Try
                        If (ToDateTime(ReturnData)) < (ToDateTime(FinalData)) Then
                            FinalData = ReturnData
                        End If
                    Catch exn As Exception
                        'Dont need to worry
                    End Try

                Case XMLRowNumber.HasRegisteredOnCYVETODatabase
                    FinalData = FinalData
                    ' If we are checking to see if it is registered, then only need to find one file 
                    ' which claims to be registered, so we dont need to see an option in Reg or Hidden files

                    'Check to see if the registry is set to Registered
                    Try
                        If ToBoolean(TempData) Then
                            FinalData = TempData
                        End If

                    Catch exn As Exception
                        'Dont need to worry
                    End Try

                    'Check to see if the hidden file is set to registered
                    Try
                        If ToBoolean(ReturnData) Then
                            FinalData = ReturnData
                        End If

                    Catch exn As Exception
                        'Dont need to worry
                    End Try

                ' A non-empty key in the registry replaces the main value, and a non-empty key in
                ' the hidden file replaces both, so the hidden file takes precedence.
                Case XMLRowNumber.RegistrationKey
                    FinalData = FinalData
                    'Check to see if the user has entered a key
                    If TempData <> String.Empty Then
                        FinalData = TempData
                    End If

                    'Check to see if the user has entered a key
                    If ReturnData <> String.Empty Then
                        FinalData = ReturnData
                    End If

                ' RegisteredTo always comes from the main file; any different copy elsewhere is
                ' overwritten by the write-back below.
                Case XMLRowNumber.RegisteredTo
                    FinalData = FinalData

            End Select

        Catch exn As Exception
            Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
            Trace.WriteLineIf(xCADC.TraceError, "Error finding the lowest uses or date in PublicMethods.ReadXMLFile at " & Now.ToString & ": " & exn.Message)
        End Try

        ' Any disagreement rewrites all three stores with FinalData, so a blank or stale copy is
        ' repaired on the next read. Reading can therefore write to the file, the registry and the
        ' hidden file.
        If CStr(XMLData) <> CStr(FinalData) Or CStr(TempData) <> CStr(FinalData) Or CStr(ReturnData) <> CStr(FinalData) Then
            WriteXMLFile(RowNumber, FinalData)
        End If

        Return FinalData

    End Function


#End Region

#Region " WriteXMLFile "
    ''' <summary>
    ''' Encrypts the value once and stores the same text in the main file, the registry key and this
    ''' product's table in the hidden file. A missing main file throws. A permission failure on the
    ''' main file shows a message and returns before the other two stores are touched; other
    ''' failures are logged, and the next store is still tried.
    ''' </summary>
    Public Sub WriteXMLFile(ByVal RowNumber As XMLRowNumber, ByVal strValue As String)
        Dim RegistryData As RegistryKey

        ' Encryption happens before anything else, so callers pass plain text, such as the
        ' decrypted winner from ReadXMLFile.
        strValue = Encrypt(strValue)

        If Not File.Exists(gstrXMLFileLocation) Then
            Throw New Exception("Cannot find the file: " & gstrXMLFileLocation)
        End If

        Try
            'Create Dataset that get the dataset from the XML file and gets it ready for updating
            Dim XMLDataSet As New DataSet

            XMLDataSet.ReadXml(gstrXMLFileLocation)

            ' Make sure the dataset is set correctly and has enough items in the collection
            Dim dr As DataRow = XMLDataSet.Tables(0).Rows(0)
            ' The column index is the numeric value of RowNumber, matching ReadXMLFile.
            dr(RowNumber) = strValue
            XMLDataSet.WriteXml(gstrXMLFileLocation)
        Catch XMLFileReadOnly As UnauthorizedAccessException
            Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
            Trace.WriteLineIf(xCADC.TraceError, "Error occurred trying to write the XML file because there is no permissions in PublicMethods.WriteXMLFile at " & Now.ToString & ": " & XMLFileReadOnly.Message)
            MessageBox.Show("You do not have enough permissions to the directory '" & Path.GetDirectoryName(gstrXMLFileLocation) & "'." & ControlChars.CrLf & "Read, Write and modify privileges are required to run in this directory." & ControlChars.CrLf & ControlChars.CrLf & "Please ask your administrator to provide you with sufficient privileges for this directory.", "Insufficient privileges", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Registration.strIsRegistered = "Unregistered"
            Exit Sub
        Catch exn As Exception
            Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
            Trace.WriteLineIf(xCADC.TraceError, "Error occurred trying to write the XML file in PublicMethods.WriteXMLFile at " & Now.ToString & ": " & exn.Message)
        End Try

        Try
            ' The key is opened writable but not created, so a removed key stays absent until
            ' CreateRegistryKeys runs.
            RegistryData = Registry.CurrentUser.OpenSubKey(gstrRegistryLocation, True)
            If Not RegistryData Is Nothing Then
                RegistryData.SetValue(RowNumber, strValue)
            End If
        Catch exn As Exception
            Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
            Trace.WriteLineIf(xCADC.TraceError, "Error occurred trying to write to the registry key in PublicMethods.WriteXMLFile at " & Now.ToString & ": " & exn.Message)

        Finally
            If Not RegistryData Is Nothing Then RegistryData.Close()

        End Try

        ' Only an existing hidden file that holds this product's table is updated; a missing table
        ' throws at the Rows lookup and is logged.
        If File.Exists(gstrHiddenFileLocation) Then
            Try
                'Create Dataset that get the dataset from the XML file and gets it ready for updating
                Dim HiddenFileDataSet As New DataSet

                HiddenFileDataSet.ReadXml(HiddenXMLRegistrationFileRead, XmlReadMode.Auto)

                ' Make sure the dataset is set correctly and has enough items in the collection
                Dim dr As DataRow = HiddenFileDataSet.Tables(gobjDataColl.txtProductName).Rows(0)
                dr(RowNumber) = strValue
                Dim memoryStream As New MemoryStream
                ' The XML is written with an inline schema and then encrypted as a whole by
                ' HiddenXMLRegistrationFileWrite.
                HiddenFileDataSet.WriteXml(memoryStream, XmlWriteMode.WriteSchema)
                HiddenXMLRegistrationFileWrite(memoryStream)
            Catch exn As Exception
                Dim xCADC As New TraceSwitch("myTraceSwitch", "Will get value from config file if it exists")
                Trace.WriteLineIf(xCADC.TraceError, "Error occurred trying to write the hidden XML file in PublicMethods.WriteXMLFile at " & Now.ToString & ": " & exn.Message)
            End Try
        End If
    End Sub

#End Region

#Region " Register Uses "
    ''' <summary>
    ''' Takes one from the reconciled remaining-use count and writes the result to all three stores.
    ''' There is no lower limit, so 0 becomes -1. A non-numeric value makes ToInt32 throw to the
    ''' caller.
    ''' </summary>
    Public Sub DecrementNoOfUses()
        If Not File.Exists(gstrXMLFileLocation) Then
            Throw New Exception("Cannot find the file: " & gstrXMLFileLocation)
        End If

        ' ReadXMLFile already picks the lowest of the three counts, so the decrement starts from
        ' that value.
        Dim NoOfUses As String = ReadXMLFile(XMLRowNumber.UsesLeft)

        NoOfUses = (ToInt32(NoOfUses) - 1).ToString

        WriteXMLFile(XMLRowNumber.UsesLeft, NoOfUses)

    End Sub

    ''' <summary>
    ''' Adds one to the reconciled count in the same way, so 2 becomes 3 in all three stores.
    ''' </summary>
    Public Sub IncrementNoOfUses()
        If Not File.Exists(gstrXMLFileLocation) Then
            Throw New Exception("Cannot find the file: " & gstrXMLFileLocation)
        End If

        Dim NoOfUses As String = ReadXMLFile(XMLRowNumber.UsesLeft)

        NoOfUses = (ToInt32(NoOfUses) + 1).ToString

        WriteXMLFile(XMLRowNumber.UsesLeft, NoOfUses)

    End Sub
#End Region

#Region " Web Service locations "
    ''' <summary>
    ''' Reverse-resolves the address in the CaldeVan.WebServiceHost app setting. When the resolved
    ''' name matches the host checked below, the first address is returned. In every other case,
    ''' including a missing setting or a failed lookup, the other fixed address is returned.
    ''' </summary>
    Function WebserviceURL() As String

        Try
            Dim ipAndHost As Net.IPHostEntry
            ' Any exception here, such as a missing setting or an address that cannot be resolved,
            ' falls through to the final return.
            ipAndHost = Net.Dns.GetHostByAddress(System.Configuration.ConfigurationManager.AppSettings("CaldeVan.WebServiceHost"))

            If ipAndHost.HostName.ToString = "devhost.example" Then
                Return "http://devhost.example:81/WebService/Contact.asmx"
            End If

        Catch
        End Try

        Return "http://registration.example/RegistrationWebService/Registration.asmx"

    End Function
#End Region

#Region " Register in CYVETO database "
    Public Function RegisterOnCYVETODatabase() As Boolean
        Return False
    End Function
#End Region

#Region "CheckScreenResolution"
    ''' <summary>
    ''' Creates a form that is never shown, only to obtain a Graphics object for the screen. It then
    ''' warns when the horizontal DPI is not 96, the Windows default of 100% scaling.
    ''' </summary>
    Public Sub CheckScreenResolution()

        Dim verifyResForm As New Form

        'try create a graphic context.
        Dim gc As Graphics = verifyResForm.CreateGraphics()

        'if the user is in the smalls font control tab.
        If (gc.DpiX <> 96) Then
            MessageBox.Show("Incorrect res")
        End If

        ' The graphics object and the hidden form are both released once the check is done.
        gc.Dispose()
        verifyResForm.Dispose()


    End Sub
#End Region

End Class
