#Region " Required Namespaces "
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
#End Region

Public NotInheritable Class alteviaWY0701
    ' ****************************************************************************************
    ' You should not be referencing this class directly.  This class should only be loaded
    ' via the alteviaTaxFactory class object.
    ' ****************************************************************************************

    Inherits alteviaTaxObject

#Region " Class Member Declarations "
    ''' <summary>
    ''' These Shared fields are filled once by Init and copied into the base by each instance.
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
#End Region

    ''' <summary>
    ''' Runs once per type, before first use, so the state's setup is done once for all instances.
    ''' </summary>
    Shared Sub New() ' Shared constructor
        Init()
    End Sub
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.TaxWY0701
        mTaxObjName = "Wyoming"
        mEffectiveDate = DateChange.ChangeDate("1-1-2007")
        ' The effective and implementation dates are set to the same day.
        mImplementationDate = DateChange.ChangeDate("1-1-2007")
        InitWH()
        InitOtherTaxes()
    End Sub
    ''' <summary>
    ''' Left empty, so mEmpTaxDecs gets no descriptions and stays empty.
    ''' </summary>
    Private Shared Sub InitWH()
        ' No Employee Taxes
    End Sub
    ''' <summary>
    ''' Also empty, so no description is added to either collection anywhere in this class.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        ' No other employee taxes defined.
    End Sub

    ''' <summary>
    ''' Unlike the West Virginia class, this constructor does not copy mDeftSupRate, mBonusRate or
    ''' mBonusRateTip into the base. It also sets no form or guide links.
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
