Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.Text
Imports System.Threading
Imports System.Runtime.InteropServices
Partial Public Class form_main
    Inherits System.Windows.Forms.Form

    Friend WithEvents mm_logdriveinfo As System.Windows.Forms.MenuItem
    Friend WithEvents mm_logsectorsread As System.Windows.Forms.MenuItem
    Friend WithEvents mm_logsectorswrite As System.Windows.Forms.MenuItem
    Friend WithEvents mm_loglistloading As System.Windows.Forms.MenuItem
    Friend WithEvents mm_swap As System.Windows.Forms.MenuItem
    Friend WithEvents mm_info As System.Windows.Forms.MenuItem
    Friend WithEvents grid_timer As System.Windows.Forms.Timer
    Friend WithEvents tooltip As System.Windows.Forms.ToolTip
    Friend WithEvents key_timer As System.Windows.Forms.Timer


#Region "Device & Media Functions"


    Private Function OpenDevice(ByVal driveletter As String) As Boolean

        Dim debugstruct As DebugData
        ' The form \\.\X: opens the volume itself rather than a file, so "E" becomes \\.\E:.
        Dim devicename As String = "\\.\" + driveletter + ":"


        devicehandle = CreateFile(devicename, GENERIC_READ + GENERIC_WRITE, FILE_SHARE_READ + FILE_SHARE_WRITE, _
                                  IntPtr.Zero, OPEN_EXISTING, &H20000080, 0)

        If devicehandle = INVALID_HANDLE_VALUE Then
            debugstruct = New DebugData
            debugstruct.Text = driveletter
            debugstruct.ErrorCode = Marshal.GetLastWin32Error()
            Debug(D_OpenDevice_E, debugstruct)
            Return False
        Else
            debugstruct = New DebugData
            debugstruct.Text = driveletter
            Debug(D_OpenDevice_S, debugstruct)
            Return True
        End If

    End Function

    Private Function CloseDevice() As Boolean


        Dim bReturnCode As Long
        bReturnCode = CloseHandle(devicehandle)

        ' CloseHandle returns nonzero on success.
        If bReturnCode = 0 Then
            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.ErrorCode = Marshal.GetLastWin32Error()
            Debug(D_CloseDevice_E, debugstruct)
            Return False
        Else
            Debug(D_CloseDevice_S)
            Return True
        End If

    End Function

    Private Function SetPointer(ByVal sector As Long) As Boolean

        Dim high As Int32
        Dim low As UInt32
        Dim retVal As UInt32
        Dim lastError As Integer
        Dim byteorder() As Byte


        ' The byte offset is split into a high and a low 32-bit half. Sector 10,000,000 at 512
        ' bytes is 5,120,000,000, which gives high = 1 and low = 0x312D0000. The halves come from
        ' BitConverter byte order, which is little-endian on Windows.
        byteorder = System.BitConverter.GetBytes(sector * bytes_per_sector)
        high = System.BitConverter.ToInt32(byteorder, 4)
        low = System.BitConverter.ToUInt32(byteorder, 0)

        retVal = SetFilePointer(devicehandle, low, high, FILE_BEGIN)

        lastError = Marshal.GetLastWin32Error()

        ' A low dword equal to INVALID_SET_FILE_POINTER can be a real offset once the high part is
        ' used, so failure is reported only when the last error is also nonzero.
        If retVal = INVALID_SET_FILE_POINTER And lastError <> 0 Then

            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.Sector = sector
            debugstruct.ErrorCode = lastError
            Debug(D_SetPointer_E, debugstruct)
            Return False

        Else

            Dim txt As String
            ' Report 
            If sector = 0 Then
                txt = " (Partition Boot Record)"
            ElseIf sector >= reserved_sectors And _
                sector < reserved_sectors + sectors_per_fat Then
                txt = " (File Allocation Table)"
            Else
                txt = " (Directory Data)"
            End If

            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.Text = txt
            debugstruct.Sector = sector
            Debug(D_SetPointer_S, debugstruct)
            Return True

        End If

    End Function

    Private Function ReadSector(ByRef buffer As Byte()) As Boolean

        Dim numBytesRead As Integer
        Dim retVal As Boolean

        ' This keeps ReadFile from writing past the end of the buffer, which must hold at least
        ' one sector.
        If buffer Is Nothing OrElse buffer.Length < bytes_per_sector Then
            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.ErrorCode = 122
            Debug(D_ReadSector_E, debugstruct)
            Return False
        End If

        ' Exactly one sector is read at the current pointer, so the pointer must already be set by
        ' SetPointer on a sector boundary.
        retVal = ReadFile(devicehandle, buffer, bytes_per_sector, numBytesRead, IntPtr.Zero)


        If Not retVal Then
            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.ErrorCode = Marshal.GetLastWin32Error()
            Debug(D_ReadSector_E, debugstruct)
            Return False
        Else
            Debug(D_ReadSector_S)
            Return True
        End If

    End Function

    Private Function WriteSector(ByRef buffer As Byte()) As Integer

        Dim numBytesWritten As Integer
        Dim retVal As Boolean

        If buffer Is Nothing OrElse buffer.Length < bytes_per_sector Then
            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.ErrorCode = 122
            Debug(D_WriteSector_E, debugstruct)
            Return 0
        End If

        retVal = WriteFile(devicehandle, buffer, bytes_per_sector, numBytesWritten, IntPtr.Zero)

        ' 0 indicates the call failed
        ' -1 indicate successful call but data size mismatch
        ' 1 indicates successful write

        If Not retVal Then
            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.ErrorCode = Marshal.GetLastWin32Error()
            Debug(D_WriteSector_E, debugstruct)
            Return 0
        ElseIf numBytesWritten <> bytes_per_sector Then
            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.Value = numBytesWritten
            debugstruct.Text = bytes_per_sector
            Debug(D_WriteSector_B, debugstruct)
            Return -1
        Else
            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.Value = numBytesWritten
            Debug(D_WriteSector_S, debugstruct)
            Return 1
        End If

    End Function

    Private Function LockDevice() As Boolean

        Dim bytesReturned As UInt32
        Dim retVal As Integer


        ' This fails while other handles have files open on the volume; the error code is logged
        ' and False is returned.
        retVal = DeviceIoControl(devicehandle, FSCTL_LOCK_VOLUME, _
                                 IntPtr.Zero, 0, _
                                 IntPtr.Zero, 0, _
                                 bytesReturned, IntPtr.Zero)


        If retVal = 0 Then
            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.ErrorCode = Marshal.GetLastWin32Error()
            Debug(D_LockDevice_E, debugstruct)
            Return False
        Else
            Debug(D_LockDevice_S)
            Return True
        End If

    End Function

    Private Function UnLockDevice() As Boolean

        Dim bytesReturned As UInt32
        Dim retVal As Integer

        retVal = DeviceIoControl(devicehandle, FSCTL_UNLOCK_VOLUME, _
                                 IntPtr.Zero, 0, _
                                 IntPtr.Zero, 0, _
                                 bytesReturned, IntPtr.Zero)


        If retVal = 0 Then
            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.ErrorCode = Marshal.GetLastWin32Error()
            Debug(D_UnLockDevice_E, debugstruct)
            Return False
        Else
            Debug(D_UnLockDevice_S)
            Return True
        End If

    End Function

    Private Sub Allow_Extended_DASD()

        ' Enables device access to the end of the device, beyond the reported sector count

        Dim bytesReturned As UInt32
        Dim retVal As Integer

        retVal = DeviceIoControl(devicehandle, FSCTL_ALLOW_EXTENDED_DASD_IO, _
                                 IntPtr.Zero, 0, _
                                 IntPtr.Zero, 0, _
                                 bytesReturned, IntPtr.Zero)


        ' A nonzero result is success. The outcome is only logged and not returned to the caller.
        If retVal Then
            Debug(D_Ext_DASD_S)
        Else
            Debug(D_Ext_DASD_E)
        End If

    End Sub

    Public Function CheckMedia() As Boolean

        ' Tests if media is present
        ' Useful note about ErrorCode for this operation - "The operation requires a media change; 
        '  the operation failed because the disk was not formatted" - returns ERROR_MEDIA_CHANGED.
        ' In this case the return is cast as True (Media Present)
        ' If the operating system determines that the device has no media, the ErrorCode is set to 
        ' "ERROR_WRONG_DISK: The disk in the drive is not the expected disk.".
        ' If the disk is not readable or the file system is recognized as corrupt, the ErrorCode is 
        ' set to "ERROR_UNRECOGNIZED_VOLUME: The drive cannot recognize the file system on the disk.".
        ' In these cases the return is cast as False (No Media Present)
        ' Dismounted drive may return ERROR_INVALID_FUNCTION (&H1) - error returned for CHKDSK

        Dim bytesReturned As UInt32
        Dim retVal As Integer
        Dim errorCode As Integer

        retVal = DeviceIoControl(devicehandle, &H2D4800, _
                             IntPtr.Zero, 0, _
                             IntPtr.Zero, 0, _
                             bytesReturned, IntPtr.Zero)


        ' The error is captured straight after the call, before any other API call can replace it.
        errorCode = Marshal.GetLastWin32Error()


        ' A failure whose code is API_ERROR_MEDIA_MAY_HAVE_CHANGED still counts as media present;
        ' every other failure counts as absent.
        If retVal = 0 And errorCode <> API_ERROR_MEDIA_MAY_HAVE_CHANGED Then
            Dim debugstruct As DebugData
            debugstruct = New DebugData
            debugstruct.ErrorCode = errorCode
            Debug(D_MediaCheck_E, debugstruct)
            Return False
        Else
            Debug(D_MediaCheck_S)
            Return True
        End If

    End Function

    ''' <summary>
    ''' This reads api_last_errorcode rather than a parameter, so that field must be set before the
    ''' call.
    ''' </summary>
    Private Function GetAPIErrorText() As String

        Dim ErrorText As String = ""

        ' Usual errors
        ' 5 -  ERROR_ACCESS_DENIED. The handle cannot be opened for the requested type of access.
        '      Possibly trying to open a mounted drive without administrator rights.
        ' 112 - Drive cannot accept all the data due to media fill issues
        ' 19 -  ERROR_WRITE_PROTECTED.The media is write protected.
        ' 21 -  ERROR_NOT_READY
        ' 483- ERROR_DEVICE_NOT_CONNECTED

        Select Case api_last_errorcode

            Case 5

                ErrorText = "Access Denied"

            Case API_ERROR_WRITE_PROTECTED

                ErrorText = "Write Protected Media"

            Case API_ERROR_DEVICE_NOT_READY

                ErrorText = "Device Not Ready"

            Case API_ERROR_WRONG_DISK

                ErrorText = "Wrong Media In Drive"

            Case API_ERROR_NO_LONGER_VALID

                ErrorText = "Volume No Longer Valid"

            Case Else

                ' Any code not listed above falls back to the system message text for that code.
                ErrorText = New Win32Exception(api_last_errorcode).Message

        End Select

        ' The result always comes back in brackets, for example "[ Access Denied ]".
        ErrorText = "[ " + ErrorText + " ]"

        Return ErrorText

    End Function

#End Region

#Region "FAT Layout Functions"

    ''' <summary>
    ''' pbr_data_buffer must already hold sector 0 of the volume before this runs.
    ''' </summary>
    Private Sub GetFatLayout()


        ' Uses parsed data from FAT Boot Record to determine
        ' key characteristics of the FAT partition.
        Fat_Version = 0
        root_directory_first_cluster = 0
        root_directory_start = 0
        ' FAT allows 512, 1024, 2048 or 4096 bytes per sector; otherwise keep the current sector size
        Dim pbr_bytes_per_sector As UInt16 = System.BitConverter.ToUInt16(pbr_data_buffer, 11)
        ' x And (x - 1) is zero only for powers of two. 512 passes, while 1536 gives 1024 and is
        ' rejected, leaving the previous bytes_per_sector in place. This must run before the root
        ' directory sector count below, which divides by it.
        If pbr_bytes_per_sector >= 512 AndAlso pbr_bytes_per_sector <= 4096 AndAlso _
            (pbr_bytes_per_sector And (pbr_bytes_per_sector - 1)) = 0 Then
            bytes_per_sector = pbr_bytes_per_sector
        End If
        sectors_per_cluster = pbr_data_buffer(13)
        reserved_sectors = System.BitConverter.ToUInt16(pbr_data_buffer, 14)
        number_of_fats = pbr_data_buffer(16)
        root_directory_entries = System.BitConverter.ToUInt16(pbr_data_buffer, 17)


        ' Test for mimimum verification (First 3 bytes, 40 or 41 at byte 38, file sys label)
        ' Search for FAT type strings at bytes 54 or 82 in the PBR
        Dim testBuffer(7) As Byte

        Array.Copy(pbr_data_buffer, 82, testBuffer, 0, 8)

        Dim value As String = System.Text.Encoding.ASCII.GetString(testBuffer)

        ' Check FAT32 at 82
        If (pbr_data_buffer(66) = &H28 Or pbr_data_buffer(66) = &H29) And _
            (value = "FAT12   " Or value = "FAT16   " Or value = "FAT32   ") Then

            ' Set the FAT type in the app
            If value = "FAT12   " Then
                Fat_Version = 12
            ElseIf value = "FAT16   " Then
                Fat_Version = 16
            Else
                Fat_Version = 32
            End If


            ' Handle Fat32 edge cases
            ' Many formatters set 22 (sectors_per_fat) to 0
            ' Reader treats these discs as Fat12 or Fat16 and renders the directory data version
            ' described above unreadable
            If Not BitConverter.ToUInt16(pbr_data_buffer, 22) = 0 Then
                ' The 16-bit sectors per FAT field at 22 is used when nonzero; when it is 0, the
                ' 32-bit field at 36 is used instead.
                sectors_per_fat = BitConverter.ToUInt16(pbr_data_buffer, 22)
            Else
                sectors_per_fat = BitConverter.ToUInt32(pbr_data_buffer, 36)

            End If

            ' Another possible edge - offset 32 may be set to zero, and 19 for sectors in volume is interpreted in place
            If BitConverter.ToUInt16(pbr_data_buffer, 19) = 0 Then
                ' The 16-bit total at 19 takes priority; the 32-bit total at 32 is used only when
                ' 19 is 0.
                sectors_in_volume = BitConverter.ToUInt32(pbr_data_buffer, 32)
            Else
                sectors_in_volume = BitConverter.ToUInt16(pbr_data_buffer, 19)
            End If


            root_directory_first_cluster = BitConverter.ToUInt32(pbr_data_buffer, 44)

            ' Root entries are 32 bytes each, rounded up to whole sectors. For example, 224
            ' entries at 512 bytes is 7168 / 512 = 14 sectors. On FAT32 the entry count is 0, so
            ' this is 0.
            Dim root_directory_sectors As UInteger = Math.Ceiling((root_directory_entries * 32) / bytes_per_sector)


            ' data area start is equal to the total of all sectors 
            ' occupied by the pbr, any floppy track offset, the sectors 
            ' assigned to every fat; and the root directory sectors.

            data_area_start = reserved_sectors + number_of_fats * sectors_per_fat + root_directory_sectors

            ' Calculate cluster count according to Microsoft's instruction in 
            ' FatGen103 page 21
            If sectors_per_cluster > 0 Then
                ' Data clusters are numbered from 2. For 2880 sectors, a start of 33 and 1 sector
                ' per cluster, the count is 2 + 2847 = 2849. When sectors_per_cluster is 0,
                ' cluster_count is not assigned here and keeps its previous value.
                cluster_count = 2 + ((sectors_in_volume - data_area_start) / sectors_per_cluster)
            End If


            ' Extract volume serial text
            ' This may be a random number in any case
            volume_serial = String.Format("{1:X4}-{0:X4}", _
                BitConverter.ToUInt16(pbr_data_buffer, 67), BitConverter.ToUInt16(pbr_data_buffer, 69))

        Else

            ' check Fat12, Fat16 at 54
            Array.Copy(pbr_data_buffer, 54, testBuffer, 0, 8)
            value = System.Text.Encoding.ASCII.GetString(testBuffer)

            If (pbr_data_buffer(38) = &H28 Or pbr_data_buffer(38) = &H29) And _
                (value = "FAT12   " Or value = "FAT16   " Or value = "FAT32   ") Then


                ' Set the FAT type in the app
                If value = "FAT12   " Then
                    Fat_Version = 12
                ElseIf value = "FAT16   " Then
                    Fat_Version = 16
                Else
                    Fat_Version = 32
                End If

                sectors_per_fat = BitConverter.ToUInt16(pbr_data_buffer, 22)

                ' Another possible edge - offset 32 may be set to zero, and 19 for sectors in volume is interpreted in place
                If BitConverter.ToUInt16(pbr_data_buffer, 19) = 0 Then
                    sectors_in_volume = BitConverter.ToUInt32(pbr_data_buffer, 32)
                Else
                    sectors_in_volume = BitConverter.ToUInt16(pbr_data_buffer, 19)
                End If

                ' I don't think that FAT 12 or 16 allow for variable root directory first cluster
                ' Won't bother testing for alternate location - it is set to implied value
                Dim root_directory_sectors As UInteger = Math.Ceiling((root_directory_entries * 32) / bytes_per_sector)

                data_area_start = reserved_sectors + number_of_fats * sectors_per_fat + root_directory_sectors

                ' Calculate cluster count according to Microsoft's instruction in 
                ' FatGen103 page 21
                If sectors_per_cluster > 0 Then
                    cluster_count = 2 + ((sectors_in_volume - data_area_start) / sectors_per_cluster)
                End If

                ' Extract volume serial text
                ' This may be a random string in any case 

                volume_serial = String.Format("{1:X4}-{0:X4}", _
                                         BitConverter.ToUInt16(pbr_data_buffer, 39), BitConverter.ToUInt16(pbr_data_buffer, 41))

            Else

                'This drive is probably some form of card or a USB drive with no valid boot record

                ' 22's value is the sectors used for each FAT
                sectors_per_fat = BitConverter.ToUInt16(pbr_data_buffer, 22)

                ' Another possible edge - offset 32 may be set to zero, and 19 for sectors in volume is interpreted in place
                If BitConverter.ToUInt16(pbr_data_buffer, 19) = 0 Then
                    sectors_in_volume = BitConverter.ToUInt32(pbr_data_buffer, 32)
                Else
                    sectors_in_volume = BitConverter.ToUInt16(pbr_data_buffer, 19)
                End If

                ' Laid out as a labelled FAT12/16 boot record is, so no earlier volume's values remain
                Dim root_directory_sectors As UInteger = Math.Ceiling((root_directory_entries * 32) / bytes_per_sector)

                data_area_start = reserved_sectors + number_of_fats * sectors_per_fat + root_directory_sectors

                If sectors_per_cluster > 0 Then
                    cluster_count = 2 + ((sectors_in_volume - data_area_start) / sectors_per_cluster)
                End If

                ' Extract volume serial text
                ' This may be a random 32bit value in any case
                volume_serial = String.Format("{1:X4}-{0:X4}", BitConverter.ToUInt16(pbr_data_buffer, 39), BitConverter.ToUInt16(pbr_data_buffer, 41))

            End If


        End If


        '         Fat_Version12-16-32 report based on number of clusters
        '       Tests use exlusive bounds stated in Microsoft FatGen199 Fat General Specifications"

        If cluster_count <= 4086 Then
            fat_width = 12
            If Fat_Version = 0 Then Fat_Version = 12
        ElseIf cluster_count <= 65526 Then
            fat_width = 16
            If Fat_Version = 0 Then Fat_Version = 16
        Else
            fat_width = 32
            If Fat_Version = 0 Then Fat_Version = 32
        End If

        ' root_directory_start is only set for a fixed root area; otherwise it stays 0 from the
        ' reset at the top.
        If root_directory_first_cluster = 0 Then root_directory_start = reserved_sectors + number_of_fats * sectors_per_fat

        Debug(GetDriveInfoString)

    End Sub

    Public Function SetPointerToCurrentSector() As Boolean

        ' This function sets the drive pointer to the current sector of the current cluster
        ' It uses the global variable current_cluster as the base value for the calculation
        ' It uses the global variable current_sector_in_cluster as the position multiplier


        Dim target_sector As Long


        ' A current_cluster of 0 means the root directory, which has no cluster number of its own.
        If current_cluster = 0 Then

            ' Indicates we are reading from the root directory of Fat12 or 16 where there is no chain of clusters
            ' In this case read in clusters and change the target_sector calculations
            If root_directory_first_cluster = 0 Then
                ' Data root in conventional location
                target_sector = reserved_sectors + number_of_fats * sectors_per_fat + current_sector_in_cluster
            Else
                ' Fat32 disc or a versionless SDCard
                ' Data root reads in clusters similar to a cluster chain (else statement below)
                target_sector = data_area_start + ((root_directory_first_cluster - 2) * sectors_per_cluster + (current_sector_in_cluster))
            End If


        Else

            ' Indicates we are reading from the a cluster chain (all clusters in Fat32, all but the root in Fat16 and Fat12)
            ' and we are using the global variable current_cluster and current_sector_in_cluster
            ' to move to the right target_sector

            target_sector = data_area_start + ((current_cluster - 2) * sectors_per_cluster + (current_sector_in_cluster))

        End If


        Dim debugstruct As DebugData
        debugstruct = New DebugData
        debugstruct.Value = current_sector_in_cluster
        debugstruct.Cluster = current_cluster

        Debug(D_SetPointerToCurrentSector_M, debugstruct)

        If Not SetPointer(target_sector) Then
            Return False
        Else
            Return True
        End If

    End Function

    Private Function SetNextSectorOrCluster() As Integer

        ' Update sector and cluster pointers and locate next item in a cluster chain

        ' Exit states:
        ' Return 0 - return with new valid sector/cluster ready for reading or writing
        ' Return 1 - return indicating end of cluster chain
        ' Return 3 - return indicating SetPointer or Read Unsuccessful 


        ' "To locate the next sector of a file, the driver simply adds one to the current sector number. 
        ' If it has reached the last sector of the current cluster, however, the driver must locate the 
        ' next cluster, or run, in the chain."
        ' Assume SetNextCluster will only be called when at the end off a cluster and ready to continue on with the next cluster in the chain
        ' Next_Sector conpensates for root directories in the pre-data_area_start area (i.e. Fat12, 16 and possibly SD Cards)

        Dim next_cluster_value_12 As UInt16
        Dim next_cluster_value_16 As UInt16
        Dim next_cluster_value_32 As UInt32
        Dim loopbyte As Integer


        ' Catch edge case of the fixed Root Data area in Fat12 or Fat16 (Cluster 0)

        If current_cluster = 0 And root_directory_first_cluster = 0 Then

            ' The sector limit is the root size without rounding. 224 entries gives 14, so the
            ' last sector read is 13. For 16 entries at 512 bytes the limit is 0.5, so only sector
            ' 0 is read.
            If (current_sector_in_cluster + 1) < (root_directory_entries * 32) / bytes_per_sector Then
                current_sector_in_cluster += 1
                Return 0
            Else
                Debug(D_SetNextSectorOrCluster_M)
                Return 1
            End If

        End If

        ' Do not need to test for root directory
        ' At this point use cluster to point to next Fat Entry
        ' Singular logic if: Is we are at the last sector of our current cluster? (Simplifies loop below)
        If (current_sector_in_cluster + 1) < sectors_per_cluster Then
            ' Return immediately with incremented sector
            current_sector_in_cluster += 1
            Return 0
        End If

        ' At this point we have processed the last sector in our current cluster,
        ' but there may be more clusters in the chain.
        ' We need to look them up in the FAT.

        ' Once data values from the FAT are extracted we must update 
        ' bytes, chars and bits to set the state of the next next_sector
        ' for reading in the cluster chain

        ' ***** Next Block processes 12 bit entries *****


        If fat_width = 12 Then

            ' Obtain location of first byte of FAT entry
            '  We are working with 1.5 byte entries in a byte array
            '  The remainder of the division indicates if the entry cluster "has roots" 
            '   starting in the last byte in the sector, and continuing into the next sector
            loopbyte = Fix(((current_cluster - 0) * 1.5) Mod bytes_per_sector)

            ' When the entry starts in the last byte of the sector it 
            ' continues into the next sector
            If loopbyte = bytes_per_sector - 1 Then

                ' FAT value obtained here will be stored in a 2 byte array for processsing
                Debug(D_FAT_Entry_Split_M)

                ' We need to collect 2 bytes to look up a Fat Entry value
                ' Get entry_data_1 - always last byte of sector in the split case
                Dim entry_doublebuffer(1) As Byte


                ' Set drive pointer to containing sector
                If Not SetPointer(reserved_sectors + Fix((current_cluster - 0) * 1.5 / bytes_per_sector)) Then
                    Return 3
                End If

                ' Collect entry char from last byte of sector
                If Not ReadSector(fat_data_buffer) Then
                    Return 3
                End If

                ' The first byte must be copied out before the next read, because the same
                ' fat_data_buffer is refilled with the following sector.
                entry_doublebuffer(0) = fat_data_buffer(loopbyte)

                ' Set drive pointer to containing sector + 1
                If Not SetPointer(reserved_sectors + Fix((current_cluster - 0) * 1.5 / bytes_per_sector) + 1) Then
                    Return 3
                End If

                ' Collect entry char from first byte of next sector
                If Not ReadSector(fat_data_buffer) Then
                    Return 3
                End If

                entry_doublebuffer(1) = fat_data_buffer(0)

                ' Create next_cluster_value_12 from these two bytes

                next_cluster_value_12 = BitConverter.ToUInt16(entry_doublebuffer, 0)


            Else

                ' Set drive pointer to containing sector
                If Not SetPointer(reserved_sectors + Fix((current_cluster - 0) * 1.5 / bytes_per_sector)) Then
                    Return 3
                End If

                ' Capture the entire sector
                If Not ReadSector(fat_data_buffer) Then
                    Return 3
                End If

                ' Retrieve cluster entry
                next_cluster_value_12 = BitConverter.ToUInt16(fat_data_buffer, loopbyte)

            End If

            ' Next cluster_number is obtained; if cluster # is an odd number
            ' first 4 bits of pointer_int are remainder from last cluster #. If cluster # is an even number
            ' first 4 bits are the first 4 bits of next cluster #
            ' We need to convert this value to a valid pointer
            If (current_cluster - 0) Mod 2 = 0 Then
                next_cluster_value_12 = next_cluster_value_12 And &HFFF
            Else
                next_cluster_value_12 = next_cluster_value_12 >> 4
            End If


            ' Test for end of chain code 0xFF7
            If next_cluster_value_12 = &HFF7 Then

                ' Return 1 to indicate End Of Chain
                Dim debugstruct As DebugData
                debugstruct = New DebugData
                debugstruct.Text = String.Format("{0:X3}", next_cluster_value_12)
                debugstruct.Value = 12
                Debug(D_SetNextSectorOrCluster_E, debugstruct)
                Return 1

            ElseIf next_cluster_value_12 >= FAT12_CL_LAST Then

                ' Last cluster of the chain reached

                Dim debugstruct As DebugData
                debugstruct = New DebugData
                debugstruct.Text = String.Format("{0:X3}", next_cluster_value_12)
                debugstruct.Value = 12
                Debug(D_SetNextSectorOrCluster_S, debugstruct)
                Return 1

            Else

                ' Everything checks out, set new pointer and return header code 0 - Good Data
                current_cluster = next_cluster_value_12
                current_sector_in_cluster = 0
                Return 0
            End If

            ' ***** Next Block processes 16 bit entries *****

        ElseIf fat_width = 16 Then

            ' Set drive pointer to the FAT sector containing the cluster entry
            If Not SetPointer(reserved_sectors + Fix(((current_cluster - 0) * 2) / bytes_per_sector)) Then
                Return 3
            End If

            ' Supports potential for large sector, read the entire sector into the buffer
            If Not ReadSector(fat_data_buffer) Then
                Return 3
            End If

            ' Next_cluster offset for first byte of two byte set 
            ' Adjust miltiplier for 0 based current_cluster
            loopbyte = ((current_cluster - 0) * 2) Mod bytes_per_sector

            ' Unpack Next cluster value
            next_cluster_value_16 = BitConverter.ToUInt16(fat_data_buffer, loopbyte)

            If next_cluster_value_16 = &HFFF7 Then

                ' End of Chain indicated
                Dim debugstruct As DebugData
                debugstruct = New DebugData

                debugstruct.Text = String.Format("{0:X4}", next_cluster_value_16)
                debugstruct.Value = 16
                Debug(D_SetNextSectorOrCluster_E, debugstruct)
                Return 1

            ElseIf next_cluster_value_16 >= FAT16_CL_LAST Then

                ' Last cluster of the chain reached
                Dim debugstruct As DebugData
                debugstruct = New DebugData

                debugstruct.Text = String.Format("{0:X4}", next_cluster_value_16)
                debugstruct.Value = 16
                Debug(D_SetNextSectorOrCluster_S, debugstruct)
                Return 1

            Else

                ' Continue with the next cluster of the chain
                current_cluster = next_cluster_value_16
                current_sector_in_cluster = 0
                Return 0

            End If

            ' ***** __Final Block processes 32 bit entries *****

        Else

            ' The only number of bits left once we rule out 12 and 16... 32
            If current_cluster = 0 Then current_cluster = root_directory_first_cluster
            ' Get the sector byte offset containing cluster entry
            If Not SetPointer(reserved_sectors + Fix(((current_cluster - 0) * 4) / bytes_per_sector)) Then
                Return 3
            End If

            If Not ReadSector(fat_data_buffer) Then
                Return 3
            End If

            loopbyte = Fix(((current_cluster - 0) * 4) Mod bytes_per_sector)
            next_cluster_value_32 = BitConverter.ToUInt32(fat_data_buffer, loopbyte)

            ' Both this value and values at or above FAT32_CL_LAST end the walk with return 1; any
            ' other value becomes the next cluster.
            If next_cluster_value_32 = FAT32_CL_DEFECT Then

                ' End of Chain indicated
                Dim debugstruct As DebugData
                debugstruct = New DebugData

                debugstruct.Text = String.Format("{0:X8}", next_cluster_value_32)
                debugstruct.Value = 32
                Debug(D_SetNextSectorOrCluster_E, debugstruct)
                Return 1

            ElseIf next_cluster_value_32 >= FAT32_CL_LAST Then

                ' Last cluster of the chain reached
                Dim debugstruct As DebugData
                debugstruct = New DebugData

                debugstruct.Text = String.Format("{0:X8}", next_cluster_value_32)
                debugstruct.Value = 32
                Debug(D_SetNextSectorOrCluster_S, debugstruct)
                Return 1

            Else

                ' New cluster value falls in the proper Data_Clusters range 
                current_cluster = next_cluster_value_32
                current_sector_in_cluster = 0
                Return 0

            End If

        End If

    End Function

#End Region

    Private Function ProcessDirectoryRead(Optional ByVal starting_cluster As UInt32 = 0) As Boolean

        ' The cursor is reset before the result is checked, so a failed read returns with the
        ' default cursor.
        Me.Cursor = Cursors.WaitCursor

        Dim retVal = CreateDirLists(starting_cluster)

        Me.Cursor = Cursors.Default

        ' On failure the grid keeps its previous data source and contents.
        If Not retVal Then
            Return False
        End If

        bs.DataSource = entry_list

        ' Reset controls and checkboxes
        bs.ResetBindings(True)

        gridview_1.DataSource = bs

        ' The grid layout steps run after the new data is bound, so they size and count the new
        ' rows.
        Adjust_Grid_Height()

        SetQueueStatusAndCheckBoxesAndCounts()

        SetGridViewColumnWidth()

        Return True

    End Function

End Class
