''' <summary>
''' The button of a message box the user pressed, as Application.MessageBox returns it (1, 2, 3).
''' </summary>
Public Enum BoMessageBoxButtons
    mb_Button1 = 1
    mb_Button2 = 2
    mb_Button3 = 3
End Enum
