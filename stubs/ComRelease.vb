' Stand-in for the COM release that catalog code calls after using a collection (there is no COM
' here): a COM wrapper is released through Marshal; a managed object holds no COM reference, so
' there is nothing to release.
Imports System.Runtime.InteropServices

Friend Module ComRelease
    Friend Function ReleaseComObject(ByVal o As Object) As Integer
        If o IsNot Nothing AndAlso Marshal.IsComObject(o) Then Return Marshal.ReleaseComObject(o)
        Return 0
    End Function
End Module
