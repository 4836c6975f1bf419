''' <summary>
''' Groups fixed row, pixel and count constants; xxx is the only per-instance field.
''' </summary>
Public Structure test
	Public Const firstRow As Integer = 1
	Public Const lastRow As Integer = 240
	Public Const pixels As Integer = 136
	Public Const adSubRows As Integer = 1
	Public Const adCount As Integer = 24
	Public xxx As Integer
End Structure
