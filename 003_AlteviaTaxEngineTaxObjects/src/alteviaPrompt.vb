' Holds the description of one user-interface prompt (text, help and tip strings, bounds, pick
' list, default and associated values, type, subtype and when it is shown) and links it into a
' tree of dependent prompts. Code in the assembly fills it through the public read-write
' properties. Holders of an IPrompt get a read-only view through the private explicit
' implementations at the end of the class, each returning the same backing value. The dependency
' links are two-way: assigning DependentsOnPrompt also appends this prompt to the parent's
' DependentPrompts list.
Option Compare Text
Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' With ClassInterfaceType.None, COM clients get no generated class interface and reach the object
''' only through the interfaces it implements, here IPrompt.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaPrompt : Implements IPrompt
    Private mDesc As String
    Private mHelpKeyWord As String
    ''' <summary>
    ''' LowerBound, UpperBound, DeftValue and AssocValue are typed Object, so they carry whatever
    ''' kind of value the prompt uses; this class does no conversion or range check on them.
    ''' </summary>
    Private mLowerBound As Object
    Private mUpperBound As Object
    Private mPickList As alteviaPickList
    Private mTip As String
    Private mType As pbPromptType
    Private mSubType As pbPromptSubType
    Private mDeftValue As Object
    Private mAssocValue As Object
    Private mPromptWhen As pbPromptWhen
    Private mDependentsOnPrompt As IPrompt
    ''' <summary>
    ''' Created along with the prompt, so a child can always append itself to it;
    ''' mDependentsOnValuesArray, by contrast, stays Nothing until a caller assigns a list.
    ''' </summary>
    Private mDependentPrompts As New ArrayList()
    Private mDependentsOnValuesArray As ArrayList
    Private mMyIndex As Integer

    Private mValueType As pbPromptValueType
    Public Property ValueType() As pbPromptValueType
        Get
            Return mValueType
        End Get
        Set(ByVal value As pbPromptValueType)
            mValueType = value
        End Set
    End Property

    Private mLink As String = ""
    Public Property Link() As String
        Get
            Return mLink
        End Get
        Set(ByVal value As String)
            mLink = value
        End Set
    End Property

    Public Property Desc() As String
        Get
            Return mDesc
        End Get
        Set(ByVal Value As String)
            mDesc = Value
        End Set
    End Property

    Public Property HelpKeyWord() As String
        Get
            Return mHelpKeyWord
        End Get
        Set(ByVal Value As String)
            mHelpKeyWord = Value
        End Set
    End Property

    Public Property LowerBound() As Object
        Get
            Return mLowerBound
        End Get
        Set(ByVal Value As Object)
            mLowerBound = Value
        End Set
    End Property

    Public Property UpperBound() As Object
        Get
            Return mUpperBound
        End Get
        Set(ByVal Value As Object)
            mUpperBound = Value
        End Set
    End Property

    Public Property PickList() As alteviaPickList
        Get
            Return mPickList
        End Get
        Set(ByVal value As alteviaPickList)
            mPickList = value
        End Set
    End Property

    Public Property Tip() As String
        Get
            Return mTip
        End Get
        Set(ByVal value As String)
            mTip = value
        End Set
    End Property

    Public Property Type() As pbInterfaces2.pbPromptType
        Get
            Return mType
        End Get
        Set(ByVal value As pbInterfaces2.pbPromptType)
            mType = value
        End Set
    End Property

    Public Property SubType() As pbInterfaces2.pbPromptSubType
        Get
            Return mSubType
        End Get
        Set(ByVal value As pbInterfaces2.pbPromptSubType)
            mSubType = value
        End Set
    End Property

    Public Property DeftValue() As Object
        Get
            Return mDeftValue
        End Get
        Set(ByVal value As Object)
            mDeftValue = value
        End Set
    End Property

    Public Property AssocValue() As Object
        Get
            Return mAssocValue
        End Get
        Set(ByVal value As Object)
            mAssocValue = value
        End Set
    End Property

    Public Property PromptWhen() As pbInterfaces2.pbPromptWhen
        Get
            Return mPromptWhen
        End Get
        Set(ByVal value As pbInterfaces2.pbPromptWhen)
            mPromptWhen = value
        End Set
    End Property

    ''' <summary>
    ''' Besides storing the parent, the setter appends this prompt to the parent's DependentPrompts,
    ''' so walking down from a parent finds every child that named it. The value must not be
    ''' Nothing, since the setter reads its DependentPrompts list. Assigning the same parent again
    ''' appends this prompt once more.
    ''' </summary>
    Public Property DependentsOnPrompt() As IPrompt
        Get
            Return mDependentsOnPrompt
        End Get
        Set(ByVal value As IPrompt)
            mDependentsOnPrompt = value
            value.DependentPrompts.Add(Me)
        End Set
    End Property

    ''' <summary>
    ''' Replacing the list drops the children already registered through DependentsOnPrompt; only
    ''' children assigned afterwards are added to the new list.
    ''' </summary>
    Public Property DependentPrompts() As ArrayList
        Get
            Return mDependentPrompts
        End Get
        Set(ByVal value As ArrayList)
            mDependentPrompts = value
        End Set
    End Property

    ''' <summary>
    ''' Holds whatever list the caller assigns; this class neither reads nor fills it.
    ''' </summary>
    Public Property DependentsOnValuesArray() As ArrayList
        Get
            Return mDependentsOnValuesArray
        End Get
        Set(ByVal value As ArrayList)
            mDependentsOnValuesArray = value
        End Set
    End Property

    Public Property MyIndex() As Integer
        Get
            Return mMyIndex
        End Get
        Friend Set(ByVal value As Integer)
            ' Only code in this assembly sets the index; alteviaPrompts.Add gives it the prompt's
            ' position in that collection.
            mMyIndex = value
        End Set
    End Property

    ''' <summary>
    ''' The IPrompt members from here on are read-only, so code that only has the interface cannot
    ''' reassign a prompt's values. Some return the public property and others the field directly,
    ''' which gives the same value since those properties add no logic.
    ''' </summary>
    Private ReadOnly Property IPrompt_Desc() As String Implements IPrompt.Desc
        Get
            Return Desc
        End Get
    End Property

    Private ReadOnly Property IPrompt_HelpKeyWord() As String Implements IPrompt.HelpKeyWord
        Get
            Return HelpKeyWord
        End Get
    End Property

    Private ReadOnly Property IPrompt_LowerBound() As Object Implements IPrompt.LowerBound
        Get
            Return LowerBound
        End Get
    End Property

    ''' <summary>
    ''' The alteviaPickList is returned as IPickList, which under Option Strict compiles only
    ''' because it implements that interface.
    ''' </summary>
    Private ReadOnly Property IPrompt_PickList() As IPickList Implements IPrompt.PickList
        Get
            Return PickList
        End Get
    End Property

    Private ReadOnly Property IPrompt_Tip() As String Implements IPrompt.Tip
        Get
            Return Tip
        End Get
    End Property

    Private ReadOnly Property IPrompt_Type() As pbPromptType Implements IPrompt.Type
        Get
            Return Type
        End Get
    End Property

    Private ReadOnly Property IPrompt_UpperBound() As Object Implements IPrompt.UpperBound
        Get
            Return UpperBound
        End Get
    End Property

    Private ReadOnly Property IPrompt_DeftValue() As Object Implements IPrompt.DeftValue
        Get
            Return mDeftValue
        End Get
    End Property

    Private ReadOnly Property IPrompt_SubType() As pbPromptSubType Implements IPrompt.SubType
        Get
            Return mSubType
        End Get
    End Property

    Private ReadOnly Property IPrompt_ValueType() As pbPromptValueType Implements IPrompt.ValueType
        Get
            Return mValueType
        End Get
    End Property

    ''' <summary>
    ''' Hands out the live list rather than a copy, so an interface holder can still add or remove
    ''' dependents even though the property itself is read-only.
    ''' </summary>
    Private ReadOnly Property IPrompt_DependentPrompts() As ArrayList Implements IPrompt.DependentPrompts
        Get
            Return mDependentPrompts
        End Get
    End Property

    Private ReadOnly Property IPrompt_DependentsOnPrompt() As IPrompt Implements IPrompt.DependentsOnPrompt
        Get
            Return mDependentsOnPrompt
        End Get
    End Property

    Private ReadOnly Property IPrompt_DependentsOnValuesArray() As ArrayList Implements IPrompt.DependentsOnValuesArray
        Get
            Return mDependentsOnValuesArray
        End Get
    End Property

    Private ReadOnly Property IPrompt_MyIndex() As Integer Implements IPrompt.MyIndex
        Get
            Return mMyIndex
        End Get
    End Property

    Private ReadOnly Property IPrompt_PromptWhen() As pbPromptWhen Implements IPrompt.PromptWhen
        Get
            Return mPromptWhen
        End Get
    End Property

    Private ReadOnly Property IPrompt_Link() As String Implements IPrompt.Link
        Get
            Return Link
        End Get
    End Property
End Class
