' Declares the wrapper's events for errors, completed calculations and gross-up line changes.
Partial Public Class TaxWrapper

  Public Event ErrorOccured(ByVal ErrorCode As Integer)
  Public Event CalcCompleted()
  Public Event GrossUpLineAssigned()
  Public Event NetPayUnlocked(ByVal OldLine As Integer)

End Class
