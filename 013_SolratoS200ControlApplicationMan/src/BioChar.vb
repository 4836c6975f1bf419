''' <summary>
''' Special characters used in texts of biochemical units.
''' </summary>
Friend NotInheritable Class BioChar

    ''' <summary>The micro sign, as in µl.</summary>
    Public Const Micro As Char = ChrW(&HB5)

End Class
