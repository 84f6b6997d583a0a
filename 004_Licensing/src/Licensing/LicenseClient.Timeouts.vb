Namespace Licensing
    Partial Friend NotInheritable Class LicenseClient

        Public Property GracePeriodDays As Short
            Get
                IsValidated()
                Return GraceDays
            End Get
            Set(value As Short)
                ' A limit can only be set after initialisation. Before that the setter throws
                ' before touching the stored value or the flags.
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                GraceDays = value
                ' Zero, negative values and 32767 (Short.MaxValue) count as out of range and turn
                ' the grace period off.
                If GraceDays <= 0 OrElse GraceDays >= 32767 Then
                    ' Keeps only the flags named here, so Encrypt and any flag not listed are
                    ' cleared. GraceDays keeps the rejected value, so GracePeriodDays still
                    ' returns it while HasGracePeriod is False.
                    Flags = Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or
                        Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or
                        Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or
                        Permissions.Temp Or Permissions.Sparse Or Permissions.Compress Or Permissions.Offline Or
                        Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or
                        Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or
                        Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or
                        Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
                    Return
                End If
                ' Any in-range value turns the grace period on. This setter only ever adds Encrypt
                ' and never sets any other flag.
                Flags = Flags Or Permissions.Encrypt
            End Set
        End Property

        Public ReadOnly Property HasGracePeriod As Boolean
            Get
                IsValidated()
                Return Not ((Flags And Permissions.Encrypt) = 0)
            End Get
        End Property

        Public ReadOnly Property GraceUsed As Short
            Get
                IsValidated()
                ' An expired licence reports the whole grace period as used, so GraceRemaining
                ' drops to 0.
                If (Mode And LicenseStatus.Expired) <> 0 Then Return GracePeriodDays
                If _primaryHandle Is Nothing Then Return 0
                ' This is whole minutes since the timer's StartTime, cut toward zero by Fix. With
                ' no timer, or with Encrypt clear, nothing counts as used.
                If (Flags And Permissions.Encrypt) <> 0 Then Return CShort(Fix((DateTime.Now - _primaryHandle.StartTime).TotalMinutes))
                Return 0
            End Get
        End Property

        Public ReadOnly Property GraceRemaining As Short
            Get
                ' Clamped at 0 so overuse never shows as a negative balance. For example, 10 - 14
                ' gives 0 rather than -4.
                Dim remaining As Short = GracePeriodDays - GraceUsed
                If remaining < 0 Then remaining = 0
                Return remaining
            End Get
        End Property

        Public Property IdleTimeout As Short
            Get
                IsValidated()
                Return IdleTimeoutValue
            End Get
            Set(value As Short)
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                IdleTimeoutValue = value
                If IdleTimeoutValue <= 0 OrElse IdleTimeoutValue >= 32767 Then
                    ' This is the same mask as the grace setter, except that Compress, the idle
                    ' flag, is the one left out, so it is cleared.
                    Flags = Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or
                        Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or
                        Permissions.Lock Or Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or
                        Permissions.Temp Or Permissions.Sparse Or Permissions.Encrypt Or Permissions.Offline Or
                        Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or
                        Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or
                        Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or
                        Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
                    Return
                End If
                Flags = Flags Or Permissions.Compress
            End Set
        End Property

        Public Property IdleElapsed As Short
            Get
                IsValidated()
                ' Elapsed idle time is kept in Usage only while Layout is set. Otherwise it reads
                ' 0 and writes are dropped.
                If (Flags And Permissions.Layout) <> 0 Then Return CShort(Usage.IdleMinutes)
                Return 0
            End Get
            Set(value As Short)
                IsValidated()
                If (Flags And Permissions.Layout) <> 0 Then Usage.IdleMinutes = value
            End Set
        End Property

        Public ReadOnly Property IdleRemaining As Short
            Get
                ' IdleTimeout and IdleElapsed both call IsValidated, so this getter needs no call
                ' of its own. For example, 30 - 45 gives 0.
                Dim remaining As Short = IdleTimeout - IdleElapsed
                If remaining < 0 Then remaining = 0
                Return remaining
            End Get
        End Property

        Public ReadOnly Property HasIdleTimeout As Boolean
            Get
                IsValidated()
                Return Not ((Flags And Permissions.Compress) = 0)
            End Get
        End Property

        Public Property AbsoluteTimeout As Short
            Get
                IsValidated()
                Return AbsoluteTimeoutValue
            End Get
            Set(value As Short)
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                AbsoluteTimeoutValue = value
                ' A Short cannot exceed 32767, so this test matches the >= test used by the grace
                ' and idle setters.
                If AbsoluteTimeoutValue <= 0 OrElse AbsoluteTimeoutValue = 32767 Then
                    ' Lock is left out of the list, so an out-of-range value clears the
                    ' absolute-timeout flag.
                    Flags = Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or
                        Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or
                        Permissions.Sync Or Permissions.Hide Or Permissions.Archive Or Permissions.Temp Or
                        Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or
                        Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or
                        Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or
                        Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or
                        Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
                    Return
                End If
                Flags = Flags Or Permissions.Lock
            End Set
        End Property

        Public ReadOnly Property HasAbsoluteTimeout As Boolean
            Get
                IsValidated()
                Return Not ((Flags And Permissions.Lock) = 0)
            End Get
        End Property

        Public Property ExpiryTimeout As Short
            Get
                IsValidated()
                Return ExpiryTimeoutValue
            End Get
            Set(value As Short)
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                ExpiryTimeoutValue = value
                If ExpiryTimeoutValue <= 0 OrElse ExpiryTimeoutValue = 32767 Then
                    ' Sync is left out of the list, so an out-of-range value clears the
                    ' expiry-timeout flag.
                    Flags = Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or
                        Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or
                        Permissions.Lock Or Permissions.Hide Or Permissions.Archive Or Permissions.Temp Or
                        Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or
                        Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or
                        Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or
                        Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or
                        Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
                    Return
                End If
                Flags = Flags Or Permissions.Sync
            End Set
        End Property

        Public Property ExpiryElapsed As Short
            Get
                IsValidated()
                ' As with IdleElapsed, this reads 0 and the setter ignores writes while Layout is
                ' clear.
                If (Flags And Permissions.Layout) <> 0 Then Return CShort(Usage.ExpiryMinutes)
                Return 0
            End Get
            Set(value As Short)
                IsValidated()
                If (Flags And Permissions.Layout) <> 0 Then Usage.ExpiryMinutes = value
            End Set
        End Property

        Public ReadOnly Property ExpiryRemaining As Short
            Get
                ' The result is clamped at 0 when elapsed minutes pass the timeout.
                Dim remaining As Short = ExpiryTimeout - ExpiryElapsed
                If remaining < 0 Then remaining = 0
                Return remaining
            End Get
        End Property

        Public ReadOnly Property HasExpiryTimeout As Boolean
            Get
                IsValidated()
                Return Not ((Flags And Permissions.Sync) = 0)
            End Get
        End Property

        Public Property RenewTimeout As Short
            Get
                IsValidated()
                Return RenewTimeoutValue
            End Get
            Set(value As Short)
                If Not IsInitialized Then Throw New InvalidOperationException(EmbeddedText.ReadString(7862))
                RenewTimeoutValue = value
                If RenewTimeoutValue <= 0 OrElse RenewTimeoutValue = 32767 Then
                    ' Hide is left out of the list, so an out-of-range value clears the
                    ' renew-timeout flag.
                    Flags = Flags And (Permissions.Read Or Permissions.Write Or Permissions.Execute Or Permissions.Delete Or
                        Permissions.Create Or Permissions.Modify Or Permissions.Share Or Permissions.Append Or
                        Permissions.Lock Or Permissions.Sync Or Permissions.Archive Or Permissions.Temp Or
                        Permissions.Sparse Or Permissions.Encrypt Or Permissions.Compress Or Permissions.Offline Or
                        Permissions.Index Or Permissions.Pin Or Permissions.Pad Or Permissions.Trim Or
                        Permissions.Fill Or Permissions.Seal Or Permissions.Reset Or Permissions.Pack Or
                        Permissions.Scan Or Permissions.Tag Or Permissions.Sort Or Permissions.Merge Or
                        Permissions.Split Or Permissions.Clip Or Permissions.Fuse)
                    Return
                End If
                Flags = Flags Or Permissions.Hide
            End Set
        End Property

        Public Property RenewElapsed As Short
            Get
                IsValidated()
                ' This reads 0 and the setter ignores writes while Layout is clear.
                If (Flags And Permissions.Layout) <> 0 Then Return CShort(Usage.RenewMinutes)
                Return 0
            End Get
            Set(value As Short)
                IsValidated()
                If (Flags And Permissions.Layout) <> 0 Then Usage.RenewMinutes = value
            End Set
        End Property

        Public ReadOnly Property RenewRemaining As Short
            Get
                ' The result is clamped at 0 when elapsed minutes pass the timeout.
                Dim remaining As Short = RenewTimeout - RenewElapsed
                If remaining < 0 Then remaining = 0
                Return remaining
            End Get
        End Property

        Public ReadOnly Property HasRenewTimeout As Boolean
            Get
                IsValidated()
                Return Not ((Flags And Permissions.Hide) = 0)
            End Get
        End Property

    End Class
End Namespace
