' Registers Texas as a tax object that defines no withholding and no other taxes. The shared
' constructor fills the id, name and dates once. Because InitWH and InitOtherTaxes are empty, the
' employee and employer description collections contain nothing. Each instance copies these shared
' values into the base before calling the base initialisers.
Option Compare Text
Imports System.collections.generic
Imports Altevia.taxengine.pbInterfaces2
Imports Altevia.Taxengine.taxobjects
Imports Altevia.taxengine.std.alteviaTaxObject

Public NotInheritable class alteviaTX0701
Inherits Altevia.taxengine.taxObjects.alteviaTaxObject

Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
Private Shared mTaxObjName As String
Private Shared mEffectiveDate As Date
Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New taxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New taxObjects.alteviaTaxDescriptions
Private Shared mDeftSupRate As Double
Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

Shared Sub New()
Init()
End Sub

Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.TX
        mTaxObjName = "Texas"
        mEffectiveDate = DateChange.ChangeDate("1-1-2007")
        mImplementationDate = DateChange.ChangeDate("1-1-2007")

        InitWH()
        InitOtherTaxes()
End Sub


    Private Shared Sub InitWH()
'Texas has no W/H
End Sub


    Private Shared Sub InitOtherTaxes()
'Texas has no other taxes 
End Sub


    ''' <summary>
    ''' Assigns only the id, name, dates and the two empty collections to the base. Rate, bonus and
    ''' guide fields are left as MyBase.New set them, and the base initialisers run last.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
MyBase.New()
mIsDemo = IsDemo
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId : MyBase.mTaxObjName = mTaxObjName : MyBase.mEffectiveDate = mEffectiveDate
MyBase.mEmpTaxDecs = mEmpTaxDecs : MyBase.mEmperTaxDecs = mEmperTaxDecs
InitEmpTaxes()
InitEmperTaxes()
End Sub 

End Class
