' Builds a flat-rate Iowa withholding catalog once per type. The shared constructor calls Init,
' which sets identity, a 3.8% default supplemental and bonus rate, and the flag that federal tax
' amounts are needed, then builds a single withholding description. Init sets the rates before
' calling InitWH because InitWH reads mDeftSupRate for the definition's default rate, its only
' bracket and the Flat % prompt; called earlier, all three would read zero. InitOtherTaxes adds
' nothing. The instance constructor copies the shared values into the base, sets the demo status
' and the form and guide names, then calls InitEmpTaxes and InitEmperTaxes.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.Math
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.TaxCalc

Public NotInheritable Class alteviaIA2501
    Inherits alteviaTaxObject

#Region "Module Level Declares"
    ''' <summary>
    ''' Amount handed to the Exemptions count prompt as its AssocValue, together with the
    ''' ExemptionsFixedAmt subtype.
    ''' </summary>
    Private Const mStdAllow As Double = 40


#End Region

    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions()
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions()
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Set True in Init and passed to the base field of the same name by the instance constructor.
    ''' </summary>
    Private Shared mFedTaxAmtsNeeded As Boolean

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.IA
        mTaxObjName = "Iowa"
        mEffectiveDate = ChangeDate("1-1-2025")
        mImplementationDate = ChangeDate("1-1-2025")
        mDeftSupRate = 0.038
        mBonusRate = 0.038
        mBonusRateTip = ""
        mFedTaxAmtsNeeded = True
        InitWH()
        InitOtherTaxes()
    End Sub


#Region "Initialize Withholding and Other Taxes"

    Private Shared Sub InitWH()
        Dim Prompt As alteviaPrompt
        Dim PrePrompt As alteviaPrompt
        Dim PickList As alteviaPickList
        Dim TaxTable As alteviaTaxTable

        Dim TaxDef As New alteviaTaxDefinition()
        ' Flat rate type with one table, M, holding a single row from zero at 3.8%. So 1000 of
        ' taxable wages gives 38, whatever the status.
        TaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.Flat
        TaxDef.Name = "W/H"
        TaxDef.ReqWholeDollarRound = False
        TaxDef.DeftRate = mDeftSupRate
        TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        ' Only PreTax125PctPost and PreTax125AmtPost are marked as recognized for withholding
        ' here.
        TaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTax125PctPost) = True
        TaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTax125AmtPost) = True

        TaxTable = TaxDef.TaxTables.Add("M")
        TaxTable.Add(0, 0.0#, mDeftSupRate)

        Dim TaxDesc As New alteviaTaxDescription()
        TaxDesc.ExcludeCode = pbInterfaces2.pbExclude.ExcludeFromWH
        TaxDesc.ShortName = "W/H"
        ' The description is added to the collection first; the remaining properties are set on
        ' the same object afterwards.
        mEmpTaxDecs.Add(TaxDesc)
        TaxDesc.LongName = "Withholding Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions()
        TaxDesc.TaxType = pbInterfaces2.pbTaxType.WithholdingTax
        TaxDesc.TaxDefinitions.Add(TaxDef)


        ' Every status entry names table M, the only table added, so statuses differ only in their
        ' dollar amount: 12000 for S and ON, 18050 for H, and 24050 for M and M1.
        PickList = New alteviaPickList()
        PickList.Add("S", "Single (Old W-4)", 12000, "M")
        PickList.Add("M", "Married (Old W-4)", 24050, "M")

        ' ON, H and M1 are labelled for the new form, next to the old-form S and M above.
        PickList.Add("ON", "Other, Married/2 working (New W-4)", 12000, "M")
        PickList.Add("H", "HofH (New W-4)", 18050, "M")
        PickList.Add("M1", "Married/1 working (New W-4)", 24050, "M")

        PickList.Add("L", "L-Flat %")
        PickList.Add("X", "Exempt")

        PrePrompt = New alteviaPrompt()
        PrePrompt.PickList = PickList
        PrePrompt.Desc = "Status"
        PrePrompt.Type = pbInterfaces2.pbPromptType.LabelOrPickList
        PrePrompt.ValueType = pbInterfaces2.pbPromptValueType.Alphanumeric
        PrePrompt.DeftValue = "M"
        TaxDesc.UIPrompts.Add(PrePrompt)

        ' Count prompt with 40 as its AssocValue. It is not optional and is tied to the status
        ' prompt through S and M.
        Prompt = New alteviaPrompt()
        Prompt.Desc = "Exemptions"
        Prompt.Type = pbInterfaces2.pbPromptType.Exemptions
        Prompt.SubType = pbInterfaces2.pbPromptSubType.ExemptionsFixedAmt
        Prompt.ValueType = pbInterfaces2.pbPromptValueType.Integer
        Prompt.DeftValue = 0
        Prompt.AssocValue = mStdAllow
        Prompt.PromptWhen = pbInterfaces2.pbPromptWhen.NotOptional

        Prompt.DependentsOnPrompt = PrePrompt
        Prompt.DependentsOnValuesArray = New ArrayList(2)
        Prompt.DependentsOnValuesArray.Add("S")
        Prompt.DependentsOnValuesArray.Add("M")

        TaxDesc.UIPrompts.Add(Prompt)

        ' Dollar exemption amount with no associated value. It uses PromptWhen AlwaysValidate and
        ' is tied to status through S, M, X and L. It shares the Exemptions type with the count
        ' prompt and differs from it by SubType.
        Prompt = New alteviaPrompt()
        Prompt.Desc = "Exemption Amt."
        Prompt.Type = pbInterfaces2.pbPromptType.Exemptions
        Prompt.SubType = pbInterfaces2.pbPromptSubType.ExemptionAmt
        Prompt.ValueType = pbInterfaces2.pbPromptValueType.Dollar
        Prompt.DeftValue = 0
        Prompt.AssocValue = 0
        Prompt.PromptWhen = pbInterfaces2.pbPromptWhen.AlwaysValidate

        Prompt.DependentsOnPrompt = PrePrompt
        Prompt.DependentsOnValuesArray = New ArrayList(4)
        Prompt.DependentsOnValuesArray.Add("S")
        Prompt.DependentsOnValuesArray.Add("M")
        Prompt.DependentsOnValuesArray.Add("X")
        Prompt.DependentsOnValuesArray.Add("L")

        TaxDesc.UIPrompts.Add(Prompt)

        ' Flat-percent prompt tied to status L, defaulting to the same 3.8% rate as the table.
        Prompt = New alteviaPrompt()
        Prompt.Desc = "Flat %"
        Prompt.Type = pbInterfaces2.pbPromptType.ExtraWHFixedPct
        Prompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
        Prompt.DeftValue = mDeftSupRate
        Prompt.PromptWhen = pbInterfaces2.pbPromptWhen.NotOptional
        Prompt.DependentsOnPrompt = PrePrompt
        Prompt.DependentsOnValuesArray = New ArrayList(1)
        Prompt.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Prompt)

        ' Extra withholding amount with no status dependency and a zero default.
        Prompt = New alteviaPrompt()
        Prompt.Desc = "Added W/H"
        Prompt.Type = pbInterfaces2.pbPromptType.ExtraWHAmt
        Prompt.ValueType = pbInterfaces2.pbPromptValueType.Dollar
        Prompt.DeftValue = 0
        TaxDesc.UIPrompts.Add(Prompt)
    End Sub


#Region "InitOtherTaxes"

    ''' <summary>
    ''' Adds no description, which leaves W/H as the only one built by this type.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

#End Region

    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        ' Sets the inherited demo status to S for every instance.
        mDemoStatus = "S"
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        ' Carries the True flag from Init into the base.
        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded


        mW4Link = "http://www.iowa.gov/tax/forms/1344019.pdf"
        mW4Name = "IA W-4"
        mTaxGuideLink = "https://tax.iowa.gov/sites/default/files/2022-11/IAWithholdingFormulaAndInstructionsTY2023.pdf"
        mTaxGuideName = "Withholding Tax Guide"

        ' Called only after all base fields above are set.
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

End Class
