' Stand-in for the SAP Business One client UI API (SAPbouiCOM): the enumerations the project's code uses.
' Written from the callers; numbers are the stand-in's own where the code relies on none.

Public Enum BoEventTypes
    et_ALL_EVENTS = -1
    et_ITEM_PRESSED = 1
    et_CLICK = 6
    et_FORM_UNLOAD = 17
    et_FORM_ACTIVATE = 18
    et_FORM_CLOSE = 20
    et_CHOOSE_FROM_LIST = 27
    et_RIGHT_CLICK = 28
    et_MENU_CLICK = 32
    et_FORM_DATA_ADD = 33
    et_FORM_DATA_LOAD = 34
    et_PICKER_CLICKED = 37
End Enum

Public Enum BoMessageTime
    bmt_Short = 0
    bmt_Medium = 1
End Enum

Public Enum BoStatusBarMessageType
    smt_Warning = 1
    smt_Error = 2
    smt_Success = 3
End Enum

Public Enum BoFormItemTypes
    it_BUTTON = 4
    it_STATIC = 8
    it_EDIT = 16
    it_COMBO_BOX = 113
    it_PICTURE = 117
    it_CHECK_BOX = 121
    it_OPTION_BUTTON = 122
    it_MATRIX = 127
    it_GRID = 128
    it_BUTTON_COMBO = 129
End Enum

Public Enum BoDataType
    dt_SHORT_NUMBER = 0
    dt_LONG_NUMBER = 1
    dt_RATE = 2
    dt_SUM = 3
    dt_PRICE = 4
    dt_QUANTITY = 5
    dt_PERCENT = 6
    dt_MEASURE = 7
    dt_LONG_TEXT = 8
    dt_SHORT_TEXT = 9
    dt_DATE = 10
End Enum

Public Enum BoFieldsType
    ft_AlphaNumeric = 1
    ft_Integer = 2
    ft_Text = 3
    ft_Date = 4
    ft_Float = 5
    ft_ShortNumber = 6
    ft_Quantity = 7
    ft_Price = 8
    ft_Rate = 9
    ft_Measure = 10
    ft_Sum = 11
    ft_Percent = 12
End Enum

Public Enum BoFormMode
    fm_FIND_MODE = 0
    fm_OK_MODE = 1
    fm_UPDATE_MODE = 2
    fm_ADD_MODE = 3
    fm_VIEW_MODE = 4
    fm_EDIT_MODE = 6
End Enum

Public Enum BoFormStateEnum
    fs_Maximized = 0
    fs_Minimized = 1
    fs_Restore = 2
End Enum

Public Enum BoFormBorderStyle
    fbs_Fixed = 0
    fbs_Sizable = 1
End Enum

Public Enum BoFormTypes
    ft_Fixed = 0
    ft_Sizable = 1
End Enum

Public Enum BoMatrixSelect
    ms_None = 0
    ms_Single = 1
    ms_Auto = 2
End Enum

Public Enum BoModifiersEnum
    mt_None = 0
    mt_SHIFT = 1
    mt_CTRL = 2
End Enum

Public Enum BoOrderType
    ot_RowOrder = 0
    ot_SelectionOrder = 1
End Enum

Public Enum BoCellClickType
    ct_Regular = 0
End Enum

Public Enum BoSearchKey
    psk_Index = 0
    psk_ByValue = 1
End Enum

Public Enum BoDataTableXmlSelect
    ''' <summary>
    ''' Only dxs_All is defined in this stub. SAP Business One also has dxs_DataOnly, which
    ''' serializes the rows without the column definitions.
    ''' </summary>
    dxs_All = 0
End Enum

Public Enum BoMenuType
    mt_STRING = 1
    mt_POPUP = 2
End Enum

Public Enum BoCreatableObjectType
    cot_MenuCreationParams = 0
End Enum

Public Enum BoGridColumnType
    gct_EditText = 0
    gct_ComboBox = 1
End Enum
