''' <summary>
''' Bit flags for where a drop line sits; All combines the three positions.
''' </summary>
<Flags()> _
Public Enum DropLinePositionEnum
    None = 0
    OnNode = 2 ^ 0
    AboveNode = 2 ^ 1
    BelowNode = 2 ^ 2
    
    All = OnNode _
          Or AboveNode _
          Or BelowNode
End Enum
