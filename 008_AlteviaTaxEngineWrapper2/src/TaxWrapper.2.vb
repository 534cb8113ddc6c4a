' Error raising, pay-period pass-throughs, date switching, engine reset, error text and typed
' prompt access for the wrapper. SetError stores a code in the shared mError field, which GetError
' later reads and clears, and raises ErrorOccured. SwitchToDate and ResetEngine both work on the
' federal and state tax objects that GetTaxObj supplies. ResetEngine ends by raising CalcCompleted
' so listeners refresh from the zeroed values. The three prompt properties read and write the same
' PromptValues slot, differing only in the type the value is converted to.
Imports System.Text
Imports Altevia.TaxEngine.TaxCatalog
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Partial Public Class TaxWrapper

#Region "Raise Error"
	''' <summary>
	''' Track and Fire the Error Event
	''' </summary>
	''' <param name="ErrCode"></param>
  Private Sub SetError(ByVal ErrCode As pbError)

    ' The code is kept until GetError reads it, so a later error overwrites an earlier one that
    ' was never read.
    mError = ErrCode
    RaiseEvent ErrorOccured(mError)

  End Sub
#End Region

#Region "Utilities"

#Region "PayPeriods"
	''' <summary>
	''' Wrapper for pay period manangement
	''' </summary>
	''' <param name="Amt"></param>
	''' <returns></returns>
	''' <remarks></remarks>
  Public Function Annual(ByRef Amt As Double) As Double

    ' Both conversions delegate to the one pay-period manager that GetTaxObj hands to every tax
    ' object, so results follow its current pay-period settings.
    Return mPayPeriodMgr.Annualize(Amt)

  End Function

	''' <summary>
	''' Wrapper fro Pay Period Management
	''' </summary>
	''' <param name="Amt"></param>
	''' <param name="Weeks"></param>
	''' <returns></returns>
	''' <remarks></remarks>
  Public Function Deannual(ByRef Amt As Double, ByRef Weeks As Double) As Double

    Return mPayPeriodMgr.DeAnnualize(Amt)

  End Function

#End Region

	''' <summary>
	''' Change the catalog item
	''' </summary>
	''' <param name="TheDate"></param>
	''' <remarks></remarks>
  Public Sub SwitchToDate(ByVal TheDate As Date)

    Dim NewFedTaxObj As pbInterfaces2.ITaxObject
    Dim NewTaxObj As pbInterfaces2.ITaxObject

    ' Only the date that GetTaxObj currently selects by is changed; the flag itself stays as it
    ' is, unlike the EffectiveDate and ImplementationDate setters.
    If mUseImplementationDate Then
      mImplementationDate = TheDate
    Else
      mEffectiveDate = TheDate
    End If

    NewFedTaxObj = GetTaxObj(0)
    ' The new object replaces the current one only when the catalog returned a different version;
    ' otherwise the current object is kept, with its entered prompts and locks.
    If NewFedTaxObj.EffectiveDate <> mFedTaxObj.EffectiveDate _
    Or NewFedTaxObj.ImplementationDate <> mFedTaxObj.ImplementationDate _
    Then
      mFedTaxObj = NewFedTaxObj
      ' The earnings wrapper holds its own reference to the federal object, so it is updated
      ' alongside mFedTaxObj.
      mEarningsWrapper.FedTaxObj = NewFedTaxObj
    End If

    If Not mStateTaxObj Is Nothing Then
      NewTaxObj = GetTaxObj(mStateTaxObj.TaxObjId)
      If NewTaxObj.EffectiveDate <> mStateTaxObj.EffectiveDate _
         Or NewTaxObj.ImplementationDate <> mStateTaxObj.ImplementationDate _
      Then
        mStateTaxObj = NewTaxObj
      End If
    End If


  End Sub

	''' <summary>
	''' Reset all data except basics. Does not reset catalog.
	''' </summary>
	''' <remarks></remarks>
	Public Sub ResetEngine()

		' Amounts are zeroed first and then summed and recalculated, so the earnings and pre-tax
		' totals match the zeroed lines before anything reads them.
		mEarningsWrapper.mEarnings.ZeroAll()
		mEarningsWrapper.mPreTaxPlans.ZeroPlans()
		mCalcDed1Rate = 0D
		mCalcDed2Rate = 0D
		mOtherAfterTaxDeds = 0D

		mEarningsWrapper.mEarnings.SumEarnings()
		mEarningsWrapper.mPreTaxPlans.Calculate()

		'Reset Federal Tax Object
		Dim localTax As pbInterfaces2.ITax
		Dim I As Int32, J As Int32

		'W4		
		localTax = mFedTaxObj.EmployeeTaxes.Item(0)

		With localTax
			.AddedTax = 0
			.AddedFlatTax = 0
			.DescribeCalc = 0
			.FlatRateExcludedEarnings = 0
			.Locked = 0
			.OverRideRate = -1.0#
			.Tax = 0
			.TaxableEarnings = 0
			.YearToDateEarnings = 0
			For I = 0 To .TaxDescription.UIPrompts.Count - 1
				.PromptValues(I) = .TaxDescription.UIPrompts.Item(I).DeftValue
			Next I

		End With

		'AEIC, SS, MC
		For J = 1 To 3
			' Items 1 through 3 get a shorter reset without the added-tax and override fields,
			' which assumes the federal object holds at least four employee taxes.
			With mFedTaxObj.EmployeeTaxes.Item(J)
        .Tax = 0
        .TaxableEarnings = 0
        .Locked = 0
        .YearToDateEarnings = 0
				.TaxableEarnings = 0
        For I = 0 To .TaxDescription.UIPrompts.Count - 1

          .PromptValues(I) = .TaxDescription.UIPrompts.Item(I).DeftValue

        Next I
      End With
    Next J


    'Repeat for state 

		Dim myTax As Altevia.TaxEngine.pbInterfaces2.ITaxObject = mStateTaxObj
    With myTax

      ' Withholding and local taxes are reset only when SelectState found them, matching the flags
      ' the St accessors check.
      If mHasWithholding Then
        With .EmployeeTaxes.Item(0)
          .AddedTax = 0
          .AddedFlatTax = 0
          .DescribeCalc = 0
          .FlatRateExcludedEarnings = 0
          .Locked = False
          .OverRideRate = -1
          .Tax = 0
          .TaxableEarnings = 0
          .YearToDateEarnings = 0
          For J = 0 To .TaxDescription.UIPrompts.Count - 1

            .PromptValues(J) = .TaxDescription.UIPrompts.Item(J).DeftValue

          Next J
        End With
      End If

      If mHasOtherTaxes Then

        For I = 0 To mOtherTaxes.Count - 1
          With mOtherTaxes.Item(I)
            .Tax = 0
            .TaxableEarnings = 0
            .Locked = False
            .YearToDateEarnings = 0
            .TaxableEarnings = 0

            For J = 0 To .TaxDescription.UIPrompts.Count - 1

              .PromptValues(J) = .TaxDescription.UIPrompts.Item(J).DeftValue

            Next J
          End With
        Next I
      End If

    End With
		' Assigning NetPay locks it as a side effect, so the next line unlocks it again; that
		' raises NetPayUnlocked with the old gross-up line and clears the line index.
		NetPay = 0
		NetPayLocked = False
		RaiseEvent CalcCompleted()

	End Sub

#End Region

#Region "Maintain Catalog"
  Public Function GetErrorDesc(ByVal ErrCode As Integer) As String

		Dim cs As String
		Dim sb As New StringBuilder

		' The enum name is split before each capital, so InvalidTaxRate becomes " Invalid Tax
		' Rate" with a leading space; a code with no enum member formats as its digits and passes
		' through unchanged.
		cs = CType(ErrCode, pbError).ToString
		Dim Ch As Char
		For Each Ch In cs
			If Char.IsUpper(Ch) Then
				sb.Append(" ")
			End If
			sb.Append(Ch)
		Next

		Return sb.ToString


	End Function

	Public Function GetCatalogRevision() As String

		Return mCatalog.TaxCatalogRevisionCode

	End Function


#End Region

#Region "Validation Functions"
	''' <summary>
	''' Round to two decimal places
	''' </summary>
	''' <param name="Amt"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function RoundIt(ByVal Amt As Double) As Double

		' AwayFromZero sends halves outward, so 0.125 becomes 0.13 and -0.125 becomes -0.13,
		' instead of the banker's rounding that Math.Round uses by default.
		Return System.Math.Round(Amt, 2, MidpointRounding.AwayFromZero)

	End Function

	''' <summary>
	''' Validates the Rate
	''' </summary>
	''' <param name="Rate"></param>
	''' <returns></returns>
	Public Function CkRate(ByVal Rate As Double) As Boolean

		' Rates are fractions, so 1.0, -1.0 and -0.5 pass while 1.01 fails.
		If Math.Abs(Rate) > 1.0# Then
			Return False
		Else
			Return True
		End If

	End Function
#End Region

#Region "Prompt accessor overloads"
  ''' <summary>
  ''' All three overloads share one PromptValues slot and rely on Visual Basic's implicit conversion
  ''' of the stored value, so reading a non-numeric text prompt through PromptValNum fails at run
  ''' time.
  ''' </summary>
  Public Overloads Property PromptValStr(ByVal TheTax As alteviaTax, ByVal ThePromptIndex As Integer) As String
    Get
      Return TheTax.PromptValues(ThePromptIndex)
    End Get
    Set(ByVal value As String)
      TheTax.PromptValues(ThePromptIndex) = value
    End Set
  End Property

  Public Overloads Property PromptValBol(ByVal TheTax As alteviaTax, ByVal ThePromptIndex As Integer) As Boolean
    Get
      Return TheTax.PromptValues(ThePromptIndex)
    End Get
    Set(ByVal value As Boolean)
      TheTax.PromptValues(ThePromptIndex) = value
    End Set
  End Property

  Public Overloads Property PromptValNum(ByVal TheTax As alteviaTax, ByVal ThePromptIndex As Integer) As Double
    Get
      Return TheTax.PromptValues(ThePromptIndex)
    End Get
    Set(ByVal value As Double)
      TheTax.PromptValues(ThePromptIndex) = value
    End Set
  End Property

#End Region

End Class
