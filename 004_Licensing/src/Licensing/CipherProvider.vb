Namespace Licensing
    ''' <summary>
    ''' The public-key step of the licence signature (CryptoHelper.VerifyToken, MixKey) and of the
    ''' Strong request texts: block^exponent mod modulus. A key is laid out as CryptoHelper reads
    ''' it: byte 0 a format byte, bytes 1-2 half its bit length (GetTokenLength), then the modulus
    ''' (bits / 8 bytes) and the exponent, both little-endian. The key itself is one of the hidden
    ''' strings, so no key is held here.
    ''' </summary>
    Friend NotInheritable Class CipherProvider

        Friend Shared Function Encrypt(ByVal data As Byte(), ByVal key As Byte()) As Byte()
            Return Transform(data, key)
        End Function

        Friend Shared Function Decrypt(ByVal data As Byte(), ByVal key As Byte()) As Byte()
            Return Transform(data, key)
        End Function

        Private Shared Function Transform(ByVal data As Byte(), ByVal key As Byte()) As Byte()
            Dim size As Integer = CryptoHelper.GetTokenLength(key) \ 8
            If size <= 0 OrElse key.Length <= 3 + size Then Throw New CryptographicException()
            Dim modulus As New BigInteger(Unsigned(key, 3, size))
            Dim exponent As New BigInteger(Unsigned(key, 3 + size, key.Length - 3 - size))
            If modulus.IsZero Then Throw New CryptographicException()
            Dim value As BigInteger = BigInteger.ModPow(New BigInteger(Unsigned(data, 0, data.Length)), exponent, modulus)
            Dim raw As Byte() = value.ToByteArray()
            Dim result As Byte() = New Byte(size - 1) {}
            Array.Copy(raw, result, Math.Min(size, raw.Length))
            Return result
        End Function

        ''' <summary>The bytes with a zero byte added, so BigInteger reads them as a positive number.</summary>
        Private Shared Function Unsigned(ByVal source As Byte(), ByVal offset As Integer, ByVal count As Integer) As Byte()
            Dim result As Byte() = New Byte(count) {}
            Array.Copy(source, offset, result, 0, count)
            Return result
        End Function
    End Class

    ''' <summary>
    ''' The 16-byte hash of CryptoHelper.HashBlocks (algorithm number 32771): MD5, fed block by
    ''' block.
    ''' </summary>
    Friend NotInheritable Class BlockHasher
        Private ReadOnly _md5 As MD5 = MD5.Create()

        Friend Sub Update(ByVal data As Byte(), ByVal offset As Integer, ByVal count As Integer)
            _md5.TransformBlock(data, offset, count, Nothing, 0)
        End Sub

        Friend Sub DoFinal(ByVal output As Byte(), ByVal offset As Integer)
            _md5.TransformFinalBlock(New Byte() {}, 0, 0)
            Buffer.BlockCopy(_md5.Hash, 0, output, offset, 16)
        End Sub
    End Class

    ''' <summary>A run of bytes (CryptoHelper.UnpackBytes): FromBytes keeps a copy, ToArray gives one back.</summary>
    Friend NotInheritable Class ByteSequence
        Private _bytes As Byte()

        Friend Shared Function FromBytes(ByVal data As Byte()) As ByteSequence
            Dim result As New ByteSequence()
            result._bytes = ArrayHelper.Copy(data)
            Return result
        End Function

        Friend Function ToArray() As Byte()
            Return ArrayHelper.Copy(_bytes)
        End Function
    End Class
End Namespace
