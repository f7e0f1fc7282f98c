''' <summary>
''' No member is 0, so an unset value of these enums matches no named member.
''' </summary>
Public Enum controlstate
    Minstate = 1
    MaxState = 2
    ' The names the screens' feed list uses for "Close all" and "Open all".
    Csclose = Minstate
    CsMax = MaxState
End Enum

Public Enum encoding
    NoEncoding = 1
    UTF8 = 2
    UTF7 = 3
    UTF32 = 4
    Unicode = 5
    ASCII = 6
End Enum
Public Enum EmStatusEdit
    AddNew = 1
    Update = 2
    Delete = 3
    NoEdit = 4
End Enum
''' <summary>
''' Numbers don't follow declaration order.
''' </summary>
Public Enum SourceXML
    'Embedded File in resource of the application 
    EmbeddedFile = 1
    'Local file 
    localFile = 3
    'XML String
    XMLString = 2
    'file on the internet
    InternetFile=4
End Enum
