Imports WelviLix.SimpleDNS

Friend NotInheritable Class DnsKeyTools
    ''' <summary>
    ''' Sums the bytes as big-endian 16-bit words: even-indexed bytes are shifted into the high
    ''' byte, and odd-indexed ones are added as the low byte. The carry above 16 bits is then folded
    ''' back in once. Example: {1, 2, 3} gives &amp;H100 + &amp;H2 + &amp;H300 = &amp;H402; the
    ''' carry is zero, so the result is &amp;H402. An empty array returns 0.
    ''' </summary>
    Public Shared Function ComputeChecksum(ByVal data As Byte()) As UInt16
        Dim checksum As UInt32
        For i As Integer = 0 To data.Length - 1
            checksum += CType(If((i And 1) = 1, CInt(data(i)), CInt(data(i)) << 8), UInt32)
        Next
        ' Adds the bits above the low 16 back into the sum, so the carry counts toward the 16-bit
        ' result before the final conversion.
        checksum += checksum >> 16 And &HFFFFUI
        Return CUShort(checksum)
    End Function

    ''' <summary>
    ''' The numeric values are the algorithm byte that ToRdata writes into the record data; 9 has no
    ''' member.
    ''' </summary>
    Friend Enum DnsAlgorithm As Byte
        RSAMD5 = 1
        DH = 2
        DSA = 3
        ECC = 4
        RSA = 5
        DSA_NSEC3 = 6
        RSA_NSEC3 = 7
        RSASHA256 = 8
        RSASHA512 = 10
        INDIRECT = &HFC
        PRIVATEDNS = &HFD
        PRIVATEOID = &HFE
    End Enum

    ''' <summary>
    ''' Matches the upper-cased text against a fixed table of names first, then falls back to a
    ''' decimal number. text must not be Nothing, since ToUpperInvariant is called on it.
    ''' </summary>
    Friend Shared Function TryParseAlgorithm(ByVal text As String, ByRef algorithm As DnsAlgorithm) As Boolean
        Select Case text.ToUpperInvariant()
            Case StringTable.GetString(-1683175324)
                algorithm = DnsAlgorithm.RSAMD5
                Return True
            Case StringTable.GetString(-1683175303)
                algorithm = DnsAlgorithm.DH
                Return True
            Case StringTable.GetString(-1683173490)
                algorithm = DnsAlgorithm.DSA
                Return True
            Case StringTable.GetString(-1683173500)
                algorithm = DnsAlgorithm.ECC
                Return True
            Case StringTable.GetString(-1683173478)
                algorithm = DnsAlgorithm.RSA
                Return True
            Case StringTable.GetString(-1683173460)
                algorithm = DnsAlgorithm.DSA_NSEC3
                Return True
            Case StringTable.GetString(-1683173447)
                algorithm = DnsAlgorithm.RSA_NSEC3
                Return True
            Case StringTable.GetString(-1683173410)
                algorithm = DnsAlgorithm.RSASHA256
                Return True
            Case StringTable.GetString(-1683173394)
                algorithm = DnsAlgorithm.RSASHA512
                Return True
            Case StringTable.GetString(-1683173378)
                algorithm = DnsAlgorithm.INDIRECT
                Return True
            Case StringTable.GetString(-1683173391)
                algorithm = DnsAlgorithm.PRIVATEDNS
                Return True
            Case StringTable.GetString(-1683173602)
                algorithm = DnsAlgorithm.PRIVATEOID
                Return True
        End Select
        ' Any number from 0 to 255 is accepted, even one without a named member. For example, "9"
        ' yields DnsAlgorithm value 9, while "256" or "-1" returns False.
        Dim value As Byte
        If Not Byte.TryParse(text, value) Then Return False
        algorithm = CType(value, DnsAlgorithm)
        Return True
    End Function

    ''' <summary>
    ''' Throwing form of TryParseAlgorithm; the ArgumentException carries no message.
    ''' </summary>
    Friend Shared Function ParseAlgorithm(ByVal text As String) As DnsAlgorithm
        Dim result As DnsAlgorithm
        If Not TryParseAlgorithm(text, result) Then Throw New ArgumentException
        Return result
    End Function

    ''' <summary>
    ''' Holds one signing key in a CSP provider, together with the metadata persisted to JSON or
    ''' XML. The key tag is fixed at construction from the public record data.
    ''' </summary>
    Friend NotInheritable Class DnsKeyPair
        ''' <summary>
        ''' Maps each KeyKind to the text used for the kind field in both JSON and XML; the shared
        ''' constructor fills it once.
        ''' </summary>
        Friend Shared KeyFormats As JsonMapX.EnumMap(Of KeyKind)

        Shared Sub New()
            Dim map = New JsonMapX.EnumMap(Of KeyKind)
            map.Add(KeyKind.KEY, StringTable.GetString(-1683174909))
            map.Add(KeyKind.ZONE, StringTable.GetString(-1683174887))
            map.Add(KeyKind.REVOKE, StringTable.GetString(-1683174865))
            KeyFormats = map
        End Sub

        ''' <summary>
        ''' The kind drives the flags in ToRdata: ZONE gives flag bytes 1, 0, and both KEY and
        ''' REVOKE give 1, 1.
        ''' </summary>
        Friend Enum KeyKind
            KEY = 2
            ZONE = 1
            REVOKE = 3
        End Enum

        Friend ReadOnly Kind As KeyKind
        Friend ReadOnly Algorithm As DnsAlgorithm
        Friend ReadOnly KeyTag As UInt16
        Friend Label As String
        Friend Created As DateTime
        Friend KeySize As Int32
        Friend IsRevoked As Boolean
        ''' <summary>
        ''' The 1970 date means not set; ToJson and SaveToXml write Activated only when it is later.
        ''' </summary>
        Friend Activated As Date = #1/1/1970#
        Friend Note As String = String.Empty
        ''' <summary>
        ''' Holds either a DSACryptoServiceProvider or an RSACryptoServiceProvider, chosen by the
        ''' AlgorithmInfo.IsDsa test on Algorithm; the export and import methods cast by that same
        ''' test.
        ''' </summary>
        Private keyProvider As Object


        ''' <summary>
        ''' Order matters here. Algorithm must be set before ImportKeyBlob picks the provider type,
        ''' and the key must be loaded before ComputeKeyTag builds the record data. KeySize stays 0
        ''' unless the caller sets it.
        ''' </summary>
        Public Sub New(ByVal kind As KeyKind, ByVal keyAlgorithm As DnsAlgorithm, ByVal keyBlob() As Byte)
            Me.Kind = kind
            Algorithm = keyAlgorithm
            ImportKeyBlob(keyBlob)
            KeyTag = ComputeKeyTag()
        End Sub

        ''' <summary>
        ''' Generates a fresh key of the given bit size. Any algorithm that AlgorithmInfo.IsDsa does
        ''' not report as DSA gets an RSA provider, including DH and ECC.
        ''' </summary>
        Public Sub New(ByVal kind As KeyKind, ByVal keyAlgorithm As DnsAlgorithm, ByVal bits As Int32)
            Me.Kind = kind
            Algorithm = keyAlgorithm
            KeySize = bits
            If AlgorithmInfo.IsDsa(keyAlgorithm) Then
                keyProvider = New Security.Cryptography.DSACryptoServiceProvider(bits)
            Else
                keyProvider = New Security.Cryptography.RSACryptoServiceProvider(bits)
            End If
            KeyTag = ComputeKeyTag()
        End Sub

        ''' <summary>
        ''' Builds a JSON object with label, kind, creation time, algorithm name, size and tag, with
        ''' KeySize and KeyTag widened to Long. Revoked, Activated and Note are added only when they
        ''' differ from their defaults, and Activated is cut to its date part.
        ''' </summary>
        Friend Function ToJson(ByVal publicOnly As Boolean) As Json.Object
            Dim result As New Json.Object
            result.Add(StringTable.GetString(-1683174880), Me.Label)
            result.Add(StringTable.GetString(-1683176628), KeyFormats.GetString(Me.Kind))
            result.Add(StringTable.GetString(-1683174855), Me.Created)
            result.Add(StringTable.GetString(-1683174837), AlgorithmInfo.GetName(Me.Algorithm))
            result.Add(StringTable.GetString(-1683174821), CType(Me.KeySize, Long))
            result.Add(StringTable.GetString(-1683174803), CType(Me.KeyTag, Long))
            If Me.IsRevoked Then result.Add(StringTable.GetString(-1683174786), Me.IsRevoked)
            If Me.Activated > #1/1/1970# Then result.Add(StringTable.GetString(-1683177069), Me.Activated.Date)
            If Not String.IsNullOrEmpty(Me.Note) Then result.Add(StringTable.GetString(-1683174797), Me.Note)
            ' The private key blob is included only when publicOnly is False; FromJson reads that
            ' blob to rebuild the key.
            If Not publicOnly Then result.Add(StringTable.GetString(-1683175033), Me.ExportKeyBlob())
            Return result
        End Function

        ''' <summary>
        ''' Kind and algorithm are parsed first, and an unknown value throws. KeyTag is recomputed
        ''' from the key rather than read back, and the optional fields fall back to the same
        ''' defaults that ToJson omits.
        ''' </summary>
        Friend Shared Function FromJson(ByVal data As Json.Object) As DnsKeyPair
            Dim kind As KeyKind
            If Not KeyFormats.TryParse(data.GetString(StringTable.GetString(-1683176628)), kind) Then Throw New Exception(StringTable.GetString(-1683175015))
            Dim keyAlgorithm As DnsAlgorithm
            If Not TryParseAlgorithm(data.GetString(StringTable.GetString(-1683174837)), keyAlgorithm) Then Throw New Exception(StringTable.GetString(-1683174984))
            Dim result As New DnsKeyPair(kind, keyAlgorithm, data.GetBinary(StringTable.GetString(-1683175033))) With {
                .Label = data.GetString(StringTable.GetString(-1683174880)),
                .Created = data.GetDateTime(StringTable.GetString(-1683174855)),
                .KeySize = data.GetInt(StringTable.GetString(-1683174821)),
                .IsRevoked = data.GetBool(StringTable.GetString(-1683174786), False),
                .Activated = data.GetDateTime(StringTable.GetString(-1683177069), #1/1/1970#),
                .Note = data.GetString(StringTable.GetString(-1683174797), String.Empty)}
            Return result
        End Function

        ''' <summary>
        ''' Produces the public key field of the record data. For DSA the layout is one size byte,
        ''' 20 bytes of Q, then P, G and Y. With P, G and Y of 128 bytes each, the size byte is (128
        ''' - 64) \ 8 = 8 and the array is 21 + 384 = 405 bytes. Only public parameters are copied,
        ''' although ExportParameters is asked for the private ones too.
        ''' </summary>
        Friend Function ExportPublicKey() As Byte()
            If AlgorithmInfo.IsDsa(Me.Algorithm) Then
                Dim dsaParams As Security.Cryptography.DSAParameters = CType(Me.keyProvider, Security.Cryptography.DSACryptoServiceProvider).ExportParameters(True)
                Dim result(20 + 1 + dsaParams.P.Length + dsaParams.G.Length + dsaParams.Y.Length - 1) As Byte
                result(0) = CType((dsaParams.P.Length - 64) \ 8, Byte)
                Array.Copy(dsaParams.Q, 0, result, 1, 20)
                Array.Copy(dsaParams.P, 0, result, 21, dsaParams.P.Length)
                Array.Copy(dsaParams.G, 0, result, 21 + dsaParams.P.Length, dsaParams.G.Length)
                Array.Copy(dsaParams.Y, 0, result, 21 + dsaParams.P.Length + dsaParams.G.Length, dsaParams.Y.Length)
                Return result
            Else
                Dim rsaParams As Security.Cryptography.RSAParameters = CType(Me.keyProvider, Security.Cryptography.RSACryptoServiceProvider).ExportParameters(True)
                ' The RSA layout is exponent length, exponent, then modulus. Lengths up to 255
                ' take one byte; longer ones take a zero byte followed by a two-byte big-endian
                ' length. Example: exponent 65537 is 3 bytes and a 2048-bit modulus is 256 bytes,
                ' so the result is 1 + 3 + 256 = 260 bytes beginning with 3.
                Dim prefixLength As Int32 = If(rsaParams.Exponent.Length > 255, 3, 1)
                Dim result(prefixLength + rsaParams.Exponent.Length + rsaParams.Modulus.Length - 1) As Byte
                If prefixLength = 1 Then
                    result(0) = CType(rsaParams.Exponent.Length, Byte)
                Else
                    result(0) = 0
                    result(1) = CType(rsaParams.Exponent.Length \ &H100, Byte)
                    result(2) = CType(rsaParams.Exponent.Length, Byte)
                End If
                Array.Copy(rsaParams.Exponent, 0, result, prefixLength, rsaParams.Exponent.Length)
                Array.Copy(rsaParams.Modulus, 0, result, prefixLength + rsaParams.Exponent.Length, rsaParams.Modulus.Length)
                Return result
            End If
        End Function

        ''' <summary>
        ''' Exports the full CSP blob including the private key; ImportKeyBlob reads this back, and
        ''' JSON and XML persist it.
        ''' </summary>
        Friend Function ExportKeyBlob() As Byte()
            If AlgorithmInfo.IsDsa(Me.Algorithm) Then
                Return CType(Me.keyProvider, Security.Cryptography.DSACryptoServiceProvider).ExportCspBlob(True)
            Else
                Return CType(Me.keyProvider, Security.Cryptography.RSACryptoServiceProvider).ExportCspBlob(True)
            End If
        End Function

        ''' <summary>
        ''' Replaces the provider with one of the type that Algorithm selects, so the blob must be
        ''' of the matching key type.
        ''' </summary>
        Friend Sub ImportKeyBlob(ByVal keyBlob As Byte())
            If AlgorithmInfo.IsDsa(Me.Algorithm) Then
                Dim dsa As New Security.Cryptography.DSACryptoServiceProvider
                dsa.ImportCspBlob(keyBlob)
                keyProvider = dsa
            Else
                Dim rsa As New Security.Cryptography.RSACryptoServiceProvider
                rsa.ImportCspBlob(keyBlob)
                keyProvider = rsa
            End If
        End Sub

        ''' <summary>
        ''' The record data is two flag bytes, a protocol byte of 3, the algorithm byte, then the
        ''' public key. The array bound publicKey.Length + 3 gives length + 4 elements, so the
        ''' 260-byte RSA key above yields 264 bytes.
        ''' </summary>
        Public Function ToRdata() As Byte()
            Dim publicKey() As Byte = Me.ExportPublicKey()
            Dim rdata(publicKey.Length + 3) As Byte
            rdata(0) = 1
            rdata(1) = If(Me.Kind = KeyKind.ZONE, 0, 1)
            rdata(2) = 3
            rdata(3) = CType(Me.Algorithm, Byte)
            Array.Copy(publicKey, 0, rdata, 4, publicKey.Length)
            Return rdata
        End Function

        ''' <summary>
        ''' The key tag is the checksum over the full record data, so it changes with Kind and
        ''' Algorithm as well as with the key.
        ''' </summary>
        Private Function ComputeKeyTag() As UInt16
            Return ComputeChecksum(Me.ToRdata())
        End Function

        ''' <summary>
        ''' Only the DSA and RSA families can sign. Each RSA variant passes its own hash name to
        ''' SignData, while DSA uses the provider's default. Any other algorithm, such as RSAMD5 or
        ''' ECC, throws.
        ''' </summary>
        Friend Function Sign(ByVal data As Byte()) As Byte()
            Select Case Me.Algorithm
                Case DnsAlgorithm.DSA, DnsAlgorithm.DSA_NSEC3
                    Return CType(Me.keyProvider, Security.Cryptography.DSACryptoServiceProvider).SignData(data)
                Case DnsAlgorithm.RSA, DnsAlgorithm.RSA_NSEC3
                    Return CType(Me.keyProvider, Security.Cryptography.RSACryptoServiceProvider).SignData(data, StringTable.GetString(-1683174952))
                Case DnsAlgorithm.RSASHA256
                    Return CType(Me.keyProvider, Security.Cryptography.RSACryptoServiceProvider).SignData(data, StringTable.GetString(-1683174929))
                Case DnsAlgorithm.RSASHA512
                    Return CType(Me.keyProvider, Security.Cryptography.RSACryptoServiceProvider).SignData(data, StringTable.GetString(-1683174944))
                Case Else
                    Throw New Exception(StringTable.GetString(-1683174923))
            End Select
        End Function

        ''' <summary>
        ''' Writes the key as attributes. The private blob is stored as Base64 next to the public
        ''' key with the encrypted flag set to False, so LoadFromXml reads this element without a
        ''' passphrase.
        ''' </summary>
        Friend Sub SaveToXml(ByVal element As Xml.XmlElement)
            element.SetAttribute(StringTable.GetString(-1683174880), Me.Label)
            element.SetAttribute(StringTable.GetString(-1683176628), KeyFormats.GetString(Me.Kind))
            XmlAttributes.SetDateTimeAttribute(element, StringTable.GetString(-1683174855), Me.Created)
            ' NSEC3 variants are stored under their base name; LoadFromXml restores them when
            ' called with nsec3 = True.
            Dim savedAlgorithm = Me.Algorithm
            If Me.Algorithm = DnsAlgorithm.DSA_NSEC3 Then savedAlgorithm = DnsAlgorithm.DSA
            If Me.Algorithm = DnsAlgorithm.RSA_NSEC3 Then savedAlgorithm = DnsAlgorithm.RSA
            element.SetAttribute(StringTable.GetString(-1683174837), savedAlgorithm.ToString)
            XmlAttributes.SetIntAttribute(element, StringTable.GetString(-1683174821), Me.KeySize)
            element.SetAttribute(StringTable.GetString(-1683175139), Convert.ToBase64String(Me.ExportKeyBlob))
            element.SetAttribute(StringTable.GetString(-1683174675), Convert.ToBase64String(Me.ExportPublicKey))
            XmlAttributes.SetBoolAttribute(element, StringTable.GetString(-1683174786), Me.IsRevoked)
            If Activated > #1/1/1970# Then XmlAttributes.SetDateTimeAttribute(element, StringTable.GetString(-1683177069), Activated)
            If Not String.IsNullOrEmpty(Note) Then element.SetAttribute(StringTable.GetString(-1683174797), Me.Note)
            ' Writes an expiry one year from now. LoadFromXml reads it back only for elements
            ' before version 2, where it ends up in Note.
            XmlAttributes.SetDateTimeAttribute(element, StringTable.GetString(-1683175127), Date.UtcNow.AddDays(365))
            XmlAttributes.SetBoolAttribute(element, StringTable.GetString(-1683175120), False)
        End Sub

        ''' <summary>
        ''' Reads the algorithm and maps it to the NSEC3 variant if asked. It decrypts the private
        ''' blob when the element is flagged encrypted, then fills the metadata. passphrase is
        ''' ByRef, so one entry can be reused by the caller across several elements. Returns Nothing
        ''' if the user cancels the dialog.
        ''' </summary>
        Friend Shared Function LoadFromXml(ByVal element As Xml.XmlElement, ByVal nsec3 As Boolean, ByVal version As Integer, ByVal owner As IWin32Window, ByRef passphrase As String) As DnsKeyPair
            Dim state As New KeyImportState With {.Element = element}
            state.KeyData = Convert.FromBase64String(state.Element.GetAttribute(StringTable.GetString(-1683175139)))
            ' Two stored names are matched directly; anything else goes through TryParseAlgorithm,
            ' which also accepts a number.
            Select Case state.Element.GetAttribute(StringTable.GetString(-1683174837))
                Case StringTable.GetString(-1683175082)
                    state.Algorithm = DnsAlgorithm.DSA
                Case StringTable.GetString(-1683175063)
                    state.Algorithm = DnsAlgorithm.RSA
                Case Else
                    If Not TryParseAlgorithm(state.Element.GetAttribute(StringTable.GetString(-1683174837)), state.Algorithm) Then Throw New Exception(StringTable.GetString(-1683175048))
            End Select
            If nsec3 Then
                If state.Algorithm = DnsAlgorithm.DSA Then state.Algorithm = DnsAlgorithm.DSA_NSEC3
                If state.Algorithm = DnsAlgorithm.RSA Then state.Algorithm = DnsAlgorithm.RSA_NSEC3
            End If
            Dim key As DnsKeyPair
            If XmlAttributes.GetBoolAttribute(state.Element, StringTable.GetString(-1683175120), False) Then
                ' A passphrase passed in by the caller skips the dialog and is used without the
                ' check that the dialog performs.
                If passphrase Is Nothing Then
                    Using dialog As New PassphraseForm
                        Dim context As New PassphraseDialogContext With {.State = state, .Form = dialog}
                        ' The closing handler checks the passphrase before the dialog may close
                        ' with OK. So once ShowDialog returns OK, the text is known to decrypt to
                        ' the stored public key.
                        AddHandler context.Form.FormClosing, AddressOf context.OnFormClosing
                        If context.Form.ShowDialog(owner) <> DialogResult.OK Then Return Nothing
                        passphrase = context.Form.PassphraseBox.Text.Trim
                    End Using
                End If
                key = New DnsKeyPair(KeyFormats.Parse(state.Element.GetAttribute(StringTable.GetString(-1683176628))), state.Algorithm, DecryptKeyBlob(state.KeyData, passphrase))
            Else
                key = New DnsKeyPair(KeyFormats.Parse(state.Element.GetAttribute(StringTable.GetString(-1683176628))), state.Algorithm, state.KeyData)
            End If
            key.Label = state.Element.GetAttribute(StringTable.GetString(-1683174880))
            ' Missing attributes fall back to these defaults: created 1/1/2000, size 0, not
            ' revoked.
            key.Created = XmlAttributes.GetDateTimeAttribute(state.Element, StringTable.GetString(-1683174855), #1/1/2000#)
            key.KeySize = XmlAttributes.GetIntAttribute(state.Element, StringTable.GetString(-1683174821), 0)
            key.IsRevoked = XmlAttributes.GetBoolAttribute(state.Element, StringTable.GetString(-1683174786), False)
            ' Version 2 elements carry Activated and Note. Older ones have neither, so Note is
            ' built around their expiry date instead.
            If version >= 2 Then
                key.Activated = XmlAttributes.GetDateTimeAttribute(state.Element, StringTable.GetString(-1683177069), #1/1/1970#)
                key.Note = XmlAttributes.GetStringAttribute(state.Element, StringTable.GetString(-1683174797), String.Empty)
            Else
                key.Activated = #1/1/1970#
                Dim expiration = XmlAttributes.GetDateTimeAttribute(state.Element, StringTable.GetString(-1683175127), #1/1/1970#)
                key.Note = StringTable.GetString(-1683175249) & expiration.ToString() & StringTable.GetString(-1683175371)
            End If
            Return key
        End Function

        ''' <summary>
        ''' Decrypts with the candidate passphrase, rebuilds the key and compares its public key
        ''' bytes with the stored public key attribute. Any exception, such as one from a wrong
        ''' passphrase or an unreadable blob, counts as a mismatch. The kind KEY has no effect on
        ''' ExportPublicKey.
        ''' </summary>
        Private Shared Function VerifyPassphrase(ByVal passphrase As String, ByVal keyAlgorithm As DnsAlgorithm, ByVal keyData() As Byte, ByVal expectedPublicKey() As Byte) As Boolean
            Try
                Dim candidate As New DnsKeyPair(KeyKind.KEY, keyAlgorithm, DecryptKeyBlob(keyData, passphrase))
                Return CanonicalOrder.DataEquals(candidate.ExportPublicKey, expectedPublicKey)
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Carries the values read before the dialog opens, so the FormClosing handler can check
        ''' the passphrase against them.
        ''' </summary>
        Friend NotInheritable Class KeyImportState
            Public Algorithm As DnsAlgorithm
            Public KeyData() As Byte
            Public Element As Xml.XmlElement
        End Class

        Friend NotInheritable Class PassphraseDialogContext
            Public Form As PassphraseForm
            Public State As KeyImportState
            ''' <summary>
            ''' Runs only when the form closes with OK; other results close freely. An empty trimmed
            ''' passphrase keeps the dialog open with no message. A wrong one shows an error,
            ''' returns focus to the box and cancels the close.
            ''' </summary>
            Friend Sub OnFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
                If Me.Form.DialogResult <> DialogResult.OK Then Return
                If Me.Form.PassphraseBox.Text.Trim.Length = 0 Then
                    e.Cancel = True
                    Return
                End If
                If Not DnsKeyPair.VerifyPassphrase(Me.Form.PassphraseBox.Text.Trim, Me.State.Algorithm, Me.State.KeyData, Convert.FromBase64String(State.Element.GetAttribute(StringTable.GetString(-1683174675)))) Then
                    MessageBox.Show(Me.Form, StringTable.GetString(-1683174659), Me.Form.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Form.PassphraseBox.Focus()
                    e.Cancel = True
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Decrypts with Rijndael in CBC mode and its default padding. The 32-byte key comes from
        ''' Rfc2898DeriveBytes over the passphrase with a fixed salt and 2 iterations. The IV is
        ''' also fixed, and its ASCII bytes must match the cipher block size.
        ''' </summary>
        Private Shared Function DecryptKeyBlob(ByVal encrypted As Byte(), ByVal passphrase As String) As Byte()
            Dim iv As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(StringTable.GetString(-1683175350))
            Dim salt As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(StringTable.GetString(-1683175339))
            Dim derivedKey As Byte() = New System.Security.Cryptography.Rfc2898DeriveBytes(passphrase, salt, 2).GetBytes(32)
            Dim decryptor As Security.Cryptography.ICryptoTransform = New System.Security.Cryptography.RijndaelManaged With {.Mode = System.Security.Cryptography.CipherMode.CBC}.CreateDecryptor(derivedKey, iv)
            Dim input As New System.IO.MemoryStream(encrypted)
            Dim cryptoStream As New Security.Cryptography.CryptoStream(input, decryptor, Security.Cryptography.CryptoStreamMode.Read)
            ' The buffer is one byte longer than the ciphertext. A single Read is taken, and the
            ' result is trimmed to the count it reported.
            Dim buffer(encrypted.Length) As Byte
            Dim bytesRead As Integer = cryptoStream.Read(buffer, 0, buffer.Length)
            input.Close()
            cryptoStream.Close()
            Dim result(bytesRead - 1) As Byte
            Array.Copy(buffer, result, bytesRead)
            Return result
        End Function

    End Class

End Class
