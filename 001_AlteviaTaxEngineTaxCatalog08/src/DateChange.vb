Option Compare Text

Module DateChange
    '--------------------------------------------------
    Public Function ChangeDate(ByVal DateString As String) As Date    '03-15-2005
        '--------------------------------
        ' Converts date FROM disk format
        ' 1-15-2005 TO Date Format
        '-------------------------------
        Dim Dt() As String   ' the date split into MM-dd-yyyy 
        Dim M As Integer     ' the month
        Dim D As Integer     ' the day
        Dim Y As Integer     ' the year
        Dt = Split(DateString, "-")
        M = CInt(Val(Dt(0)))
        D = CInt(Val(Dt(1)))
        Y = CInt(Val(Dt(2)))
        Dim Result As New Date(Y, M, D)
        Return Result
    End Function
End Module
