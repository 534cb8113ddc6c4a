' Base for license checks: the constructor runs the overridable CheckLic with the license path,
' and the overrides set the protected fields. The results are then exposed as region, demo mode,
' license year, failure flags and a message through the ILicenseCheck properties.
Option Compare Text
Imports Altevia.TaxEngine.pbinterfaces2

<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)> _
Public MustInherit Class alteviaLicCheck
    Implements pbInterfaces2.ILicenseCheck
#Region "Member Variables"
    ''' <summary>
    ''' Until CheckLic changes them, these defaults describe an unlicensed state: region 1 with demo
    ''' mode on.
    ''' </summary>
    Protected mRegion As Integer = 1
    Protected mDemo As Boolean = True
    Protected mYear As Integer
    Protected mFileNotFound As Boolean = False
    Protected mLicNotValid As Boolean = False
    Protected mMsg As String = ""

#End Region

    ''' <summary>
    ''' The base version only records a generic message and reports failure. The constructor ignores
    ''' the returned Boolean, so callers read the outcome from the properties.
    ''' </summary>
    Protected Overridable Function CheckLic(ByVal LicPath As String) As Boolean
        mMsg = "Unknown problem found"
        Return False
    End Function


#Region "Properties"
    Public ReadOnly Property Region() As Integer Implements pbInterfaces2.ILicenseCheck.Region
        Get
            Return mRegion
        End Get
    End Property
    Public ReadOnly Property FileNotFound() As Boolean Implements pbInterfaces2.ILicenseCheck.FileNotFound
        Get
            Return mFileNotFound
        End Get
    End Property
    Public ReadOnly Property LicYear() As Integer Implements pbInterfaces2.ILicenseCheck.LicYear
        Get
            Return mYear
        End Get
    End Property
    Public ReadOnly Property Demo() As Boolean Implements pbInterfaces2.ILicenseCheck.Demo
        Get
            Return mDemo
        End Get
    End Property
    Public ReadOnly Property LicNotValid() As Boolean
        Get
            Return mLicNotValid
        End Get
    End Property

    Public ReadOnly Property Msg() As String Implements pbInterfaces2.ILicenseCheck.Msg
        Get
            Return mMsg
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' CheckLic is called from the base constructor, so an override runs before the derived class's
    ''' own field initializers and constructor body.
    ''' </summary>
    Public Sub New(ByVal LicPath As String)
        CheckLic(LicPath)
    End Sub

#End Region

End Class
