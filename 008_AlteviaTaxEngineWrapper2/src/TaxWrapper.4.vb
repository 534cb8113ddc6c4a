' Exposes the tax engine to COM as one stateful calculator. It owns a catalog, a federal and a
' state tax object chosen from that catalog by effective or implementation date, an earnings
' wrapper, and a pay-period manager that every fetched tax object shares. Callers pick a catalog
' and dates, choose a state with SelectState, and fill prompts, earnings and year-to-date amounts
' through the Fed and St properties. They then call Calculate, which runs earnings, then federal,
' then state, and grosses up when net pay is locked. Invalid inputs are reported through SetError
' and read once through GetError. Option Compare Text makes every string equality in this file
' case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.TaxCatalog
Imports Altevia.TaxEngine.pbInterfaces2

<ComClass(TaxWrapper.ClassId, TaxWrapper.InterfaceId, TaxWrapper.EventsId)> _
Partial Public Class TaxWrapper


	''' <summary>
	''' Every tax object comes from this catalog; replacing it changes results only once GetTaxObj
	''' is called again, which the date setters do.
	''' </summary>
	Private mCatalog As Catalog
	''' <summary>
	''' Last error code from SetError; GetError returns it and resets it to zero.
	''' </summary>
	Private mError As Integer

	''' <summary>
	''' The single pay-period manager that GetTaxObj assigns to every tax object it returns, so
	''' federal and state calculations annualize the same way.
	''' </summary>
	Private mPayPeriodMgr As New alteviaPayPeriod

	Private mFedTaxObj As pbInterfaces2.ITaxObject
	Private mStateTaxObj As pbInterfaces2.ITaxObject

	''' <summary>
	''' The earnings wrapper keeps its own FedTaxObj reference, which the constructors, SwitchToDate
	''' and the date setters update whenever the federal object is refetched.
	''' </summary>
	Private mEarningsWrapper As New alteviaEarningsWrapper
	Private mEffectiveDate As Date
	Private mImplementationDate As Date
	''' <summary>
	''' Chooses which of the two dates GetTaxObj selects by; the EffectiveDate setter clears it and
	''' the ImplementationDate setter sets it.
	''' </summary>
	Private mUseImplementationDate As Boolean = False
	''' <summary>
	''' Holds either the caller's locked target net pay or the last value the NetPay getter
	''' computed.
	''' </summary>
	Private mNetPay As Double
	Private mNetPayLocked As Boolean
	Private mDescribeCalc As Boolean

	Private mEstimatedAnnualEarnings As Double
	Private mMarginalMode As Boolean			'Marginal Mode

	''' <summary>
	''' Set by SelectState when the state object has taxes other than the W2 and EIC types. Those
	''' taxes go into mOtherTaxes in the order of EmployeeTaxes and back the StLocTax1 to StLocTax4
	''' accessors.
	''' </summary>
	Private mHasOtherTaxes As Boolean
	Private mOtherTaxes As alteviaTaxes

	Private mHasWithholding As Boolean

	''' <summary>
	''' Allowance prompt positions found by SelectState in the state's W2-type tax; an index of -1
	''' means no such prompt, and an IsQty flag turns False when its prompt's subtype is Dollars.
	''' </summary>
	Private mHasAllow1 As Boolean
	Private mAllow1IsQty As Boolean
	Private mHasAllow2 As Boolean
	Private mAllow2IsQty As Boolean
	Private mAllow1Index As Int32
	Private mAllow2Index As Int32

	''' <summary>
	''' True while GrossUp iterates; Calculate checks it so the nested calls neither start another
	''' gross-up nor raise CalcCompleted.
	''' </summary>
	Private mDoingGrossup As Boolean = False
  ''' <summary>
  ''' While True, CalculateStateOnly does nothing, so state results keep their previous values.
  ''' </summary>
  Private mLoading As Boolean

	''' <summary>
	''' Positions of the SS, MC and MCST taxes in the federal employee-tax list, set by GetTaxObj;
	''' each stays -1 until a federal object with that short name is loaded.
	''' </summary>
	Private mSSIndex As Integer = -1
	Private mMCIndex As Integer = -1
  Private mMCSurTaxIndex As Integer = -1
  ''' <summary>
  ''' Lowest non-zero starting amount of a zero-rate bracket in the state's tax tables, or
  ''' Double.MaxValue when there is none; every GetTaxObj call recomputes it.
  ''' </summary>
  Private mStateMax As Double = Double.MaxValue

  Private mApply401kLimits As Boolean = True
	Private mShowLocalUsage As Boolean = False
	Private mTwoJobFlag As Boolean = False

	''' <summary>
	''' The ComClass attribute uses these three identifiers for the class, its interface and its
	''' events, so changing them breaks COM clients already bound to them.
	''' </summary>
	Public Const ClassId As String = "c148ad51-9637-4124-8d59-57960169fdd0"
	Public Const InterfaceId As String = "8b7061c0-af1e-47da-94c4-9557d28207f2"
	Public Const EventsId As String = "aeaea112-b424-47bc-91c0-8713cb446cfb"

  ''' <summary>
  ''' When the catalog cannot be built, the failure is shown in a message box. If the message is the
  ''' license text, it is also recorded in mError for GetError instead of being raised.
  ''' </summary>
  Public Sub New()
    ' Need to initialize the Catalog first
    Try
      mCatalog = New Catalog
    Catch ex As Exception
      MsgBox(ex.Message)
      If ex.Message = "Missing or Invalid License File" Then
        mError = pbError.MissingOrInvalidLicense
      End If
    End Try

    ' A demo catalog announces itself with a message box each time this constructor runs.
    If mCatalog.IsDemo Then
      MsgBox("Demo!")
    End If

    ' Set the dates
    mEffectiveDate = Date.Now
    mImplementationDate = Date.Now

    ' The federal object is fetched before the state one because the federal fetch resets
    ' mStateMax and the SS/MC indices, while the state fetch computes mStateMax.
    mFedTaxObj = GetTaxObj(pbTaxObjId.Federal)
    mEarningsWrapper.FedTaxObj = mFedTaxObj
    ' The earnings wrapper gets the federal pre-tax recognizer, while its earnings start with a
    ' new recognizer until SelectState replaces it with the state object's.
    mEarningsWrapper.FedPreTaxRecognizer = CType(mFedTaxObj, alteviaTaxObject).PreTaxRecognizerWh
    mEarningsWrapper.mEarnings.PreTaxRecognizer = New alteviaPreTaxRecognizer(False)
    mEarningsWrapper.mParentWrapper = Me

    ' Add the state
    mStateTaxObj = GetTaxObj(pbTaxObjId.StateGeneric)
  End Sub
	''' <summary>
	''' Catalog failures here are rethrown with the year prepended rather than shown, so callers
	''' building a wrapper for a given year must handle the exception.
	''' </summary>
	Friend Sub New(ByVal TheYear As Integer, ByVal Region As Integer, ByVal demo As Boolean)
		' Need to initialize the Catalog first
		Try
			mCatalog = New Catalog(TheYear, Region, demo)
		Catch ex As Exception
			Throw New Exception("Catalog could not be created for " & TheYear.ToString & ": " & ex.Message)
		End Try


    ' For a year that has already ended, tax objects are selected as of December 31 of that year;
    ' for the current or a later year the current date is used.
    If Date.Now.Year > TheYear Then
    	mEffectiveDate = New Date(TheYear, 12, 31)
    	mImplementationDate = New Date(TheYear, 12, 31)
		Else
    	mEffectiveDate = Date.Now
    	mImplementationDate = Date.Now
    End If

    mFedTaxObj = GetTaxObj(pbTaxObjId.Federal)
    mEarningsWrapper.FedTaxObj = mFedTaxObj
    mEarningsWrapper.FedPreTaxRecognizer = CType(mFedTaxObj, alteviaTaxObject).PreTaxRecognizerWh
    mEarningsWrapper.mEarnings.PreTaxRecognizer = New alteviaPreTaxRecognizer(False)
    mEarningsWrapper.mParentWrapper = Me

		' Add the state
		mStateTaxObj = GetTaxObj(pbTaxObjId.StateGeneric)
	End Sub
	''' <summary>
	''' The catalog is replaced before the date is assigned because the date setters refetch the
	''' federal and state objects from mCatalog; going through the property also sets or clears
	''' mUseImplementationDate.
	''' </summary>
	Friend Sub SelectCatalog(ByVal TheDate As Date, ByVal Region As Integer, ByVal Demo As Boolean, ByVal UseImpDate As Boolean)
		Try
			mCatalog = New Catalog(TheDate.Year, Region, Demo)
		Catch ex As Exception
			Throw New Exception("Catalog could not be created for " & TheDate.Year.ToString & ": " & ex.Message)
		End Try

		If UseImpDate Then
			ImplementationDate = TheDate
		Else
			EffectiveDate = TheDate
		End If

	End Sub

  Public Property ShowLocalUsage() As Boolean
    Get
      Return mShowLocalUsage
    End Get
    Set(ByVal Value As Boolean)
      mShowLocalUsage = Value
    End Set
  End Property

	''' <summary>
	''' While True, Calculate still runs the earnings and federal steps, but CalculateStateOnly
	''' returns at once.
	''' </summary>
	Public Property Loading() As Boolean
		Get
			Return mLoading
		End Get
		Set(ByVal Value As Boolean)
			mLoading = Value
		End Set
	End Property

	Public ReadOnly Property IsDemo() As Boolean
		Get
			Return mCatalog.IsDemo
		End Get
	End Property

	Public ReadOnly Property FedTaxObj() As pbInterfaces2.ITaxObject
		Get
			Return mFedTaxObj
		End Get
	End Property

	Public ReadOnly Property StateTaxObj() As pbInterfaces2.ITaxObject
		Get
			Return mStateTaxObj
		End Get
	End Property

	Public ReadOnly Property PreTaxPlans() As pbInterfaces2.IPreTaxPlans
		Get
			Return mEarningsWrapper.mPreTaxPlans
		End Get
	End Property

	Public ReadOnly Property Earnings() As pbInterfaces2.IEarnings
		Get
			Return mEarningsWrapper.mEarnings
		End Get
	End Property

	''' <summary>
	''' Selects the object for ObjId under whichever date mUseImplementationDate names and hands it
	''' the shared pay-period manager. It then refreshes shared fields: a federal object resets and
	''' finds mSSIndex, mMCIndex and mMCSurTaxIndex, and any other object recomputes mStateMax.
	''' </summary>
	Private Function GetTaxObj(ByVal ObjId As pbTaxObjId) As pbInterfaces2.ITaxObject

		Dim ReturnVal As pbInterfaces2.ITaxObject
		' Fix the mismatch between objects
		If mUseImplementationDate Then
			ReturnVal = mCatalog.SelectByImplementationDate(ObjId, mImplementationDate)
		Else
			ReturnVal = mCatalog.SelectByEffectivityDate(ObjId, mEffectiveDate)
		End If
		ReturnVal.PayPeriodMgr = CType(mPayPeriodMgr, pbInterfaces2.IPayPeriod)

		Dim MyTax As ITaxDefinition
		Dim I As Int32, J As Int32

		If ReturnVal.TaxObjId = pbTaxObjId.Federal Then
			mSSIndex = -1
			mMCIndex = -1
      mMCSurTaxIndex = -1
      Dim TheName As String
      ' Item 0 is skipped, since the Fed W/H accessors address it directly. Short names match
      ' case-insensitively under Option Compare Text, and a name that is absent leaves its index
      ' at -1.
      For I = 1 To ReturnVal.EmployeeTaxes.Count - 1
        TheName = ReturnVal.EmployeeTaxes.Item(I).TaxDescription.ShortName
        Select Case TheName
          Case "SS"
            mSSIndex = I
          Case "MC"
            mMCIndex = I
          Case "MCST"
            mMCSurTaxIndex = I

        End Select
			Next I
      ' Reset here, so the state object has to be fetched after the federal one to get its own
      ' limit.
      mStateMax = Double.MaxValue
		Else
			' We are loading a state tax object. Find the max earnings using
			' Validate that the object has a single tax bracket. If that bracket's rate
			'   accumulates at zero rate, then it is our max.

			mStateMax = Double.MaxValue

			' Example: one table with brackets starting at 0 at 5%, at 1000 at 3% and at 7000 at
			' 0% gives 7000. A zero-rate bracket starting at 0 is ignored, and across all taxes
			' and tables the smallest qualifying start wins.
			For I = 0 To ReturnVal.EmployeeTaxes.Count - 1
				With ReturnVal.EmployeeTaxes.Item(I).TaxDescription
					For Each MyTax In .TaxDefinitions
						' Only definitions of the TaxTable rate type are scanned; other
						' definitions never lower the state limit.
						If MyTax.TaxRateType = pbTaxRateType.TaxTable Then
							For Each BracketTable As ITaxTable In MyTax.TaxTables
								For Each MyBracket As ITaxBracket In BracketTable
									If MyBracket.TaxRate = 0.0# Then
										If MyBracket.StartingAmt <> 0 Then
											If MyBracket.StartingAmt < mStateMax Then
												mStateMax = MyBracket.StartingAmt
											End If
											' Leaves only the bracket loop, so the remaining
											' tables are still scanned.
											Exit For
										End If
									End If
								Next
							Next
						End If
					Next
				End With
			Next

		End If

		Return ReturnVal

	End Function

	''' <summary>
	''' The same licensed-object list that SelectState searches by abbreviation and the rounding
	''' setters update.
	''' </summary>
	Public ReadOnly Property ValidStates() As pbInterfaces2.ILicensedTaxObjects
		Get
			Return mCatalog.LicensedObjects
		End Get
	End Property

  Public ReadOnly Property Region() As Int32
    Get
      Return mCatalog.Region
    End Get
  End Property

	Public ReadOnly Property TaxCatalogRevision() As String
		Get
			Return mCatalog.TaxCatalogRevisionCode
		End Get
	End Property

  ''' <summary>
  ''' Shared, so the list of years can be read before any wrapper exists.
  ''' </summary>
  Public Shared Shadows ReadOnly Property AvailableYears() As Int32()
    Get
      Return Catalog.AvailableYears
    End Get
  End Property

  Public ReadOnly Property CatalogYear() As Int32
    Get
      Return mCatalog.TaxYear
    End Get
  End Property
	Public ReadOnly Property CatalogRevisions() As ICatalogRevision()
		Get
			Return mCatalog.CatalogRevisions
		End Get
	End Property

  Public ReadOnly Property AllCatalogRevisions() As System.Collections.Generic.List(Of System.Collections.Generic.List(Of ICatalogRevision))
		Get
			Return Catalog.AllCatalogRevisions
		End Get
	End Property


	Public ReadOnly Property PayPeriodMgr() As pbInterfaces2.IPayPeriod
		Get
			Return mPayPeriodMgr
		End Get
	End Property

	Public Property EffectiveDate() As Date
		Get
			Return mEffectiveDate
		End Get
		Set(ByVal Value As Date)

			' Switches selection to effective dates and refetches both objects; the state object
			' is refetched under its current id.
			mEffectiveDate = Value
			mUseImplementationDate = False
			mFedTaxObj = GetTaxObj(pbTaxObjId.Federal)
			mEarningsWrapper.FedTaxObj = GetTaxObj(pbTaxObjId.Federal)
			' This is needed to get the correct version of state tax object. Or have an auto method.
			If mStateTaxObj IsNot Nothing Then
				mStateTaxObj = GetTaxObj(mStateTaxObj.TaxObjId)
			End If


		End Set
	End Property

	Public Property ImplementationDate() As Date
		Get
			Return mImplementationDate
		End Get
		Set(ByVal Value As Date)

			' Mirror of the EffectiveDate setter, switching selection to implementation dates.
			mImplementationDate = Value
			mUseImplementationDate = True
			mFedTaxObj = GetTaxObj(pbTaxObjId.Federal)
			mEarningsWrapper.FedTaxObj = GetTaxObj(pbTaxObjId.Federal)
			' This is needed to get the correct version of the state tax object. Fix by adding an automatic method.
			If mStateTaxObj IsNot Nothing Then
				mStateTaxObj = GetTaxObj(mStateTaxObj.TaxObjId)
			End If


		End Set
	End Property
	Public ReadOnly Property UseingImpDate() As Boolean
		Get
			Return mUseImplementationDate
		End Get
	End Property
	''' <summary>
	''' The date not in use is stored directly and the chosen one goes through its property last, so
	''' the objects are refetched once and the flag ends up matching UseImp.
	''' </summary>
	Public Sub ResetDates(ByVal Eff As Date, ByVal Imp As Date, ByVal UseImp As Boolean)

		If UseImp Then
			mEffectiveDate = Eff
			ImplementationDate = Imp
		Else
			mImplementationDate = Imp
			EffectiveDate = Eff
		End If

	End Sub

	''' <summary>
	''' Selects the state tax object by its abbreviation.
	''' </summary>
	''' <param name="StAbr">Two Character State Abriviation</param>
	''' <remarks></remarks>
	Public Sub SelectState(ByVal StAbr As String)

		' Falls back to the generic state object when no licensed entry matches; if several match,
		' the last one in LicensedObjects wins because the loop does not stop.
		Dim StateTaxObjId As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId = pbTaxObjId.StateGeneric
		Dim lStObj As Altevia.TaxEngine.pbInterfaces2.ITaxObjInfo

		StAbr = StAbr.ToUpper

		For Each lStObj In mCatalog.LicensedObjects
			If lStObj.Abr = StAbr Then
				StateTaxObjId = CType(lStObj.Id, pbTaxObjId)
			End If
		Next

		' XX always selects the generic object, even if a licensed entry uses that abbreviation.
		If StAbr = "XX" Then StateTaxObjId = pbTaxObjId.StateGeneric
		' This is needed to get the correct version of the state tax object. Fix by adding an automatic method


		mStateTaxObj = GetTaxObj(StateTaxObjId)
		' From here on, the earnings use the selected state's pre-tax recognizer instead of the
		' one the constructor created.
		mEarningsWrapper.mEarnings.PreTaxRecognizer = CType(mStateTaxObj, alteviaTaxObject).PreTaxRecognizerWh

		' A new collection on every call, so local taxes from a previously selected state never
		' carry over.
		mOtherTaxes = New alteviaTaxes
		mHasOtherTaxes = False

		' This flag decides whether every withholding accessor reads EmployeeTaxes(0) or falls
		' back to 0, an empty string or Nothing.
		mHasWithholding = mStateTaxObj.HasWHTax


		' Code to connect State Object Allowances to wrapper originally done manually

		Dim MyTaxes As ITaxes
		Dim MyOtherTax As ITax
		Dim I As Int32, J As Int32

		' Defaults before the scan: no allowance fields, quantity subtype, index -1.
		mHasAllow1 = False
		mAllow1IsQty = True
		mAllow1Index = -1
		mHasAllow2 = False
		mAllow2IsQty = True
		mAllow2Index = -1

		MyTaxes = mStateTaxObj.EmployeeTaxes

		For I = 0 To MyTaxes.Count - 1
			MyOtherTax = MyTaxes.Item(I)
			' Only the tax type decides the grouping: W2-type taxes supply allowance prompts,
			' EIC-type taxes are skipped, and all others become local taxes.
			Select Case MyOtherTax.TaxDescription.TaxType
				Case pbTaxType.W2
					' This code must find the first two allowance fields
					With MyOtherTax.TaxDescription
						For J = 0 To .UIPrompts.Count - 1
							With .UIPrompts.Item(J)
								' The first allowance prompt fills slot 1 and each later one
								' overwrites slot 2, so with three allowance prompts the third
								' ends up as Allow2.
								If .Type = pbPromptType.Allowance Then
									If Not mHasAllow1 Then
										mHasAllow1 = True
										mAllow1Index = J
										If .SubType = pbPromptSubType.Dollars Then mAllow1IsQty = False
									Else
										mHasAllow2 = True
										mAllow2Index = J
										If .SubType = pbPromptSubType.Dollars Then mAllow2IsQty = False
									End If

								End If
							End With
						Next J
					End With
				Case pbTaxType.EIC
					' Handled by the state EIC properties
				Case Else
					' Here we load local taxes
					mHasOtherTaxes = True
					' Local taxes keep the order of EmployeeTaxes: StLocTax1 reads index 0,
					' StLocTax2 index 1, and so on.
					mOtherTaxes.Add(CType(MyOtherTax, alteviaTax))
			End Select

		Next I

	End Sub

  Public Property NetPay() As Double
    Get

      ' A locked value is the caller's target and is returned unchanged; otherwise the getter
      ' recomputes mNetPay, so reading NetPay also overwrites that field.
      If NetPayLocked Then Return mNetPay

      ' Example: earnings 1000, federal taxes 150 plus an EIC of 20, state tax 40, pre-tax plans
      ' 50, after-tax deductions 10 and no imputed amount give 1000 + 20 - 150 - 40 - 50 - 10 =
      ' 770.
      mNetPay = mEarningsWrapper.TotalEarnings
      ' This code sums the Employee taxes both minuses and pluses
      Dim MyTax As pbInterfaces2.ITax
      ' EIC-type taxes are added back and every other employee tax is subtracted, in both the
      ' federal and the state lists.
      For Each MyTax In mFedTaxObj.EmployeeTaxes
        If MyTax.TaxDescription.TaxType = pbTaxType.EIC Then
          mNetPay += MyTax.Tax
        Else
          mNetPay -= MyTax.Tax
        End If
      Next MyTax
      For Each MyTax In mStateTaxObj.EmployeeTaxes
        If MyTax.TaxDescription.TaxType = pbTaxType.EIC Then
          mNetPay += MyTax.Tax
        Else
          mNetPay -= MyTax.Tax
        End If
      Next MyTax
      Dim I As Int32
      For I = 0 To mEarningsWrapper.mPreTaxPlans.Count - 1
				mNetPay -= mEarningsWrapper.mPreTaxPlans.Item(I).Amount
			Next I


		mNetPay -= TotalAfterTaxDeds


    mNetPay -= mEarningsWrapper.ImputedAmount


		Return mNetPay

  End Get
  Set(ByVal Value As Double)
    ' Assigning a target locks net pay, so the next Calculate runs GrossUp toward it.
    mNetPay = Value
    mNetPayLocked = True
  End Set
  End Property

  Public ReadOnly Property NetPayDesc() As String()
    Get


      Dim Retval As New System.Collections.Generic.List(Of String)
      Dim Record As String = ""

      ' Builds the same total as the NetPay getter step by step, writing into mNetPay as it goes.
      ' Each non-zero step adds one line, with amounts in the current culture's currency format.
      mNetPay = mEarningsWrapper.TotalEarnings
      Dim PrevTotal = mNetPay
      Dim Difference As Double = 0
      Record = String.Format("Total Earnings is: {0:C}", mNetPay)
      Retval.Add(Record)

      ' Example: earnings 1000 and plans of 50 produce a line saying 1000 less 50 is 950;
      ' PrevTotal then carries 950 into the federal line.
      For I As Int32 = 0 To mEarningsWrapper.mPreTaxPlans.Count - 1
        Difference += mEarningsWrapper.mPreTaxPlans.Item(I).Amount
      Next
      If difference <> 0 Then
        mNetpay -= Difference
        Record = String.Format("{0:C} less Pre-Tax contributions of {1:C} is {2:C}", PrevTotal, Difference, mNetPay)
        Retval.Add(Record)
        PrevTotal = mNetPay
        Difference = 0
      End If

      ' This code sums the Employee taxes both minuses and pluses
      Dim MyTax As pbInterfaces2.ITax
      For Each MyTax In mFedTaxObj.EmployeeTaxes
        If MyTax.TaxDescription.TaxType = pbTaxType.EIC Then
          ' EIC amounts reduce the difference, so an EIC larger than the other federal taxes shows
          ' as a negative deduction in the text.
          Difference -= MyTax.Tax
        Else
          Difference += MyTax.Tax
        End If
      Next MyTax
      If Difference <> 0 Then
        mNetpay -= Difference
        Record = String.Format("{0:C} less Federal Taxes of {1:C} is {2:C}", PrevTotal, Difference, mNetPay)
        Retval.Add(Record)
        PrevTotal = mNetPay
        Difference = 0
      End If

      For Each MyTax In mStateTaxObj.EmployeeTaxes
        If MyTax.TaxDescription.TaxType = pbTaxType.EIC Then
          Difference -= MyTax.Tax
        Else
          Difference += MyTax.Tax
        End If
      Next MyTax
      If Difference <> 0 Then
        mNetpay -= Difference
        Record = String.Format("{0:C} less State Taxes of {1:C} is {2:C}", PrevTotal, Difference, mNetPay)
        Retval.Add(Record)
        PrevTotal = mNetPay
        Difference = 0
      End If


      Difference = mEarningsWrapper.ImputedAmount
      If Difference <> 0 Then
        mNetpay -= Difference
        Record = String.Format("{0:C} less Imputed Earnings of {1:C} is {2:C}", PrevTotal, Difference, mNetPay)
        Retval.Add(Record)
        PrevTotal = mNetPay
        Difference = 0
      End If

      ' TotalAfterTaxDeds is recomputed on each read from the current earnings, so the subtraction
      ' and the text use the same amount.
      If TotalAfterTaxDeds <> 0 Then
        mNetpay -= TotalAfterTaxDeds
        Record = String.Format("{0:C} less Voluntary Contributions of {1:C} is {2:C}", PrevTotal, TotalAfterTaxDeds, mNetPay)
        Retval.Add(Record)
        PrevTotal = mNetPay
        Difference = 0
      End If

      If Retval.Count = 0 Then
        Retval.Add("No Net Pay descriptions available")
      End If
      Return Retval.ToArray
    End Get
  End Property

  Public Property NetPayLocked() As Boolean
    Get
      Return mNetPayLocked
    End Get
    Set(ByVal value As Boolean)
			' The flag is stored before the event, so handlers already see net pay unlocked. They
			' receive the old gross-up line index, which is then cleared to -1 so the next GrossUp
			' assigns a line again.
			mNetPayLocked = value
			If value = False Then
				RaiseEvent NetPayUnlocked(Me.Earnings.GrossUpLine)
        Me.Earnings.GrossUpLine = -1
      End If
    End Set
  End Property
  ''' <summary>
  ''' Sums the earnings and pre-tax plans, calculates the federal taxes and then the state's, and
  ''' grosses up when a target net pay is locked and no gross-up is already running.
  ''' </summary>
  Public Sub Calculate()

    ' Earnings are summed before the federal object runs so it sees current totals, and the state
    ' step follows the federal one.
    mEarningsWrapper.Calculate()

    mFedTaxObj.EarningsWrapper = mEarningsWrapper
    mFedTaxObj.DescribeCalc = mDescribeCalc
    mFedTaxObj.Calculate()

    CalculateStateOnly()

    If mNetPayLocked AndAlso Not mDoingGrossup Then
      ' GrossUp calls back here on each pass and raises CalcCompleted when it ends.
      GrossUp()
    ElseIf Not mDoingGrossup Then
      RaiseEvent CalcCompleted()
    End If

  End Sub

  Public Sub CalculateStateOnly()

    ' Skipped entirely while Loading is set, so a Calculate during loading leaves the previous
    ' state results in place.
    If Loading Then
      Return
    End If

    If Not mStateTaxObj Is Nothing Then

			' The state object gets the current earnings, DescribeCalc and the federal object, whose
			' taxes some states read, before each calculation.
			mStateTaxObj.EarningsWrapper = mEarningsWrapper
      mStateTaxObj.DescribeCalc = mDescribeCalc
      CType(mStateTaxObj, alteviaTaxObject).FedTaxObj = CType(mFedTaxObj, alteviaTaxObject)

      mStateTaxObj.Calculate()

    End If

  End Sub

	''' <summary>
	''' Deduction rates are fractions accepted only through CkRate; the amounts derived from them
	''' are recomputed on every read.
	''' </summary>
	Private mCalcDed1Rate As Double
	Private mCalcDed2Rate As Double
	Private mOtherAfterTaxDeds As Double
	Private mUse401Limit As Boolean
  ''' <summary>
  ''' Finds the gross-up line amount that makes NetPay equal the locked target by repeated full
  ''' calculations. Each pass adds 1.25 times the remaining shortfall to the guess for total
  ''' earnings.
  ''' </summary>
  Private Sub GrossUp()

		Static NetpayDiff(3) As Double
    Dim cnt As Int32
    Dim LineIndex As Int32
    Dim GrossupEquation As Double

    Dim GrossUpLine As IEarningsLine = Nothing
    Dim InitEarns As Double
    Dim InitNetPay As Double
    Dim CurrentDiff As Double
    Dim SavedDescribeCalc As Boolean

    'Cache the Local Net Pay Diff

    InitNetPay = NetPay
    ' NetPay is read while still locked, so it returns the target; starting CurrentDiff at the
    ' full target makes the first guess 1.25 times the target.
    CurrentDiff = InitNetPay

    ' The field is cleared directly rather than through the property, so NetPayUnlocked is not
    ' raised and the gross-up line is kept, while later NetPay reads now compute a value.
    mNetPayLocked = False
    ' Turn off Descriptions
    SavedDescribeCalc = mDescribeCalc
    mDescribeCalc = False
    mDoingGrossup = True

    ' InitEarns ends up as the earnings outside the gross-up line, since an existing line's own
    ' amount is subtracted below.
    InitEarns = mEarningsWrapper.TotalEarnings

    With mEarningsWrapper.mEarnings
      ' With fewer than 20 lines, a new zero line is added. Otherwise a zero-amount line is
      ' reused, with the last one found winning, and a line is added only when none is zero.
      If .GrossUpLine = -1 Then
        ' Find a unique designation for an earnings line
        If .EarningLines.Count < 20 Then
          ' Add a new line
          GrossUpLine = .Add(0.0#)
          ' The designation is stored as a position in EarningLines.
          .GrossUpLine = .EarningLines.Count - 1
        Else
          ' See if there is a zero amount line and use it
          For LineIndex = 0 To .EarningLines.Count - 1
            If .EarningLines(LineIndex).Amount = 0 Then
              GrossUpLine = .EarningLines(LineIndex)
              .GrossUpLine = LineIndex
            End If
          Next
          If GrossUpLine Is Nothing Then
            GrossUpLine = .Add(0.0#)
            .GrossUpLine = .EarningLines.Count - 1
          End If
        End If

        RaiseEvent GrossUpLineAssigned()

        ' Lets pending window messages be processed before the passes start.
        System.Windows.Forms.Application.DoEvents()
      Else
        ' A line already assigned by an earlier gross-up is reused, and its current amount was
        ' taken out of InitEarns so it is not counted twice.
        GrossUpLine = .EarningLines.Item(.GrossUpLine)
        InitEarns -= GrossUpLine.Amount
      End If
    End With

    ' Iterate to try to find the earnings total that balances to the net pay
    Do

      ' Example: target 800, no other earnings. The first pass sets the line to 1000; if net pay
      ' comes out at 780, the shortfall of 20 raises the next total to 1025, and so on until the
      ' gap is under 0.002.
      GrossupEquation = RoundIt(GrossupEquation + 1.25 * CurrentDiff)
      GrossUpLine.Amount = GrossupEquation - InitEarns
      ' The nested Calculate sees mDoingGrossup set, so it neither re-enters GrossUp nor raises
      ' CalcCompleted.
      Me.Calculate()

      ' Adjust the iteration
      CurrentDiff = InitNetPay - Me.NetPay

      NetpayDiff(0) = NetpayDiff(1)
      NetpayDiff(1) = NetpayDiff(2)
      NetpayDiff(2) = NetpayDiff(3)
      NetpayDiff(3) = CurrentDiff

      cnt += 1
      ' After 61 passes without meeting the 0.002 tolerance, the gross-up stops, leaves net pay
      ' unlocked with the last guess in place, and still raises CalcCompleted.
      If cnt > 60 Then
        ' Somehow we screwed up. Cap the iteraion
        mDoingGrossup = False
        mNetPayLocked = False
        RaiseEvent CalcCompleted()

        Exit Sub
      End If
    Loop Until System.Math.Abs(CurrentDiff) < 0.002

    mDescribeCalc = SavedDescribeCalc
    ' Descriptions were suppressed during the passes, so one more Calculate runs with them on when
    ' the caller wanted them; mDoingGrossup is still set, so that run does not recurse or raise
    ' early.
    If SavedDescribeCalc Then Calculate()
    mDoingGrossup = False
    ' The lock is restored so NetPay keeps returning the target, which the final calculation now
    ' matches within 0.002.
    mNetPayLocked = True
    RaiseEvent CalcCompleted()
  End Sub

	Public Property DescribeCalc() As Boolean
		Get
			Return mDescribeCalc
		End Get
		Set(ByVal value As Boolean)
			mDescribeCalc = value
		End Set
	End Property


	Public Property EstimatedAnnualEarnings() As Double
		Get
			Return mEstimatedAnnualEarnings
		End Get
		Set(ByVal value As Double)

			' Rounded to cents on the way in, as the amount setters here do.
			mEstimatedAnnualEarnings = RoundIt(value)

		End Set
	End Property

	Public Property MarginalMode() As Boolean
		Get
			Return mMarginalMode
		End Get
		Set(ByVal value As Boolean)
			mMarginalMode = value
		End Set
	End Property

  Public Property Use401Limit() As Boolean
    Get
      Return mUse401Limit
    End Get
    Set(ByVal Value As Boolean)
      mUse401Limit = Value
    End Set
  End Property

	Public Property CalcDed1Rate() As Double
		Get
			Return mCalcDed1Rate
		End Get
		Set(ByVal Value As Double)
			' An invalid rate keeps the previous value and reports InvalidTaxRate instead of
			' throwing; every rate setter that calls CkRate follows this pattern.
			If CkRate(Value) Then
				mCalcDed1Rate = Value
			Else
				SetError(pbError.InvalidTaxRate)
			End If
		End Set
	End Property

	Public ReadOnly Property CalcDed1Amt() As Double
		Get
			' Example: a rate of 0.05 on total earnings of 1000, with the wrapper's item 4 at 200,
			' gives 0.05 * 800 = 40.
			Return RoundIt(mCalcDed1Rate * (mEarningsWrapper.TotalEarnings - mEarningsWrapper(4)))
		End Get
	End Property

	Public Property CalcDed2Rate() As Double
		Get
			Return mCalcDed2Rate
		End Get
		Set(ByVal Value As Double)
			If CkRate(Value) Then
				mCalcDed2Rate = Value
			Else
				SetError(pbError.InvalidTaxRate)
			End If
		End Set
	End Property

	Public ReadOnly Property CalcDed2Amt() As Double
		Get
			' Same formula as CalcDed1Amt, but the wrapper's item 5 is excluded instead.
			Return RoundIt(mCalcDed2Rate * (mEarningsWrapper.TotalEarnings - mEarningsWrapper(5)))
		End Get
	End Property

	Public Property OtherAfterTaxDeds() As Double
		Get
			Return mOtherAfterTaxDeds
		End Get
		Set(ByVal Value As Double)
			mOtherAfterTaxDeds = RoundIt(Value)
		End Set
	End Property

	Public ReadOnly Property TotalAfterTaxDeds() As Double
		Get
			' Recomputed on every read, so NetPay and NetPayDesc see deduction amounts that follow
			' the latest earnings.
			Return mOtherAfterTaxDeds + CalcDed1Amt + CalcDed2Amt
		End Get
	End Property

	Public ReadOnly Property ImputedAmount() As Double
		Get
			Return mEarningsWrapper.ImputedAmount
		End Get
	End Property


	Public ReadOnly Property PreTaxRetirementTotal() As Double
		Get
      With mEarningsWrapper.mPreTaxPlans
        Return .PlanAmount(pbPreTaxType.Plan401kCatchUp) + .PlanAmount(pbPreTaxType.Section401K)
			End With
		End Get
	End Property

	Public ReadOnly Property PreTaxMedicalTotal() As Double
		Get
      With mEarningsWrapper.mPreTaxPlans
        Dim ReturnVal As Double = 0
        Dim I As pbInterfaces2.pbPreTaxType
        ' Sums every pre-tax type whose enum value lies from PreTaxMedical through PreTaxLiving,
        ' so the result depends on the enum's order.
        For I = pbPreTaxType.PreTaxMedical To pbPreTaxType.PreTaxLiving
          ReturnVal += .PlanAmount(I)
        Next
				Return ReturnVal
			End With

		End Get
	End Property


#Region "Employee TaxData"
	' Employee's Major Tax Datum
	Public WriteOnly Property YrToDateEarnings() As Double
		Set(ByVal value As Double)
			' Sends the same amount to every federal and state tax; the specific setters can then
			' set individual taxes differently.
			FedYrToDateEarn = value
			StYearToDateEarn = value
		End Set
	End Property

	Public Property TwoJobFlag() As Boolean
		Get
			Return mTwoJobFlag
		End Get
		Set(ByVal value As Boolean)
			mTwoJobFlag = value
		End Set
	End Property

#End Region

#Region "Federal Taxes"
	' Federal Data Methods

	Public WriteOnly Property FedYrToDateEarn() As Double
		Set(ByVal value As Double)
			Dim I As Int32

			' Rounded once and then written to every federal employee tax.
			value = RoundIt(value)

			For I = 0 To mFedTaxObj.EmployeeTaxes.Count - 1
				mFedTaxObj.EmployeeTaxes(I).YearToDateEarnings = value
			Next I
		End Set
	End Property

	'Federal Withholding
#Region "Fed W/H"
	Public Property FedMaritalStatus() As String
		Get
			Return CStr(mFedTaxObj.EmployeeTaxes(0).PromptValues(0)).ToString
		End Get
		Set(ByVal Value As String)
			Try
				' Stored in upper case; any exception from the prompt assignment becomes an
				' InvalidMaritalStatus error instead of propagating.
				mFedTaxObj.EmployeeTaxes(0).PromptValues(0) = UCase(Value)
			Catch ex As Exception
				SetError(pbError.InvalidMaritalStatus)
			End Try
		End Set
	End Property

	Public ReadOnly Property FedAllowName() As String
		Get
			Return mFedTaxObj.EmployeeTaxes(0).TaxDescription.UIPrompts.Item(1).Desc
		End Get
	End Property

	Public Property FedAllowances() As Int32
		Get
			Return CInt(mFedTaxObj.EmployeeTaxes(0).PromptValues(1))
		End Get
		Set(ByVal Value As Int32)
			' Accepts 0 to 999; any other value leaves the prompt unchanged and reports
			' InvalidAllowances.
			If Value < 0 Or Value > 999 Then
				SetError(pbError.InvalidAllowances)
			Else
				mFedTaxObj.EmployeeTaxes(0).PromptValues(1) = Value
			End If
		End Set
	End Property

	Public Property FedAddedWH() As Double
		Get
			Return mFedTaxObj.EmployeeTaxes(0).AddedTax
		End Get
		Set(ByVal Value As Double)
			' Rounded to cents; no range check applies to added withholding.
			mFedTaxObj.EmployeeTaxes(0).AddedTax = RoundIt(Value)
		End Set
	End Property

	Public ReadOnly Property FedDeftSupRate() As Double
		Get
			Return mFedTaxObj.DeftSupRate
		End Get
	End Property

	Public Property FedFlatRate() As Double
		Get
			Return mFedTaxObj.EmployeeTaxes(0).OverRideRate
		End Get
		Set(ByVal Value As Double)
			' A rate outside -1 to 1 reports InvalidTaxRate and keeps the previous override.
			If CkRate(Value) Then
				mFedTaxObj.EmployeeTaxes(0).OverRideRate = Value
			Else
				SetError(pbError.InvalidTaxRate)
			End If
		End Set
	End Property
	Public ReadOnly Property FedWHTaxableEarn() As Double
		Get
			Return mFedTaxObj.EmployeeTaxes(0).TaxableEarnings
		End Get
	End Property
	Public Property FedWH() As Double
		Get
			Return mFedTaxObj.EmployeeTaxes(0).Tax
		End Get
		Set(ByVal Value As Double)
			' Setting the amount also locks it; FedWHLocked or ResetEngine clears the lock.
			mFedTaxObj.EmployeeTaxes(0).Tax = RoundIt(Value)
			mFedTaxObj.EmployeeTaxes(0).Locked = True
		End Set
	End Property

	Public Property FedWHLocked() As Boolean
		Get
			Return mFedTaxObj.EmployeeTaxes(0).Locked
		End Get
		Set(ByVal Value As Boolean)
			mFedTaxObj.EmployeeTaxes(0).Locked = Value
		End Set
	End Property

#End Region

	Public Property FedAEIC() As Double
		Get
			Return mFedTaxObj.EmployeeTaxes(1).Tax
		End Get
		Set(ByVal Value As Double)
			mFedTaxObj.EmployeeTaxes(1).Tax = RoundIt(Value)
			mFedTaxObj.EmployeeTaxes(1).Locked = True
        End Set
    End Property

    Public Property FedAeicLocked() As Boolean
        Get
            Return mFedTaxObj.EmployeeTaxes(1).Locked
        End Get
        Set(ByVal Value As Boolean)
            mFedTaxObj.EmployeeTaxes(1).Locked = Value
        End Set
    End Property

#Region "FICA Social Security"
	Public ReadOnly Property FedSSTotalEarn() As Double
		Get
			Return mEarningsWrapper.TotalEarnings - mEarningsWrapper(8)
		End Get
	End Property

	Public WriteOnly Property FedSSYrToDateEarn() As Double
		Set(ByVal Value As Double)
			Value = RoundIt(Value)
			' Relies on GetTaxObj having found an SS tax; while mSSIndex is -1 there is no SS slot
			' to address.
			mFedTaxObj.EmployeeTaxes(mSSIndex).YearToDateEarnings = Value
		End Set
	End Property

	Public ReadOnly Property FedSSTaxableEarn() As Double
		Get
			Return mFedTaxObj.EmployeeTaxes(mSSIndex).TaxableEarnings
		End Get
	End Property

	Public Property FedSSTax() As Double
		Get
			Return mFedTaxObj.EmployeeTaxes(mSSIndex).Tax
		End Get
		Set(ByVal Value As Double)
			mFedTaxObj.EmployeeTaxes(mSSIndex).Tax = RoundIt(Value)
			mFedTaxObj.EmployeeTaxes(mSSIndex).Locked = True
		End Set
	End Property

	Public Property FedSSLocked() As Boolean
		Get
			Return mFedTaxObj.EmployeeTaxes(mSSIndex).Locked
		End Get
		Set(ByVal Value As Boolean)
			mFedTaxObj.EmployeeTaxes(mSSIndex).Locked = Value
		End Set
	End Property

#End Region


#Region "Medicare"

	Public ReadOnly Property FedMediCareTotalEarn() As Double
		Get
			Return mEarningsWrapper.TotalEarnings - mEarningsWrapper(9)
		End Get
	End Property

	Public ReadOnly Property FedMediCareTaxablelEarn() As Double
		Get
			Return mFedTaxObj.EmployeeTaxes(mMCIndex).TaxableEarnings
		End Get
	End Property

	Public WriteOnly Property FedMediCareYrToDateEarn() As Double
		Set(ByVal Value As Double)
			Value = RoundIt(Value)
			mFedTaxObj.EmployeeTaxes(mMCIndex).YearToDateEarnings = Value
		End Set
	End Property

	Public Property FedMediCareTax() As Double
		Get
			Return mFedTaxObj.EmployeeTaxes(mMCIndex).Tax
		End Get
		Set(ByVal Value As Double)
			mFedTaxObj.EmployeeTaxes(mMCIndex).Tax = RoundIt(Value)
			mFedTaxObj.EmployeeTaxes(mMCIndex).Locked = True
		End Set
	End Property

	Public Property FedMediCareLocked() As Boolean
		Get
			Return mFedTaxObj.EmployeeTaxes(mMCIndex).Locked
		End Get
		Set(ByVal Value As Boolean)
			mFedTaxObj.EmployeeTaxes(mMCIndex).Locked = Value
		End Set
	End Property
	Public ReadOnly Property FedMedicareTotalTax() As Double
		Get
			' The surtax part reads 0 when the federal object has no MCST tax.
			Return FedMediCareTax + FedMediCareSurTax
		End Get
	End Property

  Public Property FedMediCareSurTax() As Double
    Get
      ' Every surtax accessor checks mMCSurTaxIndex, so an object without an MCST tax reads 0 or
      ' False and ignores writes.
      If mMCSurTaxIndex <> -1 Then
        Return mFedTaxObj.EmployeeTaxes(mMCSurTaxIndex).Tax
      Else
        Return 0
    End If

    End Get
    Set(ByVal Value As Double)
			If mMCSurTaxIndex <> -1 Then
        mFedTaxObj.EmployeeTaxes(mMCSurTaxIndex).Tax = RoundIt(Value)
        mFedTaxObj.EmployeeTaxes(mMCSurTaxIndex).Locked = True
			End If

    End Set
  End Property

	Public Property FedMediCareSurLocked() As Boolean

    Set(ByVal Value As Boolean)
      If mMCSurTaxIndex <> -1 Then
        mFedTaxObj.EmployeeTaxes(mMCSurTaxIndex).Locked = Value
      End If
		End Set
    Get
      If mMCSurTaxIndex <> -1 Then
        Return mFedTaxObj.EmployeeTaxes(mMCSurTaxIndex).Locked
			Else
        Return False
      End If

    End Get
  End Property

#End Region

	Public ReadOnly Property FedRequestsWholeDollarRounding() As Boolean
		Get
			Return mFedTaxObj.ReqWholeDollarRounding
		End Get
	End Property


	Public Property FedUseWholeDollarRounding() As Boolean
		Get
      Return mFedTaxObj.EmployeeTaxes(0).WholeDollarRound
    End Get
		Set(ByVal Value As Boolean)
      ' The choice is also copied to the federal entry of the catalog's licensed-object list, so
      ' that entry's RoundingApplies reflects it.
      mFedTaxObj.EmployeeTaxes(0).WholeDollarRound = Value
      ' Find the catalog version.
      Dim Tst As Altevia.TaxEngine.pbInterfaces2.ITaxObjInfo
      For Each Tst In mCatalog.LicensedObjects
        ' Only the first federal entry is updated.
        If Tst.Id = pbTaxObjId.Federal Then
          Tst.RoundingApplies = Value
          Exit For
        End If

      Next

    End Set
	End Property

	Public ReadOnly Property FedTaxGuide() As String
		Get
			Return mFedTaxObj.TaxGuideName
		End Get
	End Property

	Public ReadOnly Property FedTaxGuideLink() As String
		Get
			Return mFedTaxObj.TaxGuideLink
		End Get
	End Property

	Public ReadOnly Property FedW4Name() As String
		Get
			Return mFedTaxObj.W4Name
		End Get
	End Property

	Public ReadOnly Property FedW4Link() As String
		Get
			Return mFedTaxObj.W4Link
		End Get
	End Property
#End Region

#Region "State Taxes"

	' State Data Methods

	Public WriteOnly Property StYearToDateEarn() As Double
		Set(ByVal Value As Double)
			Dim MyTax As pbInterfaces2.ITax
			If Not mStateTaxObj Is Nothing Then
				For Each MyTax In mStateTaxObj.EmployeeTaxes
					' Skipped when no state object exists; otherwise every state employee tax,
					' local ones included, gets the rounded amount.
					MyTax.YearToDateEarnings = RoundIt(Value)
				Next
			End If
		End Set
	End Property

	Public ReadOnly Property StMarStatusDescs() As pbInterfaces2.IPickList
		Get
			' Returns Nothing for states without withholding, so callers check before reading the
			' pick list.
			If mHasWithholding Then
				Return (mStateTaxObj.EmployeeTaxes(0).TaxDescription.UIPrompts(0).PickList)
			Else
				Return Nothing
			End If
		End Get
	End Property

	Public Property StMaritalStatus() As String
		Get
			' Reads prompt 0 of the first state tax; the setter upper-cases the value and maps
			' failures to InvalidMaritalStatus, as the federal one does.
			Return CStr(mStateTaxObj.EmployeeTaxes(0).PromptValues(0)).ToString
		End Get
		Set(ByVal Value As String)
			Try
				mStateTaxObj.EmployeeTaxes(0).PromptValues(0) = UCase(Value)
			Catch ex As Exception
				SetError(pbError.InvalidMaritalStatus)
			End Try
		End Set
	End Property

	Public ReadOnly Property StHasLowIncomeExemption() As Boolean
		Get
			Return mStateTaxObj.HasLowIncomeExemption
		End Get
	End Property

	Public ReadOnly Property StHasWHTax() As Boolean
		Get
			Return mHasWithholding
		End Get
	End Property

	Public WriteOnly Property StApplyLowIncomeExemption() As Boolean
		Set(ByVal Value As Boolean)
			mStateTaxObj.ApplyLowIncomeExemption = Value
		End Set
	End Property

	Public ReadOnly Property StLowIncomeExemptionAmt() As Double
		Get
			Return mStateTaxObj.LowIncomeExemptionAmt
		End Get
	End Property

	Public ReadOnly Property StCurCalcBelowExemption() As Boolean
		Get
			Return mStateTaxObj.AmtBelowExemption
		End Get
	End Property

	Public ReadOnly Property StAllow1Name() As String
    Get
      ' Needs both withholding and an allowance prompt; without either, the name is empty and the
      ' value 0.
      If mHasWithholding Then
        Dim TaxDescrip As pbInterfaces2.ITaxDescription = mStateTaxObj.EmployeeTaxes(0).TaxDescription
        If mHasAllow1 Then
          Return TaxDescrip.UIPrompts.Item(mAllow1Index).Desc
        Else
          Return ""
        End If

      Else
        Return ""
      End If

    End Get
  End Property

  Public Property StAllow1() As Double
    Get
      If mHasWithholding Then
        If mHasAllow1 Then
          Return CDbl(mStateTaxObj.EmployeeTaxes(0).PromptValues(mAllow1Index))
        Else
          Return 0
        End If
      Else
        Return 0
      End If


    End Get
    Set(ByVal Value As Double)
      If mHasWithholding Then
          If mHasAllow1 Then
          ' Negative allowances are refused with InvalidAllowances; with no withholding or no
          ' allowance prompt, the value is dropped without an error.
          If Value < 0 Then
            SetError(pbError.InvalidAllowances)
          Else
            mStateTaxObj.EmployeeTaxes(0).PromptValues(mAllow1Index) = Value
          End If
	End If
	End If

    End Set
  End Property

  Public ReadOnly Property StAllow2Name() As String
    Get
      If mHasWithholding Then
        Dim TaxDescrip As pbInterfaces2.ITaxDescription = mStateTaxObj.EmployeeTaxes(0).TaxDescription
        If mHasAllow2 Then
          Return TaxDescrip.UIPrompts.Item(mAllow2Index).Desc
        Else
          Return ""
        End If
      Else
        Return ""
      End If

    End Get
  End Property

  Public Property StAllow2() As Double
    Get
      If mHasWithholding Then
        If mHasAllow2 Then
          Return CDbl(mStateTaxObj.EmployeeTaxes(0).PromptValues(mAllow2Index))
        Else
          Return 0
        End If
      Else
        Return 0
      End If


    End Get
    Set(ByVal Value As Double)
      If mHasWithholding Then
          If mHasAllow2 Then
          If Value < 0 Then
            SetError(pbError.InvalidAllowances)
          Else
            mStateTaxObj.EmployeeTaxes(0).PromptValues(mAllow2Index) = Value
          End If
	End If
	End If

    End Set
  End Property

  Public Property StAddedWH() As Double
		Get
      ' When the state has no withholding, the getter reaches its end without a Return and yields
      ' 0, the default for Double.
      If mHasWithholding Then
          Return mStateTaxObj.EmployeeTaxes(0).AddedTax
        
        End If
    End Get
		Set(ByVal Value As Double)
      If mHasWithholding Then
          ' Rounded to cents; ignored when the state has no withholding.
          mStateTaxObj.EmployeeTaxes(0).AddedTax = RoundIt(Value)
        
      End If
    End Set
  End Property

	Public ReadOnly Property StDeftSupRate() As Double
		Get
			Return mStateTaxObj.DeftSupRate
		End Get
	End Property

  Public Property StFlatRate() As Double
    Get
      If mHasWithholding Then
        ' For pbTaxObjId.Arizona the rate goes through AZRate instead of OverRideRate.
        If mStateTaxObj.TaxObjId = pbTaxObjId.Arizona Then
          Return AZRate
        Else

				  Return mStateTaxObj.EmployeeTaxes(0).OverRideRate
			  End If
		  Else
			  Return 0
      End If

    End Get
    Set(ByVal Value As Double)
      ' The rate check runs before the Arizona branch, so both paths reject values outside -1 to
      ' 1.
      If CkRate(Value) Then
        If mStateTaxObj.TaxObjId = pbTaxObjId.Arizona Then
					AZRate = Value
				Else
					mStateTaxObj.EmployeeTaxes(0).OverRideRate = Value

				End If
			Else
				SetError(pbError.InvalidTaxRate)
			End If
		End Set
	End Property


	Public ReadOnly Property StWHTaxableEarn() As Double
		Get
			If mHasWithholding Then
				Return mStateTaxObj.EmployeeTaxes(0).TaxableEarnings
			Else
				Return 0
			End If
		End Get
	End Property


  Public Property StWH() As Double
    Get
      If mHasWithholding Then
          Return mStateTaxObj.EmployeeTaxes(0).Tax
        Else
          Return 0
      End If

    End Get
    Set(ByVal Value As Double)
      If mHasWithholding Then
        ' As with FedWH, setting the amount also locks it.
        mStateTaxObj.EmployeeTaxes(0).Tax = RoundIt(Value)
        mStateTaxObj.EmployeeTaxes(0).Locked = True
				
      End If
    End Set
  End Property

  Public Property StWHLocked() As Boolean
    Get
      If mHasWithholding Then
          Return mStateTaxObj.EmployeeTaxes(0).Locked
        Else
          ' Return 0 converts to False.
          Return 0
      End If

    End Get
    Set(ByVal Value As Boolean)
      If mHasWithholding Then
        mStateTaxObj.EmployeeTaxes(0).Locked = Value
      End If
    End Set
  End Property

  '' MA EIC
  Public Property StAEIC() As Double
    Get
      ' The state EIC is expected as the second employee tax; it is used only when withholding
      ' exists, at least two taxes exist and item 1 is of EIC type.
      Dim MyTaxes As ITaxes = mStateTaxObj.EmployeeTaxes
      If mHasWithholding AndAlso
        MyTaxes.Count > 1 AndAlso
        MyTaxes.Item(1).TaxDescription.TaxType = pbTaxType.EIC Then
          Return MyTaxes.Item(1).Tax
        Else
          Return 0
      End If

    End Get
    Set(ByVal Value As Double)
      Dim MyTaxes As ITaxes = mStateTaxObj.EmployeeTaxes
      If mHasWithholding AndAlso
        MyTaxes.Count > 1 AndAlso
        MyTaxes.Item(1).TaxDescription.TaxType = pbTaxType.EIC Then
          MyTaxes.Item(1).Tax = RoundIt(Value)
          MyTaxes.Item(1).Locked = True
      End If
      MyTaxes = Nothing
    End Set
  End Property

  Public Property StAeicLocked() As Boolean
    Get
      Dim MyTaxes As ITaxes = mStateTaxObj.EmployeeTaxes
      If mHasWithholding AndAlso
        MyTaxes.Count > 1 AndAlso
        MyTaxes.Item(1).TaxDescription.TaxType = pbTaxType.EIC Then
          Return MyTaxes.Item(1).Locked
        Else
          Return 0
      End If

    End Get
    Set(ByVal Value As Boolean)
      Dim MyTaxes As ITaxes = mStateTaxObj.EmployeeTaxes
      If mHasWithholding AndAlso
        MyTaxes.Count > 1 AndAlso
        MyTaxes.Item(1).TaxDescription.TaxType = pbTaxType.EIC Then
          MyTaxes.Item(1).Locked = Value
      End If
      MyTaxes = Nothing
    End Set
  End Property

	' Start of code to automate locality taxes.

	Public ReadOnly Property StLocalTaxes() As pbInterfaces2.ITaxes
		Get
			' Nothing until SelectState has run at least once.
			Return mOtherTaxes
		End Get
	End Property

	Public Property StLocTax1Locked() As Boolean
		Get
			' mHasOtherTaxes becomes True only together with an Add, so slot 0 exists whenever it
			' is set; the higher slots also check Count.
			If mHasOtherTaxes Then
				Return mOtherTaxes.Item(0).Locked
			Else
				Return 0
			End If

		End Get
		Set(ByVal Value As Boolean)
			If mHasOtherTaxes Then
        If mShowLocalUsage Then MsgBox("Setting Local Tax 1 locked to " & Value.ToString)
        mOtherTaxes.Item(0).Locked = Value
			End If

		End Set
	End Property

	Public Property StLocTax2Locked() As Boolean
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 1 Then
				Return mOtherTaxes.Item(1).Locked
			Else
				Return 0
			End If

		End Get
		Set(ByVal Value As Boolean)
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 1 Then
        If mShowLocalUsage Then MsgBox("Setting Local Tax 1 locked to " & Value.ToString)
        mOtherTaxes.Item(1).Locked = Value
			End If

		End Set
	End Property

	Public Property StLocTax3Locked() As Boolean
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 2 Then
				Return mOtherTaxes.Item(2).Locked
			Else
				Return 0
			End If

		End Get
		Set(ByVal Value As Boolean)
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 2 Then
        If mShowLocalUsage Then MsgBox("Setting Local Tax 3 locked to " & Value.ToString)
        mOtherTaxes.Item(2).Locked = Value
			End If

		End Set
	End Property

	Public Property StLocTax4Locked() As Boolean
    Get
      If mHasOtherTaxes AndAlso
        mOtherTaxes.Count > 3 Then
        Return mOtherTaxes.Item(3).Locked
      Else
        Return 0
      End If

    End Get
    Set(ByVal Value As Boolean)
      If mHasOtherTaxes AndAlso
        mOtherTaxes.Count > 3 Then
          mOtherTaxes.Item(3).Locked = Value
      End If

    End Set
  End Property

	Public ReadOnly Property StLocTax1LongName() As String
		Get
			If mHasOtherTaxes Then
				Return mOtherTaxes.Item(0).TaxDescription.LongName
			Else
				Return ""
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax2LongName() As String
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 1 Then
				Return mOtherTaxes.Item(1).TaxDescription.LongName
			Else
				Return ""
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax3LongName() As String
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 2 Then
				Return mOtherTaxes.Item(2).TaxDescription.LongName
			Else
				Return ""
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax4LongName() As String
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 3 Then
				Return mOtherTaxes.Item(3).TaxDescription.LongName
			Else
				Return ""
			End If
		End Get
	End Property


	Public WriteOnly Property StLocTax1Rate() As Double

		Set(ByVal Value As Double)

			If mHasOtherTaxes Then
        ' A rejected rate reports InvalidTaxRate and keeps the prior override.
        If mShowLocalUsage Then MsgBox("Overriding State Local Tax 1 rate with " & Value.ToString)
        If CkRate(Value) Then
          mOtherTaxes.Item(0).OverRideRate = Value
        Else
          SetError(pbError.InvalidTaxRate)
        End If

      End If

		End Set
	End Property

	Public WriteOnly Property StLocTax2Rate() As Double

		Set(ByVal Value As Double)

			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 1 Then
        If mShowLocalUsage Then MsgBox("Overriding State Local Tax 2 rate with " & Value.ToString)
        If CkRate(Value) Then
          mOtherTaxes.Item(1).OverRideRate = Value
        Else
          SetError(pbError.InvalidTaxRate)
        End If

      End If

		End Set
	End Property

	Public WriteOnly Property StLocTax3Rate() As Double
		Set(ByVal Value As Double)
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 2 Then
        If mShowLocalUsage Then MsgBox("Overriding State Local Tax 3 rate with " & Value.ToString)
        mOtherTaxes.Item(2).OverRideRate = Value
      End If

		End Set
	End Property

	Public WriteOnly Property StLocTax4Rate() As Double

		Set(ByVal Value As Double)

			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 3 Then

				mOtherTaxes.Item(3).OverRideRate = Value

			End If

		End Set
	End Property

	Public Sub StLocTax1SelectDefinition(ByVal Index As String)

		' Unlike the other local accessors, these check only Count, so they need SelectState to
		' have created mOtherTaxes.
		With mOtherTaxes
			If .Count > 0 Then
        If mShowLocalUsage Then MsgBox("State Local Tax 1 selecting " & Index)
        .Item(0).SelectDefinition(Index)
      End If
		End With

	End Sub

	Public Sub StLocTax2SelectDefinition(ByVal Index As String)

		With mOtherTaxes
			If .Count > 1 Then
        If mShowLocalUsage Then MsgBox("State Local Tax 2 selecting " & Index)
        .Item(1).SelectDefinition(Index)
			End If
		End With

	End Sub

	Public Sub StLocTax3SelectDefinition(ByVal Index As String)

		With mOtherTaxes
			If .Count > 2 Then
        If mShowLocalUsage Then MsgBox("State Local Tax 3 selecting " & Index)
        .Item(2).SelectDefinition(Index)
			End If
		End With

	End Sub

	Public Sub StLocTax4SelectDefinition(ByVal Index As String)

		With mOtherTaxes
			If .Count > 3 Then
        If mShowLocalUsage Then MsgBox("State Local Tax 4 selecting " & Index)
        .Item(3).SelectDefinition(Index)
			End If
		End With

	End Sub


	Public ReadOnly Property StLocTax1Selected() As pbInterfaces2.ITaxDefinition
		Get
			If mHasOtherTaxes Then
				Return mOtherTaxes.Item(0).SelectedDefinition
			Else
				Return Nothing
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax2Selected() As pbInterfaces2.ITaxDefinition
		Get
			With mOtherTaxes
				If .Count > 1 Then
					Return .Item(1).SelectedDefinition
				Else
					Return Nothing
				End If
			End With
		End Get
	End Property

	Public ReadOnly Property StLocTax3Selected() As pbInterfaces2.ITaxDefinition
		Get
			With mOtherTaxes
				If .Count > 2 Then
					Return .Item(2).SelectedDefinition
				Else
					Return Nothing
				End If
			End With
		End Get
	End Property

	Public ReadOnly Property StLocTax4Selected() As pbInterfaces2.ITaxDefinition
		Get
			With mOtherTaxes
				If .Count > 3 Then
					Return .Item(3).SelectedDefinition
				Else
					Return Nothing
				End If
			End With
		End Get
	End Property
	Public ReadOnly Property StLocTax1Selections() As pbInterfaces2.ITaxDefinitions
		Get
			If mHasOtherTaxes Then
				Return mOtherTaxes.Item(0).TaxDescription.TaxDefinitions
			Else
				Return Nothing
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax2Selections() As pbInterfaces2.ITaxDefinitions
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 1 Then
				Return mOtherTaxes.Item(1).TaxDescription.TaxDefinitions
			Else
				Return Nothing
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax3Selections() As pbInterfaces2.ITaxDefinitions
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 2 Then
				Return mOtherTaxes.Item(2).TaxDescription.TaxDefinitions
			Else
				Return Nothing
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax4Selections() As pbInterfaces2.ITaxDefinitions
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 3 Then
				Return mOtherTaxes.Item(3).TaxDescription.TaxDefinitions
			Else
				Return Nothing
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax1ShortName() As String
		Get
			If mHasOtherTaxes Then
				Return mOtherTaxes.Item(0).TaxDescription.ShortName
			Else
				Return ""
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax2ShortName() As String
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 1 Then
				Return mOtherTaxes.Item(1).TaxDescription.ShortName
			Else
				Return ""
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax3ShortName() As String
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 2 Then
				Return mOtherTaxes.Item(2).TaxDescription.ShortName
			Else
				Return ""
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax4ShortName() As String
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 3 Then
				Return mOtherTaxes.Item(3).TaxDescription.ShortName
			Else
				Return ""
			End If
		End Get
	End Property


	Public Property StLocTax1Tax() As Double
		Get
			If mHasOtherTaxes Then
        If mShowLocalUsage Then MsgBox("Reading State Local Tax 1 Tax = " & mOtherTaxes.Item(0).Tax.ToString)
        Return mOtherTaxes.Item(0).Tax
			Else
				Return 0
			End If
		End Get
		Set(ByVal Value As Double)
			If mHasOtherTaxes Then
        ' With ShowLocalUsage on, local reads and overrides show a message box first, which blocks
        ' until it is dismissed.
        If mShowLocalUsage Then MsgBox("Overriding State Local Tax 1 Tax with " & Value.ToString & " On Taxable Earnings of " & StLocTax1TaxableEarn.ToString)
        mOtherTaxes.Item(0).Tax = RoundIt(Value)
        mOtherTaxes.Item(0).Locked = True
			End If

		End Set
	End Property

	Public Property StLocTax2Tax() As Double
    Get
      If mHasOtherTaxes AndAlso
        mOtherTaxes.Count > 1 Then
        If mShowLocalUsage Then MsgBox("Reading State Local Tax 2 Tax = " & mOtherTaxes.Item(1).Tax.ToString & " On Taxable Earnings of " & StLocTax2TaxablelEarn.ToString)
        Return mOtherTaxes.Item(1).Tax
      Else
        Return 0
      End If
    End Get
    Set(ByVal Value As Double)
      If mHasOtherTaxes AndAlso
        mOtherTaxes.Count > 1 Then
        If mShowLocalUsage Then MsgBox("Overriding State Local Tax 2 Tax with " & Value.ToString)
        mOtherTaxes.Item(1).Tax = RoundIt(Value)
        mOtherTaxes.Item(1).Locked = True
      End If

    End Set
  End Property

  Public Property StLocTax3Tax() As Double
    Get
      Dim Retval As Double
      If mHasOtherTaxes AndAlso
        mOtherTaxes.Count > 2 Then
        If mShowLocalUsage Then MsgBox("Reading State Local Tax 3 Tax = " & mOtherTaxes.Item(2).Tax.ToString & " On Taxable Earnings of " & StLocTax3TaxablelEarn.ToString)
        Retval = mOtherTaxes.Item(2).Tax
      End If

      ' Retval starts at 0, so a missing slot reads 0, like the other local getters.
      Return Retval
    End Get
    Set(ByVal Value As Double)
      If mHasOtherTaxes AndAlso
        mOtherTaxes.Count > 2 Then
        If mShowLocalUsage Then MsgBox("Overriding State Local Tax 3 Tax with " & Value.ToString)
        mOtherTaxes.Item(2).Tax = RoundIt(Value)
        mOtherTaxes.Item(2).Locked = True
      End If

    End Set
  End Property

  Public Property StLocTax4Tax() As Double
    Get
      Dim Retval As Double
      If mHasOtherTaxes AndAlso
        mOtherTaxes.Count > 3 Then
        Retval = mOtherTaxes.Item(3).Tax
      End If

      Return Retval
    End Get
    Set(ByVal Value As Double)
      If mHasOtherTaxes AndAlso
        mOtherTaxes.Count > 3 Then
        mOtherTaxes.Item(3).Tax = RoundIt(Value)
        mOtherTaxes.Item(3).Locked = True
      End If
		End Set
	End Property

	Public ReadOnly Property StLocTax1TaxableEarn() As Double
		Get
			If mHasOtherTaxes Then
				Return mOtherTaxes.Item(0).TaxableEarnings
			Else
				Return 0
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax2TaxablelEarn() As Double
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 1 Then
				Return mOtherTaxes.Item(1).TaxableEarnings
			Else
				Return 0
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax3TaxablelEarn() As Double
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 2 Then
				Return mOtherTaxes.Item(2).TaxableEarnings
			Else
				Return 0
			End If
		End Get
	End Property

	Public ReadOnly Property StLocTax4TaxablelEarn() As Double
		Get
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 3 Then
				Return mOtherTaxes.Item(3).TaxableEarnings
			Else
				Return 0
			End If
		End Get
	End Property


	Public WriteOnly Property StLocTax1YrToDateEarn() As Double
		Set(ByVal Value As Double)
			If mHasOtherTaxes Then
				mOtherTaxes.Item(0).YearToDateEarnings = RoundIt(Value)
			End If

		End Set
	End Property

	Public WriteOnly Property StLocTax2YrToDateEarn() As Double
		Set(ByVal Value As Double)
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 1 Then
				mOtherTaxes.Item(1).YearToDateEarnings = RoundIt(Value)
			End If

		End Set
	End Property

	Public WriteOnly Property StLocTax3YrToDateEarn() As Double
		Set(ByVal Value As Double)
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 2 Then
				mOtherTaxes.Item(2).YearToDateEarnings = RoundIt(Value)
			End If

		End Set
	End Property

	Public WriteOnly Property StLocTax4YrToDateEarn() As Double
		Set(ByVal Value As Double)
			If mHasOtherTaxes AndAlso
				mOtherTaxes.Count > 3 Then
				mOtherTaxes.Item(3).YearToDateEarnings = RoundIt(Value)
			End If

		End Set
	End Property
	' End of Code to automate locality taxes

	Public ReadOnly Property StRequestsWholeDollarRounding() As Boolean
		Get
			Return mStateTaxObj.ReqWholeDollarRounding
		End Get
	End Property

  Public Property StUseWholeDollarRounding() As Boolean
    Get
      If mHasWithholding Then
          Return mStateTaxObj.EmployeeTaxes(0).WholeDollarRound
        Else
          Return False
      End If

    End Get
    Set(ByVal Value As Boolean)
      If mHasWithholding Then
        mStateTaxObj.EmployeeTaxes(0).WholeDollarRound = Value
        ' Find the catalog version.
        Dim Tst As Altevia.TaxEngine.pbInterfaces2.ITaxObjInfo
        For Each Tst In mCatalog.LicensedObjects
          ' Matches the catalog entry by the state's object id converted with CInt; only the first
          ' match is updated.
          If Tst.Id = CInt(mStateTaxObj.TaxObjId) Then
            Tst.RoundingApplies = Value
            Exit For
          End If

        Next
      End If
    End Set
  End Property

  ''' <summary>
  ''' Read-and-clear: a second read right after returns 0, so callers keep the value if they need it
  ''' twice.
  ''' </summary>
  Public ReadOnly Property GetError() As Int32
    Get
      Dim ReturnVal As Int32
      ReturnVal = mError
      mError = 0
      Return ReturnVal
    End Get
  End Property

  ''' <summary>
  ''' Counts the allowance fields SelectState found: 0 when none, 1 when only the first, 2 when
  ''' both.
  ''' </summary>
  Public Function StAllowFieldCount() As Integer
    If mHasAllow1 = False Then
      Return 0
    ElseIf mHasAllow2 = False Then
      Return 1
    Else
      Return 2
    End If


  End Function

  Public ReadOnly Property StateTaxGuide() As String
    Get
      Return mStateTaxObj.TaxGuideName
    End Get
  End Property

  Public ReadOnly Property StateTaxGuideLink() As String
    Get
      Return mStateTaxObj.TaxGuideLink
    End Get
  End Property

  Public ReadOnly Property StateUsesFedW4() As Boolean
    Get
      Return mStateTaxObj.UsesFedW4
    End Get
  End Property

  Public ReadOnly Property StateW4Name() As String
    Get
      ' A state that uses the federal form reports the federal object's name and link instead of
      ' its own.
      If StateUsesFedW4 Then
        Return mFedTaxObj.W4Name
      Else
        Return mStateTaxObj.W4Name
      End If
    End Get
  End Property

  Public ReadOnly Property StateW4Link() As String
    Get
      If StateUsesFedW4 Then
        Return mFedTaxObj.W4Link
      Else
        Return mStateTaxObj.W4Link
      End If
    End Get
  End Property

  Public ReadOnly Property StateMax() As Double
    Get
      ' The starting amount of the lowest zero-rate bracket, as computed by GetTaxObj, or
      ' Double.MaxValue when the state has none.
      Return mStateMax
    End Get
  End Property

  Public Property MAProRateFica() As Boolean
    Get
      Dim I As Int32
      With StateTaxObj.EmployeeTaxes(0)
        For I = 0 To .TaxDescription.UIPrompts.Count - 1
          ' The prompt is found by its description text, compared case-insensitively under Option
          ' Compare Text; with no match, the getter returns False and the setter changes nothing.
          If .TaxDescription.UIPrompts.Item(I).Desc = "Prorate FICA ?" Then
            Return CType(.PromptValues(I), Boolean)
          End If
        Next
      End With
      Return False

    End Get
    Set(ByVal Value As Boolean)
      Dim I As Int32
      With StateTaxObj.EmployeeTaxes(0)
        For I = 0 To .TaxDescription.UIPrompts.Count - 1
          If .TaxDescription.UIPrompts.Item(I).Desc = "Prorate FICA ?" Then
            .PromptValues(I) = Value
          End If
        Next
      End With
    End Set
  End Property

  Public Property COOccPrivTax As String
    Get
      ' Assumes the first local tax carries the definitions; the setter swallows any exception, so
      ' an unknown name leaves the current selection in place.
      Return StLocalTaxes.Item(0).SelectedDefinition.Name
    End Get
    Set(Value As String)
			Try
				StLocalTaxes.Item(0).SelectDefinition(Value)
      Catch ex As Exception
      End Try
    End Set
  End Property


  Public Property AZRate As Double
    Get
      Return StateTaxObj.EmployeeTaxes(0).OverRideRate
    End Get
    Set(Value As Double)
      If CkRate(Value) Then
        With StateTaxObj.EmployeeTaxes(0)
          ' The rate goes into prompt 2 after prompt 1 is set to "O", rather than into
          ' OverRideRate.
          .PromptValues(1) = "O"
          .PromptValues(2) = Value
        End With

      Else
        SetError(pbError.InvalidTaxRate)
      End If
    End Set
  End Property

  Public Property ORWBFHrs As Double
    Get
      ' These properties address prompts 0 and 1 of the first local tax, so they assume the
      ' selected state puts the matching tax first.
      Return StLocalTaxes.Item(0).PromptValues(0)
    End Get
    Set(Value As Double)
      StLocalTaxes.Item(0).PromptValues(0) = Value
    End Set
  End Property

  Public Property ORWBFRate As Double
    Get
      Return StLocalTaxes.Item(0).PromptValues(1)
    End Get
    Set(Value As Double)
      StLocalTaxes.Item(0).PromptValues(1) = Value
    End Set
  End Property

  Public Property DEWilmingtonTax As Boolean
    Get
      Return StLocalTaxes.Item(0).PromptValues(0)

    End Get
    Set(Value As Boolean)
      StLocalTaxes.Item(0).PromptValues(0) = Value
    End Set
  End Property


  Public Property NYCMaritalStatus() As String
    Get
      ' Addresses the third local tax, so it relies on the state's local taxes keeping that
      ' position; setter failures are swallowed.
      Return CStr(StLocalTaxes.Item(2).PromptValues(1)).ToString
    End Get
    Set(ByVal Value As String)
      Try
        StLocalTaxes.Item(2).PromptValues(1) = Value
      Catch ex As Exception
      End Try
    End Set
  End Property

  Public Property NYCDependents As Int32
    Get
      ' Uses the same third local tax, prompt 2.
      Return StLocalTaxes.Item(2).PromptValues(2)
    End Get
    Set(Value As Int32)
      StLocalTaxes.Item(2).PromptValues(2) = Value
    End Set
  End Property


#End Region

End Class
