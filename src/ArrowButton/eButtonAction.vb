' Lists four states, PRESSED to ENABLED, numbered 1 to 4, with no member for 0.
Namespace ArrowButton
Public Enum eButtonAction
    PRESSED = 1
    FOCUS = 2
    MOUSEOVER = 3
    ENABLED = 4
End Enum
End Namespace
