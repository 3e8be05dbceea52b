' Loads the image at an absolute path into the immagine control, and the bStampa button prints
' that control after the user confirms a print dialog.
Imports System.Windows.Media.Imaging
Imports System.Windows
Imports System.Windows.Controls

Public Class PopImmagine
    Public Sub New(sImgPath As String)
        InitializeComponent()
        Dim Bi As New BitmapImage()
        Bi.BeginInit()
        ' A relative path is rejected here because the kind is Absolute.
        Bi.UriSource = New Uri(sImgPath, UriKind.Absolute)
        Bi.EndInit()
        Me.immagine.Source = Bi
    End Sub

    Private Sub bStampa_Click(sender As Object, e As RoutedEventArgs) Handles bStampa.Click
        Dim pd As PrintDialog = New PrintDialog()
        If (pd.ShowDialog() = True) Then
            pd.PrintVisual(Me.immagine, "Stampa della finestra")
        End If
    End Sub
End Class
