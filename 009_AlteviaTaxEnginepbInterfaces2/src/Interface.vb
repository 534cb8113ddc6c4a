' Declares the contracts of a payroll tax engine. A selector returns a tax object for a
' jurisdiction id and a date. That tax object holds employee and employer tax collections, and
' each tax pairs a description (UI prompts and an exclude code) with selectable definitions whose
' tax tables hold brackets. Earnings reach a tax object through an earnings wrapper, which turns
' earnings lines, exclusion flags and pre-tax recognition into amounts per jurisdiction id,
' drawing federal rates and limits from a federal tax object. Most collections share one shape:
' Count, GetEnumerator and Item, with COM dispatch ids set so COM clients can enumerate them and
' use Item as the default member.
Imports System.Collections.Generic

Imports System.Collections
Imports System.Runtime.InteropServices
#Region "TaxObject I/F"
''' <summary>
''' One jurisdiction's tax object. Its members fall into three groups: read-only metadata (dates,
''' forms, guide links and rates), the EmployeeTaxes and EmployerTaxes collections, and settable
''' inputs (PayPeriodMgr, EarningsWrapper, DescribeCalc and ApplyLowIncomeExemption) that a caller
''' can change before calling Calculate.
''' </summary>
Public Interface ITaxObject
  ReadOnly Property MaritalStatuses() As IPickList
  ReadOnly Property TaxObjId() As pbTaxObjId            'Returns the enum index for this jurisdiction
  ''' <summary>
  ''' The two dates match the two lookups on ITaxObjSelecter, which choose a tax object either by
  ''' effectivity date or by implementation date.
  ''' </summary>
  ReadOnly Property EffectiveDate() As DateTime
  ReadOnly Property ImplementationDate() As DateTime
  ReadOnly Property DeftSupRate() As Double             'Return the default rate for the State if known at time of request
  ReadOnly Property BonusRate() As Double
  ReadOnly Property BonusRateTip() As String
  ReadOnly Property UsesFedW4() As Boolean
  ReadOnly Property W4Name() As String
  ReadOnly Property W4Link() As String                  'form link to PDF file
  ReadOnly Property TaxGuideName() As String
  ReadOnly Property TaxGuideLink() As String            'form link to PDF file
  ReadOnly Property ReqWholeDollarRounding() As Boolean

  ''' <summary>
  ''' Both collections are ITaxes, which are indexed by Integer position and yield ITax entries.
  ''' </summary>
  ReadOnly Property EmployeeTaxes() As ITaxes
  ReadOnly Property EmployerTaxes() As ITaxes
  ReadOnly Property HasLowIncomeExemption() As Boolean
  ReadOnly Property LowIncomeExemptionAmt() As Double

  ''' <summary>
  ''' Pairs a flag with a message string, so a caller can show the text whenever the flag is set.
  ''' </summary>
  ReadOnly Property AmtBelowExemption() As Boolean
  ReadOnly Property AmtBelowExemptionMsg() As String

  ReadOnly Property FedTaxAmtsNeeded() As Boolean
  ReadOnly Property TaxObjName() As String
  ReadOnly Property DemoStatus() As String


  ''' <summary>
  ''' ViewTaxTables returns a string array, and ViewTaxTable takes a String key. The same pair is
  ''' declared on ITax and ITaxTables, although ITaxTables.Item takes an Object index.
  ''' </summary>
  ReadOnly Property ViewTaxTables() As String()
  ReadOnly Property ViewTaxTable(ByVal Index As String) As String()

  ReadOnly Property HasWHTax() As Boolean
  ReadOnly Property HighestBracketRate() As Double

  ''' <summary>
  ''' Settable, so a caller can swap the pay period before calling Calculate.
  ''' </summary>
  Property PayPeriodMgr() As IPayPeriod
  Property DescribeCalc() As Boolean
  Property ApplyLowIncomeExemption() As Boolean

  ''' <summary>
  ''' The wrapper is typed IEarningsWrapper, so a tax object sees earnings only through
  ''' per-jurisdiction queries and never the raw IEarnings lines.
  ''' </summary>
  Property EarningsWrapper() As IEarningsWrapper

  ' Calculate is public so more than one Earnings collection can be used
  ' and/or other criteria can be manipulated before recalculating.
  Sub Calculate()
End Interface
#End Region

#Region "TaxObjSelecter I/F"
''' <summary>
''' Returns ITaxObject instances keyed by pbTaxObjId. The two Select functions differ only in which
''' of a tax object's two dates the given DateTime is matched against.
''' </summary>
Public Interface ITaxObjSelecter
  Function SelectByEffectivityDate(ByVal Obj As pbTaxObjId, _
                                   ByVal EffDate As DateTime) _
                                   As ITaxObject

  Function SelectByImplementationDate(ByVal Obj As pbTaxObjId, _
                                      ByVal ImpDate As DateTime) _
                                      As ITaxObject
  ''' <summary>
  ''' A String, the same type as ICatalogRevision.RevisionCode, whose revisions are listed by
  ''' CatalogRevisions below.
  ''' </summary>
  ReadOnly Property TaxCatalogRevisionCode() As String
  ' If there is a problem try this.
  ReadOnly Property HelpFileName() As String
  ' Returns the collection of jurisdictions for which this client has a valid LicenseKey.
  ReadOnly Property LicensedObjects() As ILicensedTaxObjects
  ReadOnly Property IsDemo() As Boolean
  ''' <summary>
  ''' Region is an Integer here and also on ITaxObjInfo and ILicenseCheck.
  ''' </summary>
  ReadOnly Property Region() As Integer
  ReadOnly Property TaxYear() As Integer
  ReadOnly Property CatalogRevisions() As ICatalogRevision()
End Interface
#End Region

#Region "TaxDescriptions I/F"
''' <summary>
''' Item takes an Object index, so the contract allows either a position or a key; the
''' implementation decides which it accepts.
''' </summary>
Public Interface ITaxDescriptions
  Function Count() As Integer
  ''' <summary>
  ''' DispId -4 is the COM new-enumerator id and DispId 0 is the default-value id. The same pair is
  ''' used on the other collections in this file.
  ''' </summary>
  <DispId(-4)> _
  Function GetEnumerator() As IEnumerator
  <DispId(0)> _
  Function Item(ByVal Index As Object) As ITaxDescription
End Interface
#End Region

#Region "TaxDefinitions I/F"
Public Interface ITaxDefinitions
  Function Count() As Integer
  <DispId(-4)> _
  Function GetEnumerator() As IEnumerator
  <DispId(0)> _
  Function Item(ByVal Index As Object) As ITaxDefinition
End Interface
#End Region

#Region "TaxDefinition I/F"
''' <summary>
''' NestedDefinitions returns another ITaxDefinitions, so definitions can form a tree. MiscAmt is
''' the only writable member.
''' </summary>
Public Interface ITaxDefinition
  ReadOnly Property Name() As String
  ReadOnly Property NestedDefinitions() As ITaxDefinitions
  ReadOnly Property DeftRate() As Double
  ReadOnly Property TaxRateType() As pbTaxRateType
  ReadOnly Property TaxTables() As ITaxTables
  ReadOnly Property ReqWholeDollarRound() As Boolean
  Property MiscAmt() As Double
  ''' <summary>
  ''' Has the same signature as IPreTaxRecognizer.RecognizePreTax. A class implementing both
  ''' interfaces could therefore be passed as the PreTaxRecognizer argument of
  ''' IEarningsWrapper.TaxableEarnings.
  ''' </summary>
  Function RecognizePreTax(ByVal preTaxType As pbPreTaxType) As Boolean

End Interface
#End Region

#Region "TaxBracket I/F"
''' <summary>
''' A bracket exposes its starting amount, base tax and rate, plus Calculate. The interface fixes no
''' formula linking those values to Calculate's result.
''' </summary>
Public Interface ITaxBracket
  ReadOnly Property StartingAmt() As Double
  ReadOnly Property BaseTax() As Double
  ReadOnly Property TaxRate() As Double
  Function Calculate(ByVal Amt As Double) As Double

End Interface
#End Region

#Region "Tax I/F"
''' <summary>
''' A single tax within an ITaxes collection. It holds inputs (taxable and year-to-date earnings,
''' override rate, status, prompt values) alongside results (Tax, AddedTax and CalcDesc), all on one
''' object.
''' </summary>
Public Interface ITax
  '  Hmm ... which of the two TaxDescription I think of this as?  In general
  '  I think in terms of Definitions, because that is the thing that defines
  '  the guts of how the type of tax works.  But, the "ITaxDescription"
  '  contains the associated UI prompts ... so, should I not name that object
  '  what I think of as a ".. Prompt Descriptions"? ... or should I have some
  '  sort of separated/different thing for carrying the associated UI prompts?
  ReadOnly Property TaxDescription() As ITaxDescription
  ''' <summary>
  ''' Reflects whichever definition SelectDefinition last chose by index or name.
  ''' </summary>
  ReadOnly Property SelectedDefinition() As ITaxDefinition
  ReadOnly Property CalcDesc() As String()

  ReadOnly Property ViewTaxTables() As String()
  ReadOnly Property ViewTaxTable(ByVal Index As String) As String()

  ReadOnly Property ReqWholeDollarRound() As Boolean
  ReadOnly Property LowIncomeExemptionAmt() As Double

  Property WholeDollarRound() As Boolean
  Property OverRideRate() As Double
  Property TaxableEarnings() As Double
  Property YearToDateEarnings() As Double
  Property Tax() As Double
  Property AddedTax() As Double
  Property AddedFlatTax() As Double
  'Return only that part of the taxable earnings that are subject to flat rate taxation.
  Property FlatRateExcludedEarnings() As Double
  Property Locked() As Boolean 'Not used for calculation just addditional data
  Property DescribeCalc() As Boolean
  Property SelectedStatus() As String
  ''' <summary>
  ''' The default member, indexed by Integer, the same index type as IPrompts.Item on
  ''' TaxDescription.UIPrompts.
  ''' </summary>
  Default Property PromptValues(ByVal Index As Integer) As Object

  Function SelectDefinition(ByVal Index As Integer) As ITaxDefinition
  Function SelectDefinition(ByVal Name As String) As ITaxDefinition
  Sub SetValueSize(ByVal Size As Integer)

End Interface
#End Region

#Region "AfterTaxDeduction I/F"
''' <summary>
''' Description and Rate are writable, while Amount is read-only, so the implementation produces it.
''' </summary>
Public Interface ICalculatedAfterTaxDeduction

  Property Description() As String
  Property Rate() As Double
  ReadOnly Property Amount() As Double

End Interface
#End Region

#Region "AfterTaxDeductions (Calculated After Tax Deductions)I/F"
Public Interface ICalculatedAfterTaxDeductions
  Function Count() As Integer
  <DispId(-4)> _
  Function GetEnumerator() As IEnumerator
  <DispId(0)> _
  ReadOnly Property Item(ByVal Index As Integer) _
                        As ICalculatedAfterTaxDeduction

  ''' <summary>
  ''' Takes exactly the two writable values of a deduction and returns the new entry.
  ''' </summary>
  Function Add(ByVal Desc As String, ByVal Rate As Double) _
               As ICalculatedAfterTaxDeduction
End Interface
#End Region

#Region "EarningsLine I/F"
''' <summary>
''' One earnings amount with per-line flags. These flags cover federal and state non-taxability,
''' optional flat rates for each, imputed status, and a set of pbExclude exclusions.
''' </summary>
Public Interface IEarningsLine
  ReadOnly Property Id() As String
  Property Amount() As Double

  Property FedNonTaxable() As Boolean
  Property StateNonTaxable() As Boolean

  Property UseFedFlatRate() As Boolean
  Property FedFlatRate() As Double
  Property UseStateFlatRate() As Boolean
  Property StateFlatRate() As Double

  Property IsImputed() As Boolean
  ReadOnly Property HasFlags() As Boolean

  ''' <summary>
  ''' ParamArray lets callers pass zero, one or several pbExclude values in one call; ExcludeOne and
  ''' IncludeOne take a single value.
  ''' </summary>
  Sub Exclude(ByVal ParamArray ExcludeType() As pbExclude)
  Sub Include(ByVal ParamArray IncludeType() As pbExclude)

  Sub ExcludeOne(ByVal What As pbExclude)
  Sub IncludeOne(ByVal What As pbExclude)

  Sub ResetFlags()

  'IsExcluded is used primarily by a tax definition object which
  'is requesting that it be excluded.
  Function IsExcluded(ByVal What As pbExclude) As Boolean
End Interface
#End Region

#Region "EarningsLines I/F"
''' <summary>
''' IndexOf looks up a position from a line reference, matching the line-object arguments of
''' IEarnings.RemoveLine and ClearLine.
''' </summary>
Public Interface IEarningsLines
  Function Count() As Integer
  <DispId(-4)> _
  Function GetEnumerator() As IEnumerator
  <DispId(0)> _
  ReadOnly Property Item(ByVal Index As Object) As IEarningsLine

  Function IndexOf(ByVal El As IEarningsLine) As Integer
End Interface
#End Region

#Region "Note:  The Earnings object is for use in subclassing only"
''' <summary>
''' Builds earnings from lines and reports the totals and per-exclusion amounts derived from those
''' lines' flags.
''' </summary>
Public Interface IEarnings
#Region "Earnings Amounts"
  ReadOnly Property TotalEarnings() As Double
  ReadOnly Property ImputedAmount() As Double
  ReadOnly Property FedNonTaxableEarnings() As Double
  ReadOnly Property StateNonTaxableEarnings() As Double
  ReadOnly Property FedFlatRateExcluded() As Double 'Need this to know amount to subtract before applying fed flat tax.
  ReadOnly Property FedFlatRateTax() As Double
  ReadOnly Property StateFlatRateExcluded() As Double 'Need this before removing amount that is taxed with flat rate.
  ReadOnly Property StateFlatRateTax() As Double
  ReadOnly Property ExcludedAmt(ByVal ExcludedType As pbExclude) As Double

#End Region

#Region "Earnings Lines"
  Function Add(ByVal Amount As Double) As IEarningsLine

  ''' <summary>
  ''' ParamArray, so the exclusions are set in the same call that adds the line.
  ''' </summary>
  Function AddExcluded(ByVal Amount As Double, _
                       ByVal ParamArray ExcludeType() As pbExclude) _
                       As IEarningsLine

  ''' <summary>
  ''' Sets both federal and state flat rates at once, matching IEarningsLine.FedFlatRate and
  ''' StateFlatRate.
  ''' </summary>
  Function AddFlat(ByVal Amount As Double, _
                   ByVal FedFlatRate As Double, _
                   ByVal StateFlatRate As Double) _
                   As IEarningsLine

  ReadOnly Property EarningLines() As IEarningsLines
  ''' <summary>
  ''' An Integer, so it holds a position rather than a line reference, in the same form as
  ''' IEarningsLines.IndexOf returns.
  ''' </summary>
  Property GrossUpLine() As Integer
#End Region

#Region "Earnings Line removal or update"
  Sub RemoveLine(ByVal El As IEarningsLine)
  Sub RemoveAll()
  Sub ClearLine(ByVal El As IEarningsLine)
  Sub ClearAll()
  Sub ZeroAll()
#End Region

End Interface
#End Region

#Region "EarningsWrapper I/F"
''' <summary>
''' Answers earnings queries per pbTaxObjId. The Excluded code and PreTaxRecognizer let each tax
''' filter out lines and pre-tax plans it does not recognize.
''' </summary>
Public Interface IEarningsWrapper
  Function TaxableEarnings(ByVal ObjId As pbTaxObjId, _
                           ByVal Excluded As pbExclude, _
                           ByVal PreTaxRecognizer As IPreTaxRecognizer) As Double


  ''' <summary>
  ''' The List(Of String) is a reference the caller owns, so the implementation can append
  ''' description text to it while computing the amount.
  ''' </summary>
  Function TaxableEarnings(ByVal ObjId As pbTaxObjId, _
                           ByVal Excluded As pbExclude, _
                           ByVal PreTaxRecognizer As IPreTaxRecognizer, _
                           ByVal Desc As List(Of String)) As Double

  Function GetTotalEarnings(ByVal ObjId As pbTaxObjId) As Double
  Function GetFlatTax(ByVal ObjId As pbTaxObjId, _
                      ByVal Desc As List(Of String)) As Double
  Function GetFlatTax(ByVal ObjId As pbTaxObjId) As Double
  Function GetNonTaxableEarnings(ByVal ObjId As pbTaxObjId) As Double
  Function GetExcludedAmt(ByVal ObjId As pbTaxObjId, ByVal ExcludeCode As pbExclude) As Double
  ''' <summary>
  ''' mFedTaxObj gives the wrapper the federal rates and limits declared by IFedTaxObj. The
  ''' m-prefixed totals are writable through the interface.
  ''' </summary>
  Property mFedTaxObj() As IFedTaxObj
  Property mTotalEarnings() As Double
  Property mFedNonTaxableEarnings() As Double
  Property mStateNonTaxableEarnings() As Double
  ReadOnly Property FedFlatRateExcluded() As Double
  ReadOnly Property ImputedAmount() As Double
  ReadOnly Property FedFlatRateTax() As Double
End Interface

#End Region

#Region "PickList Item I/F"
''' <summary>
''' A pick-list entry carrying a numeric Value alongside its code and description.
''' </summary>
Public Interface ICodeDescPair
  ReadOnly Property Code() As String
  ReadOnly Property Desc() As String
  ReadOnly Property Value() As Double
End Interface
#End Region

#Region "PickLists I/F"
Public Interface IPickList
  Function Count() As Integer
  <DispId(-4)> _
  Function GetEnumerator() As IEnumerator
  <DispId(0)> _
  Function Item(ByVal Index As Object) As ICodeDescPair
End Interface
#End Region

#Region "Prompts to solicit information from the user. I/F"
''' <summary>
''' Describes one UI input. DependentsOnPrompt and DependentsOnValuesArray link a prompt to another
''' prompt and its values, DependentPrompts lists prompts in the other direction, and PromptWhen
''' controls when the prompt applies.
''' </summary>
Public Interface IPrompt
  ' Common Output Data
  ReadOnly Property Type() As pbPromptType
  ReadOnly Property SubType() As pbPromptSubType
  ReadOnly Property ValueType() As pbPromptValueType

  ' Control Data
  ReadOnly Property PromptWhen() As pbPromptWhen
  ReadOnly Property DependentsOnPrompt() As IPrompt
  ''' <summary>
  ''' ArrayList is untyped, so element types are not enforced by this contract.
  ''' </summary>
  ReadOnly Property DependentsOnValuesArray() As ArrayList
  ReadOnly Property DependentPrompts() As ArrayList
  ReadOnly Property MyIndex() As Integer

  ' Display Data
  ReadOnly Property Desc() As String
  ReadOnly Property Tip() As String
  ReadOnly Property Link() As String
  ReadOnly Property HelpKeyWord() As String


  ' Optional Data
  ReadOnly Property PickList() As IPickList             ' Drop down lists accessed under control
  ReadOnly Property LowerBound() As Object                ' MinLength or Minvalue
  ReadOnly Property UpperBound() As Object                ' MaxLength or Maxvalue (-1) Unlimited
  ReadOnly Property DeftValue() As Object                  ' Provided for subclassing default value
End Interface

Public Interface IPrompts
  Function Count() As Integer
  <DispId(-4)> _
  Function GetEnumerator() As IEnumerator
  <DispId(0)> _
  Default ReadOnly Property Item(ByVal Index As Integer) As IPrompt
End Interface
#End Region

#Region "TaxDescription I/F"
''' <summary>
''' ExcludeCode is a pbExclude, the same type taken by IEarningsLine.IsExcluded and
''' IEarningsWrapper.TaxableEarnings, so a tax's code can be used to filter earnings lines.
''' </summary>
Public Interface ITaxDescription
  ReadOnly Property LongName() As String
  ReadOnly Property ShortName() As String
  ReadOnly Property ExcludeCode() As pbExclude
  ReadOnly Property TaxType() As pbTaxType
  ReadOnly Property TaxDefinitions() As ITaxDefinitions
  ReadOnly Property UIPrompts() As IPrompts
  ReadOnly Property Tip() As String
  ReadOnly Property Link() As String
  ReadOnly Property HelpKeyWord() As String
End Interface
#End Region


#Region "TaxTable I/F"
''' <summary>
''' Item gives brackets by position, TaxBracket finds the bracket for an amount, and TaxTable
''' returns a string rendering like ViewTaxTable.
''' </summary>
Public Interface ITaxTable
  Function Count() As Integer
  <DispId(-4)> _
  Function GetEnumerator() As IEnumerator
  <DispId(0)> _
  ReadOnly Property Item(ByVal Index As Integer) As ITaxBracket
  Function TaxBracket(ByVal Amt As Double) As ITaxBracket
  Function Calculate(ByVal Amt As Double) As Double
  ReadOnly Property Name() As String
  ReadOnly Property TaxTable() As String()
End Interface
#End Region

#Region "TaxTables I/F"
Public Interface ITaxTables
  Function Count() As Integer
  <DispId(-4)> _
  Function GetEnumerator() As IEnumerator
  <DispId(0)> _
  ReadOnly Property Item(ByVal Index As Object) As ITaxTable

  ReadOnly Property ViewTaxTables() As String()
  ReadOnly Property ViewTaxTable(ByVal Index As String) As String()

  ''' <summary>
  ''' Overloaded: one form takes no argument and the other takes an Object index in the same form as
  ''' Item.
  ''' </summary>
  ReadOnly Property RateForTopBracket() As Double
  ReadOnly Property RateForTopBracket(ByVal Index As Object) As Double

End Interface
#End Region

#Region "TaxObj I/F"
Public Interface ITaxes
  Function Count() As Integer
  <DispId(-4)> _
  Function GetEnumerator() As IEnumerator
  <DispId(0)> _
  Default ReadOnly Property Item(ByVal Index As Integer) As ITax

End Interface

#End Region

#Region "TaxObjectInfo I/F"
''' <summary>
''' RoundingRequested is a read-only pbRounding value, while RoundingApplies is a writable Boolean
''' kept separately.
''' </summary>
Public Interface ITaxObjInfo

  ReadOnly Property Abr() As String
  ReadOnly Property Name() As String       'name of tax object.
  ReadOnly Property Region() As Integer
  ReadOnly Property Id() As Integer
  ReadOnly Property RoundingRequested() As pbRounding
  Property RoundingApplies() As Boolean
End Interface
#End Region

#Region "LicensedTaxObjectCollection I/F"
Public Interface ILicensedTaxObjects
  Function Count() As Integer
  <DispId(-4)> _
  Function GetEnumerator() As IEnumerator
  <DispId(0)> _
  ReadOnly Property Item(ByVal Index As Integer) As ITaxObjInfo
End Interface

#End Region

#Region "PreTaxPlan I/F"
''' <summary>
''' Rate and FixedAmt are both settable inputs, and Amount is read-only and supplied by the
''' implementation.
''' </summary>
Public Interface IPreTaxPlan
  Property Description() As String
  Property Rate() As Double
  Property FixedAmt() As Double
  Property YTDAmt() As Double
  Property Type() As pbPreTaxType
  ReadOnly Property Amount() As Double

End Interface
#End Region

#Region "PreTaxPlans ( ... ) I/F"
Public Interface IPreTaxPlans
  Function Count() As Integer
  <DispId(-4)> _
  Function GetEnumerator() As IEnumerator
  ''' <summary>
  ''' PlanAmount and ContributionAmount are both queried by pbPreTaxType, so several plans of one
  ''' type can be reported together.
  ''' </summary>
  ReadOnly Property PlanAmount(ByVal PlanType As pbPreTaxType) As Double


  ReadOnly Property ContributionAmount(ByVal PlanType As pbPreTaxType) As Double

  Function AddPlan(ByVal Desc As String, ByVal Rate As Double, _
                   ByVal FixedAmt As Double, ByVal PlanType As pbPreTaxType) _
                   As IPreTaxPlan
  ReadOnly Property Item(ByVal Index As Integer) As IPreTaxPlan
  Function IndexOf(ByVal Plan As IPreTaxPlan) As Integer
  Sub RemovePlan(ByVal Plan As IPreTaxPlan)
  Sub ZeroPlans()
  ' Liquidating 401k Plans
  Property YTDPlan401kContribution() As Double
  Property YTDPlan401kCatchUpContribution() As Double
  ReadOnly Property Plan401kContributionLimit() As Double
  ReadOnly Property Plan401kCatchUpContributionLimit() As Double
End Interface

Public Interface IPreTaxRecognizer

  Function RecognizePreTax(ByVal PreTaxType As pbPreTaxType) As Boolean
End Interface

#End Region

#Region "Fed2Jobs I/F"
''' <summary>
''' A single settable flag.
''' </summary>
Public Interface IFed2Jobs
  Property TwoJobsChecked() As Boolean
End Interface
#End Region

#Region "PayPeriod I/F"
''' <summary>
''' Period selects a pbPeriodWorked value, while SetOtherPeriod takes units and a unit type, which
''' OtherPeriodSelected and OtherPeriodUnits read back.
''' </summary>
Public Interface IPayPeriod
  ReadOnly Property AnnualizationFactor() As Double
  ReadOnly Property PeriodNames() As String()
  ReadOnly Property OtherPeriodSelected() As pbOtherPeriodUnits
  ReadOnly Property OtherPeriodUnits() As Double
  Property Period() As pbPeriodWorked
  Function PeriodName(ByVal Period As pbPeriodWorked) As String
  Sub SetOtherPeriod(ByVal Units As Double, ByVal UnitType As pbOtherPeriodUnits)
  Function Annualize(ByVal Amt As Double) As Double
  Function DeAnnualize(ByVal amt As Double) As Double
  ''' <summary>
  ''' Redeclared so it is part of this interface's own member list, which COM clients see.
  ''' </summary>
  Function ToString() As String
End Interface

#End Region

#Region "FedTaxObject I/F"
''' <summary>
''' Holds federal constants and limits, plus the computed FedSSTax and FedMCTax values.
''' </summary>
Public Interface IFedTaxObj
  ReadOnly Property FedMarriedStdDed() As Double
  ReadOnly Property FedSingleStdDed() As Double
  ReadOnly Property FedSSRate() As Double
  ReadOnly Property FedMCRate() As Double
  ReadOnly Property FedSSMaxWages() As Double
  ReadOnly Property FedMaxSSTax() As Double
  ReadOnly Property AEICMaxWageS() As Double
  ReadOnly Property AEICMaxWageM() As Double
  ReadOnly Property Plan401kCatchUpContributionLimit() As Double
  ReadOnly Property Plan401kContributionLimit() As Double
  ReadOnly Property FedSSTax() As Double
  ReadOnly Property FedMCTax() As Double
End Interface
#End Region

#Region "LicenseCheck I/F"
''' <summary>
''' Reports a license lookup's result, including whether the file was found, the license year, demo
''' status and a message.
''' </summary>
Public Interface ILicenseCheck
  ReadOnly Property Region() As Integer
  ReadOnly Property FileNotFound() As Boolean
  ReadOnly Property LicYear() As Integer
  ReadOnly Property Demo() As Boolean
  ReadOnly Property Msg() As String
End Interface
#End Region

#Region "CatalogMgr I/F"
''' <summary>
''' Revisions are fetched per year, so AvailableYears gives the valid arguments for
''' CatalogRevisions.
''' </summary>
Public Interface ICatalogMgr
  ReadOnly Property AvailableYears() As Integer()
  ReadOnly Property CatalogRevisions(ByVal Year As Integer) As ICatalogRevision()
End Interface
#End Region

#Region "ICatalogRevision I/F"
''' <summary>
''' Details break a revision down per pbTaxObjId, each with its own date pair.
''' </summary>
Public Interface ICatalogRevision
  ReadOnly Property ReleaseDate() As DateTime
  ReadOnly Property RevisionCode() As String
  ReadOnly Property Note() As String
  ReadOnly Property ImplementationDate() As DateTime
  ReadOnly Property EffectiveDate() As DateTime
  ReadOnly Property Details() As ICatalogRevisionDetail()
End Interface
#End Region

#Region "ICatalogRevisionDetail I/F"
Public Interface ICatalogRevisionDetail
  ReadOnly Property Note() As String
  ReadOnly Property ImplementationDate() As DateTime
  ReadOnly Property EffectiveDate() As DateTime
  ReadOnly Property Id() As pbTaxObjId
End Interface
#End Region
