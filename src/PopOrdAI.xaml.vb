' Fills an order dialog: the reference is appended to the title and the total, formatted by
' PriceFromDoubleWithZeroConverter, to its label. The item list then goes to the P_OrdAI object
' that the grid's ItemsSource binding reads from.
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class PopOrdAIWindow


    Public Sub New(ByVal l As List(Of P_OrdAIItem), sRfPrev As String, sTotale As String)
        MyBase.New()

        '' This call is required by the designer.
        CF.ensureApplicationResources()
        InitializeComponent()
        tit.Text += sRfPrev
        Dim conv As New PriceFromDoubleWithZeroConverter
        lbTot.Content = lbTot.Content.ToString & conv.Convert(sTotale, Nothing, Nothing, Nothing).ToString
        conv = Nothing
        Dim be As System.Windows.Data.BindingExpression = BindingOperations.GetBindingExpression(dg, ItemsControl.ItemsSourceProperty)
        Dim dc As P_OrdAI = be.DataItem
        dc.addData(l)

    End Sub

End Class
