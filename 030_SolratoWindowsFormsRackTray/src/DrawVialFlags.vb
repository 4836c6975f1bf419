Option Strict On

''' <summary>
''' Drawing flags are combined using the logical OR operator. 
''' </summary>
''' <remarks> 
''' The enumeration is needed by the DrawVial() method (formerly efDrawVial() subroutine of the formRackTray) 
''' in order to draw a specific vial depending on its property values and isSelected, isPressed and hasFocus 
''' states. Possible vial properties include the color, transparency, location, border, marker style and color, and
''' contents color and brightness (filling). The vial state influences change of the contents color (darker or
''' brighter). It should be possible to draw a vial in the normal state, in selected state, in pressed state, in 
''' the state with focus, and in the combined states (selected and pressed, etc.).
''' </remarks>
Friend Enum DrawVialFlags As Short
   ''' <summary>
   ''' The values are distinct bits, so states combine, e.g. Selected Or Focus = 5. Normal (0)
   ''' means no bit is set, so test states with And, not equality.
   ''' </summary>
   Normal = 0
   Selected = 1
   Pressed = 2
   Focus = 4
End Enum
