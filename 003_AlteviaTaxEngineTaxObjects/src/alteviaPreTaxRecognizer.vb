Option Compare Text
Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' Says, for one tax definition, which pre-tax plan types reduce its taxable earnings. The
''' constructor sets every plan type to TrueForCafeteria; a catalog then switches single types.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaPreTaxRecognizer : Implements IPreTaxRecognizer

    Private mRecognize() As Boolean

    Public Sub New(Optional ByVal TrueForCafeteria As Boolean = False)
        ReDim mRecognize(pbPreTaxType.PlanDPHSA)
        For i As Integer = 0 To mRecognize.Length - 1
            mRecognize(i) = TrueForCafeteria
        Next
    End Sub

    Public Property RecognizePlan(ByVal PlanType As pbPreTaxType) As Boolean
        Get
            Return mRecognize(PlanType)
        End Get
        Set(ByVal value As Boolean)
            mRecognize(PlanType) = value
        End Set
    End Property

    Public Sub SetRecognizePlan(ByVal PlanType As pbPreTaxType, ByVal Recognize As Boolean)
        RecognizePlan(PlanType) = Recognize
    End Sub

    Default Public ReadOnly Property Item(ByVal PlanType As pbPreTaxType) As Boolean
        Get
            Return RecognizePlan(PlanType)
        End Get
    End Property

    Public Function RecognizePreTax(ByVal PreTaxType As pbPreTaxType) As Boolean Implements IPreTaxRecognizer.RecognizePreTax
        Return RecognizePlan(PreTaxType)
    End Function
End Class
