''' <summary>
''' Holds the needle count, the spacing between needles in centimillimeters, and the fork
''' orientation. The values are set only by the constructor and read back through read-only
''' properties. Nothing is validated, so zero or negative values pass through unchanged.
''' </summary>
Public Class NeedlesConfiguration
   Private _numberOfNeedles As Integer
   Private _centiMillimeterNeedleSpacing As Integer
   Private _forkOrientation As NeedleForkOrientation

   Public ReadOnly Property ForkOrientation() As NeedleForkOrientation
      Get
         Return _forkOrientation
      End Get
   End Property
   Public ReadOnly Property NeedleSpacing() As Integer
      Get
         Return _centiMillimeterNeedleSpacing
      End Get
   End Property
   Public ReadOnly Property NumberOfNeedles() As Integer
      Get
         Return _numberOfNeedles
      End Get
   End Property

   Public Sub New(ByVal numberOfNeedles As Integer, ByVal centiMillimeterNeedleSpacing As Integer, ByVal forkOrientation As NeedleForkOrientation)
      _numberOfNeedles = numberOfNeedles
      _centiMillimeterNeedleSpacing = centiMillimeterNeedleSpacing
      _forkOrientation = forkOrientation
   End Sub
End Class
