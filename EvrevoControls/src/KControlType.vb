''' <summary>
''' Numbers the five control kinds: text, label, image, dropdown and checkbox.
''' </summary>
Public Enum KControlType
    TEXT = 0
    LABEL = 1
    IMAGE = 2
    DROPDOWN = 3
    CHECKBOX = 4
End Enum
