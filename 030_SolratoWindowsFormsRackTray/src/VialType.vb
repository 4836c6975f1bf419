''' <summary>
''' Shape and volume limits of a vial position. They are parsed from an id such as "C12"
''' (circular) or "R10,20" (rectangular).
''' </summary>
Friend Class VialType
   Public helpString As String = ""
   Public wellName As String = "Vial"
   Public minVolume As Integer = 0
   Public maxVolume As Integer = 0

   Private _vialIdString As String

   Private _isCircular As Boolean
   Private _height As Integer
   Private _width As Integer
   Private _diameter As Integer

   ''' <summary>
   ''' minVolume may be 0, but maxVolume must be positive. Only the dimensions belonging to the
   ''' shape are checked.
   ''' </summary>
   Public ReadOnly Property IsValid() As Boolean
      Get
         ' Assume _vialIdString is always setup correctly.

         ' A valid vialtype must always have a minVolume, maxVolume, and volume of at
         ' least something.

         If minVolume < 0 Or maxVolume <= 0 Then
            Return False
         End If

         ' And if it's circular, if it doesn't have a non-zero diameter, it's not valid
         If (_isCircular And _diameter <= 0) Then
            Return False
         End If

         ' If the vial is not circular, check if w & h are non-zero: if not.. invalid
         If (Not _isCircular And (_width <= 0 Or _height <= 0)) Then
            Return False
         End If

         Return True
      End Get
   End Property

   Public ReadOnly Property VialIdString() As String
      Get
         Return _vialIdString
      End Get
   End Property

   Public ReadOnly Property IsCircular() As Boolean
      Get
         Return _isCircular
      End Get
   End Property

   ''' <summary>
   ''' Diameter exists only for circular types, and Width and Height only for rectangular ones.
   ''' Check IsCircular before reading them.
   ''' </summary>
   Public ReadOnly Property Diameter() As Integer
      Get
         If _isCircular Then
            Return _diameter
         Else
            Throw New RackTrayException(RackTrayExceptionType.DiameterNotAvailable)
         End If
      End Get
   End Property

   Public ReadOnly Property Width() As Integer
      Get
         If _isCircular Then
            Throw New RackTrayException(RackTrayExceptionType.WidthNotAvailable)
         Else
            Return _width
         End If
      End Get
   End Property

   Public ReadOnly Property Height() As Integer
      Get
         If _isCircular Then
            Throw New RackTrayException(RackTrayExceptionType.HeightNotAvailable)
         Else
            Return _height
         End If
      End Get
   End Property

   Public Sub New(ByVal vialIdString As String)

      'Vial type (capacity) is a character followed by one or 2 numbers separated by commas.
      'If the first character of the vialIdString is a 'C' followed by a single number, this 
      'refers to a circular area and the number is the diameter of the circular area (in 
      'Rack Units).
      'If the first character is an 'R', it refers to a rectangular area and needs 2 numbers
      'following representing width and height of the rectangle (in Rack Units).
      'Vial type is case insensitive.
      _vialIdString = vialIdString.ToUpper()
      ' For example, "c12" becomes "C12", giving diameter 12.
      If _vialIdString.StartsWith("C") Then 'Circular Vial
         _isCircular = True
         'Diameter is number following the 'C' character
         _diameter = CInt(_vialIdString.Substring(1))
      ElseIf _vialIdString.StartsWith("R") Then 'Rectangular Vial
         _isCircular = False
         ' For example, "R10,20" gives width 10 and height 20. A missing comma or non-numeric
         ' text throws from Substring or CInt, not RackTrayException.
         Dim commaPos As Integer = _vialIdString.IndexOf(","c)
         'Width is number following 'R' and preceding the comma
         _width = CInt(_vialIdString.Substring(1, commaPos - 1))
         'Height is number following the comma
         _height = CInt(_vialIdString.Substring(commaPos + 1))
      Else
         ' Only an id not starting with C or R reaches here, an empty id included.
         Throw New RackTrayException(RackTrayExceptionType.InvalidVialTypeId, vialIdString)
      End If

   End Sub

End Class
