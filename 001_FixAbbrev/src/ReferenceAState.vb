''' <summary>
''' CustomCheckedListBox property slots as the Cite Manager's icon and heading code names them.
''' </summary>
Public Enum ReferenceAState As Byte
    InDoc = CustomCheckedListBox.DataIndex.HasCode
    PDF2 = 2
    Free = CustomCheckedListBox.DataIndex.IsHighlighted
    Highlight2 = CustomCheckedListBox.DataIndex.HighlightColorIndex
End Enum

''' <summary>
''' The value of the highlight slot for a row that is not highlighted.
''' </summary>
Public Enum ReferenceAHighlightColor As Byte
    NoHighlight = 0
End Enum
