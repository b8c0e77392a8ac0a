Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography

Public Class CDSS_Libary

#Region "Management Fields"
    ''' <summary>
    ''' Both arrays hold eight bytes because Visual Basic array bounds are inclusive, and DES needs
    ''' exactly a 64-bit key and IV. sEncrypt and sDecrypt both use this pair, so changing either
    ''' one stops earlier output from decrypting.
    ''' </summary>
    Private KEY_64(7) As Byte
    Private IV_64(7) As Byte

    ''' <summary>
    ''' The 24-byte key and vector are filled by both constructors alongside the 64-bit pair.
    ''' </summary>
    Private KEY_192(23) As Byte
    Private IV_192(23) As Byte

    ''' <summary>
    ''' sDat backs ITEMDATA and sName backs NAME and ToString. The encryption routines never read
    ''' either field.
    ''' </summary>
    Private sDat As String
    Private sName As String

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Fills the key and IV arrays with fixed bytes, so every instance encrypts the same way and
    ''' text encrypted by one instance decrypts with any other. Name and data start as empty
    ''' strings.
    ''' </summary>
    Public Sub New()
        'Now are defining the (theoretically) secret key and vector
        'These wont be secure, but it is just to show how it all comes together
        KEY_64(0) = &H1
        KEY_64(1) = &H2
        KEY_64(2) = &H3
        KEY_64(3) = &H4
        KEY_64(4) = &H5
        KEY_64(5) = &H6
        KEY_64(6) = &H7
        KEY_64(7) = &H8

        IV_64(0) = &H11
        IV_64(1) = &H12
        IV_64(2) = &H13
        IV_64(3) = &H14
        IV_64(4) = &H15
        IV_64(5) = &H16
        IV_64(6) = &H17
        IV_64(7) = &H18

        KEY_192(0) = &H1
        KEY_192(1) = &H2
        KEY_192(2) = &H3
        KEY_192(3) = &H4
        KEY_192(4) = &H5
        KEY_192(5) = &H6
        KEY_192(6) = &H7
        KEY_192(7) = &H8
        KEY_192(8) = &H9
        KEY_192(9) = &HA
        KEY_192(10) = &HB
        KEY_192(11) = &HC
        KEY_192(12) = &HD
        KEY_192(13) = &HE
        KEY_192(14) = &HF
        KEY_192(15) = &H10
        KEY_192(16) = &H11
        KEY_192(17) = &H12
        KEY_192(18) = &H13
        KEY_192(19) = &H14
        KEY_192(20) = &H15
        KEY_192(21) = &H16
        KEY_192(22) = &H17
        KEY_192(23) = &H18

        IV_192(0) = &H21
        IV_192(1) = &H22
        IV_192(2) = &H23
        IV_192(3) = &H24
        IV_192(4) = &H25
        IV_192(5) = &H26
        IV_192(6) = &H27
        IV_192(7) = &H28
        IV_192(8) = &H29
        IV_192(9) = &H2A
        IV_192(10) = &H2B
        IV_192(11) = &H2C
        IV_192(12) = &H2D
        IV_192(13) = &H2E
        IV_192(14) = &H2F
        IV_192(15) = &H30
        IV_192(16) = &H31
        IV_192(17) = &H32
        IV_192(18) = &H33
        IV_192(19) = &H34
        IV_192(20) = &H35
        IV_192(21) = &H36
        IV_192(22) = &H37
        IV_192(23) = &H38

        'Zero the feilds
        sName = ""
        sDat = ""
    End Sub

    ''' <summary>
    ''' Uses the same key setup as the parameterless constructor. Both byte sequences must stay
    ''' identical, or values encrypted by an instance from one constructor will not decrypt under
    ''' the other.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal sData As String)
        'Now are defining the (theoretically) secret key and vector
        'These wont be secure, but it is just to show how it all comes together
        KEY_64(0) = &H1
        KEY_64(1) = &H2
        KEY_64(2) = &H3
        KEY_64(3) = &H4
        KEY_64(4) = &H5
        KEY_64(5) = &H6
        KEY_64(6) = &H7
        KEY_64(7) = &H8

        IV_64(0) = &H11
        IV_64(1) = &H12
        IV_64(2) = &H13
        IV_64(3) = &H14
        IV_64(4) = &H15
        IV_64(5) = &H16
        IV_64(6) = &H17
        IV_64(7) = &H18

        KEY_192(0) = &H1
        KEY_192(1) = &H2
        KEY_192(2) = &H3
        KEY_192(3) = &H4
        KEY_192(4) = &H5
        KEY_192(5) = &H6
        KEY_192(6) = &H7
        KEY_192(7) = &H8
        KEY_192(8) = &H9
        KEY_192(9) = &HA
        KEY_192(10) = &HB
        KEY_192(11) = &HC
        KEY_192(12) = &HD
        KEY_192(13) = &HE
        KEY_192(14) = &HF
        KEY_192(15) = &H10
        KEY_192(16) = &H11
        KEY_192(17) = &H12
        KEY_192(18) = &H13
        KEY_192(19) = &H14
        KEY_192(20) = &H15
        KEY_192(21) = &H16
        KEY_192(22) = &H17
        KEY_192(23) = &H18

        IV_192(0) = &H21
        IV_192(1) = &H22
        IV_192(2) = &H23
        IV_192(3) = &H24
        IV_192(4) = &H25
        IV_192(5) = &H26
        IV_192(6) = &H27
        IV_192(7) = &H28
        IV_192(8) = &H29
        IV_192(9) = &H2A
        IV_192(10) = &H2B
        IV_192(11) = &H2C
        IV_192(12) = &H2D
        IV_192(13) = &H2E
        IV_192(14) = &H2F
        IV_192(15) = &H30
        IV_192(16) = &H31
        IV_192(17) = &H32
        IV_192(18) = &H33
        IV_192(19) = &H34
        IV_192(20) = &H35
        IV_192(21) = &H36
        IV_192(22) = &H37
        IV_192(23) = &H38

        'Set the feilds
        sName = Name
        sDat = sData
    End Sub
#End Region

#Region "ENCRYPT/DECRYPT Routines"
    ''' <summary>
    ''' Empty input leaves the function without a Return, so the result is Nothing. Otherwise the
    ''' string is written through a StreamWriter into a DES CryptoStream over memory, and the
    ''' ciphertext is Base64-encoded. Any exception comes back as "1" followed by its message
    ''' instead of being thrown.
    ''' </summary>
    Private Function sEncrypt(ByVal value As String) As String
        If value = "" Then Exit Function

        Dim objDESProvider As DESCryptoServiceProvider = New DESCryptoServiceProvider

        'Now Encrypt the Value!
        Dim ms As MemoryStream = New MemoryStream
        Try
            ' DESCryptoServiceProvider defaults to CBC mode with PKCS7 padding, and sDecrypt
            ' relies on the same defaults.
            Dim execTransform_64 As CryptoStream = New CryptoStream(ms, objDESProvider.CreateEncryptor(KEY_64, IV_64), CryptoStreamMode.Write)
            Dim sw As StreamWriter = New StreamWriter(execTransform_64)
            sw.Write(value)
            ' Flush pushes the writer's buffered characters into the crypto stream, and
            ' FlushFinalBlock then pads and emits the last block; without both, trailing bytes are
            ' lost. For example, "hello" is five UTF-8 bytes, padded to one 8-byte block, giving
            ' 12 Base64 characters.
            sw.Flush()
            execTransform_64.FlushFinalBlock()
            ms.Flush()
            ' GetBuffer returns the whole internal buffer, which can be longer than what was
            ' written, so ms.Length limits the encoded range.
            Return Convert.ToBase64String(ms.GetBuffer, 0, CInt(ms.Length))
        Catch ex As Exception
            Return "1" & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Reverses sEncrypt: empty input gives Nothing, and otherwise the text is Base64-decoded and
    ''' read back through a DES decryptor with the same key and IV. Bad Base64 or invalid padding is
    ''' returned as "1" plus the exception message.
    ''' </summary>
    Private Function sDecrypt(ByVal value As String) As String
        If value = "" Then Exit Function

        Dim objDESProvider As DESCryptoServiceProvider = New DESCryptoServiceProvider

        'Get & Decrypt the value
        Try
            Dim ecVal_64() As Byte = Convert.FromBase64String(value)

            Dim ms As MemoryStream = New MemoryStream(ecVal_64)
            Dim dec_64 As CryptoStream = New CryptoStream(ms, objDESProvider.CreateDecryptor(KEY_64, IV_64), CryptoStreamMode.Read)
            Dim sr As StreamReader = New StreamReader(dec_64)
            ' ReadToEnd pulls every block through the decryptor, which strips the padding at the
            ' end. StreamReader decodes UTF-8, matching the StreamWriter in sEncrypt.
            Return sr.ReadToEnd()
        Catch ex As Exception
            Return "1" & ex.Message
        End Try
    End Function
#End Region

#Region "Properties Defined"
    ''' <summary>
    ''' As the default property, instance("text") means the same as instance.ENCRYPT("text").
    ''' </summary>
    Default Public ReadOnly Property ENCRYPT(ByVal sVal As String) As String
        Get
            Return sEncrypt(sVal)
        End Get
    End Property

    Public ReadOnly Property DECRYPT(ByVal sVal As String) As String
        Get
            Return sDecrypt(sVal)
        End Get
    End Property

    Public Property NAME() As String
        Get
            Return sName
        End Get
        Set(ByVal Value As String)
            sName = Value
        End Set
    End Property

    Public Property ITEMDATA() As String
        Get
            Return sDat
        End Get
        Set(ByVal Value As String)
            sDat = Value
        End Set
    End Property
#End Region

#Region "OVERRIDE ToString()"
    ''' <summary>
    ''' Returns the name, so displaying an instance as text shows it. The result is Nothing if the
    ''' two-argument constructor received Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return sName
    End Function
#End Region

#Region "BINARY Hash File Routines"
    ''' <summary>
    ''' Serializes the whole Hashtable with BinaryFormatter, creating or overwriting the file, and
    ''' returns "OK" or "1" plus the message. The stream is opened before the Try, so a failure to
    ''' create the file is thrown to the caller.
    ''' </summary>
    Public ReadOnly Property SAVEHASHFILE(ByVal sFileName As String, ByVal hshTable As Hashtable) As String
        Get
            Dim destFile As New FileStream(sFileName, FileMode.Create)
            Dim tFormatter As New BinaryFormatter

            Try
                tFormatter.Serialize(destFile, hshTable)
                destFile.Close()
                destFile = Nothing

                Return "OK"
            Catch ex As Exception
                destFile.Close()
                Return "1" & ex.Message
            End Try
        End Get
    End Property

    ''' <summary>
    ''' On success returns the stored table. On failure, tblHash still holds the fresh table because
    ''' the assignment never happened, so the caller receives a table whose only entry is "ERROR"
    ''' with the exception message.
    ''' </summary>
    Public ReadOnly Property LOADHASHFILE(ByVal sFileName As String) As Hashtable
        Get
            Dim srcFile As FileStream
            Dim tblHash As New Hashtable

            Try
                srcFile = New FileStream(sFileName, FileMode.Open)
                Dim tFormatter As New BinaryFormatter
                ' The binder is consulted for each type named in the stream, and a rejection
                ' throws, landing in the Catch below.
                tFormatter.Binder = New HashFileBinder

                tblHash = CType(tFormatter.Deserialize(srcFile), Hashtable)
                srcFile.Close()
                srcFile = Nothing

                Return tblHash
            Catch ex As Exception
                ' srcFile is still Nothing when opening the file itself failed, so it is checked
                ' before Close.
                If Not srcFile Is Nothing Then srcFile.Close()
                tblHash("ERROR") = ex.Message

                Return tblHash
            End Try
        End Get
    End Property

    'Only lets simple table contents be read back from a file
    Private Class HashFileBinder
        Inherits SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' Passing False for throwOnError makes an unresolvable name return Nothing, which is
            ' then rejected the same way as a disallowed type.
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If t Is Nothing OrElse Not IsAllowed(t) Then
                Throw New SerializationException("Type not allowed: " & typeName)
            End If
            Return t
        End Function

        Private Shared Function IsAllowed(ByVal t As Type) As Boolean
            ' Arrays are judged by element type, recursively: String()() reduces to String() and
            ' then to String, which passes. Int32 and Boolean pass through IsPrimitive.
            If t.IsArray Then Return IsAllowed(t.GetElementType())
            Return t Is GetType(Hashtable) OrElse t Is GetType(ArrayList) OrElse t Is GetType(Object) _
                OrElse t Is GetType(String) OrElse t.IsPrimitive OrElse t Is GetType(Decimal) _
                OrElse t Is GetType(DateTime)
        End Function
    End Class
#End Region

End Class
