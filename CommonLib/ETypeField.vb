''' <summary>
''' The kind of a searchable field, which decides how a criterion on it is asked and written:
''' text (Varchar), a number (Numeric), yes/no (Tinyint), a choice from a list (ComboBox) or a
''' date (Date). The other names are the ones the screens use for the same five kinds.
''' </summary>
Public Enum ETypeField
    Varchar = 0
    Numeric = 1
    Tinyint = 2
    ComboBox = 3
    [Date] = 4

    Text = Varchar
    [String] = Varchar
    TextBox = Varchar
    TextField = Varchar
    Chart = Varchar
    FString = Varchar
    MfcString = Varchar
    CharField = Varchar
    StrSql = Varchar
    Tvarchar = Varchar
    cTextBox = Varchar
    ctext = Varchar
    TFText = Varchar

    Number = Numeric
    Int = Numeric
    cCurrency = Numeric
    cIntegerUpDown = Numeric
    SingleLine = Numeric

    CheckBox = Tinyint
    cCheckBox = Tinyint
    Yes_No_ = Tinyint
    YesNo = Tinyint
    YesNoField = Tinyint
    Bit = Tinyint
    Bool = Tinyint
    TFBoolean = Tinyint
    FBoolean = Tinyint
    MultiListTable = Tinyint

    Combo = ComboBox
    List = ComboBox
    FComboBox = ComboBox
    CMBList = ComboBox
    cCmbTextBox = ComboBox
    cCombobox = ComboBox
    ComboId = ComboBox
    CategoryText = ComboBox
    ComboBoxItem = ComboBox

    Ttime = [Date]
End Enum
