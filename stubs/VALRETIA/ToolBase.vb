' Replacement for the VALRETIA tool framework: helpers shared by the tools.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace VALRETIA

    Public Class ToolBase

        ''' <summary>Releases a COM object; any other object is left alone.</summary>
        Public Shared Sub ReleaseCOM(Obj As Object)
            If Obj IsNot Nothing AndAlso Marshal.IsComObject(Obj) Then Marshal.ReleaseComObject(Obj)
        End Sub

        ''' <summary>The folder of the language files: the Lang subfolder.</summary>
        Public Shared Function GetLanguageSource(Directory As String) As String
            Return Path.Combine(Directory, "Lang")
        End Function

    End Class

End Namespace

Namespace VALRETIA.Framework.Geometry

    Public Class Point2D
        Public Property X As Double
        Public Property Y As Double

        Public Sub New()
        End Sub

        Public Sub New(Other As Point2D)
            X = Other.X
            Y = Other.Y
        End Sub
    End Class

End Namespace
