' Builds and prints a recall notice, scrolls the visible list to the first entry whose name starts
' with the typed key, tears down event subscriptions when the window closes, and resolves a
' vehicle plate to a vehicle. The printing method assembles a FlowDocument from stacked tables
' (company header with logo, recall fields, optional chassis ranges, signature line) and hands its
' paginator to the PrintDialog the user confirmed. The key handler chooses its target control from
' the selected tab of tcPrinc and, on tab 0, from which of dg2, dg1 and lbMarche has items. The
' plate lookup first tries a local Access database, then an XML reply file named after the plate,
' and ends in LoadVehicleDetailsByKtype either directly or after the user picks from a popup.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Xml
Imports Clerk_Parts.TecDocData
Imports A4Library

Partial Public NotInheritable Class Clerk_Parts_Main : Inherits Window : Implements IDisposable

    ''' <summary>
    ''' Nothing is built unless the dialog returns True; a Nothing result from ShowDialog is treated
    ''' as False by the If, so cancelling or closing the dialog prints nothing.
    ''' </summary>
    Private Sub stampaRichiamiMethod(r As P_Richiami, sPath As String)
        Dim pd As New PrintDialog()
        Dim result As Boolean? = pd.ShowDialog()
        If result Then
            Dim doc As New FlowDocument()
            doc.FontFamily = New FontFamily("Arial")

            'intestazione azienda
            Dim table As New Table()
            doc.Blocks.Add(table)
            ' The 3:1 star widths give the company text three quarters of the printable width and
            ' the logo the remaining quarter.
            table.Columns.Add(New TableColumn() With {.Width = New GridLength(3, GridUnitType.Star)})
            table.Columns.Add(New TableColumn() With {.Width = New GridLength(1, GridUnitType.Star)})
            table.RowGroups.Add(New TableRowGroup())
            table.RowGroups(0).Rows.Add(New TableRow())
            Dim row As TableRow = table.RowGroups(0).Rows(0)
            row.Cells.Add(New TableCell())
            Dim cell As TableCell = row.Cells(0)
            cell.Blocks.Add(New Paragraph(New Run(Global_DatiAnag.COMPANY_NAME)) With {.FontSize = 25, .FontWeight = FontWeights.Bold, .Margin = New Thickness(0, 0, 0, 10)})
            ' Index 0 is the line break, so the address sits on its own line and the postcode,
            ' city and province follow on the next.
            Dim testo As String = String.Format("{1}{0}{2} {3} {4}", Environment.NewLine, Global_DatiAnag.COMPANY_ADDRESS, Global_DatiAnag.COMPANY_CAP, Global_DatiAnag.COMPANY_CITY, Global_DatiAnag.COMPANY_PROV)
            cell.Blocks.Add(New Paragraph(New Run(testo)) With {.Margin = New Thickness(0, 0, 0, 10)})
            ' The tax line appears only when at least one of the two codes is non-empty. When both
            ' are set, only the P. Iva is printed.
            If Global_DatiAnag.COMPANY_PIVA <> "" OrElse Global_DatiAnag.COMPANY_CFISC <> "" Then
                testo = If(Global_DatiAnag.COMPANY_PIVA = "", "Cod. Fisc. " & Global_DatiAnag.COMPANY_CFISC, "P. Iva " & Global_DatiAnag.COMPANY_PIVA)
                cell.Blocks.Add(New Paragraph(New Run(testo)) With {.FontSize = 14})
            End If

            Dim logo As New Image() With {.Width = 150}
            Dim bmp As New BitmapImage()
            bmp.BeginInit()
            ' sPath must be an absolute path or URI, otherwise the Uri constructor throws before
            ' anything is sent to the printer, and nothing here catches that.
            bmp.UriSource = New Uri(sPath, UriKind.Absolute)
            bmp.EndInit()
            logo.Source = bmp
            row.Cells.Add(New TableCell())
            cell = row.Cells(1)
            cell.Blocks.Add(New BlockUIContainer(logo))

            'dettagli richiamo
            table = New Table() With {.Margin = New Thickness(0, 50, 0, 50), .FontSize = 12}
            doc.Blocks.Add(table)
            ' The 1:3 split keeps the right-aligned bold labels narrow and gives the values three
            ' quarters of the width.
            table.Columns.Add(New TableColumn() With {.Width = New GridLength(1, GridUnitType.Star)})
            table.Columns.Add(New TableColumn() With {.Width = New GridLength(3, GridUnitType.Star)})
            table.RowGroups.Add(New TableRowGroup())
            ' Every field below adds a data row and then a spacer row, so iRow steps by 2.
            ' Costruttore sits at row 0 with its spacer at 1, Marca at 2, Modello at 4, and so on.
            Dim iRow As Integer = 0

            table.RowGroups(0).Rows.Add(New TableRow())
            row = table.RowGroups(0).Rows(iRow)
            row.Cells.Add(New TableCell(New Paragraph(New Run("Costruttore: "))) With {.TextAlignment = TextAlignment.Right, .FontWeight = FontWeights.Bold})
            row.Cells.Add(New TableCell(New Paragraph(New Run(r.Costruttore))) With {.TextAlignment = TextAlignment.Left, .LineHeight = 20})
            ' FontSize 4 on the empty spacer row keeps the gap between fields small, since an
            ' empty cell still takes the height of one line.
            table.RowGroups(0).Rows.Add(New TableRow() With {.FontSize = 4})
            row = table.RowGroups(0).Rows(iRow + 1)
            row.Cells.Add(New TableCell())
            iRow += 2

            table.RowGroups(0).Rows.Add(New TableRow())
            row = table.RowGroups(0).Rows(iRow)
            row.Cells.Add(New TableCell(New Paragraph(New Run("Marca: "))) With {.TextAlignment = TextAlignment.Right, .FontWeight = FontWeights.Bold})
            row.Cells.Add(New TableCell(New Paragraph(New Run(r.Marca))) With {.TextAlignment = TextAlignment.Left, .LineHeight = 20})
            table.RowGroups(0).Rows.Add(New TableRow() With {.FontSize = 4})
            row = table.RowGroups(0).Rows(iRow + 1)
            row.Cells.Add(New TableCell())
            iRow += 2

            table.RowGroups(0).Rows.Add(New TableRow())
            row = table.RowGroups(0).Rows(iRow)
            row.Cells.Add(New TableCell(New Paragraph(New Run("Modello: "))) With {.TextAlignment = TextAlignment.Right, .FontWeight = FontWeights.Bold})
            row.Cells.Add(New TableCell(New Paragraph(New Run(r.Modello))) With {.TextAlignment = TextAlignment.Left, .LineHeight = 20})
            table.RowGroups(0).Rows.Add(New TableRow() With {.FontSize = 4})
            row = table.RowGroups(0).Rows(iRow + 1)
            row.Cells.Add(New TableCell())
            iRow += 2

            table.RowGroups(0).Rows.Add(New TableRow())
            row = table.RowGroups(0).Rows(iRow)
            row.Cells.Add(New TableCell(New Paragraph(New Run("Periodo di produzione: "))) With {.TextAlignment = TextAlignment.Right, .FontWeight = FontWeights.Bold})
            row.Cells.Add(New TableCell(New Paragraph(New Run(r.PeriodoProduzione))) With {.TextAlignment = TextAlignment.Left, .LineHeight = 20})
            table.RowGroups(0).Rows.Add(New TableRow() With {.FontSize = 4})
            row = table.RowGroups(0).Rows(iRow + 1)
            row.Cells.Add(New TableCell())
            iRow += 2

            table.RowGroups(0).Rows.Add(New TableRow())
            row = table.RowGroups(0).Rows(iRow)
            row.Cells.Add(New TableCell(New Paragraph(New Run("Riferimento: "))) With {.TextAlignment = TextAlignment.Right, .FontWeight = FontWeights.Bold})
            row.Cells.Add(New TableCell(New Paragraph(New Run(r.Riferimento))) With {.TextAlignment = TextAlignment.Left, .LineHeight = 20})
            table.RowGroups(0).Rows.Add(New TableRow() With {.FontSize = 4})
            row = table.RowGroups(0).Rows(iRow + 1)
            row.Cells.Add(New TableCell())
            iRow += 2

            table.RowGroups(0).Rows.Add(New TableRow())
            row = table.RowGroups(0).Rows(iRow)
            row.Cells.Add(New TableCell(New Paragraph(New Run("Veicoli: "))) With {.TextAlignment = TextAlignment.Right, .FontWeight = FontWeights.Bold})
            row.Cells.Add(New TableCell(New Paragraph(New Run(r.Veicoli))) With {.TextAlignment = TextAlignment.Left, .LineHeight = 20})
            table.RowGroups(0).Rows.Add(New TableRow() With {.FontSize = 4})
            row = table.RowGroups(0).Rows(iRow + 1)
            row.Cells.Add(New TableCell())
            iRow += 2

            table.RowGroups(0).Rows.Add(New TableRow())
            row = table.RowGroups(0).Rows(iRow)
            row.Cells.Add(New TableCell(New Paragraph(New Run("Note aggiuntive: "))) With {.TextAlignment = TextAlignment.Right, .FontWeight = FontWeights.Bold})
            row.Cells.Add(New TableCell(New Paragraph(New Run(r.NoteAggiuntive))) With {.TextAlignment = TextAlignment.Left, .LineHeight = 20})
            table.RowGroups(0).Rows.Add(New TableRow() With {.FontSize = 4})
            row = table.RowGroups(0).Rows(iRow + 1)
            row.Cells.Add(New TableCell())
            iRow += 2

            table.RowGroups(0).Rows.Add(New TableRow())
            row = table.RowGroups(0).Rows(iRow)
            row.Cells.Add(New TableCell(New Paragraph(New Run("Difetto: "))) With {.TextAlignment = TextAlignment.Right, .FontWeight = FontWeights.Bold})
            row.Cells.Add(New TableCell(New Paragraph(New Run(r.Difetto))) With {.TextAlignment = TextAlignment.Left, .LineHeight = 20})
            table.RowGroups(0).Rows.Add(New TableRow() With {.FontSize = 4})
            row = table.RowGroups(0).Rows(iRow + 1)
            row.Cells.Add(New TableCell())
            iRow += 2

            table.RowGroups(0).Rows.Add(New TableRow())
            row = table.RowGroups(0).Rows(iRow)
            row.Cells.Add(New TableCell(New Paragraph(New Run("Azione correttiva: "))) With {.TextAlignment = TextAlignment.Right, .FontWeight = FontWeights.Bold})
            row.Cells.Add(New TableCell(New Paragraph(New Run(r.Azione))) With {.TextAlignment = TextAlignment.Left, .LineHeight = 20})
            ' This last spacer row has no FontSize 4 and so takes the table's size 12, which
            ' leaves a taller gap after the final field than between the others.
            table.RowGroups(0).Rows.Add(New TableRow())
            row = table.RowGroups(0).Rows(iRow + 1)
            row.Cells.Add(New TableCell())
            iRow += 2

            'intervalli telaio
            If r.Richiami_2List.Count > 0 Then
                Dim tableTelai As New Table() With {.Margin = New Thickness(0, 50, 0, 50), .FontSize = 12}
                doc.Blocks.Add(tableTelai)
                tableTelai.Columns.Add(New TableColumn() With {.Width = New GridLength(1, GridUnitType.Star)})
                tableTelai.Columns.Add(New TableColumn() With {.Width = New GridLength(1, GridUnitType.Star)})
                tableTelai.RowGroups.Add(New TableRowGroup())
                ' Row 0 holds the bold headings and row 1 holds a single cell spanning both
                ' columns whose 5-unit gray top border draws a thick rule under them.
                tableTelai.RowGroups(0).Rows.Add(New TableRow() With {.FontSize = 12, .FontWeight = FontWeights.Bold})
                row = tableTelai.RowGroups(0).Rows(0)
                row.Cells.Add(New TableCell(New Paragraph(New Run("Da numero di telaio:"))))
                row.Cells.Add(New TableCell(New Paragraph(New Run("A numero di telaio:"))))
                tableTelai.RowGroups(0).Rows.Add(New TableRow())
                row = tableTelai.RowGroups(0).Rows(1)
                row.Cells.Add(New TableCell() With {.ColumnSpan = 2, .BorderThickness = New Thickness(0, 5, 0, 0), .BorderBrush = Brushes.Gray})
                ' Ranges start at row 2. Each one adds a value row and a divider row with a 1-unit
                ' gray top border, so iRow steps by 2: the first range sits at row 2, its divider
                ' at 3, the second range at 4.
                iRow = 2
                For Each intervallo As P_RichiamiIntervalliTelaio In r.Richiami_2List
                    tableTelai.RowGroups(0).Rows.Add(New TableRow() With {.FontSize = 14})
                    row = tableTelai.RowGroups(0).Rows(iRow)
                    row.Cells.Add(New TableCell(New Paragraph(New Run(intervallo.DaIntervalloTelai))))
                    row.Cells.Add(New TableCell(New Paragraph(New Run(intervallo.AIntervalloTelai))))
                    tableTelai.RowGroups(0).Rows.Add(New TableRow())
                    row = tableTelai.RowGroups(0).Rows(iRow + 1)
                    row.Cells.Add(New TableCell())
                    row.Cells(0).ColumnSpan = 2
                    row.Cells(0).BorderThickness = New Thickness(0, 1, 0, 0)
                    row.Cells(0).BorderBrush = Brushes.Gray
                    iRow += 2
                Next
            End If

            'firma
            Dim tableFirma As New Table()
            doc.Blocks.Add(tableFirma)
            tableFirma.RowGroups.Add(New TableRowGroup())
            tableFirma.RowGroups(0).Rows.Add(New TableRow())
            Dim rowFirma As TableRow = tableFirma.RowGroups(0).Rows(0)
            rowFirma.Cells.Add(New TableCell() With {.RowSpan = 50})
            Dim cellFirma As TableCell = rowFirma.Cells(0)
            cellFirma.Blocks.Add(New Paragraph(New Run("Firma per presa visione _____________________________________________________")) With {.FontSize = 12, .FontWeight = FontWeights.Bold, .Margin = New Thickness(0, 0, 0, 10)})

            ' Page size and padding come from the dialog's printable area. Setting ColumnWidth to
            ' the full printable width keeps the FlowDocument in a single column, because
            ' otherwise it splits into several narrow columns when paginated.
            Dim viewer As New FlowDocumentScrollViewer()
            viewer.Document = doc
            viewer.Document.ColumnWidth = pd.PrintableAreaWidth
            viewer.Document.PageWidth = pd.PrintableAreaWidth
            viewer.Document.PageHeight = pd.PrintableAreaHeight
            viewer.Document.PagePadding = New Thickness(50)
            ' The paginator comes from the same document that holds the layout settings above. The
            ' second PrintDocument argument is the description shown for the job in the print
            ' queue.
            Dim paginator As DocumentPaginator = CType(doc, IDocumentPaginatorSource).DocumentPaginator
            pd.PrintDocument(paginator, "Richiami case auto")
            doc = Nothing
            table = Nothing
        End If
    End Sub

    Private Sub Me_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' The key is reduced to a string. "invio" and the empty string are treated specially, and
        ' any other value drives the type-ahead search below.
        Dim k As String = CF.controllaKey(e.Key)

        ' On tab 1 this key does nothing, and on tab 6 it starts cercaParts.
        If k = "invio" AndAlso tcPrinc.SelectedIndex = 1 Then

        ElseIf k = "invio" AndAlso tcPrinc.SelectedIndex = 6 Then 'ricerca comparativa
            cercaParts()

        ElseIf k <> "invio" AndAlso k <> "" Then
            ' On tab 0 the search skips keystrokes while tCerca has keyboard focus, so typing into
            ' that box does not move the lists. It targets the most detailed list that has rows:
            ' dg2 first, then dg1, and lbMarche only when both grids are empty.
            If tcPrinc.SelectedIndex = 0 Then
                If Not tCerca.IsKeyboardFocused Then
                    If dg2.Items.Count > 0 Then
                        ' The search runs on the data object behind the ItemsSource binding and
                        ' not on the grid rows. The index found in ListaAllestimentoFiltrata is
                        ' then used on dg2.Items, so both must hold the same items in the same
                        ' order.
                        Dim be As BindingExpression = BindingOperations.GetBindingExpression(dg2, ItemsControl.ItemsSourceProperty)
                        Dim allestimento As P_Allestimento = CType(be.DataItem, P_Allestimento)

                        Dim bTrovato As Boolean = False
                        Dim iTrovato As Integer = 0
                        For iTrovato = 0 To allestimento.ListaAllestimentoFiltrata.Count - 1
                            Dim _denom As P_AllestimentoItem = allestimento.ListaAllestimentoFiltrata(iTrovato)
                            ' StartsWith is case-sensitive and culture-sensitive, so a lower-case
                            ' key does not match a name starting with a capital letter. Only the
                            ' first match counts.
                            If _denom.C_Denominazione.StartsWith(k) Then
                                bTrovato = True
                                Exit For
                            End If
                        Next

                        ' When nothing matches, the loop ends with iTrovato equal to Count, which
                        ' is out of range for Items, so bTrovato alone decides whether to scroll.
                        If bTrovato Then
                            Dim sv As ScrollViewer = CF.FindVisualChild(Of ScrollViewer)(dg2)
                            If sv IsNot Nothing Then
                                ' Scrolling to the bottom first, then running a layout pass, makes
                                ' ScrollIntoView move upward to the item, which leaves the match
                                ' at the top of the viewport rather than at its bottom edge.
                                sv.ScrollToBottom()
                                dg2.UpdateLayout()
                                dg2.ScrollIntoView(dg2.Items(iTrovato))
                            End If
                        End If


                    ElseIf dg1.Items.Count > 0 Then
                        ' This is the same search as for dg2, run on ListaModelloFiltrata against
                        ' the Modello text, with dg1 needing the same order as that list.
                        Dim be As BindingExpression = BindingOperations.GetBindingExpression(dg1, ItemsControl.ItemsSourceProperty)
                        Dim modello As P_Modello = CType(be.DataItem, P_Modello)

                        Dim bTrovato As Boolean = False
                        Dim iTrovato As Integer = 0
                        For iTrovato = 0 To modello.ListaModelloFiltrata.Count - 1
                            Dim _denom As P_ModelloItem = modello.ListaModelloFiltrata(iTrovato)
                            If _denom.Modello.StartsWith(k) Then
                                bTrovato = True
                                Exit For
                            End If
                        Next

                        If bTrovato Then
                            Dim sv As ScrollViewer = CF.FindVisualChild(Of ScrollViewer)(dg1)
                            If sv IsNot Nothing Then
                                sv.ScrollToBottom()
                                dg1.UpdateLayout()
                                dg1.ScrollIntoView(dg1.Items(iTrovato))
                            End If
                        End If

                    Else
                        ' This branch runs only when both grids are empty. It assumes lbMarche has
                        ' an ItemsSource binding whose data item is a P_MarcheBase, and it matches
                        ' on nomeMarca.
                        Dim be As BindingExpression = BindingOperations.GetBindingExpression(lbMarche, ItemsControl.ItemsSourceProperty)
                        Dim marche As P_MarcheBase = CType(be.DataItem, P_MarcheBase)

                        Dim bTrovato As Boolean = False
                        Dim iTrovato As Integer = 0
                        For iTrovato = 0 To marche.MarcheBase.Count - 1
                            Dim _denom As P_MarcaBase = marche.MarcheBase(iTrovato)
                            If _denom.nomeMarca.StartsWith(k) Then
                                bTrovato = True
                                Exit For
                            End If
                        Next

                        If bTrovato Then
                            Dim sv As ScrollViewer = CF.FindVisualChild(Of ScrollViewer)(lbMarche)
                            If sv IsNot Nothing Then
                                sv.ScrollToBottom()
                                lbMarche.UpdateLayout()
                                lbMarche.ScrollIntoView(lbMarche.Items(iTrovato))
                            End If
                        End If
                    End If
                End If

            ElseIf tcPrinc.SelectedIndex = 2 AndAlso articoli.tvArt.Items.Count > 0 Then
                Dim be As BindingExpression = BindingOperations.GetBindingExpression(articoli.tvArt, ItemsControl.ItemsSourceProperty)
                Dim art As P_Ricambi = CType(be.DataItem, P_Ricambi)

                Dim bTrovato As Boolean = False
                Dim iTrovato As Integer = 0
                For iTrovato = 0 To art.RicambiList.Count - 1
                    Dim _denom As P_RicambiItem = art.RicambiList(iTrovato)
                    If _denom.BrandName.StartsWith(k) Then
                        bTrovato = True
                        Exit For
                    End If
                Next

                If bTrovato Then
                    Dim sv As ScrollViewer = CF.FindVisualChild(Of ScrollViewer)(articoli.tvArt)
                    If sv IsNot Nothing Then
                        sv.ScrollToBottom()
                        ' The layout pass after the jump to the bottom lets the tree generate a
                        ' container for the target item before ContainerFromItem looks for it. A
                        ' TreeViewItem is then brought into view instead of calling
                        ' ScrollIntoView, which TreeView does not provide.
                        articoli.tvArt.UpdateLayout()
                        Dim objTreeViewItem As TreeViewItem = CType(articoli.tvArt.ItemContainerGenerator.ContainerFromItem(articoli.tvArt.Items(iTrovato)), TreeViewItem)
                        objTreeViewItem.BringIntoView()
                    End If
                End If

            End If

        End If
    End Sub

#Region "Chiusura progetto"
    Private Sub Clerk_Parts_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Everything runs inside one Try with an empty Catch, so the first failure, such as dg1 or
        ' dg2 having no ItemsSource binding, silently skips every later step, including the logout
        ' and the emptying of the cart, while the window still closes.
        Try
            ' Each subscription this window made on the part controls, the text-box helpers, the
            ' application status line and the remote status module is removed here, so those
            ' sources stop calling into a closed window.
            RemoveHandler articoli.binocoloClick, AddressOf apriWinBinocolo
            RemoveHandler ricercaArt.binocoloClick, AddressOf apriWinBinocolo
            RemoveHandler articoli.lenteClick, AddressOf apriWinLente
            RemoveHandler ricercaArt.lenteClick, AddressOf apriWinLente
            RemoveHandler articoli.carrelloClick, AddressOf valorizzaCarrello
            RemoveHandler ricercaArt.carrelloClick, AddressOf valorizzaCarrello
            RemoveHandler TextBoxQuantitaText.quantitaChanged, AddressOf aggiornaCarrelloQuantita
            RemoveHandler TextBoxTemparioText.temparioChanged, AddressOf aggiornaCarrelloTempo
            RemoveHandler uc_articoli.controllaCarrelloTV, AddressOf controllaSeInCarrelloTV
            RemoveHandler uc_articoli_dg.controllaCarrelloDG, AddressOf controllaSeInCarrelloDG
            RemoveHandler Application.handleStatusLine, AddressOf lineaCaduta
            RemoveHandler handleStatusLineRemoteMod.handleStatusLineRemoteEvent, AddressOf lineaCaduta

            ' The collection-changed handlers are attached to the data objects bound to dg1 and
            ' dg2, so the objects are read back through the bindings to detach them.
            Dim memoryModels As P_Modello = CType(BindingOperations.GetBindingExpression(dg1, ItemsControl.ItemsSourceProperty).DataItem, P_Modello)
            RemoveHandler memoryModels.collezioneCambiata, AddressOf collectionChangedInDG1

            Dim memoryEquip As P_Allestimento = CType(BindingOperations.GetBindingExpression(dg2, ItemsControl.ItemsSourceProperty).DataItem, P_Allestimento)
            RemoveHandler memoryEquip.collezioneCambiata, AddressOf collectionChangedInDG2

            ' The service logout runs only when bApertoDaClerk is False and tds has been set.
            ' Clearing tds afterwards leaves it Nothing, as this condition expects.
            If Not bApertoDaClerk AndAlso tds IsNot Nothing Then
                A4TecdocService2.LogOutServices(ClassCrypt.aui.RegistrationNo)
                tds = Nothing
            End If

            ' These three calls run after the handlers are detached and after any logout.
            setStringaVeicolo()
            setStringheSelezione()
            svuotaCarrello()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Set on the first call to Dispose(Boolean) so that repeated calls skip the release block.
    ''' </summary>
    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ''' <summary>
    ''' Nothing is released in either branch. The method only marks the instance as disposed.
    ''' </summary>
    Protected Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Questo codice aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer for an instance that has already been
        ' disposed explicitly.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private Sub TxtBoxPlateNumber_KeyUp(sender As Object, e As KeyEventArgs)
        ' Marking KeyUp as handled stops the routed event from bubbling to the window, so keys
        ' typed into the plate box never reach the type-ahead search in Me_KeyUp.
        e.Handled = True
    End Sub

    Private Sub GoPlateNumber_Click(sender As Object, e As RoutedEventArgs)
        ' Any exception outside the inner database Try, from the file load, the XML parse, the
        ' popup or LoadVehicleDetailsByKtype, is shown to the user as a message box.
        Try
            ' A plate made only of spaces does nothing. The trimmed plate is used both as the
            ' query value and as the reply file name.
            If Not String.IsNullOrEmpty(VehiclePlateNumber.Trim) Then
                Dim FILEA4DB As String = CP_Const.sPathDati & "\azienda.mdb"
                ' This flag stays True unless the database yields a usable vehicle, so the file
                ' path below also covers a missing database, a missing plate, a malformed value or
                ' any database error.
                Dim bCheckWeb As Boolean = True
                If File.Exists(FILEA4DB) Then
                    'reperimento dal db
                    Try
                        Dim query As String = "SELECT MA_CODICE_TECHNET FROM MA_AUTOMOBILI WHERE MA_TARGA = ?"
                        Dim connString As String = "Provider=Microsoft.Jet.OleDb.4.0;Mode=16;Data Source=" & FILEA4DB & ";Jet OLEDB:Database Password= <DB_PASSWORD>;"
                        Using oleCon As OleDb.OleDbConnection = New OleDb.OleDbConnection(connString)
                            Dim oleCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(query, oleCon)
                            ' Jet OLE DB binds the ? placeholders by position, so the "@targa"
                            ' name is not used in matching; what matters is that this is the only
                            ' and first parameter.
                            oleCmd.Parameters.AddWithValue("@targa", VehiclePlateNumber.Trim)
                            oleCon.Open()
                            Dim oleRead As OleDb.OleDbDataReader = oleCmd.ExecuteReader()
                            ' Only the first matching row is read.
                            If oleRead.Read Then
                                ' The stored value must split on commas into exactly four parts
                                ' with a non-empty third part, which is trimmed and used as the
                                ' Ktype. For example "a,b, 1234 ,c" gives "1234", while a
                                ' three-part value falls through to the file lookup. A non-string
                                ' column value makes GetString throw, and the inner Catch sends
                                ' that case to the file lookup as well.
                                Dim SplittedString As String() = oleRead.GetString(0).Split(",")
                                If SplittedString.Count = 4 AndAlso Not String.IsNullOrEmpty(SplittedString(2)) Then
                                    bCheckWeb = False
                                    LoadVehicleDetailsByKtype(SplittedString(2).Trim)
                                End If
                            End If
                        End Using
                    Catch ex As Exception
                    End Try
                End If
                If bCheckWeb Then
                    CF.setExternalIP()
                    Dim xDocTek As XmlDocument = New XmlDocument()
                    ' The lookup reply of the plate typed; without one the plate is not found.
                    Dim sFileTarga As String = CP_Const.sPathDati & "\" & VehiclePlateNumber.Trim & ".txt"
                    ' When the reply file for the plate does not exist, the document stays empty,
                    ' no IDTYPVEH nodes are found, and the user sees "Vehicle not found".
                    If File.Exists(sFileTarga) Then xDocTek.Load(sFileTarga)
                    Dim vehiclesFounded As XmlNodeList = xDocTek.GetElementsByTagName("IDTYPVEH")
                    If vehiclesFounded.Count > 0 Then
                        Dim listKtype As New List(Of String)
                        For Each nodo As XmlNode In vehiclesFounded
                            Dim sIdTipoVeicolo As String = nodo.InnerXml.Trim
                            If Not String.IsNullOrEmpty(sIdTipoVeicolo) Then
                                ' Count here is the character count of the string. Values of four
                                ' characters or fewer are skipped, so that Substring always has at
                                ' least one character to take.
                                If sIdTipoVeicolo.Count > 4 Then
                                    ' The first character and the last three are dropped. For
                                    ' example "X12345ABC" (9 characters) gives Substring(1, 5),
                                    ' which is "12345".
                                    listKtype.Add(sIdTipoVeicolo.Substring(1, sIdTipoVeicolo.Length - 4))
                                End If
                            End If
                        Next
                        ' A single Ktype loads directly. When there are several, the user chooses
                        ' in a modal popup owned by this window, and the vehicle loads only when
                        ' ShowDialog returns True.
                        If listKtype.Count = 1 Then
                            LoadVehicleDetailsByKtype(listKtype(0))
                        Else
                            If listKtype.Count > 1 Then
                                Dim Popup As New PopListVehicle(listKtype.ToArray, tds)
                                Popup.Owner = Me
                                If Popup.ShowDialog Then
                                    LoadVehicleDetailsByKtype(Popup.SelectedVehicle.Ktype)
                                End If
                            End If
                        End If
                    Else
                        ' This message covers an absent file and a file with no IDTYPVEH elements.
                        ' When elements exist but all are too short or empty, listKtype stays
                        ' empty and nothing at all is shown.
                        MessageBox.Show("Vehicle not found")
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
