' Lists three input mask kinds: any, integer or decimal symbols.
Namespace Controls.UIControls
    Public Enum MaskType As Integer
        AnySymbols = 0
        IntegerSymbols = 1
        DecimalSymbols = 2
    End Enum
End Namespace
