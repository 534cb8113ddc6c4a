Option Strict On
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
'''   Wyoming tax object module. Contains state methods and parameters.
'''   Added on 1-1-2007
''' </summary>
Public NotInheritable Class alteviaWY0701
    Inherits alteviaTaxObject
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    Shared Sub New()
        Init()
    End Sub


    ''' <summary>
    ''' Initailze and set all parameters for this object.
    ''' </summary>
    Private Shared Sub Init()
        ' Runs once from the shared constructor, before any instance copies these values to the
        ' base.
        mTaxObjId = pbTaxObjId.Wyoming
        mTaxObjName = "Wyoming"
        mEffectiveDate = DateChange.ChangeDate("1-1-2007")
        mImplementationDate = DateChange.ChangeDate("1-1-2007")
        InitWH()
        InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' Initialize withholding taxable data.
    ''' </summary>
    Private Shared Sub InitWH()

    End Sub


    ''' <summary>
    ''' Initialze all non withholding taxable data
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

    End Sub


    ''' <summary>
    ''' Only identity, dates and the description collections go to the base here. The supplemental
    ''' rate, bonus rate and bonus tip set by the other states are not passed on.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        mDemoStatus = "N"
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs

        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

End Class
