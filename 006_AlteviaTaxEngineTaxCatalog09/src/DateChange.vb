Option Compare Text
Option Explicit On
Option Strict On

''' <summary>
''' Splits a "month-day-year" string on hyphens, so "1-1-2009" becomes January 1, 2009; Val keeps
''' only each part's leading digits.
''' </summary>
Module DateChange

    'Alaska is all effective as of Jan 01, 2009 
    Function ChangeDate(ByVal DateString As String) As Date

        Dim Day, Month, Year As Integer
        Dim sa() As String = Split(DateString, "-")
        Month = CInt(Val(sa(0)))
        Day = CInt(Val(sa(1)))
        Year = CInt(Val(sa(2)))

        Return New Date(Year, Month, Day)

    End Function

End Module
