' Loads brand entries into one observable collection that a UI can bind to, using one of three
' sources: an OleDb table, a caller-supplied dictionary, or an Eurotax brand lookup. Every load
' clears the collection first and then adds one P_MarcaBase per brand, holding an id, an image
' path, a name and an abilitataIxrovia flag. The table load either strips a prefix from each
' stored id or maps it through a cross-reference dictionary. All loads swallow exceptions, so a
' failure leaves the collection empty or partly filled. Items raise PropertyChanged only when a
' setter changes a value.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.OleDb

Public Class P_MarcheBase

#Region "DICHIARAZIONE PROPERTY"
    ''' <summary>
    ''' Created once and never replaced, so bindings to MarcheBase keep seeing the same instance
    ''' while loads change its contents.
    ''' </summary>
    Private _MarcheBase As ObservableCollection(Of P_MarcaBase) = New ObservableCollection(Of P_MarcaBase)
#End Region

#Region "PROPERTIES"
    Public ReadOnly Property MarcheBase As ObservableCollection(Of P_MarcaBase)
        Get
            Return _MarcheBase
        End Get
    End Property
#End Region

#Region "METODI"
    ''' <summary>
    ''' bCrossMarcaEurotax selects how each row's IDMarca becomes the item id: True maps it through
    ''' the cross-reference list, False trims off its first three characters.
    ''' </summary>
    Private Sub GetData(bCrossMarcaEurotax As Boolean)
        Dim sqlQuery As String
        Try
            ' Cleared before the connection opens, so a failed open still leaves an empty list
            ' rather than stale entries.
            _MarcheBase.Clear()
            Using connection As New OleDbConnection(CP_Const.sConn)
                connection.Open()
                sqlQuery = "SELECT P_MarcheBase.* FROM P_MarcheBase ORDER BY P_MarcheBase.NomeMarca;"

                Using command As New OleDbCommand(sqlQuery, connection)
                    Using dr As OleDbDataReader = command.ExecuteReader
                        Do While dr.Read
                            Dim manuID As String = dr("IDMarca").ToString.Trim
                            Dim nomeMarca As String = dr("NomeMarca").ToString.Trim

                            If bCrossMarcaEurotax Then
                                ' Takes the first entry whose Value(0) equals the table id. Its
                                ' Key becomes the new id and Value(1) the name. When nothing
                                ' matches, the default pair has a Nothing Key.
                                Dim marca As KeyValuePair(Of String, String()) = CF.lCrossMarcheEurotaxTecdocAI.Where(Function(f) f.Value(0) = manuID).FirstOrDefault
                                If marca.Key Is Nothing Then
                                    manuID = "" : nomeMarca = ""
                                Else
                                    manuID = marca.Key : nomeMarca = marca.Value(1)
                                End If
                            Else
                                ' For example, "ABC123" becomes "123". An id shorter than three
                                ' characters throws, which the outer Catch absorbs, so loading
                                ' stops after the rows already added.
                                manuID = manuID.Remove(0, 3)
                            End If

                            ' Rows left with an empty id are skipped. This is how unmatched rows
                            ' drop out in cross-reference mode.
                            If manuID <> "" Then
                                Dim abilitataIxrovia As Boolean = False
                                ' The flag is looked up only when both settings are on; otherwise
                                ' it stays False.
                                If Clerk_Parts_Main.isSoloOriginali AndAlso Clerk_Parts_Main.isIxrovia Then
                                    abilitataIxrovia = CF.lMarcheIxrovia.Where(Function(l) l = manuID).Any
                                End If
                                ' The ImgPath column is appended to a pack URI that points into
                                ' the CP_Resources assembly.
                                _MarcheBase.Add(New P_MarcaBase(manuID, "pack://application:,,,/CP_Resources;component/" & dr("ImgPath").ToString, nomeMarca, abilitataIxrovia))
                            End If
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Public Sub GetDataFromDB()
        GetData(False)
    End Sub

    ''' <summary>
    ''' Each dictionary key becomes the string id, and items follow the dictionary's enumeration
    ''' order.
    ''' </summary>
    Public Sub GetDataFromCollection(lMarche As Dictionary(Of Long, String))
        Try
            _MarcheBase.Clear()
            For Each kvpMarca As KeyValuePair(Of Long, String) In lMarche
                Dim nomeMarca As String = kvpMarca.Value

                ' Only this exact name is rewritten; any other name passes through unchanged.
                If nomeMarca = "AMERICANMOTORS(FORD)" Then
                    nomeMarca = "AMERICANMOTORS"
                End If

                ' The flag is always False on this path, and the image lookup is given a default
                ' logo path as its fallback.
                MarcheBase.Add(New P_MarcaBase(kvpMarca.Key.ToString, CF.getImgBrandWithReturn(kvpMarca.Key.ToString, "immagini/NOLOGO.png"), nomeMarca, False))
            Next
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "CrossMarcaEurotax"
    Public Sub GetDataFromDB_AI()
        GetData(True)
    End Sub

    Public Sub GetDataFromCollection_AI()
        Try
            _MarcheBase.Clear()
            ' A Nothing or empty result leaves the list empty. Otherwise brands are added sorted
            ' by MakeDescription.
            Dim lBrands As net.telvodorsrl.functions.A4EurotaxBrand() = A4Library.Originals.Eurotax.EurotaxFunctions.GetEurotaxBrands
            If lBrands IsNot Nothing AndAlso lBrands.Count > 0 Then
                For Each EtxBrand As net.telvodorsrl.functions.A4EurotaxBrand In lBrands.OrderBy(Function(f) f.MakeDescription)
                    Dim manuID As String = EtxBrand.MakeCode.Trim
                    _MarcheBase.Add(
                        New P_MarcaBase(
                            manuID,
                            CF.getImgBrandWithReturnAI(manuID, "immagini/NOLOGO.png"),
                            EtxBrand.MakeDescription.Trim,
                            CF.lMarcheIxrovia.Contains(manuID)
                            )
                        )
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class

#Region "CLASSE P_MarcaBase"
Public Class P_MarcaBase
    Implements INotifyPropertyChanged
#Region "DICHIARAZIONE PROPERTY"
    Private _manuID As String = String.Empty
    Private _imgPath As String = String.Empty
    Private _nomeMarca As String = String.Empty
    Private _abilitataIxrovia As Boolean = False
#End Region

#Region "COSTRUTTORI"
    Public Sub New(manuIDPass As String, imgPathPass As String, nomeMarcaPass As String, abilitataIxroviaPass As Boolean)
        _manuID = manuIDPass
        _imgPath = imgPathPass
        _nomeMarca = nomeMarcaPass
        _abilitataIxrovia = abilitataIxroviaPass
    End Sub
#End Region

#Region "PROPERTIES"
    Public Property manuID As String
        Get
            Return _manuID
        End Get
        Set(ByVal value As String)
            ' Object.Equals also handles Nothing, so the event fires only on a real change.
            If Not Object.Equals(_manuID, value) Then
                _manuID = value
                OnPropertyChanged("manuID")
            End If
        End Set
    End Property

    Public Property imgPath As String
        Get
            Return _imgPath
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_imgPath, value) Then
                _imgPath = value
                OnPropertyChanged("imgPath")
            End If
        End Set
    End Property

    Public Property nomeMarca As String
        Get
            Return _nomeMarca
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_nomeMarca, value) Then
                _nomeMarca = value
                OnPropertyChanged("nomeMarca")
            End If
        End Set
    End Property

    Public Property abilitataIxrovia As Boolean
        Get
            Return _abilitataIxrovia
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(_abilitataIxrovia, value) Then
                _abilitataIxrovia = value
                OnPropertyChanged("abilitataIxrovia")
            End If
        End Set
    End Property
#End Region

#Region "INotifyPropertyChanged Member"
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Listeners match on the name string, so it must equal the property name exactly.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region
End Class
#End Region
