''' <summary>
''' Four named Integer values, numbered in order from 0 to 3.
''' </summary>
Public Enum FlatRateType As Integer
    Supplamental = 0
    Bonus = 1
    HighestRate = 2
    Other = 3
End Enum
