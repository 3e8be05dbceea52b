''' <summary>
''' Direction of ModConfigXML.SetGlobalVarList: Input reads the configuration file into
''' Global_DatiAnag, Output writes Global_DatiAnag to it.
''' </summary>
Public Enum GlobalIOMode
    Input
    Output
End Enum
