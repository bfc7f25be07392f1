Imports System.Reflection
Imports System.Security.Cryptography
Imports System.IO

<System.Reflection.Obfuscation(Feature:="dead code", Exclude:=True, StripAfterObfuscation:=False)> _
Friend Class ProtectedStreamReader

    ''' <summary>
    ''' Magic values that ParseKeyBlob expects at a fixed offset: publicKeyMagic in 160-byte blobs
    ''' and privateKeyMagic in blobs of any other length.
    ''' </summary>
    Private Shared publicKeyMagic() As Byte
    Private Shared privateKeyMagic() As Byte

    Shared Sub New()

        publicKeyMagic = New Byte() {&H52, &H53, &H41, &H31}
        privateKeyMagic = New Byte() {&H52, &H53, &H41, &H32}

    End Sub

    ''' <summary>
    ''' Reads a 16-bit header length, that many masked header bytes and a 4-byte mask, then treats
    ''' everything left in source as payload. The payload may be DES-decrypted, is then either
    ''' passed through StreamDecoder.Decode or copied raw, and is returned as a rewound
    ''' MemoryStream.
    ''' </summary>
    Public Shared Function ReadProtectedStream(ByVal source As Stream) As MemoryStream

        Dim reader As New BinaryReader(source)
        Dim des As New DESCryptoServiceProvider
        Dim headerLength As Integer = reader.ReadUInt16
        Dim header As Byte() = New Byte(headerLength - 1) {}
        reader.Read(header, 0, headerLength)

        Dim mask() As Byte = New Byte(3) {}
        reader.Read(mask, 0, 4)

        Dim index As Integer = 0
        ' The 4-byte mask repeats across the header; for example, header byte 5 is XORed with
        ' mask(1).
        Do While (index < headerLength)
            header(index) = header(index) Xor mask(index Mod 4)
            index += 1
        Loop

        Dim headerReader As New BinaryReader(New MemoryStream(header, False))

        ' The header fields must be read in exactly this order, and the leading string is
        ' discarded.
        headerReader.ReadString()
        Dim isEncrypted As Boolean = headerReader.ReadBoolean
        Dim isEncoded As Boolean = headerReader.ReadBoolean
        Dim signatureLength As Integer = headerReader.ReadInt32
        Dim signature() As Byte = New Byte(signatureLength - 1) {}
        headerReader.Read(signature, 0, signatureLength)
        Dim hasEmbeddedKey As Boolean = headerReader.ReadBoolean
        Dim keyLength As Integer = headerReader.ReadByte
        ' The key is only sized here; it is filled later, from the assembly public key or, when
        ' embedded, from the header.
        Dim key() As Byte = New Byte(keyLength - 1) {}

        Dim rsa As RSACryptoServiceProvider

        ' Without an embedded key, both the DES key and the RSA verification key come from the
        ' executing assembly's public key.
        If Not hasEmbeddedKey Then

            Dim executingAssembly As Assembly = Assembly.GetExecutingAssembly
            Dim executingName As AssemblyName = executingAssembly.GetName
            Dim publicKey() As Byte = executingName.GetPublicKey
            ' &HA0 is 160, the same length that ParseKeyBlob treats as a public blob.
            If publicKey Is Nothing OrElse publicKey.Length <> &HA0 Then Throw New InvalidOperationException
            Buffer.BlockCopy(publicKey, 12, key, 0, keyLength)

            ' The top bit of the sixth key byte is forced on after copying, so the DES key can
            ' differ from the copied public-key bytes.
            key(5) = key(5) Or &H80
            rsa = New RSACryptoServiceProvider
            rsa.ImportParameters(ParseKeyBlob(publicKey))

        Else

            ' With an embedded key there is no RSA object, so the signature read from the header
            ' is never checked.
            rsa = Nothing

        End If

        If isEncrypted Then

            ' The header holds key bytes only when the data is both encrypted and carries an
            ' embedded key; the IV length and IV bytes follow.
            If hasEmbeddedKey Then headerReader.Read(key, 0, keyLength)
            Dim ivLength As Integer = headerReader.ReadByte
            Dim iv() As Byte = New Byte(ivLength - 1) {}
            headerReader.Read(iv, 0, ivLength)

            des.IV = iv
            des.Key = key

        End If

        Dim output As New MemoryStream
        If isEncrypted Then

            ' Decryption reads straight from the source's current position, which sits just past
            ' the mask where the payload begins.
            Dim decryptor As New CryptoStream(reader.BaseStream, des.CreateDecryptor, CryptoStreamMode.Read)
            Try

                If isEncoded Then

                    StreamDecoder.Decode(decryptor, output)

                Else

                    CopyStream(decryptor, output)

                End If

            Finally
                ' Disposing a CryptoStream also closes the stream it wraps, here the caller's
                ' source.
                If decryptor IsNot Nothing Then decryptor.Dispose()

            End Try

        Else

            If isEncoded Then

                StreamDecoder.Decode(reader.BaseStream, output)

            Else

                CopyStream(reader.BaseStream, output)

            End If

        End If

        If rsa IsNot Nothing Then

            ' The hash covers the final decoded output rather than the stored bytes, and a
            ' mismatch throws.
            output.Position = 0
            If Not VerifySignature(rsa, output, signature) Then Throw New InvalidOperationException

        End If

        ' The stream is rewound again because hashing left it at the end.
        output.Position = 0
        Return output

    End Function

    Private Shared Function CopyBytes(ByVal data() As Byte, ByVal offset As Integer, ByVal count As Integer) As Byte()

        ' Returns Nothing instead of throwing when the requested range runs past the end of the
        ' array.
        If data Is Nothing OrElse (data.Length < (offset + count)) Then Return Nothing
        Dim result() As Byte = New Byte(count - 1) {}
        Array.Copy(data, offset, result, 0, count)
        Return result

    End Function

    Private Shared Sub CopyStream(ByVal source As Stream, ByVal destination As Stream)

        Dim bytesRead As Integer
        ' &HFFF is the upper bound, so the buffer holds 4096 bytes.
        Dim buffer() As Byte = New Byte(&HFFF) {}
        Do
            bytesRead = source.Read(buffer, 0, buffer.Length)
            If bytesRead <= 0 Then Exit Sub
            destination.Write(buffer, 0, bytesRead)
        Loop

    End Sub

    Private Shared Function ParseKeyBlob(ByVal blob() As Byte) As RSAParameters
        ' Any length other than 160 is treated as a private blob.
        Dim isPublic As Boolean = (blob.Length = 160)
        If isPublic Then
            If Not MatchesAt(blob, publicKeyMagic, 20) Then Return Nothing
        End If
        If Not isPublic Then
            If Not MatchesAt(blob, privateKeyMagic, 8) Then Return Nothing
        End If

        Dim parameters As New RSAParameters
        ' Fields start 8 bytes past the magic. For a public blob, the exponent occupies bytes
        ' 28–31 and the modulus 32–159, ending exactly at 160.
        Dim offset As Integer = If(isPublic, 20, 8)
        Dim size As Integer

        offset += 8
        size = 4
        parameters.Exponent = CopyBytes(blob, offset, size)
        ' RSAParameters expects big-endian values, so each field copied from the blob is reversed.
        Array.Reverse(parameters.Exponent)

        offset += size
        size = 128
        parameters.Modulus = CopyBytes(blob, offset, size)
        Array.Reverse(parameters.Modulus)
        If isPublic Then
            Return parameters
        End If

        ' The private layout continues with P, Q, DP, DQ and InverseQ at 64 bytes each, then D at
        ' 128 bytes.
        offset += size
        size = 64
        parameters.P = CopyBytes(blob, offset, size)
        Array.Reverse(parameters.P)
        offset += size
        size = 64
        parameters.Q = CopyBytes(blob, offset, size)
        Array.Reverse(parameters.Q)
        offset += size
        size = 64
        parameters.DP = CopyBytes(blob, offset, size)
        Array.Reverse(parameters.DP)
        offset += size
        size = 64
        parameters.DQ = CopyBytes(blob, offset, size)
        Array.Reverse(parameters.DQ)
        offset += size
        size = 64
        parameters.InverseQ = CopyBytes(blob, offset, size)
        Array.Reverse(parameters.InverseQ)
        offset += size
        size = 128
        parameters.D = CopyBytes(blob, offset, size)
        Array.Reverse(parameters.D)

        Return parameters

    End Function

    Private Shared Function MatchesAt(ByVal data() As Byte, ByVal pattern() As Byte, ByVal offset As Integer) As Boolean
        Dim index As Integer = 0
        Do While index < pattern.Length
            If data(index + offset) <> pattern(index) Then Return False
            index += 1
        Loop
        Return True

    End Function

    Private Shared Function VerifySignature(ByVal rsa As RSACryptoServiceProvider, ByVal data As Stream, ByVal signature As Byte()) As Boolean

        Dim sha As New SHA1CryptoServiceProvider
        ' Hashes from the stream's current position to its end, which is why the caller rewinds
        ' first.
        Dim hash() As Byte = sha.ComputeHash(data)
        Return rsa.VerifyHash(hash, Nothing, signature)

    End Function

End Class
