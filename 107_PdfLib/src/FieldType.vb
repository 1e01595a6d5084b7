''' <summary>
''' UNKNOWN is 0, so an unset FieldType reads as UNKNOWN.
''' </summary>
Public Enum FieldType
    UNKNOWN
    BUTTON 'A pushbutton field
    CHECK_BOX 'A checkbox field
    RADIO_BUTTON 'A radiobox field
    TEXT_FIELD 'A text field
    LIST_BOX
    COMBO_BOX
End Enum
