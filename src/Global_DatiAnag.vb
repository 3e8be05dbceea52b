Imports A4Library

''' <summary>
''' Company registry values, empty until ModConfigXML loads them; each field maps to a configuration
''' entry named after the field.
''' </summary>
Module Global_DatiAnag
    'Anagrafica Azienda
    Friend COMPANY_NAME As String = ""
    Friend COMPANY_ADDRESS As String = ""
    Friend COMPANY_CAP As String = ""
    Friend COMPANY_CITY As String = ""
    Friend COMPANY_PROV As String = ""
    Friend COMPANY_EMAIL As String = ""
    Friend COMPANY_TEL As String = ""
    Friend COMPANY_FAX As String = ""
    Friend COMPANY_PIVA As String = ""
    Friend COMPANY_CFISC As String = ""
End Module
