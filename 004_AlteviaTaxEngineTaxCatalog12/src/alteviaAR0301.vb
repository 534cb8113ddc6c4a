' Builds the Arkansas withholding tax object. The shared constructor runs Init once per type. Init
' builds one employee W/H description with a six-row "N" bracket table, a Status pick list and
' four further prompts. Each instance constructor then copies those shared settings into its base
' fields before calling InitEmpTaxes and InitEmperTaxes. After the tax is computed, the post-tax
' adjustment reads the Low Income Option prompt and cuts the tax to a third or two thirds, in the
' description path also logging a note. Option Compare Text makes every string comparison here,
' including the Select Case on prompt codes, case-insensitive.
Option Compare Text
Option Explicit On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Public NotInheritable Class alteviaAR0301 : Inherits alteviaTaxObject
''' <summary>
''' Init fills these shared fields once, and each instance constructor copies them into the base
''' fields of the same names. The employer collection stays empty because InitOtherTaxes adds
''' nothing.
''' </summary>
Private Shared mTaxObjId As pbTaxObjId
Private Shared mTaxObjName As String
Private Shared mEffectiveDate As Date
Private Shared mImplementationDate As Date
Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
Private Shared mDeftSupRate As Double
Private Shared mBonusRate As Double
Private Shared mBonusRateTip As String = ""
''' <summary>
''' Passed to the Allowances prompt as its AssocValue.
''' </summary>
Private Const mStdAllow As Double = 20


Shared Sub New()
    Init()
End Sub
''' <summary>
''' mDeftSupRate must be set before InitWH runs. InitWH copies it into the W/H definition's DeftRate
''' and the Flat % default, so the opposite order would store 0 in both.
''' </summary>
Private Shared Sub Init()
  mTaxObjId = pbTaxObjId.AR
  mTaxObjName = "Arkansas"
  mEffectiveDate = DateChange.ChangeDate("1-1-2003")
  mImplementationDate = DateChange.ChangeDate("1-1-2003")
  mDeftSupRate = 0.07
  mBonusRate = 0.07
  mBonusRateTip = ""
  InitWH()
  InitOtherTaxes()
End Sub
'------------------------------------------------------
Private Shared Sub InitWH()
  Dim tPrompt, tLocalPrompt As alteviaPrompt
  Dim tPicklist As alteviaPickList
  Dim tTaxtBracket As alteviaTaxBracket
  Dim tTaxTable As alteviaTaxTable
 
  Dim tEmpTaxDecWH As New alteviaTaxDefinition
  tEmpTaxDecWH.TaxRateType = pbTaxRateType.UI
  tEmpTaxDecWH.Name = "W/H"
  tEmpTaxDecWH.ReqWholeDollarRound = False
  tEmpTaxDecWH.DeftRate = mDeftSupRate
  tEmpTaxDecWH.PreTaxRec = New alteviaPreTaxRecognizer(True)
 
  'FilingStatusSingle  STANDARD table
  '---------------------------------
  tTaxTable = tEmpTaxDecWH.TaxTables.Add("N") 'II B.3 Tax Tables Standard
 
  ' Six rows are added under the table keyed "N", the same code as the Normal status, going from
  ' the 25000 lower bound down to 0.
  tTaxtBracket = tTaxTable.Add(25000, ( _
      1080), 0.07)
       'AtLeast,Reduced by this, Altenate rate (times normal equation)
  tTaxtBracket = tTaxTable.Add(15000, ( _
      480), 0.06)
       'AtLeast,Reduced by this, Altenate rate (times normal equation)
  tTaxtBracket = tTaxTable.Add(9000, ( _
      210), 0.045)
       'AtLeast,Reduced by this, Altenate rate (times normal equation)
  tTaxtBracket = tTaxTable.Add(6000, ( _
      105), 0.035)
       'AtLeast,Reduced by this, Altenate rate (times normal equation)
  tTaxtBracket = tTaxTable.Add(3000, ( _
      30), 0.025)
       'AtLeast,Reduced by this, Altenate rate (times normal equation)
  tTaxtBracket = tTaxTable.Add(0, ( _
      0), 0.01)
       'AtLeast,Reduced by this, Altenate rate (times normal equation)
 
  'WITHHOLDING TAX
  '----------------
  Dim tEmpTaxDesc As New alteviaTaxDescription
  tEmpTaxDesc.ExcludeCode = pbExclude.WH
  tEmpTaxDesc.ShortName = "W/H"
  mEmpTaxDecs.Add(tEmpTaxDesc)
  tEmpTaxDesc.LongName = "Withholding Tax"
  tEmpTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
  tEmpTaxDesc.TaxType = pbTaxType.WH
  tEmpTaxDesc.TaxDefinitions.Add(tEmpTaxDecWH)
 
  'ALLOWANCES
  '--------------
  tPicklist = New alteviaPickList
  ' N, L and X are the codes the dependent prompts below test against, and N is also the default
  ' status.
  tPicklist.Add("N", "Normal", 2000, "N")
  tPicklist.Add("L", "L-Flat %")
  tPicklist.Add("X", "Exempt")
  tPrompt = New alteviaPrompt
  tPrompt.PickList = tPicklist
  tPrompt.Desc = "Status"
  tPrompt.Type = pbPromptType.PickList
  tPrompt.ValueType = pbPromptValueType.String
  tPrompt.DeftValue = "N"
  tEmpTaxDesc.UIPrompts.Add(tPrompt)
 
  ' This prompt is tied to Status through DependentsOnValues with codes X and L, the same pairing
  ' the Low Income Option uses.
  tLocalPrompt = New alteviaPrompt
  tLocalPrompt.Desc = "Allowances"
  tLocalPrompt.Type = pbPromptType.Whole
  tLocalPrompt.SubType = pbPromptSubType.Allowances
  tLocalPrompt.ValueType = pbPromptValueType.whole
  tLocalPrompt.DeftValue = 0
  tLocalPrompt.AssocValue = mStdAllow
  tLocalPrompt.PromptWhen = pbPromptWhen.DependentsOnValues
  tLocalPrompt.DependentsOnPrompt = tPrompt
  tLocalPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
  tLocalPrompt.DependentsOnValuesArray.Add("X")
  tLocalPrompt.DependentsOnValuesArray.Add("L")
  tEmpTaxDesc.UIPrompts.Add(tLocalPrompt)
 
  ' This prompt uses the singular DependentsOnValue with only L. Its default is the 0.07 held in
  ' mDeftSupRate.
  tLocalPrompt = New alteviaPrompt
  tLocalPrompt.Desc = "Flat %"
  tLocalPrompt.Type = pbPromptType.Percentage
  tLocalPrompt.ValueType = pbPromptValueType.Rate
  tLocalPrompt.DeftValue = mDeftSupRate
  tLocalPrompt.PromptWhen = pbPromptWhen.DependentsOnValue
  tLocalPrompt.DependentsOnPrompt = tPrompt
  tLocalPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
  tLocalPrompt.DependentsOnValuesArray.Add("L")
  tEmpTaxDesc.UIPrompts.Add(tLocalPrompt)
 
  ' This is the fourth prompt added, and both post-tax adjustment methods read it back as
  ' PromptValues(3), matching the codes 0, 1 and 2 listed here.
  tLocalPrompt = New alteviaPrompt
  tLocalPrompt.Desc = "Low Income Option"
  tLocalPrompt.Type = pbPromptType.Options
  tLocalPrompt.ValueType = pbPromptValueType.String
  tLocalPrompt.DeftValue = "0"
  tLocalPrompt.PickList = New alteviaPickList
  tLocalPrompt.PickList.Add("0", "No")
  tLocalPrompt.PickList.Add("1", "Reduce Tax to 1/3")
  tLocalPrompt.PickList.Add("2", "Reduce Tax to 2/3")
  tLocalPrompt.PromptWhen = pbPromptWhen.DependentsOnValues
  tLocalPrompt.DependentsOnPrompt = tPrompt
  tLocalPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
  tLocalPrompt.DependentsOnValuesArray.Add("X")
  tLocalPrompt.DependentsOnValuesArray.Add("L")
  tEmpTaxDesc.UIPrompts.Add(tLocalPrompt)
 
  tLocalPrompt = New alteviaPrompt
  tLocalPrompt.Desc = "Added W/H"
  tLocalPrompt.Type = pbPromptType.Money
  tLocalPrompt.ValueType = pbPromptValueType.Amount
  tLocalPrompt.DeftValue = 0
  tEmpTaxDesc.UIPrompts.Add(tLocalPrompt)
   
End Sub
'------------------------------------------------------
Private Shared Sub InitOtherTaxes()

End Sub

'------------------------------------------------------------------------------
Friend Sub New(ByVal IsDemo As Boolean)
  MyBase.New()
  mIsDemo = IsDemo 'yes someone (end user) is using real or demo object (false=real)
  ' "N" matches the default Status code set in InitWH.
  mDemoStatus = "N"
  MyBase.mImplementationDate = mImplementationDate
  MyBase.mTaxObjId = mTaxObjId
  MyBase.mTaxObjName = mTaxObjName
  MyBase.mEffectiveDate = mEffectiveDate

  MyBase.mEmpTaxDecs = mEmpTaxDecs
  MyBase.mEmperTaxDecs = mEmperTaxDecs
  MyBase.mDeftSupRate = mDeftSupRate
  MyBase.mBonusRate = mBonusRate
  MyBase.mBonusRateTip = mBonusRateTip
 
  mW4Link = "http://www.dfa.arkansas.gov/offices/incomeTax/withholding/Documents/AR4EC.pdf"
  mW4Name = "AR4EC"

  mTaxGuideLink = "http://www.dfa.arkansas.gov/offices/incomeTax/withholding/Documents/AR4EC.pdf"
  mTaxGuideName = "Withholding Instructions"
  ' These calls come last, after every base field has been filled from the shared values.
  InitEmpTaxes()
  InitEmperTaxes()
End Sub
''' <summary>
''' When mDescCalc is set, control passes to TaxCalcDesc and the Select below is skipped. Otherwise
''' code 1 turns a tax of 100.00 into 100/3 = 33.333…, rounded to 33.33, and code 2 gives 66.666…,
''' rounded to 66.67. Code 0 or any unmatched value leaves the tax as it was.
''' </summary>
Protected Overrides Sub OtherPostTaxAdjustment(ByVal TheTax As alteviaTax)
  If mDescCalc Then
    TaxCalcDesc(TheTax)
    Exit Sub
  End If
  With TheTax

    Select Case CStr(.PromptValues(3))
      Case "0" 'NONE
      
      Case "1" 'To One-thirds
      ' This rounds to two places with halves going away from zero.
      .Tax = Math.Round(.Tax / 3, 2, MidpointRounding.AwayFromZero) ' no additional penny at end
      
      Case "2" 'To Two-thirds
      .Tax = Math.Round(.Tax / 3 * 2, 2, MidpointRounding.AwayFromZero) ' no additional penny at end
    End Select
  End With

End Sub
''' <summary>
''' This applies the same reductions as OtherPostTaxAdjustment and also adds a CalcDesc line showing
''' the reduced tax in {0:C} currency format under the current culture. Code 0 returns before
''' anything is added. A value matching no case leaves CalcDesc as "" and still adds it.
''' </summary>
Protected Overrides Sub OtherPostTaxAdjustmentDesc(ByVal TheTax As alteviaTax)
Dim CalcDesc As String = ""
  With TheTax

    Select Case CStr(.PromptValues(3))
      Case "0" 'NONE
      Exit Sub
      Case "1" 'To One-thirds
      .Tax = Math.Round(.Tax / 3, 2, MidpointRounding.AwayFromZero) ' no additional penny at end
      CalcDesc = String.Format("Low Income Option 1 selected; reducing tax to {0:C}", .Tax)
      
      Case "2" 'To Two-thirds
      .Tax = Math.Round(.Tax / 3 * 2, 2, MidpointRounding.AwayFromZero) ' no additional penny at end
      CalcDesc = String.Format("Low Income Option 2 selected; reducing tax to {0:C}", .Tax)

      End Select
      .CalcDesc.Add(CalcDesc)
  End With

End Sub

End Class
