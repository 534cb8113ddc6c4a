' Turns a dash-separated month-day-year string into a Date using Val on each part; missing parts
' or out-of-range values make it throw.
Option Compare Text

Friend Module DateChange

  Public Function ChangeDate(ByVal DateString As String) As Date
    Dim iDay, iMonth As Integer
    Dim parts() As String = Split(DateString, "-", -1, CompareMethod.Text)
    iMonth = CInt(Val(parts(0)))
    iDay = CInt(Val(parts(1)))
    Dim iYear As Integer = CInt(Val(parts(2)))
    Dim result As New Date(iYear, iMonth, iDay)
    Return result
  End Function

End Module
