Option Compare Text
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2
Partial Public Class alteviaAK1101


#Region "WH Variables"
    ''' <summary>
    ''' Shared fields keep one copy for every alteviaAK1101 instance, so a value set through any
    ''' instance is seen by all of them.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    ''' <summary>
    ''' Both dates hold Date's minimum value until they are assigned.
    ''' </summary>
    Private Shared mEffectiveDate, mImplementationDate As Date
    Private Shared mEmpTaxDecs As New Altevia.TaxEngine.TaxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New Altevia.TaxEngine.TaxObjects.alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    ''' <summary>
    ''' Unlike mTaxObjName, this starts as an empty string, so it is never Nothing before it is
    ''' assigned.
    ''' </summary>
    Private Shared mBonusRateTip As String = ""

    'Other Taxes
    Private Const mUnempRate As Double = 0.0058
    ''' <summary>
    ''' mMaxUnempTax must equal mMaxUnempWages times mUnempRate (34,600 × 0.0058 = 200.68). Update
    ''' all three together.
    ''' </summary>
    Private Const mMaxUnempWages As Double = 34600
    Private Const mMaxUnempTax As Double = 200.68
#End Region

End Class
