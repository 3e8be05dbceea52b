' Responds to selection changes in the schedule tree views by filling the tree and the bound
' view-models on demand. The first selection of a schedule node whose id is "#" gives it a
' "Controlli" child and, if the remote document lists a matching row, a "Ricambi" child. Selecting
' such a child that has no children of its own loads its data, from local XML when bTagliandiWDB
' is set or from service calls otherwise. mostraNascondiTreeViewTagliandi then picks which panel
' to show. The other tree's selection is cleared, and the clock cursor shown during loading is
' restored at the end or on any exception.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports net.telvodorsrl.ServiceScheduled


Partial Public NotInheritable Class Clerk_Parts_Main
    Inherits Window

    ''' <summary>
    ''' SelectedItemChanged is a bubbling routed event, and it is marked handled at the end even
    ''' when loading fails.
    ''' </summary>
    Private Sub tvTagliandi_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
        Try
            ' Only P_Tagliandi items are processed; any other selected item just reaches
            ' e.Handled.
            If Not e.NewValue Is Nothing AndAlso TypeOf e.NewValue Is P_Tagliandi Then
                Dim vs As P_Tagliandi = e.NewValue

                ' Once this block runs, id holds the car id and the node has one or two children,
                ' so a later selection of the same node skips both branches.
                If vs.id = "#" Then
                    Cursor = curClock

                    ' If tipiTagliandi is empty, this indexing throws and the outer Catch shows
                    ' the service message.
                    vs.id = tipiTagliandi(0).AutodataCarID
                    ' Both children take the schedule's description as their id: the data rows
                    ' carry it in Revisioni_Riviste_Vicino.
                    vs.TagliandiList.Add(New P_Tagliandi With {.id = vs.desc,
                                          .linkId = vs.linkId,
                                          .desc = "Controlli",
                                          .opSeq = vs.opSeq})
                    ' "Ricambi" is added only if some table with header KLD_TABLE_HEADER_6 has a
                    ' row with header Controlli_Ricambi. Any table or row without a header
                    ' attribute makes .Value throw, which ends in the outer Catch.
                    If XElement.Parse(ClassCrypt.APICall($"car/{tipiTagliandi(0).AutodataCarID}/doctag/{vs.linkId}.ado")).
                         Descendants("table").
                         Where(Function(na) na.Attribute("header").Value = "KLD_TABLE_HEADER_6").
                         Elements("row").
                         Where(Function(na) na.Attribute("header").Value = "Controlli_Ricambi").
                         Any Then

                        vs.TagliandiList.Add(New P_Tagliandi With {.id = vs.desc,
                                              .linkId = vs.linkId,
                                              .desc = "Ricambi",
                                              .opSeq = vs.opSeq})
                    End If
                Else
                    ' Only nodes without children load data, so a schedule node expanded earlier
                    ' does nothing here.
                    If vs.TagliandiList.Count = 0 Then
                        Cursor = curClock

                        ' The sender's Name later chooses the header index for the service path
                        ' and which of the two trees gets reset.
                        Dim tv = CType(sender, TreeView)
                        ' Any description other than "Controlli" (in practice "Ricambi") takes the
                        ' Else branch.
                        If vs.desc = "Controlli" Then
                            Dim lAtaChildNodes() As AutoDataScheduledChildNode = Nothing
                            Dim lAtdChildNodes() As AutoDataScheduledChildNode = Nothing

                            If bTagliandiWDB Then
                                Dim lAtaAllChildNodes As New List(Of AutoDataScheduledChildNode)
                                Dim lAtdAllChildNodes As New List(Of AutoDataScheduledChildNode)

                                lTagliandi3.Content = "Operazioni di manutenzione - Controlli:"

                                ' Keeps rows for this schedule (vs.id holds the schedule
                                ' description) whose Controlli_Ricambi is empty. Each row is
                                ' joined to xeControlli by Autodata_Ctrl_ID and to xeVerifiche by
                                ' Autodata_Verifiche_Pref, both on KLDOpSeq, so a row that misses
                                ' either join is dropped.
                                Dim xeControlloVerificaAll = (From xa In xeTagAllData
                                                              Where xa.HasElements AndAlso xa.<Controlli_Ricambi>.Value.Length <= 0 AndAlso
                                                              xa.<Revisioni_Riviste_Vicino>.Value = vs.id
                                                              Join xb In ClassCrypt.xeControlli
                                                              On xa.<Autodata_Ctrl_ID>.Value Equals xb.<KLDOpSeq>.Value
                                                              Join j In ClassCrypt.xeVerifiche
                                                              On xa.<Autodata_Verifiche_Pref>.Value Equals j.<KLDOpSeq>.Value
                                                              Select New With {.Controllo = xb.<Description>.Value,
                                                                               .Verifica = j.<Description>.Value,
                                                                               .TipoCtrl = xb.<KLDOpSeq>.Value}).Distinct

                                ' Builds one parent node per distinct control KLDOpSeq, using that
                                ' value as both Opref and OpText.
                                For Each rs In (From f In xeControlloVerificaAll
                                                Select f.TipoCtrl).Distinct
                                    lAtaAllChildNodes.Add(New AutoDataScheduledChildNode With {.Opref = rs, .OpText = rs})
                                Next
                                ' Adds one child per joined row, linked to its parent by Opref.
                                ' For example, a row with TipoCtrl "A1", Controllo "Olio" and
                                ' Verifica "Controllare" gives the child "Olio - Controllare"
                                ' under parent "A1".
                                For Each rs In xeControlloVerificaAll
                                    lAtdAllChildNodes.Add(New AutoDataScheduledChildNode With {.Opref = rs.TipoCtrl, .OpText = rs.Controllo & " - " & rs.Verifica})
                                Next

                                lAtaChildNodes = lAtaAllChildNodes.ToArray
                                lAtdChildNodes = lAtdAllChildNodes.ToArray
                            Else
                                Dim a4ms As New A4Library.TelvoDorServices.AbsoluteRepairAndServices
                                ' The same service call is made with "5" for the children and "4"
                                ' for the parents, both for this node's linkId.
                                Dim lChildNodes = a4ms.GetChildNodesFromServiceScheduled(sCarID_Speciale, "5", vs.linkId)
                                Dim lParentNode() As AutoDataScheduledChildNode = a4ms.GetChildNodesFromServiceScheduled(sCarID_Speciale, "4", vs.linkId)

                                ' Parents are sorted by Opref before being handed to
                                ' addDataControlli.
                                lAtaChildNodes = (From a In lParentNode Order By a.Opref).ToArray

                                Dim lUserAllChildNodes As New List(Of AutoDataScheduledChildNode)
                                ' Drops any child whose text equals the selected node's own
                                ' description.
                                lUserAllChildNodes.AddRange(From c In lChildNodes Where c.OpText <> vs.desc Select c)
                                lAtdChildNodes = lUserAllChildNodes.ToArray
                            End If

                            ' The view-model is reached through the DataItem of tvTagliandi3's
                            ' ItemsSource binding, so that binding must already be set.
                            Dim gMain = BindingOperations.GetBindingExpression(tvTagliandi3, ItemsControl.ItemsSourceProperty)
                            Dim wRic As P_TagliandiTV_1 = gMain.DataItem

                            ' An empty message means success and shows panel 0. Otherwise panel 2
                            ' is shown along with the message.
                            Dim ssMsg = wRic.addDataControlli(lAtdChildNodes.ToArray, lAtaChildNodes)
                            If ssMsg = "" Then
                                mostraNascondiTreeViewTagliandi(0)
                            Else
                                mostraNascondiTreeViewTagliandi(2)
                                MessageBox.Show(ssMsg, sNomeApp)
                            End If
                        Else
                            If bTagliandiWDB Then
                                lTagliandi3.Content = "Operazioni di manutenzione - Ricambi:"

                                ' Keeps rows for this schedule except those marked
                                ' "Controlli-Ricambi". Besides the two description joins, each row
                                ' must also match xeCrossGA_WDB_Code by WDBCode to supply its GA
                                ' value.
                                Dim xeControlloVerificaAll = From x In xeTagDataRicambi
                                                             Where x.HasElements AndAlso x.<Revisioni_Riviste_Vicino>.Value = vs.id AndAlso
                                                             Not x.<Controlli_Ricambi>.Value = "Controlli-Ricambi"
                                                             Join y In ClassCrypt.xeControlli
                                                             On x.<Autodata_Ctrl_ID>.Value Equals y.<KLDOpSeq>.Value
                                                             Join k In ClassCrypt.xeVerifiche
                                                             On x.<Autodata_Verifiche_Pref>.Value Equals k.<KLDOpSeq>.Value
                                                             Join z In ClassCrypt.xeCrossGA_WDB_Code
                                                             On x.<WDBCode>.Value Equals z.WDBCode
                                                             Select New With {.Controllo = y.<Description>.Value,
                                                                              .Verifica = k.<Description>.Value,
                                                                              .GA = z.GA}

                                ' With no joined rows, panel 2 is shown along with a no-result
                                ' message.
                                If xeControlloVerificaAll.Any Then
                                    ' Groups rows by control and verification. For example, rows
                                    ' (X, V, GA 10) and (X, V, GA 12) become a single entry X, V
                                    ' with the list {10, 12}.
                                    Dim lController = From t In xeControlloVerificaAll
                                                      Group t By kControllo = t.Controllo, kVerifica = t.Verifica Into Group

                                    Dim lRic = From a In lController
                                               Select New With {Key .keyControllo = a.kControllo,
                                                                Key .keyVerifica = a.kVerifica,
                                                                Key .gruppo = (From f In a.Group Select CType(f.GA, Integer?)).ToList}


                                    ' Each Add uses a newly created array as its key, so two
                                    ' entries with equal texts are still stored separately.
                                    Dim xeControlloVerificaAllData As New Dictionary(Of String(), List(Of Integer?))
                                    For Each c In lRic
                                        ' When lAllOli is not empty, an oil-and-filter control is
                                        ' split into two entries with the same verification and
                                        ' copies of the GA list. For example, "Sostituire olio
                                        ' motore e filtro" becomes "sostituire Filtro Olio Motore"
                                        ' (lowercased before the replacement) plus "Olio Motore".
                                        If c.keyControllo.ToLower.Trim.Contains("olio motore e filtro") AndAlso lAllOli.Count > 0 Then
                                            Dim desc = c.keyControllo.ToLower.Trim
                                            desc = desc.Replace("olio motore e filtro", "Filtro Olio Motore")
                                            xeControlloVerificaAllData.Add({desc, c.keyVerifica}, New List(Of Integer?)(c.gruppo))
                                            xeControlloVerificaAllData.Add({"Olio Motore", c.keyVerifica}, New List(Of Integer?)(c.gruppo))
                                        Else
                                            xeControlloVerificaAllData.Add({c.keyControllo, c.keyVerifica}, New List(Of Integer?)(c.gruppo))
                                        End If
                                    Next

                                    ' Both data paths write into the view-model taken from
                                    ' gTagliandiTempario.DataContext. UpdateLayout runs before
                                    ' panel 1 is shown.
                                    Dim wRicambiWDB As P_TagliandiTV_1 = CType(gTagliandiTempario.DataContext, P_TagliandiTV_1)
                                    wRicambiWDB.addDataRicambiWDB(xeControlloVerificaAllData, tipiTagliandi(0).AutodataCarID)
                                    gTagliandiTempario.UpdateLayout()

                                    mostraNascondiTreeViewTagliandi(1)
                                Else
                                    mostraNascondiTreeViewTagliandi(2)
                                    MessageBox.Show("Nessun risultato trovato!", sNomeApp)
                                End If
                            Else
                                Dim lNodes As New List(Of net.telvodorsrl.ServiceScheduledTree.AutoDataScheduledChildNode)
                                Dim lNodesMain As New List(Of net.telvodorsrl.ServiceScheduledTree.AutoDataScheduledParentNode)
                                ' tvTagliandi2 reads header index 1, and any other tree reads
                                ' index 0.
                                Dim lPos As Integer = If(tv.Name = "tvTagliandi2", 1, 0)

                                ' Parents are matched by their trimmed description, and only the
                                ' first match is used below.
                                lNodesMain.AddRange((From a In mbk.ScheduledNodeByOperationTypes(0).ScheduledDescriptionHeader(lPos).ScheduledParentNodes
                                                     Where a.Description.Trim = vs.desc.Trim
                                                     Select a))

                                If lNodesMain.Count > 0 Then
                                    ' Children with empty OpText are skipped, and the rest are
                                    ' sorted by OpText.
                                    lNodes.AddRange((From b In lNodesMain(0).ScheduledChildNodes
                                                     Where b.OpText <> ""
                                                     Select b).OrderBy(Function(c) c.OpText))
                                End If

                                If lNodes.Count > 0 Then
                                    Dim wRicambi As P_TagliandiTV_1 = CType(gTagliandiTempario.DataContext, P_TagliandiTV_1)

                                    Dim a4Servco As New A4Library.TelvoDorServices.AbsoluteRepairAndServices
                                    ' Oil data is requested with "31" and the LINKID of the first
                                    ' matching parent, read through IServiceScheduledNode.
                                    Dim lOliData = a4Servco.GetNodeOilInformations(sCarID_Speciale, "31", CType(lNodesMain(0), net.telvodorsrl.ServiceScheduledTree.IServiceScheduledNode).LINKID)
                                    a4Servco = Nothing

                                    ' A StdTime of 0 is passed as an empty string and any other
                                    ' value as its text.
                                    wRicambi.addDataRicambiTempario((If(lNodesMain(0).StdTime = 0, "", CStr(lNodesMain(0).StdTime))), lNodesMain(0).Description)

                                    ' lGroup stays empty unless isSoloOriginali is set. It then
                                    ' collects the distinct GenericArticle values of lbPartsMain's
                                    ' bound item, and a failure there is swallowed so loading goes
                                    ' on with whatever lGroup holds.
                                    Dim lGroup As New List(Of Integer?)
                                    Try
                                        If isSoloOriginali Then
                                            Dim gMain = BindingOperations.GetBindingExpression(lbPartsMain, ItemsControl.ItemsSourceProperty)
                                            Dim wPart As P_MainParts = gMain.DataItem
                                            lGroup.AddRange((From a In wPart.e.TreeNodes Select CType(a.GenericArticle, Integer?)).Distinct)
                                        End If
                                    Catch ex As Exception

                                    End Try

                                    wRicambi.addDataRicambi(lNodes, lOliData, lGroup)
                                    gTagliandiTempario.UpdateLayout()

                                    ' The cart check runs only when the view-model reports that it
                                    ' has tempario data.
                                    If wRicambi.haTempario Then controllaSeInCarrelloTA(wRicambi)
                                    mostraNascondiTreeViewTagliandi(1)
                                Else
                                    mostraNascondiTreeViewTagliandi(2)
                                    MessageBox.Show("Nessun risultato trovato!", sNomeApp)
                                End If
                            End If
                        End If

                        ' The other tree is reset: tvTagliandi2 when the sender is tvTagliandi1,
                        ' and tvTagliandi1 for any other sender.
                        tv = If(tv.Name = "tvTagliandi1", tvTagliandi2, tvTagliandi1)
                        Dim gTv = BindingOperations.GetBindingExpression(tv, ItemsControl.ItemsSourceProperty)
                        Dim wTv As P_Tagliandi = gTv.DataItem
                        wTv.deselezionaECollassa()
                    End If
                End If

                ' The cursor is replaced only if it is still curClock, so any other cursor is left
                ' as it is.
                If Cursor Is curClock Then Cursor = Cursors.Arrow
            End If
        Catch ex As Exception
            ' Any failure during loading ends with the arrow cursor and the service message.
            Cursor = Cursors.Arrow
            ' The message box here uses CP_Const.sNomeApp for its caption.
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try

        e.Handled = True
    End Sub

End Class
