Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml.Serialization
Imports A4Library
Imports Clerk_Parts
Imports Xunit

' Tests of the logic that runs without WPF (see README): the jobs' own code, as the program joins it.
Public Class LogicTests

    ' Company data: ModConfigXML writes the XMLConfSet array through the DES encryptor and Base64,
    ' IsFileBase64 tells the encrypted file, and the decryptor reads it back.
    <Fact>
    Public Sub ConfigFileRoundTripsEncrypted()
        Dim path As String = IO.Path.GetTempFileName()
        Try
            Dim dati() As XMLConfSet = {New XMLConfSet With {.FieldName = "COMPANY_NAME", .Fieldvalue = "Officina Rossi"}}
            Dim serializer As New XmlSerializer(dati.GetType)
            Using writeStream As New FileStream(path, FileMode.Create)
                Using stream1 As New CryptoStream(writeStream, New ToBase64Transform(), CryptoStreamMode.Write)
                    Using stream As New CryptoStream(stream1, ClassCrypt.CreateDESEncryptor(), CryptoStreamMode.Write)
                        serializer.Serialize(stream, dati)
                    End Using
                End Using
            End Using
            Assert.True(ClassCrypt.IsFileBase64(path))
            Assert.DoesNotContain("Officina", File.ReadAllText(path))

            Dim letti() As XMLConfSet
            Using fs As New FileStream(path, FileMode.Open, FileAccess.Read)
                Using stream1 As New CryptoStream(fs, New FromBase64Transform, CryptoStreamMode.Read)
                    Using stream As New CryptoStream(stream1, ClassCrypt.CreateDESDecryptor(), CryptoStreamMode.Read)
                        letti = serializer.Deserialize(stream)
                    End Using
                End Using
            End Using
            Assert.Equal("COMPANY_NAME", letti(0).FieldName)
            Assert.Equal("Officina Rossi", letti(0).Fieldvalue)

            ' Each field is then read from the array; one the file lacks keeps its value, no error.
            ModConfigXML.XMLConfSet_Array = letti
            Dim leggi As Reflection.MethodInfo = GetType(XMLConfSet).Assembly.GetType("Clerk_Parts.ModConfigXML").GetMethod("XMLConfSet_Element", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            Dim nome() As Object = {GlobalIOMode.Input, "COMPANY_NAME", ""}
            Dim fax() As Object = {GlobalIOMode.Input, "COMPANY_FAX", "0123"}
            Assert.Equal(0, leggi.Invoke(Nothing, nome))
            Assert.Equal(0, leggi.Invoke(Nothing, fax))
            Assert.Equal({"Officina Rossi", "0123"}, {CStr(nome(2)), CStr(fax(2))})
        Finally
            ModConfigXML.XMLConfSet_Array = Nothing
            File.Delete(path)
        End Try
    End Sub

    ' A plain (not yet encrypted) config file, an empty one and a missing one are not Base64, so
    ' SetGlobalVarList reads them unencrypted.
    <Fact>
    Public Sub IsFileBase64RejectsPlainEmptyAndMissingFiles()
        Dim path As String = IO.Path.GetTempFileName()
        Try
            File.WriteAllText(path, "<ArrayOfXMLConfSet />")
            Assert.False(ClassCrypt.IsFileBase64(path))
            File.WriteAllText(path, "")
            Assert.False(ClassCrypt.IsFileBase64(path))
            File.WriteAllText(path, "QUJD" & vbCrLf)
            Assert.False(ClassCrypt.IsFileBase64(path))
        Finally
            File.Delete(path)
        End Try
        Assert.False(ClassCrypt.IsFileBase64(path))
    End Sub

    ' Parts tree: a node met under the same parent twice is kept once, under two parents twice.
    <Fact>
    Public Sub ChildNodesAreDistinctByNodeAndParent()
        Dim nodi As New List(Of A4ChildNodesPattern) From {
            New A4ChildNodesPattern With {.AssemblyGroupNodeId = 5, .ParentNodeId = 7},
            New A4ChildNodesPattern With {.AssemblyGroupNodeId = 5, .ParentNodeId = 7},
            New A4ChildNodesPattern With {.AssemblyGroupNodeId = 7, .ParentNodeId = 5},
            New A4ChildNodesPattern With {.AssemblyGroupNodeId = 5, .ParentNodeId = 9}}
        Assert.Equal(3, nodi.Distinct(New comparerA4ChildNodesPattern).Count)
    End Sub

    ' Parts tree: the catalogue and original-equipment nodes are merged without repeats and shown
    ' as a tree under the chosen group, sorted by name.
    <Fact>
    Public Sub AlberoRicambiBuildsTreeUnderChosenGroup()
        Dim figli As New List(Of A4LinkedChildNodesAllLinkingTargetD) From {
            New A4LinkedChildNodesAllLinkingTargetD With {.AssemblyGroupNodeId = 20, .ParentNodeId = 10, .AssemblyGroupName = "Freni"},
            New A4LinkedChildNodesAllLinkingTargetD With {.AssemblyGroupNodeId = 21, .ParentNodeId = 10, .AssemblyGroupName = "Dischi"},
            New A4LinkedChildNodesAllLinkingTargetD With {.AssemblyGroupNodeId = 30, .ParentNodeId = 20, .AssemblyGroupName = "Pastiglie"}}
        Dim oe As New List(Of A4LinkedChildNodesAllLinkingTargetD) From {
            New A4LinkedChildNodesAllLinkingTargetD With {.AssemblyGroupNodeId = 20, .ParentNodeId = 10, .AssemblyGroupName = "Freni"}}
        Dim albero As New P_AlberoRicambi
        albero.AddData(10, figli, oe)

        Assert.Equal({"Dischi", "Freni"}, albero.AlberoRicambiList.Select(Function(n) n.AssemblyGroupName))
        Assert.Null(albero.AlberoRicambiList(0).AlberoRicambiList)
        Assert.Equal(30, albero.AlberoRicambiList(1).AlberoRicambiList.Single.AssemblyGroupNodeId)
    End Sub

    ' Articles: a row already in the cart (key brand name & article number) has its cart button off.
    <Fact>
    Public Sub RefreshDataMarksArticlesInCart()
        Dim item As New P_RicambiItem("", "Filtro olio", "BOSCH", "30", 7, "", False)
        Dim inCarrello As New P_RicambiDettaglio("", "", "", "", "10,50", "", "Filtro", 0, 0, "F026", "")
        Dim libero As New P_RicambiDettaglio("", "", "", "", "8", "", "Filtro", 0, 0, "F027", "")
        item.RicambiItemList = New ObjectModel.ObservableCollection(Of P_RicambiDettaglio) From {inCarrello, libero}
        CF.SelectedSpareParts = New Dictionary(Of String, SelectedSparePart) From {{"BOSCHF026", New SelectedSparePart("F026", "BOSCH")}}
        Try
            Dim ricambi As New P_Ricambi
            ricambi.RefreshData(New List(Of P_RicambiItem) From {item})

            Assert.Same(item, ricambi.RicambiList.Single)
            Assert.False(inCarrello.carrelloAbilitato)
            Assert.True(libero.carrelloAbilitato)
        Finally
            CF.SelectedSpareParts.Clear()
        End Try
    End Sub

    ' Engine codes: the service's engines become the search list in their order; a missing list
    ' leaves it empty.
    <Fact>
    Public Sub EngineCodeListFollowsService()
        Dim ricerca As New P_Allestimento_Search
        ricerca.GetData_A4MotorByCarType_Search(New List(Of A4MotorsByCarTypeManuIdTerm) From {
            New A4MotorsByCarTypeManuIdTerm With {.MotorId = 11, .MotorCode = "CAXA", .ManuText = "VW", .PowerKW = 90},
            New A4MotorsByCarTypeManuIdTerm With {.MotorId = 12, .MotorCode = "CBZB", .ManuText = "VW", .PowerKW = 77}})
        Assert.Equal({"CAXA", "CBZB"}, ricerca.ListaAllestimento_Search.Select(Function(r) r.MotorCode))

        ricerca.GetData_A4MotorByCarType_Search(Nothing)
        Assert.Empty(ricerca.ListaAllestimento_Search)
    End Sub

    ' Schedules: the vehicles of the schedule data are named by the attributes that tell them
    ' apart; identical attributes are left out.
    <Fact>
    Public Sub ScheduleVehiclesNamedByDifferingAttributes()
        Dim cars As XElement = <cars>
                                   <car ID="1" Veicolo="Golf" Kw="55" Cv="75" Sagoma="B"/>
                                   <car ID="2" Veicolo="Golf" Kw="81" Cv="110" Sagoma="B"/>
                               </cars>
        Dim veicoli As New P_VeicoliAutodata
        veicoli.addDataXE(cars.Elements)
        Assert.Equal("Golf   ( Kw: 55 Cv: 75 )", veicoli.VeicoliAutodata_1List(0).desc)

        veicoli.addDataXE(cars.Elements.Take(1))
        Assert.Equal("Golf", veicoli.VeicoliAutodata_1List.Single.desc)
    End Sub

    ' Schedules: the parts rows of a further schedule type are added without those already listed;
    ' rows are compared on their capitalised attributes, a missing one as an empty one.
    <Fact>
    Public Sub ScheduleTagRowsAddedOnce()
        Dim elencate() As XElement = {<row TAGID="VX_1" ORDTAG="1" RIFIDTAGLIANDO="1.5"/>}
        Dim nuove() As XElement = {<row TAGID="VX_1" ORDTAG="1" RIFIDTAGLIANDO="1.5"/>, <row TAGID="VX_2" ORDTAG="2"/>}
        Assert.Equal({"VX_2"}, nuove.Except(elencate, New comparerXElementFromTagdata).Select(Function(x) x.@TAGID))
    End Sub

    ' Commands: IsEnabled drives CanExecute and tells bound controls on every assignment.
    <Fact>
    Public Sub DelegateCommandFollowsIsEnabled()
        Dim eseguito As Integer = 0
        Dim avvisi As Integer = 0
        Dim cmd As New DelegateCommand(Sub() eseguito += 1)
        AddHandler cmd.CanExecuteChanged, Sub(s, e) avvisi += 1
        Assert.True(cmd.CanExecute(Nothing))
        cmd.IsEnabled = False
        Assert.False(cmd.CanExecute(Nothing))
        cmd.Execute(Nothing)
        Assert.Equal(1, eseguito)
        Assert.Equal(1, avvisi)
    End Sub

    ' Originals-mode brands: a Eurotax brand is crossed to the brand of table P_MarcheBase that has
    ' its name (case and outer spaces aside), under its make code; a brand the table lacks is left out.
    <Fact>
    Public Sub EurotaxBrandsCrossedByNameToTableBrands()
        Dim marche As New Dictionary(Of String, String) From {{"ALFA ROMEO", "AI_021"}}
        CF.incrociaMarcheEurotax({New net.telvodorsrl.functions.A4EurotaxBrand With {.MakeCode = " 021 ", .MakeDescription = " Alfa Romeo "},
                                  New net.telvodorsrl.functions.A4EurotaxBrand With {.MakeCode = "099", .MakeDescription = "Tata"}}, marche)
        Try
            Assert.Equal({"021"}, CF.lCrossMarcheEurotaxTecdocAI.Keys)
            Assert.Equal({"AI_021", "Alfa Romeo"}, CF.lCrossMarcheEurotaxTecdocAI("021"))
        Finally
            CF.lCrossMarcheEurotaxTecdocAI.Clear()
        End Try
    End Sub

    ' Originals-mode trims: a trim's id is its national vehicle code, the id a host opens the vehicle
    ' with; compared models (CONFRONTA) put their model on each trim.
    <Fact>
    Public Sub EurotaxTrimIsItsNationalCodeAndCarriesComparedModel()
        Dim tipo As New net.telvodorsrl.functions.A4EurotaxModelType With {.NationalVehicleCode = " 0012345 ", .TypeDescription = "1.6 TDI"}
        Dim solo As P_AllestimentoItem = P_Allestimento.getVeicolo(tipo)
        Assert.Equal("0012345", solo.B_CarId)
        Assert.Equal("", solo.ModId)

        Dim confrontato As P_AllestimentoItem = P_Allestimento.getVeicolo(tipo, New P_ModelloItem("7", "Golf", ""))
        Assert.Equal("7", confrontato.ModId)
        Assert.Equal("Golf 1.6 TDI", confrontato.C_Denominazione)
        Assert.Equal("1.6 TDI", confrontato.Allestimento)
    End Sub

    ' Cart: a labour time in hundredths of an hour is shown in sixtieths.
    <Fact>
    Public Sub LabourTimeInSixtieths()
        Assert.Equal("h:mm 1:30", CF.sessantesimi((1.5).ToString, True))
        Assert.Equal("h:mm 0:45", CF.sessantesimi((0.75).ToString, True))
    End Sub

    ' Article criteria: each value is kept once, and only criteria with two or more values can
    ' filter the rows.
    <Fact>
    Public Sub CriteriaKeepOnlyThoseThatTellRowsApart()
        Dim criteri As New Dictionary(Of String, Dictionary(Of String, Double))
        CF.aggiungiCriterio("Diametro", "280", 20, criteri, False)
        CF.aggiungiCriterio("Diametro", "280", 99, criteri, False)
        CF.aggiungiCriterio("Diametro", "300", 20, criteri, False)
        CF.aggiungiCriterio("Lato", "anteriore", 50, criteri, False)
        Assert.Equal(20, criteri("Diametro")("280"))

        Dim utili = CF.soloCriteriUtili(criteri, Nothing)
        Assert.Equal({"Diametro"}, utili.Keys)
    End Sub

End Class
