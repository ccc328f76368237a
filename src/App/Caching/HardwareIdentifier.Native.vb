Namespace App.Caching
Partial Friend NotInheritable Class HardwareIdentifier

    ' Values of the Windows storage API that DiskSerialReader passes to and reads from
    ' DeviceIoControl(IOCTL_STORAGE_QUERY_PROPERTY). Each is a 32-bit value there too.

    ''' <summary>
    ''' STORAGE_PROPERTY_ID: which property the query asks for.
    ''' </summary>
    Friend Enum NativeKeyRecord
        StorageDeviceProperty = 0
    End Enum

    ''' <summary>
    ''' STORAGE_QUERY_TYPE: what the query asks about that property.
    ''' </summary>
    Friend Enum NativeTokenHandle
        PropertyStandardQuery = 0
    End Enum

    ''' <summary>
    ''' STORAGE_BUS_TYPE: the bus a device reports in its descriptor.
    ''' </summary>
    Friend Enum NativeAttributeInfo
        Unknown = 0
    End Enum

End Class
End Namespace
