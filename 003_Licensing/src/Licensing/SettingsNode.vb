' Builds a tree of named nodes with string attributes from an XmlReader, and reads typed values
' back from it. FromXml walks the reader once and keeps a stack of open elements, so each new
' element goes under the innermost open one. The returned root is an unnamed holder whose children
' are the top-level elements. Children and Attributes stay Nothing until ChildList or
' AttributeTable first touches them, so the read-only members check for Nothing instead of
' allocating. Each GetValue overload looks up one attribute and falls back to the caller's default
' when it is missing or does not parse.
Imports System.Xml
Imports System.Collections
Imports System.Globalization

Namespace Licensing
    Friend Class SettingsNode
        Inherits Object

        Friend Name As String
        Friend Children As ArrayList
        ''' <summary>
        ''' Keyed by each attribute's local name, with the raw attribute text as the value, as
        ''' filled in by FromXml.
        ''' </summary>
        Friend Attributes As Hashtable

        Friend Sub New()
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function

        ''' <summary>
        ''' Returns False both when the list was never created and when it is empty, and it never
        ''' allocates the list.
        ''' </summary>
        Friend ReadOnly Property HasChildren() As Boolean
            Get
                If Children Is Nothing Then
                    Return False
                End If
                Return Children.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Creates the list on first use, so callers can add children without a null check.
        ''' </summary>
        Friend ReadOnly Property ChildList() As ArrayList
            Get
                If Children Is Nothing Then
                    Children = New ArrayList
                End If

                Return Children
            End Get
        End Property

        Friend ReadOnly Property FirstChild() As SettingsNode
            Get
                If Children Is Nothing Then
                    Return Nothing
                End If


                If Children.Count < 1 Then
                    Return Nothing
                Else
                    ' TryCast yields Nothing if the entry is not a SettingsNode instead of
                    ' throwing.
                    Return TryCast(Children(0), SettingsNode)
                End If
            End Get
        End Property

        Friend ReadOnly Property LastChild() As SettingsNode
            Get
                If Children Is Nothing Then
                    Return Nothing
                End If


                If Children.Count < 1 Then
                    Return Nothing
                Else
                    Return TryCast(Children.Item(Children.Count - 1), SettingsNode)
                End If
            End Get
        End Property

        Friend ReadOnly Property AttributeTable() As Hashtable
            Get
                If Attributes Is Nothing Then
                    Attributes = New Hashtable
                End If

                Return Attributes
            End Get
        End Property

        ''' <summary>
        ''' The stack starts with the root holder. Each non-empty element is attached to the top
        ''' entry and then pushed, and each end tag pops one entry. For example,
        ''' &lt;a&gt;&lt;b/&gt;&lt;c&gt;&lt;/c&gt;&lt;/a&gt; gives root -&gt; a -&gt; {b, c}. Here b
        ''' is self-closing and never pushed, while c is pushed and then popped by its end tag.
        ''' </summary>
        Friend Shared Function FromXml(ByVal xReader As XmlReader) As SettingsNode
            Dim stack As New ArrayList
            Dim stackIdx As Integer
            Dim newChild As SettingsNode

            Dim result As New SettingsNode
            stackIdx = stack.Add(result)

            While xReader.Read
                Select Case xReader.NodeType

                    Case XmlNodeType.Element
                        ' Captured before moving onto attributes, because once the reader sits on
                        ' an attribute node IsEmptyElement no longer describes the element.
                        Dim bIsEmpty As Boolean = xReader.IsEmptyElement
                        newChild = New SettingsNode
                        newChild.Name = xReader.Name

                        If xReader.HasAttributes Then
                            Dim b As Boolean = xReader.MoveToFirstAttribute
                            ' Hashtable.Add throws on a repeated key, so two attributes sharing a
                            ' local name under different prefixes make FromXml throw.
                            newChild.AttributeTable.Add(xReader.LocalName, xReader.Value)
                            While xReader.MoveToNextAttribute
                                newChild.AttributeTable.Add(xReader.LocalName, xReader.Value)
                            End While
                        End If

                        Dim elementParent As SettingsNode = TryCast(stack(stack.Count - 1), SettingsNode)
                        elementParent.ChildList.Add(newChild)

                        ' Self-closing elements produce no EndElement node, so pushing them would
                        ' leave the stack one entry too deep.
                        If bIsEmpty = False Then
                            stackIdx = stack.Add(newChild)
                        End If
                    Case XmlNodeType.EndElement
                        ' Pops the innermost open element. On well-formed input the root holder at
                        ' index 0 is never removed.
                        stack.RemoveAt(stack.Count - 1)
                End Select
            End While

            ' Index 0 is the root holder, which sits at the bottom of the stack for the whole
            ' read.
            result = TryCast(stack(0), SettingsNode)
            Return result

        End Function

        Friend Function GetChildrenNamed(ByVal childName As String) As ArrayList
            Dim result As New ArrayList
            Dim currItem As SettingsNode
            Dim resultIdx As Integer

            If Children Is Nothing Then
                Return result
            End If

            For Each currItem In Children
                ' Compares against Name as taken from xReader.Name, which includes any namespace
                ' prefix.
                If currItem.Name = childName Then
                    resultIdx = result.Add(currItem)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Returns defaultValue when there are no attributes, the key is absent, or the text does
        ''' not parse. The empty Catch swallows format and overflow errors alike. For example, "12"
        ''' gives 12, while "1.5" or "99999999999" give the default.
        ''' </summary>
        Friend Function GetValue(ByVal attributeName As String, ByVal defaultValue As Integer) As Integer
            Dim result As Integer = defaultValue
            Dim tmpStr As String
            Dim resultObj As Object

            Try
                If Attributes IsNot Nothing Then
                    resultObj = Attributes(attributeName)
                    If resultObj IsNot Nothing Then
                        tmpStr = DirectCast(resultObj, String)
                        result = Integer.Parse(tmpStr, CultureInfo.InvariantCulture.NumberFormat)
                    End If
                End If
            Catch
            End Try

            Return result
        End Function

        Friend Function GetValue(ByVal attributeName As String, ByVal defaultValue As Long) As Long
            Dim result As Long = defaultValue
            Dim tmpStr As String
            Dim resultObj As Object

            Try
                If Attributes IsNot Nothing Then
                    resultObj = Attributes(attributeName)
                    If resultObj IsNot Nothing Then
                        tmpStr = DirectCast(resultObj, String)
                        ' Same fallback rules as the Integer overload, but over the Int64 range.
                        result = Long.Parse(tmpStr, Globalization.NumberStyles.Integer, CultureInfo.InvariantCulture.NumberFormat)
                    End If
                End If
            Catch
            End Try

            Return result
        End Function

        Friend Function GetValue(ByVal attributeName As String, ByVal defaultValue As Single) As Single
            Dim result As Single = defaultValue
            Dim tmpStr As String
            Dim resultObj As Object

            Try
                If Attributes IsNot Nothing Then
                    resultObj = Attributes(attributeName)
                    If resultObj IsNot Nothing Then
                        tmpStr = DirectCast(resultObj, String)
                        ' Parsed with the invariant culture, so "1.5" reads as one and a half
                        ' whatever the machine's locale.
                        result = Single.Parse(tmpStr, CultureInfo.InvariantCulture.NumberFormat)
                    End If
                End If
            Catch
            End Try

            Return result
        End Function

        Friend Function GetValue(ByVal attributeName As String, ByVal defaultValue As Date) As Date
            Dim result As Date = defaultValue
            Dim tmpStr As String
            Dim resultObj As Object
            Dim resultInt64 As Int64

            Try
                If Attributes IsNot Nothing Then
                    resultObj = Attributes(attributeName)
                    If resultObj IsNot Nothing Then
                        tmpStr = DirectCast(resultObj, String)
                        ' The attribute holds a tick count, so "0" gives Date.MinValue. A count
                        ' outside the Date range makes New Date throw, and the Catch then turns
                        ' that into defaultValue.
                        resultInt64 = Int64.Parse(tmpStr, Globalization.NumberStyles.Integer, CultureInfo.InvariantCulture.NumberFormat)
                        result = New Date(resultInt64)
                    End If
                End If
            Catch
            End Try

            Return result
        End Function

        Friend Function GetValue(ByVal attributeName As String, ByVal defaultValue As Boolean) As Boolean
            Dim result As Boolean = defaultValue
            Dim tmpStr As String
            Dim resultObj As Object

            Try
                If Attributes IsNot Nothing Then
                    resultObj = Attributes(attributeName)
                    If resultObj IsNot Nothing Then
                        tmpStr = DirectCast(resultObj, String)
                        ' Boolean.Parse accepts only True or False in any letter case, with
                        ' surrounding white space. Anything else, such as "1", leaves
                        ' defaultValue.
                        result = Boolean.Parse(tmpStr)
                    End If
                End If
            Catch
            End Try

            Return result
        End Function

        Friend Function GetValue(ByVal attributeName As String, ByVal defaultValue As String) As String
            Dim result As String = defaultValue
            Dim resultObj As Object

            Try
                If Attributes IsNot Nothing Then
                    resultObj = Attributes(attributeName)
                    If resultObj IsNot Nothing Then
                        ' A present attribute is returned as is without any parsing, so
                        ' defaultValue applies only when the key is missing.
                        result = DirectCast(resultObj, String)
                    End If
                End If
            Catch
            End Try

            Return result
        End Function

    End Class

End Namespace
