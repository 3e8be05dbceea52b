' Fills the main window's scheduled-service trees for one vehicle. ValorizzaTagliandiPrimoStep
' builds the tree in mbk in one of two ways: from two API documents, joining model rows with parts
' rows for each service type in tipiTagliandi, or from a web service call keyed by sCarID_Speciale
' and id. controllaMbk then decides whether to show a warning, one tree or two. The tree data
' reach the bound P_Tagliandi objects through addData. The fields carry state between these steps,
' and xeTagDataRicambi grows across the service types of the loop.
Imports net.telvodorsrl
Imports net.telvodorsrl.ServiceScheduled
Imports System.Windows.Threading
Imports A4Library
Imports Clerk_Parts.A4LSysTrayNotifier
Imports System.ComponentModel
Imports System.Windows.Media.Animation
Imports Clerk_Parts.ClerkDataContext
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports net.telvodorsrl.ServiceScheduledTree
Imports Clerk_Parts.Clerk_Parts_Parts
Imports Clerk_Parts.CP_Const

Partial Public NotInheritable Class Clerk_Parts_Main
    Inherits Window

    ''' <summary>
    ''' Service types read by the API branch. Element 0 supplies the car ID for both API calls and
    ''' for every child node, so the array must hold at least one element there.
    ''' </summary>
    Dim tipiTagliandi As ServiceScheduled.AutoDataScheduledOperationsTypes()
    ''' <summary>
    ''' Tree passed to controllaMbk and addData. The API branch clears it first, so a failure there
    ''' leaves it Nothing.
    ''' </summary>
    Dim mbk As ServiceScheduledTree.SCTreeXMLNodes
    ''' <summary>
    ''' Rows of the table keyed TAGDATA, set before nuovaGestioneOli is called and filtered again
    ''' for each service type.
    ''' </summary>
    Dim xeTagAllData As IEnumerable(Of XElement)
    ''' <summary>
    ''' Parts rows gathered over all service types, each type adding only the rows that the comparer
    ''' judges new.
    ''' </summary>
    Dim xeTagDataRicambi As IEnumerable(Of XElement)

    Private Sub ValorizzaTagliandiPrimoStep(id As String)
        Try
            Cursor = curClock
            If bTagliandiWDB Then
                mbk = Nothing

                Dim autoDataScheduleNode = New List(Of ServiceScheduledTree.AutoDataScheduleDescriptionNode)
                ' Both documents are fetched for the first type's car ID, so every type in the
                ' loop is matched against the same data.
                Dim xeTagDoc As XElement = XElement.Parse(ClassCrypt.APICall($"car/{tipiTagliandi(0).AutodataCarID}/doctag.ado"))
                Dim xeTagData As XElement = XElement.Parse(ClassCrypt.APICall($"car/{tipiTagliandi(0).AutodataCarID}/tagdata.ado"))

                xeTagAllData = xeTagData.Descendants(XName.Get("table")).Where(Function(a As XElement) a.Attribute("key").Value = "TAGDATA").Elements(XName.Get("row"))
                nuovaGestioneOli()
                For Each tt As ServiceScheduled.AutoDataScheduledOperationsTypes In tipiTagliandi ' possono essere 3: MANUTENZIONE, OLIO MOTORE, OLIO CAMBIO
                    Dim autoDataScheduledparentNodes = New List(Of ServiceScheduledTree.AutoDataScheduledParentNode)
                    ' Reading Value on a missing attribute throws, which ends in the catch and its
                    ' message box.
                    Dim Righe_X_MODELLO As IEnumerable(Of XElement) = xeTagDoc.Descendants(XName.Get("row")).Where(Function(a As XElement) a.Attribute("MODELLO").Value = tt.LINKID)
                    Dim tagHeaVX As IEnumerable(Of XElement) = xeTagAllData.Where(Function(a As XElement) a.Attribute("TAGID").Value.StartsWith("VX_"))

                    ' Keeps each VX_ row whose ORDTAG equals a model row's ORDINE as decimals. For
                    ' example, ORDTAG "3" matches ORDINE "3". A VX_ row that matches two model
                    ' rows appears twice, and non-numeric text makes CDec throw.
                    Dim tagDataVX_Ricambi As IEnumerable(Of XElement) = From result In tagHeaVX
                                                                        Join rigaModello In Righe_X_MODELLO On CDec(result.Attribute("ORDTAG").Value) Equals CDec(rigaModello.Attribute("ORDINE").Value)
                                                                        Select result

                    If xeTagDataRicambi Is Nothing Then
                        xeTagDataRicambi = tagDataVX_Ricambi
                    ElseIf tagDataVX_Ricambi IsNot Nothing Then
                        Dim allDataXE As New List(Of XElement)
                        allDataXE.AddRange(xeTagDataRicambi)
                        ' Except also drops repeats among the new rows, so each added row is
                        ' distinct under comparerXElementFromTagdata.
                        allDataXE.AddRange(tagDataVX_Ricambi.Except(xeTagDataRicambi, New comparerXElementFromTagdata))
                        xeTagDataRicambi = allDataXE
                    End If

                    ' The dot becomes a comma before Convert.ToDecimal, which reads the current
                    ' culture, so "12.5" gives 12.5 only where the decimal separator is a comma.
                    ' Distinct compares the raw strings, so "4" and "4.0" both stay and both join
                    ' ORDINE 4.
                    Dim gruppiRicambi = From result In Righe_X_MODELLO
                                         Group Join infotag In xeTagDataRicambi.Select(Function(a) a.Attribute("RIFIDTAGLIANDO").Value).Distinct()
                                             On CDec(result.Attribute("ORDINE").Value) Equals Convert.ToDecimal(infotag.Replace(".", ","))
                                         Into grp = Group
                    ' DefaultIfEmpty makes this a left join. A model row without parts still gives
                    ' one item, with rifIdTagliando Nothing. A row with parts gives one item per matching
                    ' value.
                    Dim tagliandiModello = From a In gruppiRicambi
                                           From rifIdTagliando In a.grp.DefaultIfEmpty
                                           Select CreateTagliandiFromScheduledModels(a.result, rifIdTagliando)

                    ' Parents follow OrdTag order. A parent gets a single "+" child only when
                    ' HaRicambi is set, otherwise its child list is Nothing. The child's LINKID
                    ' comes from the first type, while the parent's comes from tt.
                    For Each tagliando In tagliandiModello.OrderBy(Function(f) f.OrdTag)
                        Dim autoDataScheduledparentNode = New ServiceScheduledTree.AutoDataScheduledParentNode With {
                            .LINKID = tt.AutodataCarID,
                            .Description = tagliando.Tagliando,
                            .OperationSeq = tagliando.RifIDTagliando,
                            .ScheduledChildNodes = If(tagliando.HaRicambi, {New ServiceScheduledTree.AutoDataScheduledChildNode With {
                                                                         .LINKID = tipiTagliandi(0).AutodataCarID,
                                                                         .OperationSeq = tagliando.RifIDTagliando,
                                                                         .OpText = "+"}}, Nothing)
                            }
                        autoDataScheduledparentNodes.Add(autoDataScheduledparentNode)
                    Next
                    autoDataScheduleNode.Add(New ServiceScheduledTree.AutoDataScheduleDescriptionNode With {
                            .Title = tt.Description,
                            .ScheduledParentNodes = autoDataScheduledparentNodes.ToArray
                        })
                Next


                ' Every service type goes under the single operations type at index 0, as one
                ' description header per type.
                Dim scTreeXMLNodes = New ServiceScheduledTree.SCTreeXMLNodes()
                scTreeXMLNodes.ScheduledNodeByOperationTypes = {New ServiceScheduledTree.AutoDataScheduledOperationsTypes()}
                scTreeXMLNodes.ScheduledNodeByOperationTypes(0).ScheduledDescriptionHeader = autoDataScheduleNode.ToArray()

                mbk = scTreeXMLNodes

            Else
                Dim as4 As New TelvoDorServices.AbsoluteRepairAndServices
                mbk = as4.GetTreeNodeFormatFromServiceScheduled(sCarID_Speciale, id)
                as4 = Nothing
            End If
            ' "nessuno" shows the warning label, and "solo il primo" fills only tvTagliandi1 and
            ' clears the details. Any other result also fills tvTagliandi2 with index 1 of mbk.
            Select Case controllaMbk()
                Case "nessuno"
                    lAvvisiTagliandi.Visibility = Visibility.Visible
                    tFocusTagliandi.Focus()
                Case "solo il primo"
                    mostraNascondiInfoAggiuntive(False)
                    Dim bindingExpr As BindingExpression = BindingOperations.GetBindingExpression(tvTagliandi1, ItemsControl.ItemsSourceProperty)
                    ' The tree is handed to the P_Tagliandi object that the ItemsSource binding of
                    ' tvTagliandi1 reads from.
                    Dim tt As P_Tagliandi = CType(bindingExpr.DataItem, P_Tagliandi)
                    tt.addData(mbk, 0)
                    svuotaTreeViewDettagli()
                Case Else
                    mostraNascondiInfoAggiuntive()
                    Dim bindingExpr As BindingExpression = BindingOperations.GetBindingExpression(tvTagliandi1, ItemsControl.ItemsSourceProperty)
                    Dim tt As P_Tagliandi = CType(bindingExpr.DataItem, P_Tagliandi)
                    tt.addData(mbk, 0)
                    bindingExpr = BindingOperations.GetBindingExpression(tvTagliandi2, ItemsControl.ItemsSourceProperty)
                    tt = CType(bindingExpr.DataItem, P_Tagliandi)
                    tt.addData(mbk, 1)
                    svuotaTreeViewDettagli()
            End Select
        Catch ex As Exception
            ' Any exception from the calls, the parsing or the binding lands here, and only the
            ' generic service message is shown.
            MessageBox.Show(sMessaggioServizio, CP_Const.sNomeApp)
        End Try
        ' Runs after success and after a caught failure, restoring the arrow in place of curClock
        ' set at the start.
        Cursor = System.Windows.Input.Cursors.Arrow
    End Sub


End Class
