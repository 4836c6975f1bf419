''' <summary>
''' Holds a sample volume that any caller can read through a read-only property, but only code in
''' the same assembly can set, through SetSampleVolume; it reads zero until set.
''' </summary>
Public Class SampleSpecificInformation

#Region " private Fields "
    Private _sampleVolume As Integer
#End Region

#Region " public Properties "
    ReadOnly Property SampleVolume() As Integer
        Get
            Return _sampleVolume
        End Get
    End Property

#End Region

#Region " public functions "

    Friend Sub SetSampleVolume(ByVal volume As Integer)
        _sampleVolume = volume
    End Sub

#End Region

End Class
