' Holds five values for one item (two image paths, a group name, a node id and a Boolean flag) and
' raises PropertyChanged whenever a setter stores a different value, so bound listeners can
' refresh. The constructor writes the backing fields directly, so construction fires no
' notification and only later assignments through the properties do.
Imports System.ComponentModel

Public Class P_MainPartsItem
    Implements INotifyPropertyChanged

    Sub New(ByVal imgPathPass As String,
            ByVal assemblyGroupNamePass As String,
            ByVal assemblyGroupNodeIdPass As String,
            ByVal ImgPathGrayPass As String,
            ByVal abilitatoPass As Boolean)
        _imgPath = imgPathPass
        _assemblyGroupName = assemblyGroupNamePass
        _assemblyGroupNodeId = assemblyGroupNodeIdPass
        _ImgPathGray = ImgPathGrayPass
        _abilitato = abilitatoPass
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Every setter passes its own property name as a literal string, so renaming a property
    ''' without changing that string makes listeners wait for a name that is never raised.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' The String.Empty default is replaced by the constructor with whatever is passed, including
    ''' Nothing.
    ''' </summary>
    Private _imgPath As String = String.Empty
    Public Property imgPath As String
        Get
            Return _imgPath
        End Get
        Set(value As String)
            ' Object.Equals compares string contents and treats two Nothing values as equal, so
            ' assigning "a.png" over "a.png" raises nothing.
            If Not Object.Equals(_imgPath, value) Then
                _imgPath = value
                OnPropertyChanged("imgPath")
            End If
        End Set
    End Property

    Private _assemblyGroupName As String = String.Empty
    Public Property assemblyGroupName As String
        Get
            Return _assemblyGroupName
        End Get
        Set(value As String)
            If Not Object.Equals(_assemblyGroupName, value) Then
                _assemblyGroupName = value
                OnPropertyChanged("assemblyGroupName")
            End If
        End Set
    End Property

    Private _assemblyGroupNodeId As String = String.Empty
    Public Property assemblyGroupNodeId As String
        Get
            Return _assemblyGroupNodeId
        End Get
        Set(value As String)
            If Not Object.Equals(_assemblyGroupNodeId, value) Then
                _assemblyGroupNodeId = value
                OnPropertyChanged("assemblyGroupNodeId")
            End If
        End Set
    End Property

    Private _ImgPathGray As String = String.Empty
    Public Property ImgPathGray As String
        Get
            Return _ImgPathGray
        End Get
        Set(value As String)
            If Not Object.Equals(_ImgPathGray, value) Then
                _ImgPathGray = value
                OnPropertyChanged("ImgPathGray")
            End If
        End Set
    End Property

    Private _abilitato As Boolean = False
    Public Property abilitato As Boolean
        Get
            Return _abilitato
        End Get
        Set(value As Boolean)
            ' Both Booleans are boxed and compared by value, so setting True when already True
            ' raises no event.
            If Not Object.Equals(_abilitato, value) Then
                _abilitato = value
                OnPropertyChanged("abilitato")
            End If
        End Set
    End Property

End Class
