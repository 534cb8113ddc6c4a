''' <summary>
''' Holds the settings for one earnings type as a plain property bag: a description, an imputed
''' flag, exclusion flags for 401k, catch-up, 125, HSA and two calculated deductions, federal and
''' state tax exclusions, and a flat-rate choice at each level. The constructor is private, so
''' instances come only from Create, which ensures each new object starts with a non-empty
''' description. Each property reads and writes its own field with no checks. Nothing here ties the
''' flags to one another, so any rule linking them has to be applied by the code that uses this
''' class.
''' </summary>
Public Class EarningsType
   ''' <summary>
   ''' Set through Create or through the Description property. Create rejects null or empty text,
   ''' but the setter accepts any value.
   ''' </summary>
   Dim mDescription As String
   ''' <summary>
   ''' Every flag starts False, so a new earnings type is included in everything until a caller
   ''' excludes it.
   ''' </summary>
   Dim mIsImputed As Boolean = False

   Dim mExcludeFrom401k As Boolean = False
   Dim mExcludeFrom401kCatchUp As Boolean = False
   Dim mExcludeFrom125 As Boolean = False
   Dim mExcludeFromHSA As Boolean = False
   Dim mExcludeFromCalcDed1 As Boolean = False
   Dim mExcludeFromCalcDed2 As Boolean = False
   Dim mExcludeFromAllFedTaxes As Boolean = False

   ''' <summary>
   ''' Federal flat-rate group: the on/off flag, the FlatRateType (defaulting to its Supplamental
   ''' member), and a Double rate that defaults to 0.0.
   ''' </summary>
   Dim mFedUseFlatRate As Boolean = False
   Dim mFedUseFlatRateType As FlatRateType = FlatRateType.Supplamental
   Dim mFedOtherFlatRate As Double = 0.0

   Dim mExcludeFromFedWH As Boolean = False
   Dim mExcludeFromFedAEIC As Boolean = False
   Dim mExcludeFromFedSS As Boolean = False
   Dim mExcludeFromFedMC As Boolean = False
   Dim mExcludeFromFedUI As Boolean = False

   ''' <summary>
   ''' Kept separate from the nine single state exclusion flags below; setting it changes none of
   ''' them.
   ''' </summary>
   Dim mExcludeFromAllStateTaxes As Boolean = False

   ''' <summary>
   ''' Backs the UseFlatRate property. It sits with the state flat-rate fields even though its name
   ''' has no State prefix.
   ''' </summary>
   Dim mUseFlatRate As Boolean = False
   Dim mStateUseFlatRateType As FlatRateType = FlatRateType.Supplamental
   Dim mStateOtherFlatRate As Double = 0.0

   Dim mExcludeFromStateWH As Boolean = False
   Dim mExcludeFromStateAEIC As Boolean = False
   Dim mExcludeFromStateOther1 As Boolean = False
   Dim mExcludeFromStateOther2 As Boolean = False
   Dim mExcludeFromStateOther3 As Boolean = False
   Dim mExcludeFromStateOther4 As Boolean = False
   Dim mExcludeFromStateEmployer1 As Boolean = False
   Dim mExcludeFromStateEmployer2 As Boolean = False
   Dim mExcludeFromStateEmployer3 As Boolean = False

   ''' <summary>
   ''' Private, so callers must go through Create.
   ''' </summary>
   Private Sub New()
   End Sub

   ''' <summary>
   ''' Returns Nothing instead of throwing for null or empty text, so callers must check the result.
   ''' Example: Create("") gives Nothing, while Create("Bonus") gives an object with Description
   ''' Bonus and every other setting at its default.
   ''' </summary>
   Public Shared Function Create(Desc As String) As EarningsType
      If String.IsNullOrEmpty(Desc) Then Return Nothing
      Dim E As New EarningsType
      E.Description = Desc
      Return E
   End Function


   Public Property Description As String
      Get
         Return mDescription
      End Get
      Set(value As String)
         ' Not validated: Nothing or an empty string can be stored here even though Create would
         ' refuse it.
         mDescription = value
      End Set
   End Property

   Public Property IsImputed As Boolean
      Get
         Return mIsImputed
      End Get
      Set(value As Boolean)
         mIsImputed = value
      End Set
   End Property

   Public Property ExcludeFrom401k As Boolean
      Get
         Return mExcludeFrom401k
      End Get
      Set(value As Boolean)
         mExcludeFrom401k = value
      End Set
   End Property

   Public Property ExcludeFrom401kCatchUp As Boolean
      Get
         Return mExcludeFrom401kCatchUp
      End Get
      Set(value As Boolean)
         mExcludeFrom401kCatchUp = value
      End Set
   End Property

   Public Property ExcludeFrom125 As Boolean
      Get
         Return mExcludeFrom125
      End Get
      Set(value As Boolean)
         mExcludeFrom125 = value
      End Set
   End Property

   Public Property ExcludeFromHSA As Boolean
      Get
         Return mExcludeFromHSA
      End Get
      Set(value As Boolean)
         mExcludeFromHSA = value
      End Set
   End Property

   Public Property ExcludeFromCalcDed1 As Boolean
      Get
         Return mExcludeFromCalcDed1
      End Get
      Set(value As Boolean)
         mExcludeFromCalcDed1 = value
      End Set
   End Property

   Public Property ExcludeFromCalcDed2 As Boolean
      Get
         Return mExcludeFromCalcDed2
      End Get
      Set(value As Boolean)
         mExcludeFromCalcDed2 = value
      End Set
   End Property

   ''' <summary>
   ''' Kept separate from the five single federal flags below it (WH, AEIC, SS, MC, UI); setting it
   ''' changes none of them.
   ''' </summary>
   Public Property ExcludeFromAllFedTaxes As Boolean
      Get
         Return mExcludeFromAllFedTaxes
      End Get
      Set(value As Boolean)
         mExcludeFromAllFedTaxes = value
      End Set
   End Property

   Public Property FedUseFlatRate As Boolean
      Get
         Return mFedUseFlatRate
      End Get
      Set(value As Boolean)
         mFedUseFlatRate = value
      End Set
   End Property

   ''' <summary>
   ''' Exposed as UseFedFlatRateType but stored in mFedUseFlatRateType. Code that looks up members
   ''' by name must use the property name.
   ''' </summary>
   Public Property UseFedFlatRateType As FlatRateType
      Get
         Return mFedUseFlatRateType
      End Get
      Set(value As FlatRateType)
         mFedUseFlatRateType = value
      End Set
   End Property

   ''' <summary>
   ''' Any Double is stored as given, including negative values or values above 1, and nothing here
   ''' says whether it is a fraction or a percent.
   ''' </summary>
   Public Property FedOtherFlatRate As Double
      Get
         Return mFedOtherFlatRate
      End Get
      Set(value As Double)
         mFedOtherFlatRate = value
      End Set
   End Property

   Public Property ExcludeFromFedWH As Boolean
      Get
         Return mExcludeFromFedWH
      End Get
      Set(value As Boolean)
         mExcludeFromFedWH = value
      End Set
   End Property

   Public Property ExcludeFromFedAEIC As Boolean
      Get
         Return mExcludeFromFedAEIC
      End Get
      Set(value As Boolean)
         mExcludeFromFedAEIC = value
      End Set
   End Property

   Public Property ExcludeFromFedSS As Boolean
      Get
         Return mExcludeFromFedSS
      End Get
      Set(value As Boolean)
         mExcludeFromFedSS = value
      End Set
   End Property

   Public Property ExcludeFromFedMC As Boolean
      Get
         Return mExcludeFromFedMC
      End Get
      Set(value As Boolean)
         mExcludeFromFedMC = value
      End Set
   End Property

   Public Property ExcludeFromFedUI As Boolean
      Get
         Return mExcludeFromFedUI
      End Get
      Set(value As Boolean)
         mExcludeFromFedUI = value
      End Set
   End Property

   Public Property ExcludeFromAllStateTaxes As Boolean
      Get
         Return mExcludeFromAllStateTaxes
      End Get
      Set(value As Boolean)
         mExcludeFromAllStateTaxes = value
      End Set
   End Property

   ''' <summary>
   ''' Reads and writes mUseFlatRate, the state-level flag that goes with UseStateFlatRateType and
   ''' StateOtherFlatRate.
   ''' </summary>
   Public Property UseFlatRate As Boolean
      Get
         Return mUseFlatRate
      End Get
      Set(value As Boolean)
         mUseFlatRate = value
      End Set
   End Property

   Public Property UseStateFlatRateType As FlatRateType
      Get
         Return mStateUseFlatRateType
      End Get
      Set(value As FlatRateType)
         mStateUseFlatRateType = value
      End Set
   End Property

   ''' <summary>
   ''' Stored unchecked, like FedOtherFlatRate, with a default of 0.0.
   ''' </summary>
   Public Property StateOtherFlatRate As Double
      Get
         Return mStateOtherFlatRate
      End Get
      Set(value As Double)
         mStateOtherFlatRate = value
      End Set
   End Property

   Public Property ExcludeFromStateWH As Boolean
      Get
         Return mExcludeFromStateWH
      End Get
      Set(value As Boolean)
         mExcludeFromStateWH = value
      End Set
   End Property

   Public Property ExcludeFromStateAEIC As Boolean
      Get
         Return mExcludeFromStateAEIC
      End Get
      Set(value As Boolean)
         mExcludeFromStateAEIC = value
      End Set
   End Property

   Public Property ExcludeFromStateOther1 As Boolean
      Get
         Return mExcludeFromStateOther1
      End Get
      Set(value As Boolean)
         mExcludeFromStateOther1 = value
      End Set
   End Property

   Public Property ExcludeFromStateOther2 As Boolean
      Get
         Return mExcludeFromStateOther2
      End Get
      Set(value As Boolean)
         mExcludeFromStateOther2 = value
      End Set
   End Property

   Public Property ExcludeFromStateOther3 As Boolean
      Get
         Return mExcludeFromStateOther3
      End Get
      Set(value As Boolean)
         mExcludeFromStateOther3 = value
      End Set
   End Property

   Public Property ExcludeFromStateOther4 As Boolean
      Get
         Return mExcludeFromStateOther4
      End Get
      Set(value As Boolean)
         mExcludeFromStateOther4 = value
      End Set
   End Property

   Public Property ExcludeFromStateEmployer1 As Boolean
      Get
         Return mExcludeFromStateEmployer1
      End Get
      Set(value As Boolean)
         mExcludeFromStateEmployer1 = value
      End Set
   End Property

   Public Property ExcludeFromStateEmployer2 As Boolean
      Get
         Return mExcludeFromStateEmployer2
      End Get
      Set(value As Boolean)
         mExcludeFromStateEmployer2 = value
      End Set
   End Property

   ''' <summary>
   ''' The last of the nine state exclusion flags. Each flag has its own field and property rather
   ''' than an entry in a collection, so adding one means adding both.
   ''' </summary>
   Public Property ExcludeFromStateEmployer3 As Boolean
      Get
         Return mExcludeFromStateEmployer3
      End Get
      Set(value As Boolean)
         mExcludeFromStateEmployer3 = value
      End Set
   End Property
End Class
