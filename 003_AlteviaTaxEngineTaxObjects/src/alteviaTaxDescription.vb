' Holds the description of one tax: long and short names, tip, help keyword, link, tax type,
' exclusion code, UI prompts, tax definitions, and three integer indexes. The assembly fills it
' through the public read-write properties. Holders of ITaxDescription see a read-only view
' through the private implementations at the end, each returning the same value. MaritalIndex,
' AddedWhIndex and SupIndex are not mapped to any ITaxDescription member here, so they are
' reachable only through the class type.
Option Compare Text
Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaTaxDescription : Implements ITaxDescription

    ''' <summary>
    ''' Defaults to an empty string, so Link returns Nothing only if a caller assigns Nothing.
    ''' </summary>
    Private mLink As String = ""
    Public Property link() As String
        Get
            Return mLink
        End Get
        Set(ByVal Value As String)
            mLink = Value
        End Set
    End Property
    Private mLongName As String
    Public Property LongName() As String
        Get
            Return mLongName
        End Get
        Set(ByVal Value As String)
            mLongName = Value
        End Set
    End Property
    Private mShortName As String
    Public Property ShortName() As String
        Get
            Return mShortName
        End Get
        Set(ByVal Value As String)
            mShortName = Value
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing until assigned, while mUIPrompts below starts as an empty collection; code
    ''' reading TaxDefinitions through either the class or the interface must allow for Nothing.
    ''' </summary>
    Private mTaxDefinitions As alteviaTaxDefinitions
    Public Property TaxDefinitions() As alteviaTaxDefinitions
        Get
            Return mTaxDefinitions
        End Get
        Set(ByVal Value As alteviaTaxDefinitions)
            mTaxDefinitions = Value
        End Set
    End Property
    Private mUIPrompts As New alteviaPrompts
    Public Property UIPrompts() As alteviaPrompts
        Get
            Return mUIPrompts
        End Get
        Set(ByVal Value As alteviaPrompts)
            mUIPrompts = Value
        End Set
    End Property
    Private mTip As String
    Public Property Tip() As String
        Get
            Return mTip
        End Get
        Set(ByVal Value As String)
            mTip = Value
        End Set
    End Property
    Private mHelpKeyWord As String
    Public Property HelpKeyWord() As String
        Get
            Return mHelpKeyWord
        End Get
        Set(ByVal Value As String)
            mHelpKeyWord = Value
        End Set
    End Property
    Private mTaxType As pbTaxType
    Public Property TaxType() As pbTaxType
        Get
            Return mTaxType
        End Get
        Set(ByVal Value As pbTaxType)
            mTaxType = Value
        End Set
    End Property
    ''' <summary>
    ''' Plain integers, stored and returned as given; this class puts no range on them and gives
    ''' them no meaning.
    ''' </summary>
    Private mMaritalIndex As Integer
    Public Property MaritalIndex() As Integer
        Get
            Return mMaritalIndex
        End Get
        Set(ByVal Value As Integer)
            mMaritalIndex = Value
        End Set
    End Property

    Private mAddedWhIndex As Integer
    Public Property AddedWhIndex() As Integer
        Get
            Return mAddedWhIndex
        End Get
        Set(ByVal Value As Integer)
            mAddedWhIndex = Value
        End Set
    End Property
    Private mSupIndex As Integer
    Public Property SupIndex() As Integer
        Get
            Return mSupIndex
        End Get
        Set(ByVal Value As Integer)
            mSupIndex = Value
        End Set
    End Property

    Private mExcludeCode As pbExclude

    Public Property ExcludeCode() As pbExclude
        Get
            Return mExcludeCode
        End Get
        Set(ByVal value As pbExclude)
            mExcludeCode = value
        End Set
    End Property

    Private ReadOnly Property ITaxDescription_HelpKeyWord() As String Implements ITaxDescription.HelpKeyWord
        Get
            Return HelpKeyWord
        End Get
    End Property

    Private ReadOnly Property ITaxDescription_LongName() As String Implements ITaxDescription.LongName
        Get
            Return LongName
        End Get
    End Property

    Private ReadOnly Property ITaxDescription_ShortName() As String Implements ITaxDescription.ShortName
        Get
            Return ShortName
        End Get
    End Property

    Private ReadOnly Property ITaxDescription_TaxDefinitions() As ITaxDefinitions Implements ITaxDescription.TaxDefinitions
        Get
            Return TaxDefinitions
        End Get
    End Property

    Private ReadOnly Property ITaxDescription_TaxType() As pbTaxType Implements ITaxDescription.TaxType
        Get
            Return TaxType
        End Get
    End Property

    Private ReadOnly Property ITaxDescription_Tip() As String Implements ITaxDescription.Tip
        Get
            Return Tip
        End Get
    End Property

    ''' <summary>
    ''' Returns the alteviaPrompts collection typed as IPrompts. It is the same object the public
    ''' UIPrompts property holds, so changes made through the class are visible here.
    ''' </summary>
    Private ReadOnly Property ITaxDescription_UIPrompts() As IPrompts Implements ITaxDescription.UIPrompts
        Get
            Return UIPrompts
        End Get
    End Property

    Private ReadOnly Property ITaxDescription_ExcludeCode() As pbExclude Implements ITaxDescription.ExcludeCode
        Get
            Return mExcludeCode
        End Get
    End Property

    ''' <summary>
    ''' VB names are case-insensitive, so link here is the public link property above.
    ''' </summary>
    Private ReadOnly Property ITaxDescription_Link() As String Implements ITaxDescription.Link
        Get
            Return link
        End Get
    End Property
End Class
