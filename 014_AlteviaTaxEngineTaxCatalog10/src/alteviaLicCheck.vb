' Holds the license result fields exposed through ILicenseCheck and runs the overridable CheckLic
' from its constructor. A derived override therefore sets the region, demo flag and message before
' the derived constructor body runs. The Boolean that CheckLic returns is not kept.
Option Explicit On
Option Strict On

Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' Base class for the license file check of a Tax Catalog
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> Public MustInherit Class alteviaLicCheck
    Implements ILicenseCheck

    ''' <summary>
    ''' These defaults remain when an override leaves them unset: region 1 and demo True.
    ''' </summary>
    Protected mRegion As Integer = 1
    Protected mDemo As Boolean = True
    Protected mYear As Integer
    Protected mFileNotFound As Boolean = False
    Protected mLicNotValid As Boolean = False
    Protected mMsg As String = ""

    Public Sub New(ByVal LicPath As String)
        ' Calling an overridable method here runs the derived override before the derived
        ' constructor's own statements, so an override cannot rely on values that constructor
        ' assigns.
        CheckLic(LicPath)
    End Sub

    Public ReadOnly Property Region() As Integer Implements ILicenseCheck.Region
        Get
            Return mRegion
        End Get
    End Property

    Public ReadOnly Property FileNotFound() As Boolean Implements ILicenseCheck.FileNotFound
        Get
            Return mFileNotFound
        End Get
    End Property

    Public ReadOnly Property LicYear() As Integer Implements ILicenseCheck.LicYear
        Get
            Return mYear
        End Get
    End Property

    Public ReadOnly Property Demo() As Boolean Implements ILicenseCheck.Demo
        Get
            Return mDemo
        End Get
    End Property

    Public ReadOnly Property LicNotValid() As Boolean
        Get
            Return mLicNotValid
        End Get
    End Property

    Protected Overridable Function CheckLic(ByVal LicPath As String) As Boolean
        ' Fallback for subclasses that do not override: it records a generic message and reports
        ' failure.
        mMsg = "Unknown problem found"
        Return False
    End Function

    Public ReadOnly Property Msg() As String Implements ILicenseCheck.Msg
        Get
            Return mMsg
        End Get
    End Property

End Class
