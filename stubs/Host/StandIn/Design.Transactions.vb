' Part of the host stand-in's design model (see Design.vb): how many transactions are open, so
' that a caller can see that every TransactionStart met its TransactionEnd.
Namespace StandIn
    Partial Public Class Design
        Public ReadOnly Property OpenTransactions As Integer
            Get
                Return snapshots.Count
            End Get
        End Property
    End Class
End Namespace
