''' <summary>
''' Lists twelve grid cell kinds with implicit values from zero, so member order fixes each value.
''' </summary>
Public Enum GridCellType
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
