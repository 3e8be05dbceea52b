' Declares the delegate signatures that the main window uses for its printing and quote-row
' callbacks, plus private signatures for updates that carry a message and either an engine ID or a
' list of vehicles. It also defines two small value-type records and a spare-part class pairing a
' code with a brand.
Imports System.Collections.ObjectModel
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Threading
Imports A4Library
Imports net.telvodorsrl.SecurityWS
Imports net.telvodorsrl.ServiceScheduled
Imports net.telvodorsrl.ServiceScheduledTree

Partial Public NotInheritable Class Clerk_Parts_Main
    Inherits Window

    Public Delegate Sub stampaRichiamiEventHandler(ByVal r As P_Richiami, ByVal sPath As String)
    Public Delegate Sub insRigaPreventivoEventHandler(ByVal bDaConsultazione As Boolean, ByVal Righe() As String)
    Public Delegate Sub stampaTagliandiEventHandler(ByVal l As ObservableCollection(Of P_TagliandiTV_2), ByVal sMarca As String, ByVal sModello As String, ByVal sAllestimento As String, ByVal sDescOp As String, ByVal cmp As String)
    Public Delegate Sub stampaCarrelloEventHandler(ByVal rc As P_RicambiCarrello, ByVal sMarca As String, ByVal sModello As String, ByVal sAllestimento As String)

    ''' <summary>
    ''' Private delegate signatures, usable only inside this window class.
    ''' </summary>
    Private Delegate Sub dCodMotore(ByVal sMess As String, ByVal lMotorID As Long)
    Private Delegate Sub dAggiornaUI(ByVal sMess As String, ByVal l As List(Of A4VehiclesByIds))
    Private Delegate Sub dAggiornaUI_NoArgs()

End Class

''' <summary>
''' This is a Structure, so assigning it or passing it by value copies all five properties.
''' </summary>
Friend Structure olioTemp
    Friend Property ID As String
    Friend Property Desc As String
    Friend Property Valore As String
    Friend Property CampoChiave As String
    Friend Property Ordine As Long
End Structure

Friend Structure bgwObjects
    Friend Property sMess As String
    Friend Property tdsAsinc As A4TecdocService2
End Structure

''' <summary>
''' The constructor stores the code and brand exactly as given, without checking for Nothing or
''' empty strings.
''' </summary>
Public Class SelectedSparePart
    Public Code As String
    Public Brand As String

    Public Sub New(ByVal code As String, ByVal brand As String)
        Me.Code = code
        Me.Brand = brand
    End Sub
End Class
