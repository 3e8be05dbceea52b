''' <summary>
''' Holds a bindable list of document rows and the rows themselves. P_DocAI exposes one
''' ObservableCollection that addData refills in place, so a view bound to ListaDocAI sees a Reset
''' from Clear and then one Add notification per item, not a new collection. Each P_DocAIItem keeps
''' five strings, and its setters raise PropertyChanged only when the new value differs, so bound
''' views refresh one field at a time.
''' </summary>
Public Class P_DocAI

#Region "Dichiarazioni"
    Private _ListaDocAI As New ObjectModel.ObservableCollection(Of P_DocAIItem)
#End Region

#Region "GetSet"
    ''' <summary>
    ''' Always returns the same collection instance, which addData changes but never replaces, so
    ''' bindings made once stay attached.
    ''' </summary>
    Public ReadOnly Property ListaDocAI() As ObjectModel.ObservableCollection(Of P_DocAIItem)
        Get
            Return _ListaDocAI
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Clears before copying, so the result mirrors l in its order and keeps nothing from earlier
    ''' calls. If l is Nothing, the loop throws after Clear and the exception is caught, which
    ''' leaves the collection empty.
    ''' </summary>
    Public Sub addData(l As List(Of P_DocAIItem))
        Try
            _ListaDocAI.Clear()
            For Each it As P_DocAIItem In l
                _ListaDocAI.Add(it)
            Next
        Catch ex As Exception

        End Try

    End Sub


End Class




Public Class P_DocAIItem
    Implements System.ComponentModel.INotifyPropertyChanged
#Region "Listeners"
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Dichiarazioni"

    Private _RifPreventivo As String = String.Empty
    Private _RifConcessionaria As String = String.Empty
    Private _TipoDocumento As String = String.Empty
    Private _File As String = String.Empty
    Private _RecordReferenceID As String = String.Empty

#End Region

#Region "New"

    ''' <summary>
    ''' Assigns the backing fields directly, so construction raises no PropertyChanged, and a
    ''' Nothing argument replaces the String.Empty default.
    ''' </summary>
    Public Sub New(RifPreventivoPass As String, RifConcessionariaPass As String, TipoDocumentoPass As String, FilePass As String, RecordReferenceIDPass As String)

        _RifPreventivo = RifPreventivoPass
        _RifConcessionaria = RifConcessionariaPass
        _TipoDocumento = TipoDocumentoPass
        _File = FilePass
        _RecordReferenceID = RecordReferenceIDPass

    End Sub

#End Region

#Region "GetSet"

    Public Property RifPreventivo() As String
        Get
            Return _RifPreventivo
        End Get
        Set(ByVal value As String)
            ' The shared Object.Equals compares the strings by value and counts two Nothing values
            ' as equal. Setting "A" over "A" raises nothing, while setting "B" raises
            ' PropertyChanged with "RifPreventivo"; the other setters follow the same rule.
            If Not Object.Equals(_RifPreventivo, value) Then
                _RifPreventivo = value
                Me.OnPropertyChanged("RifPreventivo")
            End If
        End Set
    End Property

    Public Property RifConcessionaria() As String
        Get
            Return _RifConcessionaria
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_RifConcessionaria, value) Then
                _RifConcessionaria = value
                Me.OnPropertyChanged("RifConcessionaria")
            End If
        End Set
    End Property

    Public Property TipoDocumento() As String
        Get
            Return _TipoDocumento
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_TipoDocumento, value) Then
                _TipoDocumento = value
                Me.OnPropertyChanged("TipoDocumento")
            End If
        End Set
    End Property

    Public Property File() As String
        Get
            Return _File
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_File, value) Then
                _File = value
                Me.OnPropertyChanged("File")
            End If
        End Set
    End Property

    Public Property RecordReferenceID() As String
        Get
            Return _RecordReferenceID.ToString
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_RecordReferenceID, value) Then
                _RecordReferenceID = value
                Me.OnPropertyChanged("RecordReferenceID")
            End If
        End Set
    End Property

#End Region

#Region "Procedure Interne"

    ''' <summary>
    ''' Each setter passes its own property name, which must match the property exactly for bindings
    ''' to refresh. Raising the event with no subscribers does nothing.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

#End Region
End Class
