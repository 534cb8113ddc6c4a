' Sets up a Florida tax object: the shared constructor assigns id 10, the name and both dates
' once. No withholding or other taxes are defined, so both description collections stay empty.
' Each instance copies these shared values into its base class before InitEmpTaxes and
' InitEmperTaxes run.
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Public NotInheritable Class alteviaFL0701
    Inherits alteviaTaxObject
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate, mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()
        mTaxObjId = 10 'fl
        mTaxObjName = "Florida"
        mEffectiveDate = DateChange.ChangeDate("1-1-2007")
        mImplementationDate = DateChange.ChangeDate("1-1-2007")
        InitWH()
        InitOtherTaxes()
    End Sub
    Private Shared Sub InitWH()

    End Sub
    Private Shared Sub InitOtherTaxes()
        '<none as of 1/1/07>
    End Sub
    ''' <summary>
    ''' Only the id, name, dates and description collections are copied into the base fields here;
    ''' the supplemental and bonus rates declared above are never passed on.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        MyBase.mImplementationDate = alteviaFL0701.mImplementationDate
        MyBase.mTaxObjId = alteviaFL0701.mTaxObjId
        MyBase.mTaxObjName = alteviaFL0701.mTaxObjName
        MyBase.mEffectiveDate = alteviaFL0701.mEffectiveDate
        MyBase.mEmpTaxDecs = alteviaFL0701.mEmpTaxDecs
        MyBase.mEmperTaxDecs = alteviaFL0701.mEmperTaxDecs
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
End Class
