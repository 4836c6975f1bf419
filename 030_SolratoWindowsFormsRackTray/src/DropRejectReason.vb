''' <summary>
''' Reasons a vial drop is refused, covering capacity, use, locking and mix vials.
''' </summary>
Public Enum DropRejectReason
   VialCapacityToSmall
   VialAlreadyInUse
   LockedVial
   MixVialCapacityTooSmall
   MixVialDeadVolumeTooBig
   RackDoesNotSupportMixVials
End Enum
