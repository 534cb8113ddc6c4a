' Describes Nevada state withholding as a tax object. The shared constructor sets the class-wide
' identity and date fields once for the type. Each instance constructor then copies those values
' into the inherited fields before running employee and employer tax setup, so every instance
' carries the same identity and dates.
Option Compare Text
Option Strict Off
Option Explicit On

Public NotInheritable Class alteviaNV0701
    Inherits TaxObjects.alteviaTaxObject

    '****************************************************************************************************
    '   Local Declarations
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    '****************************************************************************************************

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        '   Taxing Entity 
        mTaxObjId = pbInterfaces2.pbTaxObjId.State_Withholding
        mTaxObjName = "Nevada"
        ' Both the effective and implementation dates are the start of 2007, parsed through
        ' ChangeDate.
        mEffectiveDate = ChangeDate("1-1-2007")
        mImplementationDate = ChangeDate("1-1-2007")
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
    End Sub

    Private Shared Sub InitOtherTaxes()
    End Sub

    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.new()
        mIsDemo = IsDemo

        '   TaxBase constructor information
        MyBase.mImplementationDate = alteviaNV0701.mImplementationDate
        MyBase.mTaxObjId = alteviaNV0701.mTaxObjId
        MyBase.mTaxObjName = alteviaNV0701.mTaxObjName
        MyBase.mEffectiveDate = alteviaNV0701.mEffectiveDate
        MyBase.mEmpTaxDecs = alteviaNV0701.mEmpTaxDecs
        MyBase.mEmperTaxDecs = alteviaNV0701.mEmperTaxDecs

        '   Taxing Entity
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

End Class
