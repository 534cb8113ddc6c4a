' Loads the earnings-types and deductions XML stores once, at construction, and keeps their paths
' so Save writes each back to the file it came from.
Imports System.Windows.Forms

Public Class UserData
    Private mEarnTypes As EarningsTypes
    Private mDeducts As Deductions
    Private mEarnTypesPath As String
    Private mDedductsPath As String
    Public Sub New()

        ' The copy beside the executable wins when it exists; otherwise the file is looked for in
        ' the parent folder of the user app data path, because GetDirectoryName drops that path's
        ' last segment.
        mEarnTypesPath = IO.Path.GetDirectoryName(Application.ExecutablePath) & "\EarnTypes.xml"
        If (Not IO.File.Exists(mEarnTypesPath)) Then
            mEarnTypesPath = IO.Path.GetDirectoryName(Application.UserAppDataPath) & "\EarnTypes.xml"
        End If
        mEarnTypes = New Altevia.PayBreezeII.UserDataClasses.EarningsTypes(mEarnTypesPath)
        mDedductsPath = IO.Path.GetDirectoryName(Application.ExecutablePath) & "\DedDesc.xml"
        If (Not IO.File.Exists(mDedductsPath)) Then
            mDedductsPath = IO.Path.GetDirectoryName(Application.UserAppDataPath) & "\DedDesc.xml"
        End If
        mDeducts = New Altevia.PayBreezeII.UserDataClasses.Deductions(mDedductsPath)

    End Sub

    Public ReadOnly Property EarningsTypes() As EarningsTypes
        Get
            Return Me.mEarnTypes
        End Get
    End Property
    Public ReadOnly Property Deductions() As Deductions
        Get
            Return mDeducts
        End Get
    End Property

    ''' <summary>
    ''' EarningsTypes.Save writes nothing while IsReadOnly is set, so a read-only earnings file
    ''' stays unchanged.
    ''' </summary>
    Public Sub Save()
        mEarnTypes.Save(mEarnTypesPath)
        mDeducts.Save(mDedductsPath)

    End Sub

End Class
