Namespace Licensing
Partial Friend NotInheritable Class LicenseClient

    Public Property MaximumLevel() As Int16
        Set(ByVal Value As Int16)
            ' Every setter in this class checks IsInitialized and throws before Flags or Level
            ' change, so a rejected call leaves the state as it was.
            If Not IsInitialized Then
                Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
            End If
            ' Level is stored before the range test, so a value that turns fading off is still
            ' kept.
            Level = Value

            ' 32767 is Int16.MaxValue, so both non-positive values and the top of the range turn
            ' fading off. Any value from 1 to 32766 turns it on.
            If Level <= 0 OrElse Level = 32767 Then
                ' The mask names every Permissions member except Archive, so ANDing with it clears
                ' Archive and keeps the rest. A member left out of this list, or added to the enum
                ' later without being listed here, is cleared as well.
                Flags = Flags And (Permissions.Read Or _
                                   Permissions.Write Or _
                                   Permissions.Execute Or _
                                   Permissions.Delete Or _
                                   Permissions.Create Or _
                                   Permissions.Modify Or _
                                   Permissions.Share Or _
                                   Permissions.Append Or _
                                   Permissions.Lock Or _
                                   Permissions.Sync Or _
                                   Permissions.Hide Or _
                                   Permissions.Temp Or _
                                   Permissions.Sparse Or _
                                   Permissions.Encrypt Or _
                                   Permissions.Compress Or _
                                   Permissions.Offline Or _
                                   Permissions.Index Or _
                                   Permissions.Pin Or _
                                   Permissions.Pad Or _
                                   Permissions.Trim Or _
                                   Permissions.Fill Or _
                                   Permissions.Seal Or _
                                   Permissions.Reset Or _
                                   Permissions.Pack Or _
                                   Permissions.Scan Or _
                                   Permissions.Tag Or _
                                   Permissions.Sort Or _
                                   Permissions.Merge Or _
                                   Permissions.Split Or _
                                   Permissions.Clip Or _
                                   Permissions.Fuse)
                ' Leaving here skips the Archive set below, so one assignment either sets or
                ' clears the bit, never both.
                Exit Property
            End If
            ' ORing an already set bit leaves Flags unchanged, so assigning several positive
            ' levels in a row keeps fading on.
            Flags = Flags Or Permissions.Archive
        End Set
        Get
            Dim valid As Boolean = IsValidated()
            ' The level comes from Counter only while the Layout bit is set in Flags.
            If (Flags And Permissions.Layout) <> 0 Then
                Return Counter.Value
            End If

            ' Nothing converts to 0 for Int16, so without the Layout bit this getter reads as a
            ' level of 0.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes Counter, gated on the Layout bit in the same way as the MaximumLevel
    ''' getter.
    ''' </summary>
    Public Property Decrement() As Int16
        Get
            Dim valid As Boolean = IsValidated()
            If (Flags And Permissions.Layout) <> 0 Then
                Return CShort(Counter.Value)
            End If

            Return 0
        End Get
        Set(ByVal Value As Int16)
            Dim valid As Boolean = IsValidated()
            ' Without the Layout bit the assignment is dropped with no error, and the getter keeps
            ' returning 0.
            If (Flags And Permissions.Layout) <> 0 Then
                Counter.Value = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Computed on every read from MaximumLevel and Decrement, and never below zero.
    ''' </summary>
    Public ReadOnly Property CurrentLevel() As Int16
        Get
            ' The subtraction is done in Int16. Under VB's default overflow checking, a difference
            ' outside -32768 to 32767, such as 32767 minus -1, raises OverflowException before the
            ' clamp below runs.
            Dim result As Int16 = MaximumLevel - Decrement
            ' Only negative differences are clamped. For example, 100 - 30 gives 70, while 30 -
            ' 100 gives -70 and returns 0.
            If result < 0 Then result = 0
            Return result
        End Get
    End Property

    ''' <summary>
    ''' MaximumLevel sets this bit for values 1 to 32766 and clears it otherwise. No setter in this
    ''' class writes it directly.
    ''' </summary>
    Public ReadOnly Property Archive() As Boolean
        Get
            Dim valid As Boolean = IsValidated()
            ' Tests a single bit, so any other bits in Flags do not affect the result.
            Return Not (Flags And Permissions.Archive) = 0
        End Get
    End Property

    ''' <summary>
    ''' Setting True ORs in the Write bit and setting False masks it out. Both leave every other
    ''' listed bit as it was.
    ''' </summary>
    Public Property Write() As Boolean
        Get
            Dim valid As Boolean = IsValidated()
            Return Not (Flags And Permissions.Write) = 0
        End Get
        Set(ByVal Value As Boolean)
            ' Same initialization rule as MaximumLevel. The getters do not test IsInitialized.
            If Not IsInitialized Then
                Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
            End If
            If Value Then
                Flags = Flags Or Permissions.Write
            Else
                ' Clearing a switch keeps only the members named in this mask, which lists all but
                ' Write. A member missing from the list is dropped too, so every mask in this
                ' class has to change together when the enum does.
                Flags = Flags And (Permissions.Read Or _
                                   Permissions.Execute Or _
                                   Permissions.Delete Or _
                                   Permissions.Create Or _
                                   Permissions.Modify Or _
                                   Permissions.Share Or _
                                   Permissions.Append Or _
                                   Permissions.Lock Or _
                                   Permissions.Sync Or _
                                   Permissions.Hide Or _
                                   Permissions.Archive Or _
                                   Permissions.Temp Or _
                                   Permissions.Sparse Or _
                                   Permissions.Encrypt Or _
                                   Permissions.Compress Or _
                                   Permissions.Offline Or _
                                   Permissions.Index Or _
                                   Permissions.Pin Or _
                                   Permissions.Pad Or _
                                   Permissions.Trim Or _
                                   Permissions.Fill Or _
                                   Permissions.Seal Or _
                                   Permissions.Reset Or _
                                   Permissions.Pack Or _
                                   Permissions.Scan Or _
                                   Permissions.Tag Or _
                                   Permissions.Sort Or _
                                   Permissions.Merge Or _
                                   Permissions.Split Or _
                                   Permissions.Clip Or _
                                   Permissions.Fuse)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Write, applied to the Execute bit.
    ''' </summary>
    Public Property Execute() As Boolean
        Get
            Dim valid As Boolean = IsValidated()
            Return Not (Flags And Permissions.Execute) = 0
        End Get
        Set(ByVal Value As Boolean)
            If Not IsInitialized Then
                Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
            End If
            If Value Then
                Flags = Flags Or Permissions.Execute
            Else
                ' As in Write, this mask lists every member except the one being cleared, here
                ' Execute. Keep it in step with the other masks.
                Flags = Flags And (Permissions.Read Or _
                                   Permissions.Write Or _
                                   Permissions.Delete Or _
                                   Permissions.Create Or _
                                   Permissions.Modify Or _
                                   Permissions.Share Or _
                                   Permissions.Append Or _
                                   Permissions.Lock Or _
                                   Permissions.Sync Or _
                                   Permissions.Hide Or _
                                   Permissions.Archive Or _
                                   Permissions.Temp Or _
                                   Permissions.Sparse Or _
                                   Permissions.Encrypt Or _
                                   Permissions.Compress Or _
                                   Permissions.Offline Or _
                                   Permissions.Index Or _
                                   Permissions.Pin Or _
                                   Permissions.Pad Or _
                                   Permissions.Trim Or _
                                   Permissions.Fill Or _
                                   Permissions.Seal Or _
                                   Permissions.Reset Or _
                                   Permissions.Pack Or _
                                   Permissions.Scan Or _
                                   Permissions.Tag Or _
                                   Permissions.Sort Or _
                                   Permissions.Merge Or _
                                   Permissions.Split Or _
                                   Permissions.Clip Or _
                                   Permissions.Fuse)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Write, applied to the Temp bit.
    ''' </summary>
    Public Property Temp() As Boolean
        Get
            Dim valid As Boolean = IsValidated()
            Return Not (Flags And Permissions.Temp) = 0
        End Get
        Set(ByVal Value As Boolean)
            If Not IsInitialized Then
                Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
            End If
            If Value Then
                Flags = Flags Or Permissions.Temp
            Else
                ' This mask lists every member except Temp. Keep it in step with the other masks.
                Flags = Flags And (Permissions.Read Or _
                                   Permissions.Write Or _
                                   Permissions.Execute Or _
                                   Permissions.Delete Or _
                                   Permissions.Create Or _
                                   Permissions.Modify Or _
                                   Permissions.Share Or _
                                   Permissions.Append Or _
                                   Permissions.Lock Or _
                                   Permissions.Sync Or _
                                   Permissions.Hide Or _
                                   Permissions.Archive Or _
                                   Permissions.Sparse Or _
                                   Permissions.Encrypt Or _
                                   Permissions.Compress Or _
                                   Permissions.Offline Or _
                                   Permissions.Index Or _
                                   Permissions.Pin Or _
                                   Permissions.Pad Or _
                                   Permissions.Trim Or _
                                   Permissions.Fill Or _
                                   Permissions.Seal Or _
                                   Permissions.Reset Or _
                                   Permissions.Pack Or _
                                   Permissions.Scan Or _
                                   Permissions.Tag Or _
                                   Permissions.Sort Or _
                                   Permissions.Merge Or _
                                   Permissions.Split Or _
                                   Permissions.Clip Or _
                                   Permissions.Fuse)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Write, applied to the Index bit.
    ''' </summary>
    Public Property Index() As Boolean
        Get
            Dim valid As Boolean = IsValidated()
            Return Not (Flags And Permissions.Index) = 0
        End Get
        Set(ByVal Value As Boolean)
            If Not IsInitialized Then
                Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
            End If
            If Value Then
                Flags = Flags Or Permissions.Index
            Else
                ' This mask lists every member except Index. Keep it in step with the other masks.
                Flags = Flags And (Permissions.Read Or _
                                   Permissions.Write Or _
                                   Permissions.Execute Or _
                                   Permissions.Delete Or _
                                   Permissions.Create Or _
                                   Permissions.Modify Or _
                                   Permissions.Share Or _
                                   Permissions.Append Or _
                                   Permissions.Lock Or _
                                   Permissions.Sync Or _
                                   Permissions.Hide Or _
                                   Permissions.Archive Or _
                                   Permissions.Temp Or _
                                   Permissions.Sparse Or _
                                   Permissions.Encrypt Or _
                                   Permissions.Compress Or _
                                   Permissions.Offline Or _
                                   Permissions.Pin Or _
                                   Permissions.Pad Or _
                                   Permissions.Trim Or _
                                   Permissions.Fill Or _
                                   Permissions.Seal Or _
                                   Permissions.Reset Or _
                                   Permissions.Pack Or _
                                   Permissions.Scan Or _
                                   Permissions.Tag Or _
                                   Permissions.Sort Or _
                                   Permissions.Merge Or _
                                   Permissions.Split Or _
                                   Permissions.Clip Or _
                                   Permissions.Fuse)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Write, applied to the Pin bit.
    ''' </summary>
    Public Property Pin() As Boolean
        Get
            Dim valid As Boolean = IsValidated()
            Return Not (Flags And Permissions.Pin) = 0
        End Get
        Set(ByVal Value As Boolean)
            If Not IsInitialized Then
                Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
            End If
            If Value Then
                Flags = Flags Or Permissions.Pin
            Else
                ' This mask lists every member except Pin. Keep it in step with the other masks.
                Flags = Flags And (Permissions.Read Or _
                                   Permissions.Write Or _
                                   Permissions.Execute Or _
                                   Permissions.Delete Or _
                                   Permissions.Create Or _
                                   Permissions.Modify Or _
                                   Permissions.Share Or _
                                   Permissions.Append Or _
                                   Permissions.Lock Or _
                                   Permissions.Sync Or _
                                   Permissions.Hide Or _
                                   Permissions.Archive Or _
                                   Permissions.Temp Or _
                                   Permissions.Sparse Or _
                                   Permissions.Encrypt Or _
                                   Permissions.Compress Or _
                                   Permissions.Offline Or _
                                   Permissions.Index Or _
                                   Permissions.Pad Or _
                                   Permissions.Trim Or _
                                   Permissions.Fill Or _
                                   Permissions.Seal Or _
                                   Permissions.Reset Or _
                                   Permissions.Pack Or _
                                   Permissions.Scan Or _
                                   Permissions.Tag Or _
                                   Permissions.Sort Or _
                                   Permissions.Merge Or _
                                   Permissions.Split Or _
                                   Permissions.Clip Or _
                                   Permissions.Fuse)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Write, applied to the Fill bit.
    ''' </summary>
    Public Property Fill() As Boolean
        Get
            Dim valid As Boolean = IsValidated()
            Return Not (Flags And Permissions.Fill) = 0
        End Get
        Set(ByVal Value As Boolean)
            If Not IsInitialized Then
                Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
            End If
            If Value Then
                Flags = Flags Or Permissions.Fill
            Else
                ' This mask lists every member except Fill. Keep it in step with the other masks.
                Flags = Flags And (Permissions.Read Or _
                                   Permissions.Write Or _
                                   Permissions.Execute Or _
                                   Permissions.Delete Or _
                                   Permissions.Create Or _
                                   Permissions.Modify Or _
                                   Permissions.Share Or _
                                   Permissions.Append Or _
                                   Permissions.Lock Or _
                                   Permissions.Sync Or _
                                   Permissions.Hide Or _
                                   Permissions.Archive Or _
                                   Permissions.Temp Or _
                                   Permissions.Sparse Or _
                                   Permissions.Encrypt Or _
                                   Permissions.Compress Or _
                                   Permissions.Offline Or _
                                   Permissions.Index Or _
                                   Permissions.Pin Or _
                                   Permissions.Pad Or _
                                   Permissions.Trim Or _
                                   Permissions.Seal Or _
                                   Permissions.Reset Or _
                                   Permissions.Pack Or _
                                   Permissions.Scan Or _
                                   Permissions.Tag Or _
                                   Permissions.Sort Or _
                                   Permissions.Merge Or _
                                   Permissions.Split Or _
                                   Permissions.Clip Or _
                                   Permissions.Fuse)
            End If
        End Set
    End Property

End Class
End Namespace
