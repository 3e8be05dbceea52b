' Shows a waiting window with an optional Cancel button and four rectangles whose opacity steps
' through a looping pattern. The constructor starts da1 on r1. Each Completed handler clears its
' animation and starts the next rectangle, and da4 hands back to r1, so the chain never stops by
' itself. Each flag b1–b4 alternates its handler between the dim (i) and bright (f) variant of the
' next step. Traced: one pass sets r1–r4 to 0.4 each, and the next pass sets them to 0.55, 0.7,
' 0.85 and 1. At 0.1 s per step, a full cycle lasts 0.8 s.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Shapes


Public Class PopWait
    ' ANIMAZIONI

    ' https://msdn.microsoft.com/en-us/library/exds2hec(v=vs.110).aspx
    Inherits Window

    ''' <summary>
    ''' WithEvents is needed so the Handles clauses below can attach to each animation's Completed
    ''' event.
    ''' </summary>
    Private WithEvents da1 As New DoubleAnimation
    Private WithEvents da2 As New DoubleAnimation
    Private WithEvents da3 As New DoubleAnimation
    Private WithEvents da4 As New DoubleAnimation

    ''' <summary>
    ''' False means the next completion starts the dim step. Each handler flips its flag, so the dim
    ''' and bright steps alternate.
    ''' </summary>
    Dim b1 As Boolean
    Dim b2 As Boolean
    Dim b3 As Boolean
    Dim b4 As Boolean


    Public Sub New(bInizializza As Boolean, bButtonVisible As Boolean)

        If bInizializza Then
            ' This runs before InitializeComponent, so it takes effect before the XAML is loaded.
            Call CF.ensureApplicationResources()
        End If

        ' This call is required by the designer.
        InitializeComponent()

        ' visibilita' bottone di Cancel
        If bButtonVisible Then
            bCancel.Visibility = Visibility.Visible
        Else
            ' Hidden rather than Collapsed, so the button still keeps its space in the layout.
            bCancel.Visibility = Visibility.Hidden
        End If


        ' start animazione pallini
        AnimO1i()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

  
    Private Sub bCancel_Click(sender As Object, e As RoutedEventArgs) Handles bCancel.Click

        Me.Close()

        e.Handled = True

    End Sub

    Private Sub b_MouseEnter(sender As Object, e As MouseEventArgs) Handles bCancel.MouseEnter
        Dim bx As Button = DirectCast(sender, Button)

        Dim ombra As New DropShadowEffect
        ' A zero depth with a blur of 10 gives an even white glow around the button rather than an
        ' offset shadow.
        ombra.ShadowDepth = 0
        ombra.BlurRadius = 10
        ombra.Color = Colors.White

        bx.Effect = ombra

        e.Handled = True
    End Sub

    Private Sub b_MouseLeave(sender As Object, e As MouseEventArgs) Handles bCancel.MouseLeave
        Dim bx As Button = DirectCast(sender, Button)

        ' Removes the glow added on MouseEnter.
        bx.Effect = Nothing

        e.Handled = True
    End Sub


    Private Sub AnimO1i()
        ' From and To are equal, so the opacity jumps to 0.4 instead of fading. The animation then
        ' holds that value until it is replaced, because HoldEnd is the default FillBehavior.
        da1.From = 0.4
        da1.To = 0.4
        da1.Duration = New Duration(TimeSpan.FromSeconds(0.1)) ' durata

        ' Starting a new animation on the same property replaces the one currently held.
        r1.BeginAnimation(Rectangle.OpacityProperty, da1)

    End Sub
    Private Sub AnimO1f()
        da1.From = 0.55
        da1.To = 0.55
        da1.Duration = New Duration(TimeSpan.FromSeconds(0.1)) ' durata

        r1.BeginAnimation(Rectangle.OpacityProperty, da1)

    End Sub

    Private Sub da1End(sender As Object, e As EventArgs) Handles da1.Completed
        ResettaDA(da1)

        If b1 = False Then
            b1 = True
            AnimO2i()

        Else
            b1 = False
            AnimO2f()

        End If
    End Sub

    Private Sub AnimO2i()
        da2.From = 0.4
        da2.To = 0.4
        da2.Duration = New Duration(TimeSpan.FromSeconds(0.1)) ' durata

        r2.BeginAnimation(Rectangle.OpacityProperty, da2)

    End Sub

    Private Sub AnimO2f()
        da2.From = 0.7
        da2.To = 0.7
        da2.Duration = New Duration(TimeSpan.FromSeconds(0.1)) ' durata

        r2.BeginAnimation(Rectangle.OpacityProperty, da2)

    End Sub

    Private Sub da2End(sender As Object, e As EventArgs) Handles da2.Completed
        ResettaDA(da2)

        If b2 = False Then
            b2 = True
            AnimO3i()

        Else
            b2 = False
            AnimO3f()

        End If
    End Sub

    Private Sub AnimO3i()
        da3.From = 0.4
        da3.To = 0.4
        da3.Duration = New Duration(TimeSpan.FromSeconds(0.1)) ' durata

        r3.BeginAnimation(Rectangle.OpacityProperty, da3)

    End Sub

    Private Sub AnimO3f()
        da3.From = 0.85
        da3.To = 0.85
        da3.Duration = New Duration(TimeSpan.FromSeconds(0.1)) ' durata

        r3.BeginAnimation(Rectangle.OpacityProperty, da3)

    End Sub

    Private Sub da3End(sender As Object, e As EventArgs) Handles da3.Completed
        ResettaDA(da3)

        If b3 = False Then
            b3 = True
            AnimO4i()

        Else
            b3 = False
            AnimO4f()

        End If
    End Sub

    Private Sub AnimO4i()
        da4.From = 0.4
        da4.To = 0.4
        da4.Duration = New Duration(TimeSpan.FromSeconds(0.1)) ' durata

        r4.BeginAnimation(Rectangle.OpacityProperty, da4)

    End Sub

    Private Sub AnimO4f()
        da4.From = 1
        da4.To = 1
        da4.Duration = New Duration(TimeSpan.FromSeconds(0.1)) ' durata

        r4.BeginAnimation(Rectangle.OpacityProperty, da4)

    End Sub

    Private Sub da4End(sender As Object, e As EventArgs) Handles da4.Completed
        ResettaDA(da4)

        If b4 = False Then
            b4 = True
            ' After the dim pass ends at r4, the bright pass begins at r1, and the bright pass
            ' returns here to start the next dim pass.
            AnimO1f()

        Else
            b4 = False
            AnimO1i()

        End If
    End Sub

    Private Sub ResettaDA(da As DoubleAnimation)
        ' serve per le animazioni del "background"
        ' ripristina la delegate action
        ' lo so' e' obbrobrioso ma non ho trovato un'altra soluzione
        ' e comunque e' un'unica variabile
        Dim disProps = da.GetLocalValueEnumerator()
        While disProps.MoveNext()
            Dim currentProp = disProps.Current.Property
            If Not currentProp.ReadOnly Then
                da.ClearValue(currentProp)
            End If
        End While

    End Sub
End Class
