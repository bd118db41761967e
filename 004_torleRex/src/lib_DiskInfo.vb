' Gathers identifying data for local drives: the volume serial number from the Windows volume API
' and, when the user is an administrator, the model, PnP device ID and hardware serial from WMI.
' DriveInfo builds one obj_DiskInfo per drive and the two list functions call it for each drive of
' one type. DriveInfo reaches the volume API through VolumeInformation and the six-argument
' LogicalDiskInformation, and reaches WMI through the four-argument overload. Every public entry
' point catches all exceptions and returns Nothing (or False) instead of raising.
Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32.SafeHandles

Module lib_DiskInfo

    ''' <summary>
    ''' Finds the drive whose root string equals the root of ivPath and fills an obj_DiskInfo for
    ''' it. It returns Nothing if no drive matches or if anything throws.
    ''' </summary>
    Friend Function DriveInfo(ByVal ivPath As DirectoryInfo) As obj_DiskInfo
        Try

            Dim lvDiskInfo As obj_DiskInfo = Nothing

            For Each ltDrive As DriveInfo In My.Computer.FileSystem.Drives

                If ltDrive.RootDirectory.ToString() = ivPath.Root.ToString() Then
                    'Hier die Laufwerksdaten ermitteln
                    lvDiskInfo = New obj_DiskInfo With {.DriveLetter = ltDrive.RootDirectory.ToString(), .DriveType = ltDrive.DriveType}
                    'Hier die weiteren Laufwerksdaten ermitteln
                    Dim lvVolumInfo As String = VolumeInformation(ltDrive.RootDirectory.ToString())
                    ' Hardware details are only looked up when the volume query succeeded. A drive
                    ' whose volume cannot be read, such as an empty card reader, keeps only its
                    ' letter and type.
                    If Not lvVolumInfo Is Nothing Then
                        lvDiskInfo.VolumeInfo = lvVolumInfo.Trim()
                        ' The WMI lookup is done only for administrators. Without admin rights
                        ' Model, SerialNumber and PNPDeviceID stay unset.
                        If lib_Users.IsAdmin Then
                            Dim lvModel As String = ""
                            Dim lvPNPDeviceID As String = ""
                            Dim lvSerialNumber As String = ""
                            ' The arguments go in the overload's order of model, PnP device ID and
                            ' serial number. Each value is copied only when it is non-empty, so a
                            ' blank WMI property leaves the existing field alone.
                            If LogicalDiskInformation(ltDrive.RootDirectory.ToString(), lvModel, lvPNPDeviceID, lvSerialNumber) Then
                                'Hier mal testweise
                                If lvSerialNumber IsNot Nothing AndAlso lvSerialNumber.Length > 0 Then
                                    lvDiskInfo.SerialNumber = lvSerialNumber.Trim
                                End If
                                If lvModel IsNot Nothing AndAlso lvModel.Length > 0 Then
                                    lvDiskInfo.Model = lvModel.Trim
                                End If
                                If lvPNPDeviceID IsNot Nothing AndAlso lvPNPDeviceID.Length > 0 Then
                                    lvDiskInfo.PNPDeviceID = lvPNPDeviceID.Trim
                                End If
                            End If

                        End If

                    End If

                    ' Drive roots are unique, so the first match ends the search.
                    Exit For

                End If

            Next
            Return lvDiskInfo

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns an empty list when no removable drive qualifies and Nothing only if enumeration
    ''' throws. Each call to DriveInfo enumerates all drives again to find the one passed in.
    ''' </summary>
    Friend Function ListRemovableDrives() As List(Of obj_DiskInfo)

        Try

            Dim lvListOfDisks As New List(Of obj_DiskInfo)

            For Each ltDrive As DriveInfo In My.Computer.FileSystem.Drives
                If ltDrive.DriveType = DriveType.Removable Then
                    Dim lvDiskInfo As obj_DiskInfo = DriveInfo(ltDrive.RootDirectory)
                    ' Drives for which DriveInfo failed, or whose result fails IsValid, are left
                    ' out of the list.
                    If lvDiskInfo IsNot Nothing AndAlso lvDiskInfo.IsValid Then
                        lvListOfDisks.Add(lvDiskInfo)
                    End If
                End If
            Next

            Return lvListOfDisks

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Same as ListRemovableDrives but keeps only fixed drives.
    ''' </summary>
    Friend Function ListFixedDrives() As List(Of obj_DiskInfo)

        Try

            Dim lvListOfDisks As New List(Of obj_DiskInfo)

            For Each ltDrive As DriveInfo In My.Computer.FileSystem.Drives
                If ltDrive.DriveType = DriveType.Fixed Then
                    Dim lvDiskInfo As obj_DiskInfo = DriveInfo(ltDrive.RootDirectory)
                    If lvDiskInfo IsNot Nothing AndAlso lvDiskInfo.IsValid Then
                        lvListOfDisks.Add(lvDiskInfo)
                    End If
                End If
            Next

            Return lvListOfDisks

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Reads length bytes from offset, swapping each pair, so bytes "BA" at offset 0 with length 2
    ''' give "AB". Both ends are trimmed. An index past the array ends in the catch and Nothing.
    ''' </summary>
    Private Function GetString(ByVal bytes As Byte(), ByVal offset As Integer, ByVal length As Integer) As String

        Try

            Dim lvBuilder As New StringBuilder()

            ' The loop steps by two and reads i + 1, so length is expected to be even and offset +
            ' length must not exceed the array size.
            For i As Integer = offset To offset + length - 1 Step 2
                lvBuilder.Append(Chr(bytes(i + 1)))
                lvBuilder.Append(Chr(bytes(i)))
            Next

            Return RTrim(LTrim(lvBuilder.ToString))

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the volume serial number of the drive with the given letter,
    ''' or Nothing on failure.
    ''' </summary>
    Private Function VolumeInformation(ByVal ivDriveLetter As String) As String

        ' Overload resolution picks the six-argument LogicalDiskInformation from the argument
        ' types. ivModel receives the volume label and ivSerialNumber receives the formatted
        ' "XXXX-XXXX" volume serial, which is what this function returns.
        Try

            Dim ivModel As String = Nothing
            Dim ivSerialNumber As String = Nothing
            Dim iovVolumeSerialNumber, iovSerialNumber As UInteger
            Dim iovPNPDeviceID As String = Nothing

            LogicalDiskInformation(ivDriveLetter, ivModel, ivSerialNumber, iovVolumeSerialNumber, iovSerialNumber, iovPNPDeviceID)

            Return ivSerialNumber

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Gets information about this volume.
    ''' </summary>
    ''' <returns>True for success else False</returns>
    Private Function LogicalDiskInformation(ByVal ivDriveLetter As String, ByRef ivModel As String, ByRef ivPNPDeviceID As String, ByRef ivSerialNumber As String) As Boolean

        ' Walks Win32_DiskDrive, then its partitions, then their logical disks until one named
        ' like the requested drive is found. It reports the physical disk's properties for that
        ' drive.
        Try

            'Hier die Werte initialisieren
            ivModel = ""
            ' The ByRef outputs are reset first, so a False result always leaves them as empty
            ' strings.
            ivPNPDeviceID = ""
            ivSerialNumber = ""

            If String.IsNullOrWhiteSpace(ivDriveLetter) Then

                Return False

            End If
            ' Only the first character is used, so "c", "C:" and "C:\folder" all become "C". After
            ' the letter check, ":\" is appended to form "C:\" for the comparison below.
            ivDriveLetter = ivDriveLetter.Substring(0, 1).ToUpper()
            If Not Regex.IsMatch(ivDriveLetter, "[a-zA-Z]") Then
                Return False

            End If
            ivDriveLetter += ":\"

            For Each disk As System.Management.ManagementObject In New ManagementObjectSearcher("Select * from Win32_DiskDrive").Get()

                ' The braces are doubled so String.Format emits literal braces around the WQL
                ' object path.
                Dim collection As ManagementObjectCollection = New ManagementObjectSearcher(String.Format("associators Of {{Win32_DiskDrive.DeviceID='{0}'}} " + "where AssocClass = Win32_DiskDriveToDiskPartition", disk("DeviceID"))).Get()

                For Each partition As System.Management.ManagementObject In collection
                    If partition IsNot Nothing Then
                        Dim col As ManagementObjectCollection = New ManagementObjectSearcher(String.Format("associators of {{Win32_DiskPartition.DeviceID='{0}'}} " + "where AssocClass= Win32_LogicalDiskToPartition", partition("DeviceID"))).Get()
                        For Each logical As System.Management.ManagementObject In col
                            If logical IsNot Nothing Then
                                ' The logical disk is queried again by its Name and the first
                                ' result is compared.
                                Dim m As ManagementObjectCollection.ManagementObjectEnumerator = New ManagementObjectSearcher(String.Format("select * from Win32_LogicalDisk " + "where Name='{0}'", logical("Name"))).Get().GetEnumerator()
                                m.MoveNext()

                                ' A WMI DeviceID of "C:" plus "\" matches the normalized "C:\".
                                If CType(m.Current, ManagementObject)("DeviceID").ToString() & "\" = ivDriveLetter Then
                                    'Hier die Werte setzen
                                    ivModel = disk("Model").ToString()
                                    ivPNPDeviceID = disk("PNPDeviceID").ToString()
                                    ivSerialNumber = disk("SerialNumber").ToString()
                                    Dim lvInterfaceType As String = disk("InterfaceType").ToString() '"USB", "IDE", "SCSI"
                                    Dim lvMediaType As Object = disk("MediaType")

                                    Return True
                                End If

                            End If
                        Next
                    End If
                Next

            Next

            Return False

        Catch ex As Exception

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Calls GetVolumeInformation on the root of ivFolderPath and formats the 32-bit volume serial
    ''' as two four-digit hex groups. The first attempt uses an unsigned variable for the serial. If
    ''' it throws, a second attempt with a signed variable and different formatting runs, and False
    ''' is returned only when both fail.
    ''' </summary>
    Private Function LogicalDiskInformation(ByVal ivFolderPath As String, ByRef iovVolumeName As String, ByRef iovVolumeSerialNumber As String, ByRef iovMaxComponentLength As UInteger, ByRef iovFileSystemFlags As UInteger, ByRef iovFileSystemName As String) As Boolean

        Dim lvRoot As String = Path.GetPathRoot(ivFolderPath)
        ' The API expects a root path ending in a backslash.
        If Not lvRoot.EndsWith("\") Then
            lvRoot += "\"
        End If

        Dim lvSerialNumber As UInteger, lvHi As Integer
        Dim lvLow As Integer
        Dim lvIntSerialNumber As Integer

        Dim ltVolumeName, ltFSName As StringBuilder

        Try

            ' The buffers hold 261 characters. Their capacities are passed as the sizes, so the
            ' API cannot write past them.
            ltVolumeName = New StringBuilder(261)
            ltFSName = New StringBuilder(261)

            If Not NativeMethods.GetVolumeInformation(lvRoot, ltVolumeName, ltVolumeName.Capacity, lvSerialNumber, iovMaxComponentLength, iovFileSystemFlags, ltFSName, ltFSName.Capacity) Then

                ' A False result becomes an exception carrying the Win32 error code, which sends
                ' control to the next attempt.
                Throw New Exception(Err.LastDllError)

            End If

            iovVolumeName = ltVolumeName.ToString
            iovFileSystemName = ltFSName.ToString
            ' Splits the serial into high and low 16 bits, so 305419896 (hex 12345678) gives 4660
            ' and 22136 and the string "1234-5678".
            lvHi = lvSerialNumber \ 65536
            lvLow = lvSerialNumber - lvHi * 65536
            iovVolumeSerialNumber = Hex(lvHi).PadLeft(4, "0"c) + "-" + Hex(lvLow).PadLeft(4, "0"c)

            Return True

        Catch

        End Try

        Try

            ltVolumeName = New StringBuilder(256)
            ltFSName = New StringBuilder(256)

            If Not NativeMethods.GetVolumeInformation(lvRoot, ltVolumeName, ltVolumeName.Capacity, lvIntSerialNumber, iovMaxComponentLength, iovFileSystemFlags, ltFSName, ltFSName.Capacity) Then

                Throw New Exception(Err.LastDllError)

            End If

            ' With a signed serial, integer division of a negative value gives a negative high
            ' part. Hex of a negative Integer yields eight digits, so only the last four of each
            ' half are kept.
            lvHi = lvIntSerialNumber \ 65536
            lvLow = lvIntSerialNumber - lvHi * 65536
            Dim s1 As String = Hex(lvHi - 1).PadLeft(4, "0"c)
            If s1.Length > 4 Then
                s1 = s1.Substring(s1.Length - 4, 4)
            End If
            Dim s2 As String = Hex(lvLow).PadLeft(4, "0"c)
            If s2.Length > 4 Then
                s2 = s2.Substring(s2.Length - 4, 4)
            End If
            ' The volume name and file system name are not copied out on this path, so they keep
            ' whatever the caller passed in.
            iovVolumeSerialNumber = s1 + "-" & s2
            Return True

        Catch

        End Try

        Return False

    End Function

    ''' <summary>
    ''' SuppressUnmanagedCodeSecurity skips the runtime security stack walk on each call to these
    ''' imports. SetLastError lets Err.LastDllError report the Win32 error after a failed call.
    ''' </summary>
    <SuppressUnmanagedCodeSecurity>
    Private Class NativeMethods

        <DllImport("kernel32.dll", SetLastError:=True)>
        Friend Shared Function GetVolumeInformation(lpRootPathName As String, lpVolumeNameBuffer As StringBuilder, nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Integer, ByRef lpMaximumComponentLength As Integer, ByRef lpFileSystemFlags As Integer, lpFileSystemNameBuffer As StringBuilder, nFileSystemNameSize As Integer) As Boolean
        End Function

        ''' <summary>
        ''' The same structure type is passed as both input and output buffer, so the command header
        ''' and its 512-byte data area travel in and come back in one block.
        ''' </summary>
        <DllImport("kernel32.dll", SetLastError:=True)>
        Friend Shared Function DeviceIoControl(deviceHandle As SafeFileHandle, controlCode As Integer, ByRef inBuffer As ATA_PASS_THROUGH_EX_WITH_BUFFERS, inBufferSize As Integer, ByRef outBuffer As ATA_PASS_THROUGH_EX_WITH_BUFFERS, outBufferSize As Integer, ByRef bytesReturned As Integer, overlapped1 As IntPtr) As Boolean
        End Function

        ''' <summary>
        ''' Returning a SafeFileHandle ties the native handle's release to disposing the managed
        ''' object.
        ''' </summary>
        <DllImport("kernel32.dll", SetLastError:=True)>
        Friend Shared Function CreateFile(FileName As String, DesiredAccess As Integer, ShareMode As Integer, SecurityAttributes As IntPtr, CreationDisposition As Integer, FlagsAndAttributes As Integer, hTemplateFile As IntPtr) As SafeFileHandle

        End Function

    End Class


    ''' <summary>
    ''' Sequential layout keeps the fields in declaration order for marshalling. DataBufferOffset is
    ''' an IntPtr, so the structure's size differs between 32- and 64-bit processes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure ATA_PASS_THROUGH_EX
        Friend Length As Short
        Friend AtaFlags As Short
        Friend PathId As Byte
        Friend TargetId As Byte
        Friend Lun As Byte
        Friend ReservedAsUchar As Byte
        Friend DataTransferLength As Integer
        Friend TimeOutValue As Integer
        Friend ReservedAsUlong As Integer
        Friend DataBufferOffset As IntPtr

        ''' <summary>
        ''' ByValArray places the eight bytes inline in the structure rather than as a pointer.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)>
        Friend PreviousTaskFile As Byte()

        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)>
        Friend CurrentTaskFile As Byte()

    End Structure

    ''' <summary>
    ''' Places the command header directly before a fixed 512-byte inline data area, making one
    ''' contiguous buffer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Friend Structure ATA_PASS_THROUGH_EX_WITH_BUFFERS
        Friend Apt As ATA_PASS_THROUGH_EX

        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=512)>
        Friend Data As Byte()
    End Structure

End Module
