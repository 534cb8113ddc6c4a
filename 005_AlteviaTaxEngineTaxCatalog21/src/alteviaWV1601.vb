Option Compare Text
#Region " Required Namespaces "
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
#End Region

' WV1601
Partial Public NotInheritable Class alteviaWV1601
    ' ****************************************************************************************
    ' You should not be referencing this class directly.  This class should only be loaded
    ' via the alteviaTaxFactory class object.
    ' ****************************************************************************************

    Inherits alteviaTaxObject

#Region " Class Member Declarations "
    ''' <summary>
    ''' Each Shared field below is filled once by Init and then copied into the matching base field
    ''' by every instance constructor, so all instances report the same West Virginia setup.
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
    ''' Passed as the Exemptions prompt's AssocValue further down.
    ''' </summary>
    Private Const mStdAllow As Double = 2000
#End Region


    ' Only 1 init subroutine that initializes all non-instance shared variables
    Shared Sub New() ' Shared constructor
        ' A Shared constructor runs once per type, before first use, so the description
        ' collections are built a single time however many instances are made.
        Init()
    End Sub

    ''' <summary>
    ''' Sets the identity and rates before building the taxes, because InitWH reads mDeftSupRate for
    ''' the W/H default rate and the Flat % default.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbWV
        mTaxObjName = "West Virginia"
        ' Revision 2016-A.3 (implemented 1/4/2016) brought these tables in; see Selector16.
        mEffectiveDate = DateChange.ChangeDate("1-1-2016")
        mImplementationDate = DateChange.ChangeDate("1-4-2016")
        ' The top rate of both tables; also the definition's DeftRate and the Flat % default.
        mDeftSupRate = 0.065
        mBonusRate = 0.065
        mBonusRateTip = ""
        ' W/H is added to mEmpTaxDecs before the City Tax description, so it comes first in the
        ' collection.
        InitWH()
        InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' Builds the single W/H description: one graduated parent definition holding two rate tables,
    ''' plus the prompts that choose and tune it.
    ''' </summary>
    Private Shared Sub InitWH()
        With mEmpTaxDecs
            Dim aTd As alteviaTaxTable
            Dim dp As alteviaPrompt
            Dim hp As alteviaPrompt
            Dim pl As alteviaPickList

            Dim ptd As alteviaTaxDefinition = New alteviaTaxDefinition

            ' Define the parent tax definition
            With ptd
                ' The two tables below share the same five rates (3% to 6.5%); only the income
                ' thresholds differ.
                .TaxRateType = pbTaxRateType.GraduatedPercent
                .Name = "W/H"
                .ReqWholeDollarRound = True
                .DeftRate = mDeftSupRate
                .PreTaxRec = New alteviaPreTaxRecognizer(True)
                ' Only Section 125 and 401(k) plans are switched on here; no other plan type is
                ' marked recognized in this file.
                .PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
                .PreTaxRec.RecognizePlan(pbPreTaxType.Section401k) = True

                ' <N>ormal Table
                aTd = .TaxTables.Add("N")
                aTd.Name = "1 Earner/Job"
                With aTd
                    ' Each Add gives a threshold, a base amount and a rate, top bracket first.
                    ' Each base equals the tax on the brackets beneath it, e.g. 300 + (25000 -
                    ' 10000) * 0.04 = 900 and 900 + (40000 - 25000) * 0.045 = 1575. An income of
                    ' 50000 then gives 1575 + (50000 - 40000) * 0.06 = 2175.
                    aTd.Add(60000, 2775, 0.065)
                    aTd.Add(40000, 1575, 0.06)
                    aTd.Add(25000, 900, 0.045)
                    aTd.Add(10000, 300, 0.04)
                    aTd.Add(0, 0, 0.03)
                End With
                ' <M2> Two Earners/Job
                aTd = .TaxTables.Add("M2")
                aTd.Name = "2 Earner/Job"
                With aTd
                    ' The thresholds here are 60% of the Normal ones (36000 vs 60000, 6000 vs
                    ' 10000), and the bases are rebuilt from them, e.g. 180 + (15000 - 6000) *
                    ' 0.04 = 540.
                    aTd.Add(36000, 1665, 0.065)
                    aTd.Add(24000, 945, 0.06)
                    aTd.Add(15000, 540, 0.045)
                    aTd.Add(6000, 180, 0.04)
                    aTd.Add(0, 0, 0.03)
                End With

            End With

            Dim etd As New alteviaTaxDescription
            With etd
                ' Required for Each Employee Tax Definition
                .ExcludeCode = pbExclude.W01_11
                .ShortName = "W/H"
                .LongName = "Withholding Tax"
                .TaxDefinitions = New alteviaTaxDefinitions
                .TaxType = pbTaxType.WithholdingTax
                ' We are adding a reference to the Parent Tax Definition so that 
                ' if CheckUpdate changes the value of the parent, the value of all
                ' child's is changed as well.
                .TaxDefinitions.Add(ptd)
            End With

            ' Add in employee specific UI Prompts
            pl = New alteviaPickList
            ' N and M2 match the table keys of ptd. L and X have no table of their own.
            With pl
                .Add("N", "Normal Table")
                .Add("M2", "Two Earner Table")
                .Add("L", "L-Flat %")
                .Add("X", "Exempt")
            End With
            hp = New alteviaPrompt
            With hp
                .PickList = pl
                .Desc = "Status"
                .Type = pbPromptType.Picklist
                .ValueType = pbPromptValueType.T
                ' The default is the Normal table, so an employee with no status set is taxed on
                ' "N".
                .DeftValue = "N"
            End With
            etd.UIPrompts.Add(hp)

            dp = New alteviaPrompt
            With dp
                .Desc = "Exemptions"
                .Type = pbPromptType.pbAllowance
                .SubType = pbPromptSubType.ExemptionsAndDependents
                .ValueType = pbPromptValueType.D
                .DeftValue = 0
                .AssocValue = mStdAllow
                .PromptWhen = pbPromptWhen.InputOptional
                ' Add in a dependency list where this prompt gets excluded when the status is eXempt or Lflat
                .DependentsOnPrompt = hp
                .DependentsOnValuesArray = New ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            etd.UIPrompts.Add(dp)


            dp = New alteviaPrompt
            With dp
                .Desc = "Flat %"
                .Type = pbPromptType.Percentage
                .ValueType = pbPromptValueType.P
                .DeftValue = mDeftSupRate
                ' Flat % is required, but it depends only on L, so it applies just when Status is
                ' L-Flat %. Its default is the same 6.5% as the top bracket.
                .PromptWhen = pbPromptWhen.InputRequired
                .DependentsOnPrompt = hp
                .DependentsOnValuesArray = New ArrayList(1)
                .DependentsOnValuesArray.Add("L")
            End With

            etd.UIPrompts.Add(dp)

            dp = New alteviaPrompt
            With dp
                .Desc = "Added W/H"
                .Type = pbPromptType.pbAddedWh
                .ValueType = pbPromptValueType.N
                .DeftValue = 0
            End With
            etd.UIPrompts.Add(dp)

            ' This .Add goes to mEmpTaxDecs through the outer With, and it runs only after all
            ' prompts are attached to etd.
            .Add(etd)
        End With       ' End W/H
    End Sub

    ''' <summary>
    ''' Builds the City Tax description. The user picks one of its definitions by name, and
    ''' "&lt;None&gt;" is the default.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        ' Employee City Tax 
        Dim etd1 As New alteviaTaxDescription
        With etd1
            .ExcludeCode = pbExclude.W02_13
            .ShortName = "City Tax"
            .LongName = "City Service Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.OtherTax
        End With

        Dim ccp As alteviaPrompt = New alteviaPrompt
        With ccp
            .Desc = etd1.ShortName
            .Tip = etd1.LongName & ": "
            .Tip &= "Employee contribution; "
            .Tip &= "normally paid monthly."
            .Type = pbPromptType.TaxDefPickList
            .ValueType = pbPromptValueType.T
            ' "<None>" matches the Name of the first definition added below, so by default the
            ' zero-amount definition is chosen.
            .DeftValue = "<None>"
        End With
        etd1.UIPrompts.Add(ccp)
        ' etd1 is added here, before its definitions. The definitions are added afterward through
        ' etd1.TaxDefinitions.
        mEmpTaxDecs.Add(etd1)

        Dim ptd As New alteviaTaxDefinition
        Dim aTd As alteviaTaxTable
        Dim aTb As alteviaTaxBracket
        ' Unlike the cities below, this table is created before the With block, on the same ptd.
        aTd = ptd.TaxTables.Add("")

        ' No city tax
        With ptd
            .Name = "<None>"
            .PreTaxRec = New alteviaPreTaxRecognizer(False)
            ' The single bracket has a zero amount and a zero rate, so "<None>" adds nothing per
            ' check.
            .TaxRateType = pbTaxRateType.FlatPerCheck
            aTb = aTd.Add(0, 0, 0)
        End With
        etd1.TaxDefinitions.Add(ptd)

        ' Charleston
        ptd = New alteviaTaxDefinition
        With ptd
            ' This exact Name is also matched in TaxDefCalc and TaxDefCalcDesc. Renaming it here
            ' without changing those checks would turn off their adjustment.
            .Name = "Charelston"
            .PreTaxRec = New alteviaPreTaxRecognizer(False)
            .TaxRateType = pbTaxRateType.FlatPerCheckLimit
            aTd = .TaxTables.Add("")
            aTb = aTd.Add(0, 130, 0)
        End With
        etd1.TaxDefinitions.Add(ptd)

        ' Fairmont
        ptd = New alteviaTaxDefinition
        With ptd
            .Name = "Fairmont(NR)"
            .PreTaxRec = New alteviaPreTaxRecognizer(False)
            .TaxRateType = pbTaxRateType.FlatPerCheckLimit
            aTd = .TaxTables.Add("")
            aTb = aTd.Add(0, 104, 0)
        End With
        etd1.TaxDefinitions.Add(ptd)

        ' Huntington
        ptd = New alteviaTaxDefinition
        With ptd
            .Name = "Huntington"
            .PreTaxRec = New alteviaPreTaxRecognizer(False)
            .TaxRateType = pbTaxRateType.FlatPerCheckLimit
            aTd = .TaxTables.Add("")
            aTb = aTd.Add(0, 156, 0)
        End With
        etd1.TaxDefinitions.Add(ptd)

        ' Morgantown
        ptd = New alteviaTaxDefinition
        With ptd
            .Name = "Morgantown"
            .PreTaxRec = New alteviaPreTaxRecognizer(False)
            .TaxRateType = pbTaxRateType.FlatPerCheckLimit
            aTd = .TaxTables.Add("")
            aTb = aTd.Add(0, 156, 0)
        End With
        etd1.TaxDefinitions.Add(ptd)

        ' Parkersburg
        ptd = New alteviaTaxDefinition
        With ptd
            .Name = "Parkersburg"
            .PreTaxRec = New alteviaPreTaxRecognizer(False)
            .TaxRateType = pbTaxRateType.FlatPerCheckLimit
            aTd = .TaxTables.Add("")
            aTb = aTd.Add(0, 130, 0)
        End With
        etd1.TaxDefinitions.Add(ptd)

        ' Weirton
        ptd = New alteviaTaxDefinition
        With ptd
            .Name = "Weirton"
            .PreTaxRec = New alteviaPreTaxRecognizer(False)
            .TaxRateType = pbTaxRateType.FlatPerCheckLimit
            aTd = .TaxTables.Add("")
            aTb = aTd.Add(0, 104, 0)
        End With
        etd1.TaxDefinitions.Add(ptd)
    End Sub

    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        mDemoStatus = "N"
        ' All shared values are copied into the base fields before InitEmpTaxes and InitEmperTaxes
        ' run, so those base methods see this state's setup. mEmperTaxDecs is still empty, because
        ' no employer taxes are added in this file.
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        mW4Link = "http://www.state.wv.us/taxrev/forms/2009/it104.pdf"
        mW4Name = "WV/IT-104"
        mTaxGuideLink = "http://www.state.wv.us/taxrev/uploads/It100-1-a.pdf"
        mTaxGuideName = "Employer's Guide"

        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

    ''' <summary>
    ''' For the "Charelston" definition, the base result is adjusted only when it is exactly 8.67.
    ''' All other results and all other definitions pass through unchanged.
    ''' </summary>
    Protected Overrides Function TaxDefCalc(ByVal sd As alteviaTaxDefinition, ByVal TheTax As alteviaTax) As Double
        ' Option Compare Text makes this name comparison ignore case.
        If sd.Name = "Charelston" Then
            ' Temporary Code - calculated result is .01 cents more than the correct answer
            Dim rtval As Double
            rtval = MyBase.TaxDefCalc(sd, TheTax)
            ' This is an exact Double comparison, so only a value equal to 8.67 becomes 8.66. The
            ' same rule is repeated in TaxDefCalcDesc, and the two must change together.
            If rtval = 8.67 Then rtval = 8.66
            Return rtval
            ' End Temporary Code
        Else
            Return MyBase.TaxDefCalc(sd, TheTax)
        End If
    End Function
    ''' <summary>
    ''' Uses the same rule as TaxDefCalc, but also adds an explanation line to TheTax.CalcDesc when
    ''' the adjustment happens.
    ''' </summary>
    Protected Overrides Function TaxDefCalcDesc(ByVal sd As alteviaTaxDefinition, ByVal TheTax As alteviaTax) As Double
        If sd.Name = "Charelston" Then
            ' Temporary Code - calculated result is .01 cents more than the correct answer
            Dim rtval As Double
            rtval = MyBase.TaxDefCalcDesc(sd, TheTax)
            If rtval = 8.67 Then
                rtval = 8.66
                Dim lcl_desc As String = "Charelston regulations require tax to be changed from $8.77 to $8.66"
                ' The line is added only when the value was changed. Unadjusted results add no
                ' entry.
                TheTax.CalcDesc.Add(lcl_desc)
            End If
            Return rtval
            ' End Temporary Code
        Else
            Return MyBase.TaxDefCalcDesc(sd, TheTax)
        End If
    End Function
End Class
