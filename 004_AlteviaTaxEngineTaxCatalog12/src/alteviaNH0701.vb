Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' New Hampshire from 2007. No tax is defined: InitWH and InitOtherTaxes are empty, so
''' mEmpTaxDecs and mEmperTaxDecs stay empty.
''' </summary>
Public NotInheritable Class alteviaNH0701
    Inherits alteviaTaxObject

#Region "                Private Constants/Variables"

    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

#End Region

#Region "                Shared Initialization"

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.NewHampshire
        mTaxObjName = "New Hampshire"
        mEffectiveDate = DateChange.ChangeDate("1-1-2007")
        mImplementationDate = DateChange.ChangeDate("1-1-2007")
        alteviaNH0701.InitWH()
        alteviaNH0701.InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
    End Sub

    Private Shared Sub InitOtherTaxes()
    End Sub


#End Region

#Region "                Shared Members"

#End Region

#Region "                Public Members"
    'Note that although we are able to supply a 'list' of the default 
    '  values using the alteviaTaxDescriptions class, we are not going to.  
    '  Why?
    '  We are explicitly setting the individual 'properties' from the
    '  alteviaTaxObject class, aren't we?  We are setting them here so that
    '  we can override them in sub-classes where appropriate.  In other
    '  words, if we need different  'defaults' that mean something 
    '  different for different TaxObjects we can handle them easily.  So
    '  if we need DefaultRates, DefaultExemptions, etc. that make sense
    '  in the context of a TaxObject/State.
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        ' Unlike the other states, the supplemental rate, bonus rate and bonus tip are never
        ' passed to the base, which keeps its own values.
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub
#End Region

End Class  'alteviaNH0701
