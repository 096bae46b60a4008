'Class to calculate a variety of statistics based on simulation performance
Public Class clsStats
    Friend Enum enumFlowClass
        USGS
        LSPC
    End Enum
    Private dictUSGSQ, dictLSPCQ As SortedDictionary(Of Date, String)
    Private dictAnnSimQ As New SortedDictionary(Of Integer, String)
    Private dictAnnObsQ As New SortedDictionary(Of Integer, String)
    Private BegDate, EndDate As Date
    Private DrainArea As Double

    ''' <summary>
    ''' Annual averages are built right away, so _lspcQ must hold at least one entry or First
    ''' throws.
    ''' </summary>
    Sub New(ByVal _usgsQ As SortedDictionary(Of Date, String), _lspcQ As SortedDictionary(Of Date, String), _BegDate As Date, _EndDate As Date, _drainArea As Double)

        dictUSGSQ = _usgsQ
        dictLSPCQ = _lspcQ
        BegDate = _BegDate
        EndDate = _EndDate

        'create a sorted dictionary of annual simulated flow
        GetAnnualFlows()

    End Sub
    Public Sub GetAnnualFlows()

        Dim usgsTotal As Double = 0.0
        Dim lspcTotal As Double = 0.0
        Dim isFirstYear As Boolean = True
        Dim currentyear As Integer = 1900
        Dim datayear As Integer = 1900
        Dim usgsflow As String = ""
        Dim annsimtotal As Double = 0.0
        Dim annobstotal As Double = 0.0
        Dim qdate As Date
        Dim cnt As Integer = 0
        Dim cntyrlspc As Integer = 0
        Dim cntyrobs As Integer = 0
        Dim cnt_tot As Integer = 0
        ' The first year of the analysis window seeds the year being accumulated; only dates in
        ' the window are summed, in date order.
        qdate = dictLSPCQ.First.Key
        currentyear = BegDate.Year 'the first lspc entry may not be on day=0100
        Debug.WriteLine("begdate in class stats =" & BegDate.ToString)
        Debug.WriteLine("enddate in class stats =" & EndDate.ToString)

        For Each arow As KeyValuePair(Of Date, String) In dictLSPCQ

            qdate = arow.Key
            If (qdate >= BegDate And qdate <= EndDate) Then

                dictUSGSQ.TryGetValue(qdate, usgsflow)

                'need to figure out if this is a new year
                If qdate.Year = currentyear Then
                    'add to lspc and usgs data for that year
                    annsimtotal = annsimtotal + Convert.ToDouble(arow.Value)
                    annobstotal = annobstotal + Convert.ToDouble(usgsflow)
                    cntyrlspc = cntyrlspc + 1
                    If usgsflow IsNot Nothing Then cntyrobs = cntyrobs + 1
                Else
                    ' A year change closes the previous year as a mean of daily values, e.g. 365
                    ' days summing 3650 gives "10". The observed mean counts the observed days.
                    dictAnnSimQ.Add(currentyear, (annsimtotal / cntyrlspc).ToString)
                    dictAnnObsQ.Add(currentyear, (annobstotal / cntyrobs).ToString)

                    ' The first day of the new year seeds its totals, hence a count of 1.
                    annsimtotal = Convert.ToDouble(arow.Value)
                    annobstotal = Convert.ToDouble(usgsflow)
                    currentyear = qdate.Year
                    cntyrlspc = 1
                    cntyrobs = If(usgsflow Is Nothing, 0, 1)
                End If

                'now add to total
                lspcTotal = lspcTotal + Convert.ToDouble(arow.Value)
                usgsTotal = usgsTotal + Convert.ToDouble(usgsflow)
                cnt_tot = cnt_tot + 1

            End If
        Next
        'add last year
        dictAnnSimQ.Add(currentyear, (annsimtotal / cntyrlspc).ToString)
        dictAnnObsQ.Add(currentyear, (annobstotal / cntyrobs).ToString)

        Dim meanlspc As Double
        Dim meanobs As Double
        meanlspc = lspcTotal / cnt_tot
        meanobs = usgsTotal / cnt_tot

    End Sub
    ''' <summary>
    ''' Returns the internal dictionary itself, so changes made by the caller show up here.
    ''' </summary>
    Public ReadOnly Property AnnualObsFlow As SortedDictionary(Of Integer, String)
        Get
            Return dictAnnObsQ
        End Get
    End Property
    Public ReadOnly Property AnnualSimFlow As SortedDictionary(Of Integer, String)
        Get
            Return dictAnnSimQ
        End Get
    End Property
End Class
