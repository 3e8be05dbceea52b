''' <summary>
''' One configuration entry of DATI\CONFIG_ABSOLUTE.XML, serialised by XmlSerializer as an array.
''' ClassCrypt.trovaInXML reads the name as the first child and the value as the second, so the
''' field order must stay. Both start empty so that both elements are always written.
''' </summary>
Public Class XMLConfSet
    Public FieldName As String = ""
    Public Fieldvalue As String = ""
End Class
