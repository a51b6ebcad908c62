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

    Public Class Area2D
        Public Property X1 As Double
        Public Property Y1 As Double
        Public Property X2 As Double
        Public Property Y2 As Double

        Public Sub New(x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            Me.X1 = x1
            Me.Y1 = y1
            Me.X2 = x2
            Me.Y2 = y2
        End Sub
    End Class

End Namespace
