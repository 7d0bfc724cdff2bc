Namespace Device

    ''' <summary>
    ''' The information of the device that an image update is made for.
    ''' </summary>
    Public Class DeviceInfoTpinfo
    End Class

End Namespace
