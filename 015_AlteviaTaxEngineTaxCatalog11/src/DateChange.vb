' Splits a month-dash-day-dash-year string and builds a Date; Val turns non-numeric parts into 0,
' which the Date constructor then rejects.
Option Compare Text
Option Explicit On
Module DateChange

    Public Function ChangeDate(ByVal DateString As String) As Date
        'assume dates are Month dash Day dash Year
        Dim Month, Day, Year As Integer
        Dim Ds() As String
        Ds = Split(DateString, "-")
        Month = Val(Ds(0))
        Day = Val(Ds(1))
        Year = Val(Ds(2))
        ' With fewer than three parts, the indexing above throws before this line is reached.
        Dim NewDate As New Date(Year, Month, Day)
        Return NewDate
    End Function
End Module
