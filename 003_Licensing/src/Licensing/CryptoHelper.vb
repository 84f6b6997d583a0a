Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Licensing
''' <summary>
''' Hashes byte data and checks or builds the keyed tags that travel with activation codes.
''' DecryptAndVerify decodes a record's product code, using base32 for 64-bit keys and base64
''' otherwise, and splits off the trailing keySize\8 bytes as the tag. It passes data and tag to
''' VerifyMac, which decrypts the tag with CipherProvider and compares it with a hash of the data.
''' DeriveKey builds that same hash and encrypts it, while ConcatToBase64 and HashAndFormat join
''' data and tag into text. Each key-dependent path reads the key size from the key header through
''' ReadKeySize.
''' </summary>
Friend Class CryptoHelper

    ''' <summary>
    ''' Algorithm ids for the hash helpers; only CALG_SHA1 selects the SHA1 branch, and any other
    ''' id, CALG_MD5 included, goes to CustomHasher.
    ''' </summary>
    Private Const CALG_MD5 As UInteger = 32771UI
    Private Const CALG_SHA1 As UInteger = 32772UI

    ''' <summary>
    ''' Returns Nothing instead of a hash when TextUtilities.IsNullOrEmpty accepts the text;
    ''' otherwise it hashes the UTF-8 bytes of the text.
    ''' </summary>
    Friend Shared Function ComputeHashFromString(text As String, algorithmId As System.UInt32) As Byte()
        If TextUtilities.IsNullOrEmpty(text) Then
            Return Nothing
        End If
        Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(text)
        Return ComputeHashFromBytes(data, algorithmId)
    End Function

    Friend Shared Function ComputeHashFromBytes(data() As Byte, ByVal algorithmId As System.UInt32) As Byte()
        ' Wraps the single array as a one-block list so that one code path handles both cases.
        Dim blocks()() As Byte = New Byte()() {data}
        Return ComputeHashFromBlocks(blocks, algorithmId)
    End Function

    ''' <summary>
    ''' Feeds the blocks in order, so the result equals the hash of their concatenation; blocks must
    ''' hold at least one array because the SHA1 branch reads blocks(0).
    ''' </summary>
    Friend Shared Function ComputeHashFromBlocks(blocks()() As Byte, ByVal algorithmId As System.UInt32) As Byte()
        Dim hash() As Byte = Nothing
        If algorithmId = CALG_SHA1 Then
            ' NOT_CRYPTO
            Dim sha As System.Security.Cryptography.HashAlgorithm = System.Security.Cryptography.SHA1.Create()
            For Each block As Byte() In blocks
                Dim processed As Integer = sha.TransformBlock(block, 0, block.Length, block, 0)
            Next
            ' The zero-length final transform only closes the hash, with blocks(0) serving as a
            ' non-null buffer; sha.Hash is valid only after this call.
            Dim finalBlock() As Byte = sha.TransformFinalBlock(blocks(0), 0, 0)
            hash = sha.Hash
        Else
            Dim hasher As New CustomHasher()
            ' CustomHasher writes its result into this 16-byte buffer, starting at offset 0.
            hash = New Byte(15) {}
            For Each block As Byte() In blocks
                hasher.BlockUpdate(block, 0, block.Length)
            Next
            Dim written As Integer = hasher.DoFinal(hash, 0)
        End If
        Return hash
    End Function

    Friend Shared Function DecryptAndVerify(ByVal record As ActivationRecord, key() As Byte) As Boolean
        Dim keySize As Integer = ReadKeySize(key)
        Dim decoded() As Byte = Nothing
        Try
            ' A 64-bit key means the code is base32; any other size means base64.
            If keySize = 64 Then
                decoded = TextUtilities.DecodeBase32(record.ProductCode2)
                If decoded Is Nothing Then
                    Throw New System.ArgumentException(ResourceStrings.DecodeString(38234))
                End If
            Else
                ' When the code ends with one of two resource suffixes, the character just before
                ' them must have an AllowedChars index divisible by 16 or 4. Otherwise a
                ' FormatException is raised and wrapped below like any other decoding error.
                If record.ProductCode2.EndsWith(ResourceStrings.DecodeString(38275)) Then
                    Dim lastChar As Char = record.ProductCode2.Chars(record.ProductCode2.Length - 3)
                    Dim charIndex As Integer = TextUtilities.AllowedChars.IndexOf(lastChar)
                    If charIndex Mod 16 <> 0 Then
                        Throw New System.FormatException()
                    End If
                ElseIf record.ProductCode2.EndsWith(ResourceStrings.DecodeString(37514)) Then
                    Dim lastChar As Char = record.ProductCode2.Chars(record.ProductCode2.Length - 2)
                    Dim charIndex As Integer = TextUtilities.AllowedChars.IndexOf(lastChar)
                    If charIndex Mod 4 <> 0 Then
                        Throw New System.FormatException()
                    End If
                End If
                decoded = System.Convert.FromBase64String(record.ProductCode2)
            End If
        Catch formatErr As System.FormatException
            Throw New System.Exception(ResourceStrings.DecodeString(38280), formatErr)
        End Try
        ' \ binds tighter than -, so the tag is the last keySize\8 bytes: with a 64-bit key and 20
        ' decoded bytes, data gets 12 bytes and the tag gets 8.
        Dim dataLength As Integer = decoded.Length - keySize \ 8
        Dim data() As Byte = New Byte(dataLength - 1) {}
        System.Buffer.BlockCopy(decoded, 0, data, 0, dataLength)
        Dim mac() As Byte = New Byte(decoded.Length - dataLength - 1) {}
        System.Buffer.BlockCopy(decoded, dataLength, mac, 0, mac.Length)
        Dim isValid As Boolean = VerifyMac(data, mac, key)
        ' A failed check throws instead of returning False, so this function never returns False;
        ' record.SetData runs only after a successful check.
        If isValid Then
            record.SetData(data)
        Else
            Throw New System.Exception(ResourceStrings.DecodeString(38494))
        End If
        Return isValid
    End Function

    Friend Shared Function VerifyMac(data() As Byte, mac() As Byte, key() As Byte) As Boolean
        Dim decrypted() As Byte = CipherProvider.Decrypt(mac, key)
        Dim expected() As Byte = Nothing
        ' Keys up to 128 bits compare against the 7-byte short hash, and larger keys against the
        ' full 16-byte hash.
        If (ReadKeySize(key) <= 128) Then
            expected = ComputeShortHash(data)
        Else
            expected = ComputeHashFromBytes(data, CALG_MD5)
        End If
        ' Leading zero bytes are replaced by their index plus one, up to the first non-zero byte,
        ' so 00 00 5A becomes 01 02 5A; DeriveKey applies the same rule.
        For i As Integer = 0 To expected.Length - 1
            If expected(i) <> &H0 Then
                Exit For
            Else
                expected(i) = CByte(i + 1)
            End If
        Next
        ' Only the first expected.Length bytes of the decrypted tag are compared.
        Return TextUtilities.BytesEqualAt(decrypted, 0, expected, 0, expected.Length)
    End Function

    ''' <summary>
    ''' GetNonZeroBytes is used, so no byte of the result is 0.
    ''' </summary>
    Friend Shared Function GenerateRandomBytes(ByVal count As Integer) As Byte()
        Dim buffer() As Byte = New Byte(count - 1) {}
        Dim rng As RNGCryptoServiceProvider = New RNGCryptoServiceProvider()
        rng.GetNonZeroBytes(buffer)
        Return buffer
    End Function

    ' Amount of bits in the key.
    Friend Shared Function ReadKeySize(key() As Byte) As Integer
        ' Reads the 16-bit value at key offsets 1 and 2, in BitConverter byte order, and doubles
        ' it; on little-endian platforms the bytes 20 00 give 32, so 64 bits.
        Return System.BitConverter.ToInt16(key, 1) * 2
    End Function

    ''' <summary>
    ''' Writes data followed by the tag as base64, the layout that the base64 branch of
    ''' DecryptAndVerify splits apart.
    ''' </summary>
    Friend Shared Function ConcatToBase64(data() As Byte, mac() As Byte) As String
        Dim combined() As Byte = New Byte(data.Length + mac.Length - 1) {}
        data.CopyTo(combined, 0)
        mac.CopyTo(combined, data.Length)
        Return System.Convert.ToBase64String(combined)
    End Function

    ''' <summary>
    ''' Uses the same data-then-tag layout but encodes it as base32, then cuts it into chunkSize
    ''' pieces joined by a resource separator; chunkOption is passed through to SplitIntoChunks.
    ''' </summary>
    Friend Shared Function HashAndFormat(data() As Byte, mac() As Byte, chunkSize As Integer, chunkOption As Boolean) As String
        Dim combined() As Byte = New Byte(data.Length + mac.Length - 1) {}
        data.CopyTo(combined, 0)
        mac.CopyTo(combined, data.Length)
        Dim result As String = TextUtilities.EncodeBase32(combined)
        result = TextUtilities.SplitIntoChunks(result, ResourceStrings.DecodeString(26476), chunkSize, chunkOption)
        Return result
    End Function

    ''' <summary>
    ''' Keeps every second byte of the 16-byte hash: i = 0, 2, and so on up to 12, which gives 7
    ''' bytes and fills shortHash exactly.
    ''' </summary>
    Private Shared Function ComputeShortHash(data() As Byte) As Byte()
        Dim fullHash() As Byte = ComputeHashFromBytes(data, CALG_MD5)
        Dim shortHash() As Byte = New Byte(6) {}
        Dim index As Integer = 0
        For i As Integer = 0 To fullHash.Length - 3 Step 2
            shortHash(index) = fullHash(i)
            index += 1
        Next
        Return shortHash
    End Function

    ''' <summary>
    ''' Mirrors VerifyMac, with the same hash choice and the same zero-byte rule, then encrypts the
    ''' hash with the key so the result can serve as the tag.
    ''' </summary>
    Friend Shared Function DeriveKey(ByVal key() As Byte, data() As Byte) As Byte()
        Dim hash() As Byte = Nothing
        If (ReadKeySize(key) <= 128) Then
            hash = ComputeShortHash(data)
        Else
            hash = ComputeHashFromBytes(data, CALG_MD5)
        End If
        For i As Integer = 0 To hash.Length - 1
            If hash(i) <> &H0 Then
                Exit For
            Else
                hash(i) = CByte(i + 1)
            End If
        Next
        Return CipherProvider.Encrypt(hash, key)
    End Function

    Friend Shared Function ComputeDigest(ByVal key As Byte()) As Byte()
        Dim digest As DigestValue = DigestValue.FromBytes(key)
        Return digest.GetBytes()
    End Function

End Class

End Namespace
