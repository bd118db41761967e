''' <summary>
''' One drive as lib_DiskInfo reads it: root, type, volume serial and, for administrators, the
''' hardware data of the disk that holds it.
''' </summary>
Public NotInheritable Class obj_DiskInfo

    Public Property DriveLetter As String
    Public Property DriveType As IO.DriveType
    Public Property VolumeInfo As String
    Public Property SerialNumber As String
    Public Property Model As String
    Public Property PNPDeviceID As String

    ''' <summary>
    ''' A drive is usable once its root and its volume serial are known.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(DriveLetter) AndAlso Not String.IsNullOrWhiteSpace(VolumeInfo)
        End Get
    End Property

End Class
