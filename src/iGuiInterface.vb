''' <summary>
''' An object's own ID, default description and error text, plus a linked task's ID, data and
''' description.
''' </summary>
Public Interface iGuiInterface
    ReadOnly Property ID As Guid
    Property TaskID As Guid
    Property TaskData As String
    Property TaskSubData As String
    Property TaskDescription As String
    ReadOnly Property DefaultDescription As String
    ReadOnly Property GuiError As String

End Interface
