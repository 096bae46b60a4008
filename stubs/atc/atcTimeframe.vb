' Stands in for atcTimeframe, the toolkit's time-window selector; the LSPC plug-in only declares a
' field of this type, so it holds just a start and an end date.
Namespace atcTimeframe

    Public Class atcTimeframe
        Private mStart As Date
        Private mEnd As Date
        Public Property StartDate As Date
            Get
                Return mStart
            End Get
            Set(value As Date)
                mStart = value
            End Set
        End Property
        Public Property EndDate As Date
            Get
                Return mEnd
            End Get
            Set(value As Date)
                mEnd = value
            End Set
        End Property
    End Class

End Namespace
