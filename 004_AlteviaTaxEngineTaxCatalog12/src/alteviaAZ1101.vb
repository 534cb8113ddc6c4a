' Builds the Arizona withholding tax object, whose W/H definition uses the Equation rate type
' instead of a bracket table. The shared constructor runs Init once, which builds one W/H
' description with a Status prompt offering only L and X, a % of AGI pick list, an Other % entry
' and Added W/H. Each instance copies the shared settings into its base fields, including the
' federal-amounts flag. At calculation time CalcEmployeeWHTax turns the chosen percentage into
' OverRideRate before handing off to the base calculation; exempt employees go straight to the
' base.
Option Compare Text
Option Explicit On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Public NotInheritable Class alteviaAZ1101 : Inherits alteviaTaxObject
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
''' Init sets this to True, and the constructor passes it to the base field of the same name.
''' </summary>
Private Shared mFedTaxAmtsNeeded As Boolean


Shared Sub New()
    Init()
End Sub
''' <summary>
''' mDeftSupRate must be set before InitWH, which copies it into the W/H definition's DeftRate.
''' </summary>
Private Shared Sub Init()
  mTaxObjId = pbTaxObjId.AZ
  mTaxObjName = "Arizona"
  mEffectiveDate = DateChange.ChangeDate("1-1-2011")
  mImplementationDate = DateChange.ChangeDate("1-1-2011")
  mDeftSupRate = 0.027
  mBonusRate = 0.027
  mFedTaxAmtsNeeded = True
  InitWH()
  InitOtherTaxes()
End Sub
'------------------------------------------------------
Private Shared Sub InitWH() 'equation
  Dim tPrompt1, tPrompt2, tLocalPrompt As alteviaPrompt
  Dim tPicklist As alteviaPickList
 
  Dim tEmpTaxDecWH As New alteviaTaxDefinition
  tEmpTaxDecWH.TaxRateType = pbTaxRateType.Equation
  tEmpTaxDecWH.Name = "W/H"
  tEmpTaxDecWH.ReqWholeDollarRound = False
  tEmpTaxDecWH.DeftRate = mDeftSupRate
  tEmpTaxDecWH.PreTaxRec = New alteviaPreTaxRecognizer(True)
 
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
  ' There is no N code here, and L is both the default and the demo status set in the constructor.
  tPicklist.Add("L", "% of Gross")
  tPicklist.Add("X", "Exempt")
  tPrompt2 = New alteviaPrompt
  tPrompt2.PickList = tPicklist
  tPrompt2.Desc = "Status"
  tPrompt2.Type = pbPromptType.PickList
  tPrompt2.ValueType = pbPromptValueType.String
  tPrompt2.DeftValue = "L"
  tEmpTaxDesc.UIPrompts.Add(tPrompt2)
 
  tPrompt1 = New alteviaPrompt
  tPicklist = New alteviaPickList
  ' Each code is the rate written as text, which CalcEmployeeWHTax parses into OverRideRate. The
  ' letter O, not the digit 0, marks the Other choice and carries no rate.
  tPicklist.Add("O", "<Other>", 0, "")
  tPicklist.Add("0", "0.0%", 0, "0")
  tPicklist.Add("0.008", "0.8%", 0.008, "0.008")
  tPicklist.Add("0.013", "1.3%", 0.013, "0.013")
  tPicklist.Add("0.018", "1.8%", 0.018, "0.018")
  tPicklist.Add("0.027", "2.7%", 0.027, "0.027")
  tPicklist.Add("0.036", "3.6%", 0.036, "0.036")
  tPicklist.Add("0.042", "4.2%", 0.042, "0.042")
  tPicklist.Add("0.051", "5.1%", 0.051, "0.051")
  tPrompt1.PickList = tPicklist
  tPrompt1.Desc = "% of AGI"
  tPrompt1.DeftValue = "0.027"
  tPrompt1.ValueType = pbPromptValueType.String
  ' The selected code is stored as a string and only parsed at calculation time. This prompt is
  ' added second, so it is read as PromptValues(1).
  tPrompt1.Type = pbPromptType.pbAmount
  tPrompt1.PromptWhen = pbPromptWhen.DependentsOnValues
  tPrompt1.DependentsOnPrompt = tPrompt2
  tPrompt1.DependentsOnValuesArray = New System.Collections.ArrayList(1)
  tPrompt1.DependentsOnValuesArray.Add("X")
  tEmpTaxDesc.UIPrompts.Add(tPrompt1)

  'other % of agi
  tLocalPrompt = New alteviaPrompt
  ' This prompt is added third, so it is read as PromptValues(2). It depends on the % of AGI
  ' prompt having code O, not on Status.
  tLocalPrompt.Desc = "Other % of AGI"
  tLocalPrompt.Type = pbPromptType.EnterPercentOption
  tLocalPrompt.ValueType = pbPromptValueType.Rate
  tLocalPrompt.DeftValue = 0.036
  tLocalPrompt.PromptWhen = pbPromptWhen.DependentsOnValue
  tLocalPrompt.DependentsOnPrompt = tPrompt1
  tLocalPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
  tLocalPrompt.DependentsOnValuesArray.Add("O")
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
  mDemoStatus = "L"
  MyBase.mImplementationDate = mImplementationDate
  MyBase.mTaxObjId = mTaxObjId
  MyBase.mTaxObjName = mTaxObjName
  MyBase.mEffectiveDate = mEffectiveDate

  MyBase.mEmpTaxDecs = mEmpTaxDecs
  MyBase.mEmperTaxDecs = mEmperTaxDecs
  MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded
  MyBase.mDeftSupRate = mDeftSupRate
  MyBase.mBonusRate = mBonusRate
  MyBase.mBonusRateTip = mBonusRateTip
  InitEmpTaxes()
  InitEmperTaxes()
End Sub

Protected Overrides Sub CalcEmployeeWHTax(ByVal TheTax As alteviaTax)
Dim iPickPair As alteviaCodeDescPair

  With TheTax

    'with AZ we need to check x marital status only.
    '-------------------------------------------------------
    iPickPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
    If iPickPair.Code = "X" Then
      MyBase.CalcEmployeeWHTax(TheTax) : Exit Sub
    End If
    

    Dim tAlw As String = .PromptValues(1).ToString
    ' Under Option Compare Text a lowercase o also matches. The digit 0 choice does not match and
    ' parses to a 0.0 rate.
    If tAlw = "O" Then
      .OverRideRate = .PromptValues(2) 'user value, using simple text box
    Else
      ' InvariantCulture keeps the period as the decimal separator, so "0.027" parses to 0.027
      ' even where the current culture uses a comma.
      .OverRideRate = Convert.ToDouble(tAlw, System.Globalization.CultureInfo.InvariantCulture)
    End If

    MyBase.CalcEmployeeWHTax(TheTax)
  End With 'tTax
End Sub  'CalcEmployeeWHTax

End Class
