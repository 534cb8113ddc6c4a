' Defines the Wyoming tax object, compiled only when the CONFIG constant is not "demo". Its
' identity, dates and description objects live in shared fields set once by the shared
' constructor. Each instance copies them into the base class fields before calling the base setup
' for employee and employer taxes.
Option Explicit On
Option Strict On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

#If CONFIG <> "demo" Then
''' <summary>
'''Wyoming
''' </summary>
Public NotInheritable Class alteviaWY0701
    Inherits alteviaTaxObject

#Region "Tax Object Specific Code"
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
    ''' Runs once per type, so every instance receives the same id, name, dates and description
    ''' objects.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.WY
        mTaxObjName = "Wyoming"
        mEffectiveDate = DateChange.ChangeDate("1-1-2007")
        mImplementationDate = DateChange.ChangeDate("1-1-2007")

        InitWH()

        InitOtherTaxes()

    End Sub
    Private Shared Sub InitWH()

    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub


#End Region
    Friend Sub New(ByVal IsDemo As Boolean)

        mIsDemo = IsDemo
        mDemoStatus = "N"

        ' The base fields are assigned before InitEmpTaxes and InitEmperTaxes are called, so those
        ' calls see this jurisdiction's id, name, dates and description objects.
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
#End If
