''' <summary>
''' Excel's horizontal alignment values (the XlHAlign enumeration of Excel's object model), for the
''' late-bound HorizontalAlignment of a range; no Excel interop assembly is referenced.
''' </summary>
Public Enum XlHAlign
    xlHAlignRight = -4152
End Enum
