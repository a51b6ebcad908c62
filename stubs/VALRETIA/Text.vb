' Replacement for the VALRETIA tool framework: language texts from <source>/<section>_<language>.txt,
' one "Key=Text" a line, "{0}" for arguments.
Imports System.IO

Namespace VALRETIA.Framework.Text

    Public Class NLS
        ''' <summary>Key to its line number and text.</summary>
        Private ReadOnly _Texts As New Dictionary(Of String, KeyValuePair(Of Integer, String))

        ''' <summary>Empty, or why the file could not be read.</summary>
        Public ReadOnly Property LastError As String = ""

        Public Sub New(Section As String, Language As String, Source As String)
            Try
                Dim Lines As String() = File.ReadAllLines(Path.Combine(Source, Section & "_" & Language & ".txt"))
                For i As Integer = 0 To Lines.Length - 1
                    Dim Pos As Integer = Lines(i).IndexOf("="c)
                    If Pos > 0 Then _Texts(Lines(i).Substring(0, Pos).Trim()) = New KeyValuePair(Of Integer, String)(i + 1, Lines(i).Substring(Pos + 1))
                Next
            Catch ex As Exception
                LastError = ex.Message
            End Try
        End Sub

        ''' <summary>The key's text with the arguments filled in; MsgNo is its line number. A missing key
        ''' gives the key and MsgNo 0.</summary>
        Public Function GetNLString(Key As String, ByRef MsgNo As Integer, ParamArray Args() As String) As String
            Dim Entry As KeyValuePair(Of Integer, String) = Nothing
            If Not _Texts.TryGetValue(Key, Entry) Then
                MsgNo = 0
                Return Key
            End If
            MsgNo = Entry.Key
            Return If(Args.Length = 0, Entry.Value, String.Format(Entry.Value, Args))
        End Function
    End Class

    ''' <summary>Translations by section, language and key; each file is read once.</summary>
    Public Class LangTranslations
        Private ReadOnly _Source As String
        Private ReadOnly _Files As New Dictionary(Of String, NLS)

        Public Sub New(Source As String)
            _Source = Source
        End Sub

        Public Function GetTranslation(Section As String, Language As String, Key As String) As String
            Dim Name As String = Section & "_" & Language
            If Not _Files.ContainsKey(Name) Then _Files(Name) = New NLS(Section, Language, _Source)
            Return _Files(Name).GetNLString(Key, 0)
        End Function
    End Class

End Namespace
