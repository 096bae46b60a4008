' Stands in for atcData, the time-series toolkit's data classes: atcTimeseries (values 1..N with N+1
' dates), atcTimeseriesGroup and atcDataAttributes, as the LSPC plug-in and atcWDM use them.
Namespace atcData

    ''' <summary>Named attributes of a dataset; names are case-insensitive.</summary>
    Public Class atcDataAttributes
        Private ReadOnly mValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mOrder As New List(Of String)

        ''' <summary>The value of the attribute, or aDefault when it is not set.</summary>
        Public Function GetValue(ByVal aName As String, Optional ByVal aDefault As Object = Nothing) As Object
            Dim v As Object = Nothing
            If mValues.TryGetValue(aName, v) Then Return v
            Return aDefault
        End Function

        Public Sub SetValue(ByVal aName As String, ByVal aValue As Object)
            If Not mValues.ContainsKey(aName) Then mOrder.Add(aName)
            mValues(aName) = aValue
        End Sub

        Public Function ContainsAttribute(ByVal aName As String) As Boolean
            Return mValues.ContainsKey(aName)
        End Function

        ''' <summary>Attribute names in the order they were first set.</summary>
        Public ReadOnly Property Names As List(Of String)
            Get
                Return New List(Of String)(mOrder)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A time series of numValues values. Values are indexed 1..numValues (Value(0) is NaN unless set);
    ''' Dates is a series of numValues + 1 OLE-automation dates: Dates.Value(0) is the start of the first
    ''' interval and Dates.Value(i) the end of interval i (so the start of interval i + 1).
    ''' </summary>
    Public Class atcTimeseries
        Private mValues() As Double = {Double.NaN}
        Private mDates As atcTimeseries
        Private ReadOnly mAttributes As New atcDataAttributes

        Public Sub New()
        End Sub

        ''' <summary>Number of values; setting it resizes the series (new values are NaN).</summary>
        Public Property numValues As Integer
            Get
                Return mValues.Length - 1
            End Get
            Set(value As Integer)
                Dim old As Integer = mValues.Length
                ReDim Preserve mValues(Math.Max(0, value))
                For i As Integer = old To mValues.Length - 1
                    mValues(i) = Double.NaN
                Next
            End Set
        End Property

        ''' <summary>Value at index 0..numValues; NaN outside that range.</summary>
        Public Property Value(ByVal index As Integer) As Double
            Get
                If index < 0 OrElse index >= mValues.Length Then Return Double.NaN
                Return mValues(index)
            End Get
            Set(value As Double)
                If index >= mValues.Length Then numValues = index
                mValues(index) = value
            End Set
        End Property

        ''' <summary>All values, index 0..numValues.</summary>
        Public Property Values As Double()
            Get
                Return mValues
            End Get
            Set(value As Double())
                If value Is Nothing OrElse value.Length = 0 Then value = {Double.NaN}
                mValues = value
            End Set
        End Property

        Public Property Dates As atcTimeseries
            Get
                Return mDates
            End Get
            Set(value As atcTimeseries)
                mDates = value
            End Set
        End Property

        Public ReadOnly Property Attributes As atcDataAttributes
            Get
                Return mAttributes
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return "atcTimeseries " & CStr(mAttributes.GetValue("ID", "")) & " " & CStr(mAttributes.GetValue("Constituent", ""))
        End Function
    End Class

    ''' <summary>A list of time series.</summary>
    Public Class atcTimeseriesGroup
        Inherits List(Of atcTimeseries)
    End Class

End Namespace
