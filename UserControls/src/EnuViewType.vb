''' <summary>
''' How a selection panel shows its list, as kept in options.View*: 0 one alphabetical list,
''' 1 grouped by group name (handlesHpGroup offers "Set List Style" for 1).
''' </summary>
Public Enum EnuViewType
    Alfabet = 0
    Condensed = 1
End Enum
