' Stand-in for Managed DirectX written for this project: D3DX effects. Nothing is compiled or drawn;
' FromString reads the names of the effect's parameters (global variables that are not static)
' and techniques from the source text, so handles exist exactly for those names, and the values
' set on them are kept.

Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Microsoft.DirectX.Direct3D

    Public Class EffectHandle
        Friend ReadOnly Name As String
        Friend ReadOnly IsTechnique As Boolean

        Friend Sub New(name As String, isTechnique As Boolean)
            Me.Name = name : Me.IsTechnique = isTechnique
        End Sub
    End Class

    Public Class Effect
        Implements IDisposable

        Private ReadOnly _parameters As New Dictionary(Of String, EffectHandle)
        Private ReadOnly _techniques As New Dictionary(Of String, EffectHandle)
        Private ReadOnly _values As New Dictionary(Of EffectHandle, Object)
        Private _technique As EffectHandle

        Private Sub New()
        End Sub

        ' Unbalanced braces, parentheses or annotations, or an unterminated comment, fail like a
        ' compile error: the message goes to compilationErrors and an exception is thrown.
        Public Shared Function FromString(device As Device, sourceData As String, includeFile As Object, flags As ShaderFlags, pool As Object, ByRef compilationErrors As String) As Effect
            ' The device, includeFile, flags and pool arguments are ignored here; D3DX compiles
            ' the source with them, so HLSL errors it would report pass here unless they unbalance
            ' brackets or comments.
            compilationErrors = ""
            Dim e As New Effect()
            Try
                e.ReadNames(sourceData)
            Catch ex As FormatException
                compilationErrors = "effect(1): error: " & ex.Message
                Throw New InvalidOperationException(compilationErrors, ex)
            End Try
            If e._techniques.Count > 0 Then e._technique = e._techniques.Values.First()
            Return e
        End Function

        Private Sub ReadNames(source As String)
            If source Is Nothing Then Throw New FormatException("no source")
            If Regex.Matches(source, "/\*").Count > Regex.Matches(source, "\*/").Count Then Throw New FormatException("unterminated comment")
            source = Regex.Replace(source, "/\*.*?\*/|//[^\n]*|^[ \t]*#[^\n]*", " ", RegexOptions.Singleline Or RegexOptions.Multiline)
            source = Regex.Replace(source, """[^""\n]*""", """""")
            ' Top-level statements: a declaration ends at ";", a function or technique at its "}".
            Dim stmt As New StringBuilder(), braces As Integer = 0, angles As Integer = 0, parens As Integer = 0
            For Each ch As Char In source
                If braces = 0 AndAlso angles = 0 AndAlso ch = "<"c Then angles += 1 : Continue For
                If angles > 0 Then
                    If ch = "<"c Then angles += 1
                    If ch = ">"c Then angles -= 1
                    Continue For
                End If
                If ch = "("c Then parens += 1
                If ch = ")"c Then parens -= 1
                If ch = "{"c Then braces += 1
                If ch = "}"c Then
                    braces -= 1
                    If braces < 0 Then Throw New FormatException("unexpected '}'")
                End If
                If braces = 0 AndAlso ch = ";"c Then
                    Declare_(stmt.ToString()) : stmt.Clear()
                ElseIf braces = 0 AndAlso ch = "}"c AndAlso IsBlockStatement(stmt.ToString()) Then
                    Declare_(stmt.ToString()) : stmt.Clear()
                Else
                    stmt.Append(ch)
                End If
            Next
            If braces <> 0 OrElse angles <> 0 OrElse parens <> 0 Then Throw New FormatException("unexpected end of file")
        End Sub

        Private Shared Function IsBlockStatement(s As String) As Boolean
            Dim head As String = s.Substring(0, s.IndexOf("{"c))
            Dim paren As Integer = head.IndexOf("("c), equals As Integer = head.IndexOf("="c)
            Return Regex.IsMatch(head, "^\s*technique\w*\s") OrElse (paren >= 0 AndAlso (equals < 0 OrElse paren < equals))
        End Function

        Private Sub Declare_(s As String)
            Dim m As Match = Regex.Match(s, "^\s*technique\w*\s+(\w+)")
            If m.Success Then
                _techniques(m.Groups(1).Value) = New EffectHandle(m.Groups(1).Value, True)
                Return
            End If
            Dim head As String = Regex.Split(s, "[={:]")(0)
            If head.Contains("(") OrElse Regex.IsMatch(head, "^\s*(static|struct|typedef)\b") Then Return
            ' Drop bracketed initializers, then read each declarator ("float a = 1, b").
            Dim flat As String = s, before As String
            Do
                before = flat
                flat = Regex.Replace(flat, "\([^()]*\)|\{[^{}]*\}|\[[^\[\]]*\]", " ")
            Loop While flat <> before
            Dim parts() As String = flat.Split(","c)
            For i As Integer = 0 To parts.Length - 1
                ' The first declarator follows its type; later ones stand alone.
                Dim names As MatchCollection = Regex.Matches(Regex.Split(parts(i), "[=:]")(0), "[A-Za-z_]\w*")
                If names.Count >= If(i = 0, 2, 1) Then
                    Dim name As String = names(names.Count - 1).Value
                    _parameters(name) = New EffectHandle(name, False)
                End If
            Next
        End Sub

        ' Nothing for a name the effect does not declare, as D3DX answers.
        Public Function GetParameter(parameter As EffectHandle, name As String) As EffectHandle
            ' The parent handle is ignored here; D3DX looks the name up among that parameter's
            ' members when it is not Nothing.
            Dim h As EffectHandle = Nothing
            _parameters.TryGetValue(name, h)
            Return h
        End Function

        Public Function GetTechnique(name As String) As EffectHandle
            Dim h As EffectHandle = Nothing
            _techniques.TryGetValue(name, h)
            Return h
        End Function

        ' A handle of Nothing (or of another kind) is an invalid call, as in D3DX.
        Private Sub Check(h As EffectHandle, technique As Boolean)
            If h Is Nothing OrElse h.IsTechnique <> technique OrElse
               Not If(technique, _techniques, _parameters).ContainsValue(h) Then
                Throw New InvalidOperationException("Invalid effect handle.")
            End If
        End Sub

        Public Sub SetValue(parameter As EffectHandle, texture As Texture)
            Check(parameter, False) : _values(parameter) = texture
        End Sub

        Public Sub SetValue(parameter As EffectHandle, matrix As Matrix)
            Check(parameter, False) : _values(parameter) = matrix
        End Sub

        Public Sub SetValue(parameter As EffectHandle, value As Single)
            Check(parameter, False) : _values(parameter) = value
        End Sub

        ''' <summary>
        ''' Empty here; D3DX sends values changed inside a pass to the device.
        ''' </summary>
        Public Sub CommitChanges()
        End Sub

        Public Property Technique As EffectHandle
            Get
                Return _technique
            End Get
            Set(value As EffectHandle)
                Check(value, True) : _technique = value
            End Set
        End Property

        ' Returns the number of passes: one.
        Public Function Begin(flags As Integer) As Integer
            ' D3DX gives the pass count of the current technique, which need not be one.
            Return 1
        End Function

        ''' <summary>
        ''' Empty here, as are EndPass and End; in D3DX this sets the pass's shaders and render
        ''' states on the device.
        ''' </summary>
        Public Sub BeginPass(pass As Integer)
        End Sub

        Public Sub EndPass()
        End Sub

        Public Sub [End]()
        End Sub

        Public Function Disassemble(enableColorCode As Boolean) As String
            ' D3DX returns an assembly listing of the compiled effect, not this list of names.
            Return "// Effect stand-in: nothing compiled." & vbLf &
                   "// parameters: " & String.Join(", ", _parameters.Keys) & vbLf &
                   "// techniques: " & String.Join(", ", _techniques.Keys) & vbLf
        End Function

        ''' <summary>
        ''' Empty here; D3DX releases the underlying effect.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
