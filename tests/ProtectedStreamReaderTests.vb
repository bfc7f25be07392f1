''' <summary>
''' Builds protected streams in memory and reads them back through the Friend ProtectedStreamReader
''' by reflection. Protect writes the header fields with a BinaryWriter, XORs the header with a
''' 4-byte mask, and appends the body, DES-encrypted when asked. The cases are a plain stream, a DES
''' stream carrying its own key, and one keyed from the assembly's public key with an RSA-signed
''' body, where one flipped signature bit must make the read throw.
''' </summary>
Public Class ProtectedStreamReaderTests

    Private Shared ReadOnly Body As Byte() = System.Text.Encoding.UTF8.GetBytes("<p>export template</p>")
    Private Shared ReadOnly IV As Byte() = {1, 2, 3, 4, 5, 6, 7, 8}

    ' Writes a protected stream: UInt16 header length, the header XOR a 4-byte mask, the mask, the body.
    Private Shared Function Protect(ByVal encrypted As Boolean, ByVal embeddedKey As Boolean, ByVal key As Byte(), ByVal signature As Byte()) As Stream
        Dim header As New MemoryStream()
        Dim w As New BinaryWriter(header)
        w.Write("template")
        w.Write(encrypted)
        w.Write(False)
        w.Write(signature.Length)
        w.Write(signature)
        w.Write(embeddedKey)
        w.Write(CByte(key.Length))
        Dim data As Byte() = Body
        If encrypted Then
            If embeddedKey Then w.Write(key)
            w.Write(CByte(IV.Length))
            w.Write(IV)
            ' DES pads with PKCS7 to whole 8-byte blocks, so the 22-byte body becomes 24 bytes.
            Using des As New DESCryptoServiceProvider()
                data = des.CreateEncryptor(key, IV).TransformFinalBlock(Body, 0, Body.Length)
            End Using
        End If

        Dim mask As Byte() = {&H5A, &HC3, &H11, &H7E}
        Dim h As Byte() = header.ToArray()
        For i As Integer = 0 To h.Length - 1
            ' Byte i is XORed with mask(i Mod 4), so the pattern repeats every four bytes.
            h(i) = h(i) Xor mask(i Mod 4)
        Next
        Dim result As New MemoryStream()
        Dim r As New BinaryWriter(result)
        ' The UInt16 prefix limits the masked header to 65535 bytes.
        r.Write(CUShort(h.Length))
        r.Write(h)
        r.Write(mask)
        r.Write(data)
        result.Position = 0
        Return result
    End Function

    ' ProtectedStreamReader is Friend, and a signed assembly's InternalsVisibleTo needs the full key.
    Private Shared Function Read(ByVal source As Stream) As Byte()
        Dim reader As Type = GetType(clsMsPlugin).Assembly.GetType("msplugin.ProtectedStreamReader")
        Try
            Return DirectCast(reader.GetMethod("ReadProtectedStream").Invoke(Nothing, {source}), MemoryStream).ToArray()
        Catch ex As TargetInvocationException
            ' The exception is unwrapped so Assert.Throws sees the reader's own exception type.
            Throw ex.InnerException
        End Try
    End Function

    <Fact>
    Public Sub PlainStreamComesBackAsWritten()
        Assert.Equal(Body, Read(Protect(False, True, New Byte() {}, New Byte() {})))
    End Sub

    <Fact>
    Public Sub DesStreamWithEmbeddedKeyReadsBackPlainBytes()
        Assert.Equal(Body, Read(Protect(True, True, New Byte() {9, 8, 7, 6, 5, 4, 3, 2}, New Byte() {})))
    End Sub

    <Fact>
    Public Sub StreamKeyedAndSignedByTheAssemblyKeyIsVerified()
        Dim publicKey As Byte() = GetType(clsMsPlugin).Assembly.GetName().GetPublicKey()
        Dim key(7) As Byte
        ' The key is eight bytes from offset 12 of the public key, with bit 7 of byte 5 set. The
        ' stream does not embed it, so the read succeeds only if the reader arrives at the same
        ' key.
        Buffer.BlockCopy(publicKey, 12, key, 0, 8)
        key(5) = key(5) Or CByte(&H80)
        Dim signature As Byte()
        Using rsa As New RSACryptoServiceProvider()
            rsa.ImportCspBlob(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "msplugin.snk")))
            signature = rsa.SignData(Body, New SHA1CryptoServiceProvider())
        End Using
        Assert.Equal(Body, Read(Protect(True, False, key, signature)))

        signature(0) = signature(0) Xor CByte(1)
        Assert.Throws(Of InvalidOperationException)(Function() Read(Protect(True, False, key, signature)))
    End Sub

End Class
