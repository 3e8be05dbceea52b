' Stand-in for the MaskedTextBox of the Xceed WPF toolkit (not obtainable here): a TextBox that
' fits what is typed or pasted to its Mask. Mask characters: 0 = digit, L = letter,
' A = letter or digit, > = upper case from here on, < = lower case from here on; any other
' character is a literal. Characters that do not fit are dropped, and text past the mask is cut.
' With ClipValue = True the literals are left out of Text, so Text holds only what was typed
' (e.g. mask ">LL-000-LL" and input "ab123cd" give "AB123CD"; with ClipValue = False, "AB-123-CD").
' Without a Mask it is a plain TextBox.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>

Namespace Xceed.Wpf.Toolkit

    Public Class MaskedTextBox
        Inherits TextBox

        Public Shared ReadOnly MaskProperty As DependencyProperty =
            DependencyProperty.Register("Mask", GetType(String), GetType(MaskedTextBox), New PropertyMetadata("", AddressOf Riformatta))

        Public Shared ReadOnly ClipValueProperty As DependencyProperty =
            DependencyProperty.Register("ClipValue", GetType(Boolean), GetType(MaskedTextBox), New PropertyMetadata(False, AddressOf Riformatta))

        Private inModifica As Boolean = False

        Public Property Mask As String
            Get
                Return CStr(GetValue(MaskProperty))
            End Get
            Set(value As String)
                SetValue(MaskProperty, value)
            End Set
        End Property

        Public Property ClipValue As Boolean
            Get
                Return CBool(GetValue(ClipValueProperty))
            End Get
            Set(value As Boolean)
                SetValue(ClipValueProperty, value)
            End Set
        End Property

        Private Shared Sub Riformatta(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            CType(d, MaskedTextBox).applicaMaschera()
        End Sub

        Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
            applicaMaschera()
            MyBase.OnTextChanged(e)
        End Sub

        Private Sub applicaMaschera()
            If inModifica OrElse String.IsNullOrEmpty(Mask) Then Return
            Dim nuovo As String = Formatta(Text, Mask, ClipValue)
            If nuovo = Text Then Return
            Dim allaFine As Boolean = CaretIndex >= Text.Length
            Dim pos As Integer = CaretIndex
            inModifica = True
            Text = nuovo
            inModifica = False
            CaretIndex = If(allaFine, nuovo.Length, Math.Min(pos, nuovo.Length))
        End Sub

        ''' <summary>
        ''' Fits s to the mask: each mask position takes the next character of s that fits it.
        ''' A literal is written only before a following typed character, and not at all when clip
        ''' is True; a literal found in s at its own position is taken over.
        ''' </summary>
        Friend Shared Function Formatta(s As String, m As String, clip As Boolean) As String
            Dim out As New System.Text.StringBuilder
            Dim literali As New System.Text.StringBuilder
            Dim maiuscolo As Boolean = False
            Dim minuscolo As Boolean = False
            Dim i As Integer = 0
            For Each c As Char In m
                If i >= s.Length Then Exit For
                Select Case c
                    Case ">"c
                        maiuscolo = True : minuscolo = False
                    Case "<"c
                        minuscolo = True : maiuscolo = False
                    Case "0"c, "L"c, "A"c
                        Do While i < s.Length AndAlso Not Adatto(s(i), c)
                            i += 1
                        Loop
                        If i >= s.Length Then Exit For
                        Dim ch As Char = s(i)
                        If maiuscolo Then ch = Char.ToUpper(ch)
                        If minuscolo Then ch = Char.ToLower(ch)
                        out.Append(literali.ToString).Append(ch)
                        literali.Clear()
                        i += 1
                    Case Else
                        If s(i) = c Then i += 1
                        If Not clip Then literali.Append(c)
                End Select
            Next
            Return out.ToString
        End Function

        Private Shared Function Adatto(ch As Char, c As Char) As Boolean
            Select Case c
                Case "0"c
                    Return Char.IsDigit(ch)
                Case "L"c
                    Return Char.IsLetter(ch)
                Case Else
                    Return Char.IsLetterOrDigit(ch)
            End Select
        End Function

    End Class

End Namespace
