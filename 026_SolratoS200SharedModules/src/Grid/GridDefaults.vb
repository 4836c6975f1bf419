Namespace Grid


    ''' <summary>
    ''' Direction of sorting grid
    ''' </summary>
    Public Enum GridSortDirection
        ''' <summary>Toggle between ascending and descending.</summary>
        Flip
        ''' <summary>Ascending sort.</summary>
        Ascending
        ''' <summary>Descending sort.</summary>
        Descending
    End Enum

    ''' <summary>
    ''' Cell Style
    ''' </summary>
    Public Enum GridCellType
        ''' <summary>
        ''' Values follow declaration order from 0, so textBoxCell is the default; inserting or
        ''' reordering members changes every stored number after it.
        ''' </summary>
        textBoxCell
        staticCell
        comboBoxCell
        checkBoxCell
        numericUpDownCell
        pushButtonCell
        sortColumnHeaderCell
        maskEditCell
        formulaCell
        richTextCell
        controlCell
        progressBarCell
    End Enum
End Namespace
