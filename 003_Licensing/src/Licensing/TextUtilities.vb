' Text and byte helpers for the licensing code: splitting and joining strings, wildcard-to-regex
' translation, a form-style URL encoder, a Base32 codec that packs bits least-significant first,
' hex conversion and small byte-array operations. Most methods are stateless and independent. The
' only shared state is the four strings decoded when the type initializes: an allowed-character
' set, the Base32 alphabet, and a token/replacement pair. JoinEscapedPairs passes each value
' through UrlEncode, which turns the text into bytes and escapes them one byte at a time.
' SplitByDelimiters first locates matches with FindDelimiters, then cuts the string with
' BuildSplitParts.
Namespace Licensing
Friend Class TextUtilities

  Friend Const ExceptionPrefix As String = "##exception:"
  Friend Const PadChar As Char = "Z"c
  Friend Const PadString As String = "Z"
  Friend Const BacktickChar As Char = "`"c
  Friend Const TildeChar As Char = "~"c

  Friend Const BangString As String = "!"
  Friend Const TildeBangString As String = "~!"

  ''' <summary>
  ''' FilterAllowedChars keeps only the characters that appear in this set.
  ''' </summary>
  Friend Shared ReadOnly AllowedChars As String = ResourceStrings.DecodeString(37589)
  ''' <summary>
  ''' The position of a character in this string is its 5-bit value, so it needs at least 32
  ''' distinct characters. EncodeBase32 and DecodeBase32 both read it. Because it is not ReadOnly,
  ''' reassigning it changes both directions at once.
  ''' </summary>
  Friend Shared Base32Alphabet As String = ResourceStrings.DecodeString(37721)
  ''' <summary>
  ''' DecodeSpecialChars replaces this token with the replacement below, and EncodeSpecialChars
  ''' reverses that.
  ''' </summary>
  Friend Shared SpecialCharToken As String = ResourceStrings.DecodeString(37786)
  Friend Shared SpecialCharReplacement As String = ResourceStrings.DecodeString(37789)

  ''' <summary>
  ''' Puts the whole value into first when mode is 0, otherwise into second. If separator occurs,
  ''' the value is cut at its first occurrence only, so "a=b=c" with '=' gives "a" and "b=c". A null
  ''' value leaves just the defaults.
  ''' </summary>
  Friend Shared Sub SplitOnce(ByVal value As String, ByVal separator As Char, <System.Runtime.InteropServices.Out()> ByRef first As String, <System.Runtime.InteropServices.Out()> ByRef second As String, ByVal mode As Visibility)
    If mode = 0 Then
      first = value
      second = Nothing
    Else
      first = Nothing
      second = value
    End If

    If value Is Nothing Then Return

    Dim position = value.IndexOf(separator)
    If position >= 0 Then

      first = value.Substring(0, position)
      second = value.Substring(position + 1)

    End If

  End Sub

  Friend Shared Function LoadEmbeddedBitmap(resourceName As String) As System.Drawing.Bitmap

    ' Looks the resource up by its exact manifest name in the executing assembly and builds the
    ' bitmap from that stream.
    Using s = System.Reflection.[Assembly].GetExecutingAssembly().GetManifestResourceStream(resourceName)
      Return New Bitmap(s)
    End Using

  End Function

  ''' <summary>
  ''' Emits a decoded prefix, then translates each character, then a decoded suffix. '*' and '?'
  ''' become decoded fragments. A backslash makes the next character literal, and a trailing lone
  ''' backslash is dropped. Everything else goes through Regex.Escape.
  ''' </summary>
  Friend Shared Function WildcardToRegex(ByVal pattern As String) As String
    Dim builder = New System.Text.StringBuilder(pattern.Length + 8)
    builder.Append(ResourceStrings.DecodeString(37494))
    Dim index = 0
    While index < pattern.Length
      Dim ch As Char = pattern(index)
      Select Case ch
        Case "*"c
          builder.Append(ResourceStrings.DecodeString(37497))
        Case "?"c
          builder.Append(ResourceStrings.DecodeString(18373))
        Case "\"c
          If index < pattern.Length - 1 Then
            builder.Append(System.Text.RegularExpressions.Regex.Escape(pattern(index + 1).ToString()))
            ' Skips the escaped character here; together with the increment at the end of the
            ' loop, this moves past both the backslash and the character.
            index += 1
          End If
        Case Else
          builder.Append(System.Text.RegularExpressions.Regex.Escape(pattern(index).ToString()))
      End Select
      index += 1
    End While
    builder.Append(ResourceStrings.DecodeString(37502))
    Return builder.ToString()
  End Function

  Friend Shared Function IsNullOrEmpty(ByVal value As String) As Boolean
    Return value Is Nothing OrElse value.Length = 0
  End Function

  Friend Shared Function CopyBytes(ByVal source As Byte()) As Byte()
    If source Is Nothing Then Return Nothing
    Dim result(source.Length - 1) As Byte
    source.CopyTo(result, 0)
    Return result
  End Function

  Friend Shared Function IsAllZero(ByVal data As Byte()) As Boolean
    ' Null counts as all zero, and so does an empty array, because the loop never runs.
    If data Is Nothing Then Return True
    For Each b As Byte In data
      If b <> 0 Then Return False
    Next
    Return True
  End Function

  ''' <summary>
  ''' Drops trailing zero bytes, so {1,2,0,0} becomes {1,2}. Returns Nothing when every byte is zero
  ''' or the array is empty.
  ''' </summary>
  Friend Shared Function TrimTrailingZeros(ByVal source As Byte()) As Byte()
    If source Is Nothing Then Return Nothing
    Dim index As Integer = source.Length - 1
    Do While index >= 0
      If source(index) <> 0 Then Exit Do
      index -= 1
    Loop
    If index = -1 Then Return Nothing
    Dim result(index) As Byte
    index = 0
    Do While index < result.Length
      result(index) = source(index)
      index += 1
    Loop
    Return result
  End Function

  ''' <summary>
  ''' Reads up to four bytes little-endian, so {0x01,0x02} gives 0x0201 = 513. It then clears the
  ''' top bit, which keeps the CInt conversion non-negative and free of overflow.
  ''' </summary>
  Friend Shared Function BytesToResultCode(ByVal data As Byte()) As FilterMask
    Dim code As UInt32 = 0UI
    For index = 0 To 3
      If index >= data.Length Then
        Exit For
      End If
      code = code Or CUInt(data(index)) << 8 * index
    Next
    code = code And &H7FFFFFFFUI
    Return CType(CInt(code), FilterMask)
  End Function

  ''' <summary>
  ''' Starts the file through the shell with a decoded verb and a maximized window. The returned
  ''' process handle is disposed at once; nothing waits for the application.
  ''' </summary>
  Friend Shared Sub OpenWithDefaultApp(ByVal fileName As String)
    Dim psi As New System.Diagnostics.ProcessStartInfo(fileName, String.Empty)
    psi.UseShellExecute = True
    psi.Verb = ResourceStrings.DecodeString(37372)
    psi.WindowStyle = System.Diagnostics.ProcessWindowStyle.Maximized
    Using p As System.Diagnostics.Process = System.Diagnostics.Process.Start(psi)
    End Using
  End Sub

  Friend Shared Function IsNullOrEmpty(ByVal values As System.Array) As Boolean
    Return values Is Nothing OrElse values.Length = 0
  End Function

  Friend Shared Function BytesToGuidString(ByVal value As String) As String
    Return BytesToGuidString(value, False)
  End Function

  ''' <summary>
  ''' Hashes the text with CryptoHelper and builds a Guid from the hash bytes, reversed first when
  ''' asked. A null input gives an empty string, and an empty hash gives Nothing. The Guid
  ''' constructor needs exactly 16 bytes; any other length throws, and the Catch turns that into an
  ''' empty string.
  ''' </summary>
  Friend Shared Function BytesToGuidString(ByVal value As String, ByVal reverse As Boolean) As String
    Try
      If value Is Nothing Then
        Return String.Empty
      End If
      Dim hash = CryptoHelper.ComputeHashFromString(value, &H8003UI)
      If IsNullOrEmpty(hash) Then
        Return Nothing
      End If
      If reverse Then
        System.Array.Reverse(hash)
      End If
      Dim g As Guid = New Guid(hash)
      Dim s = g.ToString(ResourceStrings.DecodeString(37505))
      ' Puts a digit from hash(0) Mod 9 in front of each match of a decoded fragment; for example,
      ' hash(0) = 20 inserts "2".
      s = s.Replace(ResourceStrings.DecodeString(37508), (hash(0) Mod 9).ToString() + ResourceStrings.DecodeString(37508))
      Return s
    Catch
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Builds key/value pairs joined by decoded separators and URL-encodes only the values. Null or
  ''' empty keys are skipped along with their values. Any exception, such as values being shorter
  ''' than keys or keys being null, makes the result an empty string.
  ''' </summary>
  Friend Shared Function JoinEscapedPairs(ByVal keys As String(), ByVal values As String()) As String
    Dim result As String = String.Empty
    Dim index As Integer = 0
    Dim builder = New System.Text.StringBuilder()
    Try
      index = 0
      Do While index < keys.Length
        If IsNullOrEmpty(keys(index)) Then
          index += 1
          Continue Do
        End If
        ' Puts a separator only between emitted pairs, so skipped keys leave no leading or doubled
        ' separator.
        If builder.Length > 0 Then
          builder.Append(ResourceStrings.DecodeString(37511))
        End If
        builder.Append(keys(index))
        builder.Append(ResourceStrings.DecodeString(37514))
        builder.Append(UrlEncode(values(index)))
        index += 1
      Loop
      result = builder.ToString()
    Catch
      result = String.Empty
    End Try
    Return result
  End Function


#Region "url related encoding"


  ''' <summary>
  ''' Adds the decoded separator only when basePath does not already end with it. A separator at the
  ''' start of segment is not checked.
  ''' </summary>
  Friend Shared Function CombinePathSegments(ByVal basePath As String, ByVal segment As String) As String
    Dim result As String = basePath
    If result.EndsWith(ResourceStrings.DecodeString(37517)) Then
      result += segment
    Else
      result += ResourceStrings.DecodeString(37517) + segment
    End If
    Return result
  End Function

  Friend Shared Function FilterAllowedChars(ByVal value As String) As String
    If value Is Nothing OrElse value.Length = 0 Then
      Return value
    End If
    Dim builder = New System.Text.StringBuilder(value.Length)
    Dim ch As Char
    For Each ch In value
      If AllowedChars.IndexOf(ch) <> -1 Then builder.Append(ch)
    Next
    Return builder.ToString()
  End Function

  ''' <summary>
  ''' Removes two decoded strings, then maps each character to its alphabet index. A character
  ''' outside the alphabet throws, which the Catch turns into Nothing.
  ''' </summary>
  Friend Shared Function DecodeBase32(ByVal value As String) As Byte()
    If value Is Nothing OrElse value.Length = 0 Then
      Return Nothing
    End If
    Try
      value = value.Replace(ResourceStrings.DecodeString(26476), String.Empty)
      value = value.Replace(ResourceStrings.DecodeString(31692), String.Empty)
      Dim bits As UInt32 = 0
      Dim bitCount = 0
      ' Each character carries 5 bits, so n characters give n*5\8 whole bytes: 8 characters give 5
      ' bytes, 7 characters give 4.
      Dim output() As Byte = New Byte(value.Length * 5 \ 8 - 1) {}
      Dim position = 0
      For Each ch As Char In value
        Dim index = Base32Alphabet.IndexOf(ch)
        If index = -1 Then
          Throw New System.ArgumentException(ResourceStrings.DecodeString(37520))
        End If
        ' Bits are stacked least-significant first. Each new 5-bit value goes above the bits still
        ' pending, and whenever 8 or more are pending the low byte is emitted. For indices 31 and
        ' 7: bits 31, then 31|224 = 255 with 10 pending; byte 0xFF is emitted and 0 remains.
        bits = bits Or CUInt(index << bitCount)
        bitCount += 5
        If bitCount >= 8 Then
          bitCount -= 8
          output(position) = CByte(bits And &HFFUI)
          position += 1
          bits = bits >> 8
        End If
      Next
      ' Leftover set bits that do not fill a whole byte reject the input.
      If bits <> 0 Then
        Return Nothing
      End If
      Return output
    Catch
      Return Nothing
    End Try
  End Function

  Friend Shared Sub InvertBytes(ByVal data As Byte())
    For index As Integer = 0 To data.Length - 1
      data(index) = CByte(Not data(index))
    Next
  End Sub

#End Region

  ''' <summary>
  ''' Without delimiters, String.Split with a null separator array splits on whitespace. Otherwise
  ''' the match arrays are sized to value.Length, since each character can start at most one match.
  ''' An empty value therefore gets empty arrays and comes back unchanged as a single part.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(False)> Friend Shared Function SplitByDelimiters(ByVal value As String, ByVal delimiters As String()) As String()
    If delimiters Is Nothing OrElse delimiters.Length = 0 Then
      Return value.Split(CType(Nothing, Char()))
    End If
    Dim positions(value.Length - 1) As Integer
    Dim lengths(value.Length - 1) As Integer
    Dim foundCount As Integer = FindDelimiters(value, delimiters,
                         positions, lengths)
    If foundCount = 0 Then
      Dim [single](0) As String
      [single](0) = value
      Return [single]
    End If
    ' Int32.MaxValue places no cap on the number of parts.
    Return BuildSplitParts(value, positions, lengths,
        foundCount, Int32.MaxValue)
  End Function

  ''' <summary>
  ''' Scans left to right and, at each position, tries the delimiters in array order, taking the
  ''' first that matches; list "ab" before "a" for the longer one to win. Matches do not overlap,
  ''' because the scan resumes after the matched text. Returns how many matches were recorded in
  ''' positions and lengths.
  ''' </summary>
  Friend Shared Function FindDelimiters(ByVal value As String, ByVal delimiters As String(),
     ByRef positions As Integer(), ByRef lengths As Integer()) As Integer
    Dim foundCount As Integer = 0
    Dim maxCount As Integer = positions.Length
    Dim position = 0
    Do While position < value.Length AndAlso foundCount < maxCount
      For delimiterIndex As Integer = 0 To delimiters.Length - 1
        Dim delimiter As String = delimiters(delimiterIndex)
        If IsNullOrEmpty(delimiter) Then
          Continue For
        End If
        Dim l = delimiter.Length
        If value.Chars(position) <> delimiter.Chars(0) Then
          Continue For
        End If
        If l > value.Length - position Then
          ' long delimiter
          Continue For
        End If
        ' A one-character delimiter has already matched through the first-character test above.
        If l <> 1 Then
          If String.CompareOrdinal(value, position, delimiter, 0, l) <> 0 Then
            Continue For
          End If
        End If
        positions(foundCount) = position
        lengths(foundCount) = l
        foundCount += 1
        ' Together with the increment after the For loop, this moves position just past the
        ' matched delimiter.
        position += l - 1
        Exit For
      Next
      position += 1
    Loop
    Return foundCount
  End Function

  ''' <summary>
  ''' count is reduced by one, and lastIndex is the smaller of foundCount and count, so the array
  ''' holds lastIndex + 1 parts. When the cap is hit, the last part keeps the rest of the string,
  ''' later delimiters included. A null lengths array treats each delimiter as one character wide.
  ''' </summary>
  Friend Shared Function BuildSplitParts(ByVal value As String, ByVal positions As Integer(),
    ByVal lengths As Integer(), ByVal foundCount As Integer, ByVal count As Integer) As String()
    Dim position = 0
    Dim partCount As Integer = 0
    count -= 1
    Dim lastIndex As Integer = System.Math.Min(foundCount, count)
    Dim parts(lastIndex) As String
    Dim delimiterIndex As Integer = 0
    ' Takes the text before each delimiter. For "a,,b" with matches at 1 and 2, this yields "a"
    ' and then "".
    Do While delimiterIndex < lastIndex AndAlso position < value.Length
      parts(partCount) = value.Substring(position, positions(delimiterIndex) - position)
      position = positions(delimiterIndex) + (If(lengths Is Nothing, 1, lengths(delimiterIndex)))
      partCount += 1
      delimiterIndex += 1
    Loop
    ' Whatever follows the last delimiter used becomes the final part; for "a,,b" that is "b".
    If position < value.Length AndAlso lastIndex >= 0 Then
      parts(partCount) = value.Substring(position)
      Return parts
    End If
    ' When the value ends with a delimiter, this fills in the final empty part, so "a," gives
    ' {"a",""}.
    If partCount = lastIndex Then
      parts(partCount) = String.Empty
    End If
    Return parts
  End Function

  ''' <summary>
  ''' Produces one character per 5 bits, least-significant first, matching DecodeBase32. n bytes
  ''' give ceil(8n/5) characters, and an empty or null input gives an empty string.
  ''' </summary>
  Friend Shared Function EncodeBase32(ByVal data As Byte()) As String
    If data Is Nothing OrElse data.Length = 0 Then
      Return String.Empty
    End If
    Dim result = String.Empty
    Dim lowBits = 0UI
    Dim highBits = 0UI
    Dim digit = 0UI
    Dim shift = 0
    Dim index = 0
    Do While index < data.Length
      lowBits = data(index)
      lowBits = lowBits >> shift
      lowBits = lowBits And &H1FUI
      highBits = 0UI
      ' When shift is above 3, fewer than 5 bits remain in the current byte, so the low (shift-3)
      ' bits of the next byte fill the group from bit 8-shift upward. Past the last byte, zeros
      ' are used. For {0xFF}: 31 at shift 0, then 0xFF>>5 = 7 at shift 5.
      If shift - 3 > 0 Then
        highBits = CUInt(If(index <> data.Length - 1, data(index + 1), 0))
        highBits = highBits And ((1UI << shift - 3) - 1UI)
        highBits = highBits << (8 - shift)
      End If
      digit = lowBits + highBits
      result = String.Concat(result, Base32Alphabet(CInt(digit)))
      shift += 5
      ' Once 8 or more bits of the current byte are used, the leftover shift carries into the next
      ' byte.
      If shift >= 8 Then
        index += 1
        shift -= 8
      End If
    Loop
    Return result
  End Function

  Friend Shared Function UrlEncode(ByVal value As String) As String
    If value Is Nothing Then Return Nothing
    Return UrlEncode(value, System.Text.Encoding.UTF8)
  End Function

  ''' <summary>
  ''' Encodes the text with the given encoding, escapes the bytes, and reads them back as ASCII, so
  ''' "a b&amp;" becomes "a+b%26" and UTF-8 "é" becomes "%c3%a9".
  ''' </summary>
  Friend Shared Function UrlEncode(ByVal value As String, ByVal encoding As System.Text.Encoding) As String
    If value Is Nothing Then Return Nothing
    Dim bytes = GetUrlEncodedBytes(value, encoding)
    Return System.Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length)
  End Function

  Friend Shared Function GetUrlEncodedBytes(ByVal value As String, ByVal encoding As System.Text.Encoding) As Byte()
    If value Is Nothing Then Return Nothing
    Dim bytes = encoding.GetBytes(value)
    Return EncodeUrlBytes(bytes, 0, bytes.Length, False)
  End Function

  ''' <summary>
  ''' The first pass counts spaces and bytes that need escaping. When there are none and no copy is
  ''' required, the input array itself is returned.
  ''' </summary>
  Private Shared Function EncodeUrlBytes(ByVal bytes As Byte(), ByVal offset As Integer, ByVal count As Integer, ByVal alwaysCreateNew As Boolean) As Byte()
    Dim spaceCount As Integer = 0
    Dim unsafeCount As Integer = 0
    For index As Integer = 0 To count - 1
      Dim current As Char = ChrW(bytes(offset + index))
      If current = " "c Then
        spaceCount += 1
      ElseIf Not IsUnreservedChar(current) Then
        unsafeCount += 1
      End If
    Next
    If Not alwaysCreateNew AndAlso spaceCount = 0 AndAlso unsafeCount = 0 Then
      Return bytes
    End If
    ' A space stays one byte ('+'), and every other escaped byte grows from one to three, hence
    ' two extra bytes per unsafe byte.
    Dim encoded(count + unsafeCount * 2 - 1) As Byte
    Dim position As Integer = 0
    Dim b As Byte
    Dim ch As Char
    For index As Integer = 0 To count - 1
      b = bytes(offset + index)
      ' Bytes at 0x80 and above map to characters outside the unreserved set, so they are always
      ' percent-escaped.
      ch = ChrW(b)
      If IsUnreservedChar(ch) Then
        encoded(position) = b
        position += 1
      ElseIf ch = " "c Then
        encoded(position) = CByte(AscW("+"c))
        position += 1
      Else
        encoded(position) = CByte(AscW("%"c))
        position += 1
        encoded(position) = CByte(AscW(ToHexDigit((b >> 4) And &HF)))
        position += 1
        encoded(position) = CByte(AscW(ToHexDigit(b And &HF)))
        position += 1
      End If
    Next
    Return encoded
  End Function

  ''' <summary>
  ''' Expects 0 to 15 and returns lowercase letters, so 12 gives 'c'.
  ''' </summary>
  Friend Shared Function ToHexDigit(ByVal digit As Integer) As Char
    If digit <= 9 Then Return Chr(digit + Asc("0"c))
    Return Chr(digit - 10 + Asc("a"c))
  End Function

  ''' <summary>
  ''' Letters, digits and the eight listed punctuation characters pass through UrlEncode unescaped;
  ''' the space is handled separately.
  ''' </summary>
  Friend Shared Function IsUnreservedChar(ByVal ch As Char) As Boolean
    If (ch >= "a"c AndAlso ch <= "z"c) OrElse (ch >= "A"c AndAlso ch <= "Z"c) OrElse (ch >= "0"c AndAlso ch <= "9"c) Then Return True
    Dim c4 As Char = ch
    Select Case c4
      Case "!"c, "'"c, "("c, ")"c, "*"c, "-"c, "."c, "_"c
        Return True
    End Select
    Return False
  End Function

#Region "cryptography related encoding "

  ''' <summary>
  ''' Formats each byte with a decoded format string and concatenates the results. Null gives an
  ''' empty string.
  ''' </summary>
  Friend Shared Function BytesToHexString(ByVal bytes As Byte()) As String
    If bytes IsNot Nothing Then
      Dim builder = New System.Text.StringBuilder()
      For index As Integer = 0 To bytes.Length - 1
        builder.Append(bytes(index).ToString(ResourceStrings.DecodeString(13166)))
      Next
      Return builder.ToString()
    End If
    Return String.Empty
  End Function

  ''' <summary>
  ''' Reads two characters per byte, so an odd trailing character is ignored: "0a1" gives {0x0A}.
  ''' Non-hex text raises a FormatException from Byte.Parse.
  ''' </summary>
  Friend Shared Function HexStringToBytes(ByVal hex As String) As Byte()
    Dim result(hex.Length \ 2 - 1) As Byte
    For index As Integer = 0 To result.Length - 1
      result(index) = System.Byte.Parse(hex.Substring(index * 2, 2), System.Globalization.NumberStyles.HexNumber)
    Next
    Return result
  End Function

  ''' <summary>
  ''' Compares length bytes starting at the two offsets. A null array or a range that runs past
  ''' either array lands in the Catch and yields False; a length of zero or less yields True.
  ''' </summary>
  Friend Shared Function BytesEqualAt(ByVal first As Byte(), ByVal firstOffset As Integer, ByVal second As Byte(), ByVal secondOffset As Integer, ByVal length As Integer) As Boolean
    Dim index As Integer
    Try
      index = 0
      Do While index < length
        If first(firstOffset + index) <> second(secondOffset + index) Then
          Return False
        End If
        index += 1
      Loop
      Return True
    Catch
      Return False
    End Try
  End Function

  ''' <summary>
  ''' The first pass sums the lengths. The second reuses total as the write offset, copying the
  ''' parts in order.
  ''' </summary>
  Friend Shared Function ConcatenateArrays(ByVal arrays As Byte()()) As Byte()
    Dim total = 0
    For Each part As Byte() In arrays
      total += part.Length
    Next
    Dim result As Byte() = New Byte(total - 1) {}
    total = 0
    For Each part As Byte() In arrays
      part.CopyTo(result, total)
      total += part.Length
    Next
    Return result
  End Function

  ''' <summary>
  ''' Keeps the bytes at even indices and drops an odd final byte, so {1,0,2,0,3} gives {1,2}.
  ''' </summary>
  Friend Shared Function TakeEverySecondByte(ByVal data As Byte()) As Byte()
    Dim result As Byte() = New Byte(data.Length \ 2 - 1) {}
    For index As Integer = 0 To result.Length - 1
      result(index) = data(index * 2)
    Next
    Return result
  End Function

  ''' <summary>
  ''' Puts separator after every chunkSize characters, then removes the trailing separator. With
  ''' pad, the last chunk is filled with 'Z', so "ABCDEFG", "-", 3 gives "ABC-DEF-GZZ".
  ''' </summary>
  Friend Shared Function SplitIntoChunks(ByVal value As String, ByVal separator As String, ByVal chunkSize As Integer, ByVal pad As Boolean) As String
    Dim position = 0
    Dim result As String = String.Empty
    While position < value.Length
      result += value.Substring(position, System.Math.Min(chunkSize, value.Length - position)) + separator
      position += chunkSize
    End While
    If result.EndsWith(separator) Then
      result = result.Substring(0, result.Length - separator.Length)
    End If
    If pad Then
      If value.Length Mod chunkSize > 0 Then
        Dim padding As String = New String("Z"c, chunkSize - value.Length Mod chunkSize)
        result += padding
      End If
    End If
    Return result
  End Function

  ''' <summary>
  ''' offset must lie between 0 and source.Length. Ten bytes split at 4 give a 4-byte head and a
  ''' 6-byte tail.
  ''' </summary>
  Friend Shared Sub SplitBytesAt(ByVal source As Byte(), <System.Runtime.InteropServices.Out()> ByRef head As Byte(), <System.Runtime.InteropServices.Out()> ByRef tail As Byte(), ByVal offset As Integer)
    head = New Byte(offset - 1) {}
    Array.Copy(source, 0, head, 0, offset)
    tail = New Byte(source.Length - offset - 1) {}
    Array.Copy(source, offset, tail, 0, tail.Length)
  End Sub

  ''' <summary>
  ''' Returns the original instance when the token is absent.
  ''' </summary>
  Friend Shared Function DecodeSpecialChars(ByVal value As String) As String
    If value.IndexOf(SpecialCharToken) <> -1 Then
      Return value.Replace(SpecialCharToken, SpecialCharReplacement)
    End If
    Return value
  End Function

  Friend Shared Function EncodeSpecialChars(ByVal value As String) As String
    Return value.Replace(SpecialCharReplacement, SpecialCharToken)
  End Function

  ''' <summary>
  ''' Applies bitwise NOT to each byte in place, as InvertBytes does; applying it twice restores the
  ''' data.
  ''' </summary>
  Friend Shared Sub ComplementBytesInPlace(ByVal data As Byte())
    For index As Integer = 0 To data.Length - 1
      data(index) = CByte(Not data(index))
    Next
  End Sub

#End Region

End Class

End Namespace
