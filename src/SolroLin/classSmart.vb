' Builds an in-memory inventory of the machine's lettered volumes, the partitions under them and
' the physical disks holding those partitions, together with each disk's parsed SMART attributes.
' Construction drives everything: it tries to get the WMI service running, loads the SMART label
' table and creates one Volume per letter A to Z. It then calls Fill, which reads
' System.IO.DriveInfo and calls WMIInfo to link partitions, volumes and disks and to parse the
' SMART bytes. After Fill returns, the constructor adds sector offsets, sizes and free space per
' volume and then sums them per physical disk. The nested PhysicalDisk, Partition and Volume
' objects reference each other in a cycle, so each of their two ToString perspectives walks the
' cycle in one direction only.
Imports System.Management
Imports System.ServiceProcess

Namespace SolroLin
<Serializable()> Public Class DriveInformation

    ''' <summary>
    ''' The order of steps matters: Volumes must be populated before Fill, because Fill and WMIInfo
    ''' reach volumes through drive() and write to them directly. The per-disk totals at the end
    ''' need the volume sizes computed just before them.
    ''' </summary>
    Public Sub New()
        ' If the service cannot be queried or started, the error is swallowed and construction
        ' goes on; any failure inside WMIInfo is likewise absorbed by that method's own handler.
        ' The 5 second sleep gives a freshly started service time before the first query.
        Try
            Dim winmgmt As New ServiceProcess.ServiceController
            winmgmt.ServiceName = "winmgmt"
            If winmgmt.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                winmgmt.Start()
                System.Threading.Thread.Sleep(5000)
            End If
        Catch ex As Exception

        End Try


        ' Each label holds four fields that WMIInfo splits on '|': "1" marks a critical attribute,
        ' then '+', '-' or '0' for Better, then the short name, then the long description. No text
        ' may contain '|', or every field after it shifts. The keys are SMART attribute IDs.
        dictSMARTAttributeLabel.Add(1, "1|-|Read Error Rate|Indicates the rate of hardware read errors that occurred when reading data from a disk surface. A non-zero value indicates a problem with either the disk surface or read/write heads. Note that some manufacturer's drives often report a raw value that is very high even on new drives, and does not thereby indicate a failure.")
        dictSMARTAttributeLabel.Add(2, "0|+|Throughput Performance|Overall (general) throughput performance of a hard disk drive. If the value of this attribute is decreasing there is a high probability that there is a problem with the disk.")
        dictSMARTAttributeLabel.Add(3, "0|-|Spin-Up Time|Average time of spindle spin up (from zero RPM to fully operational).")
        dictSMARTAttributeLabel.Add(4, "0|0|Start/Stop Count|A tally of spindle start/stop cycles. The spindle turns on, and hence the count is increased, both when the hard disk is turned on after having before been turned entirely off (disconnected from power source) and when the hard disk returns from having previously been put to sleep mode.")
        ' Line breaks inside a description are harmless, since only '|' separates fields.
        dictSMARTAttributeLabel.Add(5, "1|-|Reallocated Sectors Count|Count of reallocated sectors. When the hard drive cannot write to a particular sector, it marks this sector as 'reallocated' and transfers data to a special reserved area (spare area). This process is also known as remapping, and 'reallocated' sectors are called remaps." & vbCrLf & vbCrLf & "This is why, on modern hard disks, 'bad blocks' cannot be found while testing the surface – all bad blocks are hidden in reallocated sectors. However, as the number of reallocated sectors increases, the read/write speed tends to decrease. The raw value normally represents a count of the number of bad sectors that have been found and remapped. Thus, the higher the attribute value, the more sectors the drive has had to reallocate.")
        dictSMARTAttributeLabel.Add(6, "0|0|Read Channel Margin|Margin of a channel while reading data. The function of this attribute is not specified.")
        dictSMARTAttributeLabel.Add(7, "0|-|Seek Error Rate|Rate of seek errors of the magnetic heads. If there is a partial failure in the mechanical positioning system, then seek errors will arise. Such a failure may be due to numerous factors, such as damage to a servo, or thermal widening of the hard disk. More seek errors indicates a worsening condition of a disk’s surface or the mechanical subsystem, or both. Note that some manufacturer's drives often report a raw value that is very high, even on new drives, and this does not normally indicate a failure.")
        dictSMARTAttributeLabel.Add(8, "0|+|Seek Time Performance|Average performance of seek operations of the magnetic heads. If this attribute is decreasing, it is a sign of problems in the mechanical subsystem.")
        dictSMARTAttributeLabel.Add(9, "0|-|Power-On Hours (POH)|Count of hours in power-on state. The raw value of this attribute shows total count of hours (or minutes, or seconds, depending on manufacturer) in power-on state.")
        dictSMARTAttributeLabel.Add(10, "1|-|Spin Retry Count|Count of retry of spin start attempts. This attribute stores a total count of the spin start attempts to reach the fully operational speed (under the condition that the first attempt was unsuccessful). An increase of this attribute value is a sign of problems in the hard disk mechanical subsystem.")
        dictSMARTAttributeLabel.Add(11, "0|-|Recalibration Retries|This attribute indicates the number of times recalibration was requested (under the condition that the first attempt was unsuccessful). An increase of this attribute value is a sign of problems in the hard disk mechanical subsystem.")
        dictSMARTAttributeLabel.Add(12, "0|0|Power Cycle Count|This attribute indicates the count of full hard disk power on/off cycles.")
        dictSMARTAttributeLabel.Add(13, "0|-|Soft Read Error Rate|Uncorrected read errors reported to the operating system.")
        dictSMARTAttributeLabel.Add(190, "0|0|Airflow Temperature or Temperature Difference from 100|Airflow temperature or Value is equal to (100 -temp °C), allowing manufacturer to set a minimum threshold which corresponds to a maximum temperature.")
        dictSMARTAttributeLabel.Add(191, "0|-|G-Sense Error Rate Frequency|Frequency of mistakes as a result of impact loads.")
        dictSMARTAttributeLabel.Add(192, "0|-|Power-Off Retract Count|Number of times the heads are loaded off the media. Heads can be unloaded without actually powering off (or Emergency Retract Cycle count – Fujitsu).")
        dictSMARTAttributeLabel.Add(193, "0|-|Load/Unload Cycle|Count of load/unload cycles into head landing zone position.")
        dictSMARTAttributeLabel.Add(194, "0|-|HDA Temperature|Temperature of a hard disk assembly. Current internal temperature (most likely in celsius). Some drives have lifetime min/max values in Raw Words.")
        dictSMARTAttributeLabel.Add(195, "0|0|Hardware ECC Recovered|Time between ECC-corrected errors or number of ECC on-the-fly errors.")
        dictSMARTAttributeLabel.Add(196, "1|-|Reallocated Event Count|Count of remap operations. The raw value of this attribute shows the total number of attempts to transfer data from reallocated sectors to a spare area. Both successful & unsuccessful attempts are counted.")
        dictSMARTAttributeLabel.Add(197, "1|-|Current Pending Sector Count|Number of 'unstable' sectors (waiting to be remapped). If the unstable sector is subsequently written or read successfully, this value is decreased and the sector is not remapped. Read errors on the sector will not remap the sector, it will only be remapped on a failed write attempt. This can be problematic to test because cached writes will not remap the sector, only direct I/O writes to the disk.")
        dictSMARTAttributeLabel.Add(198, "1|-|Uncorrectable Sector Count|The total number of uncorrectable errors when reading/writing a sector. A rise in the value of this attribute indicates defects of the disk surface and/or problems in the mechanical subsystem (or Off-Line Scan Uncorrectable Sector Count – Fujitsu).")
        dictSMARTAttributeLabel.Add(199, "0|-|UltraDMA CRC Error Count|The number of errors in data transfer via the interface cable as determined by ICRC (Interface Cyclic Redundancy Check).")
        dictSMARTAttributeLabel.Add(200, "0|-|Write Error Rate|The total number of errors when writing a sector.")
        dictSMARTAttributeLabel.Add(201, "1|-|Soft Read Error Rate|Number of off-track errors. If non-zero, make a backup.")
        dictSMARTAttributeLabel.Add(202, "0|-|Data Address Mark Errors|Number of Data Address Mark (DAM) errors or vendor-specific.")
        dictSMARTAttributeLabel.Add(203, "0|-|Run Out Cancel|Number of ECC errors.")
        dictSMARTAttributeLabel.Add(204, "0|-|Soft ECC Correction|Number of errors corrected by software ECC.")
        dictSMARTAttributeLabel.Add(205, "0|-|Thermal Asperity Rate (TAR)|Number of errors due to high temperaure.")
        dictSMARTAttributeLabel.Add(206, "0|0|Flying Height|Height of heads above the disk surface. A flying height that's too low increases the chances of a head crash while a flying height that's too high increases the chances of a read/write error.")
        dictSMARTAttributeLabel.Add(207, "0|-|Spin High Current|Amount of surge current used to spin up the drive.")
        dictSMARTAttributeLabel.Add(208, "0|0|Spin Buzz|Number of buzz routines needed to spin up the drive due to insufficient power.")
        dictSMARTAttributeLabel.Add(209, "0|0|Offline Seek|Drive’s seek performance during its offline tests.")
        dictSMARTAttributeLabel.Add(211, "0|0|Vibration During Write|Vibration During Write.")
        dictSMARTAttributeLabel.Add(212, "0|0|Shock During Write|Shock During Write.")
        dictSMARTAttributeLabel.Add(220, "0|-|Disk Shift|Distance the disk has shifted relative to the spindle (usually due to shock or temperature). Unit of measure is unknown.")
        dictSMARTAttributeLabel.Add(221, "0|-|G-Sense Error Rate|The number of errors resulting from externally-induced shock & vibration.")
        dictSMARTAttributeLabel.Add(222, "0|0|Loaded Hours|Time spent operating under data load (movement of magnetic head armature).")
        dictSMARTAttributeLabel.Add(223, "0|0|Load/Unload Retry Count|Number of times head changes position.")
        dictSMARTAttributeLabel.Add(224, "0|-|Load Friction|Resistance caused by friction in mechanical parts while operating.")
        dictSMARTAttributeLabel.Add(225, "0|-|Load/Unload Cycle Count|Total number of load cycles.")
        dictSMARTAttributeLabel.Add(226, "0|0|Load 'In'-time|Total time of loading on the magnetic heads actuator (time not spent in parking area).")
        dictSMARTAttributeLabel.Add(227, "0|-|Torque Amplification Count|Number of attempts to compensate for platter speed variations.")
        dictSMARTAttributeLabel.Add(228, "0|-|Power-Off Retract Cycle|The number of times the magnetic armature was retracted automatically as a result of cutting power.")
        dictSMARTAttributeLabel.Add(230, "0|0|GMR Head Amplitude|Amplitude of 'thrashing' (distance of repetitive forward/reverse head motion).")
        dictSMARTAttributeLabel.Add(231, "0|-|Temperature|Drive Temperature.")
        dictSMARTAttributeLabel.Add(240, "0|0|Head Flying Hours|Time while head is positioning.")
        dictSMARTAttributeLabel.Add(250, "0|-|Read Error Retry Rate|Number of errors while reading from a disk.")
        dictSMARTAttributeLabel.Add(254, "0|-|Free Fall Protection|Number of 'Free Fall Events' detected.")
        ' This is the fallback entry WMIInfo uses for any ID without its own key; for example, ID
        ' 100 reads as "Unknown or vendor specific" and is not critical. A parsed ID comes from a
        ' single byte, so it is at most 255 and can never be 999 itself.
        dictSMARTAttributeLabel.Add(999, "0|0|Unknown or vendor specific|Several attribute ID ranges are vendor specific and have a different meaning to each manufacturer.")

      
        ' Volumes(i) and VolumeItems hold the same 26 objects, so a change made through either is
        ' seen in both. For i = 2, Asc("A") + 2 = 67, which gives letter "C". Every letter gets a
        ' Volume even when no such drive exists; Exists stays False unless Fill finds one.
        For i As Short = 0 To 25
            Volumes(i) = New Volume
            Volumes(i).VolumeLetter = ChrW(i + Asc("A"))
            VolumeItems.Add(Volumes(i))
        Next

        ' Fill marks existing volumes, reads their format and size, and runs WMIInfo; every step
        ' below relies on those results.
        Fill()

        ' Only volumes that Fill marked as existing are measured here; the others keep zero sizes
        ' and empty offset dictionaries.
        For Each dik As Volume In VolumeItems
            If dik.Exists Then
                Dim s As New DiskSector.Sector(dik.VolumeLetter, True, False)
                ' Fill leaves Sectors at 0 for RAW volumes and for any type other than FIXED or
                ' REMOVABLE, so those volumes skip the offset lookup.
                If dik.Sectors > 0 Then
                    Try
                        ' The conversion assumes 512-byte sectors. If Sectors is 0 or the
                        ' conversion throws, both dictionaries stay empty.
                        dik.dictPhysicalFirstSectorOffsets = s.LogicalSectorToPhysicalSector(0, 512)
                        ' Sectors - 1 is the index of the last logical sector; a volume of 1000
                        ' sectors asks for sector 999.
                        dik.dictPhysicalLastSectorOffsets = s.LogicalSectorToPhysicalSector(dik.Sectors - 1, 512)
                    Catch ex As Exception

                    End Try
                End If
                ' Fill sets Size only for non-RAW fixed or removable volumes, so every other
                ' existing volume, such as a network or CD-ROM drive, takes its size from the
                ' Sector helper instead.
                If dik.Size = 0 Then
                    dik.Size = s.GetSize(dik.VolumeLetter)
                    dik.SizeHumanReadable = ConvertBytesToString(dik.Size)
                End If
                dik.FreeSpace = s.GetFreeSpace(dik.VolumeLetter)
                dik.FreeSpaceHumanReadable = ConvertBytesToString(dik.FreeSpace)
                If dik.Size > 0 Then
                    ' Multiplying before dividing keeps the integer percent accurate: 250 free of
                    ' 1000 gives 25000 / 1000 = 25. CLng rounds the decimal quotient, so 1 free of
                    ' 3 gives 33. A zero Size leaves PercentFree at 0.
                    dik.PercentFree = CLng(CDec(dik.FreeSpace * 100) / CDec(dik.Size))
                End If
            End If
        Next

        ' A disk's totals are the sum of the volumes behind its partitions. Partitions exist only
        ' where WMI linked them to a drive letter, so space on unlettered partitions is not
        ' counted.
        For Each pdisk As PhysicalDisk In PhysicalDiskItems
            For Each part As Partition In pdisk.Partitions
                pdisk.Size += part.Volume.Size
                pdisk.FreeSpace += part.Volume.FreeSpace
            Next
            If pdisk.Size > 0 Then
                pdisk.PercentFree = CLng(CDec(pdisk.FreeSpace * 100) / CDec(pdisk.Size))
            End If
            pdisk.SizeHumanReadable = ConvertBytesToString(pdisk.Size)
            pdisk.FreeSpaceHumanReadable = ConvertBytesToString(pdisk.FreeSpace)
        Next

    End Sub

    ''' <summary>
    ''' Slots 0 to 25 stand for letters A to Z, and they share their objects with VolumeItems.
    ''' </summary>
    Public Volumes(25) As Volume
    ''' <summary>
    ''' Holds all 26 volumes in letter order, whether or not each exists.
    ''' </summary>
    Public VolumeItems As New Collection
    ''' <summary>
    ''' Keyed by the disk number as a string, such as "0"; filled by WMIInfo.
    ''' </summary>
    Public PhysicalDiskItems As New Collection
    ''' <summary>
    ''' Keyed by the WMI partition device ID, so a partition seen under several logical disks is
    ''' created only once.
    ''' </summary>
    Public PartitionItems As New Collection

    ''' <summary>
    ''' Maps a SMART attribute ID to its '|'-separated label; built once in the constructor and read
    ''' in WMIInfo.
    ''' </summary>
    Private dictSMARTAttributeLabel As New Generic.Dictionary(Of Long, String)

    ''' <summary>
    ''' Maps the first character of Letter, upper-cased, to an array slot: 'c' gives 67 - 65 = 2,
    ''' which is Volumes(2). Any character outside A to Z, such as '\' (92 - 65 = 27), returns a new
    ''' Volume attached to nothing, so writes to it are lost. An empty string makes Asc throw.
    ''' </summary>
    Default Public ReadOnly Property drive(ByVal Letter As String) As Volume
        Get
            Dim index As Short = Asc(Letter.ToUpper)
            index -= 65
            If index >= 0 And index <= 25 Then
                Return Volumes(index)
            Else
                Return New Volume
            End If
        End Get
    End Property

#Region " WMI Information"
    ''' <summary>
    ''' When true, each WMI searcher below gets a 15 second timeout and yields results while they
    ''' are enumerated, rather than after collecting them all.
    ''' </summary>
    Public UseWMITimeout = True

''' <summary>
''' Runs a fixed series of WMI passes: partitions to drive letters, disk drives (which link the
''' partitions by disk number), volume flags, then the SMART data and threshold arrays, which are
''' matched to disks by PNP ID and parsed. Each pass links objects created by the passes before it.
''' Everything sits inside one handler, so an exception in an unprotected step ends the method and
''' leaves later passes undone. The Win32_Volume pass is the only pass wrapped whole in its own
''' handler.
''' </summary>
Private Sub WMIInfo()

    Try

        'Win32_DiskPartition tells us WHICH physical disk and number
        'Win32_LogicalDisk tells us the Drive Letter

        Dim objCollection As ManagementObjectCollection
        Dim objSearch As ManagementObjectSearcher
        Dim objPartition As ManagementObject

        objSearch = New ManagementObjectSearcher("\root\cimv2", "select * from Win32_DiskPartition")
        If UseWMITimeout Then
            objSearch.Options.Timeout = New TimeSpan(0, 0, 15)
            objSearch.Options.ReturnImmediately = True
        End If
        objCollection = objSearch.Get

        ' Reused by several passes and reset before each use.
        Dim hardwarekey As String = ""

        Dim PartitionDeviceID As String

        For Each objPartition In objCollection


            PartitionDeviceID = CStr(objPartition("deviceid"))

            ' Finds the logical disks mounted on this partition; a partition with no drive letter
            ' yields none, so it never becomes a Partition object.
            objSearch = New ManagementObjectSearcher("\root\cimv2", "ASSOCIATORS OF {Win32_DiskPartition.DeviceID='" & PartitionDeviceID & "'} where assocclass=Win32_LogicalDiskToPartition")
            If UseWMITimeout Then
                objSearch.Options.Timeout = New TimeSpan(0, 0, 15)
                objSearch.Options.ReturnImmediately = True
            End If

            Dim objCollection2 As ManagementObjectCollection = objSearch.Get

            For Each objLogicalDisk As ManagementObject In objCollection2
                Dim VolumeLetter As String = CStr(objLogicalDisk("deviceid"))



                'we have the Volume letter and link it to the Partition for that Volume!
                VolumeLetter = VolumeLetter.Trim.Substring(0, 1).ToUpper

                Dim part As Partition
                ' A partition already seen keeps its first drive letter and Volume; only the extra
                ' volume's Partitions list gains it.
                If PartitionItems.Contains(PartitionDeviceID) Then
                    part = PartitionItems.Item(PartitionDeviceID)
                Else
                    part = New Partition
                    part.Name = PartitionDeviceID
                    part.VolumeLetter = VolumeLetter
                    part.Volume = Me.drive(VolumeLetter)
                    ' Splits a device ID shaped like "Disk #0, Partition #1" into disk 0 and
                    ' partition 1. If the text does not fit that shape, the parse throws and both
                    ' numbers stay at 0.
                    Dim tempword As String() = PartitionDeviceID.Split(",")
                    Try
                        Dim tempword2 As String() = tempword(0).Trim.Split("#")
                        part.PhysicalDiskNumber = Integer.Parse(tempword2(1).Trim)
                        tempword2 = tempword(1).Trim.Split("#")
                        part.PartitionNumber = Integer.Parse(tempword2(1).Trim)
                    Catch ex As Exception

                    End Try

                    ' Stored under its device ID, so the Contains check above finds it for later
                    ' logical disks.
                    Me.PartitionItems.Add(part, PartitionDeviceID)
                End If

                ' Added without a key, so the volume's list follows WMI order. The same object
                ' also sits in PartitionItems and, later, in its disk's Partitions.
                Me.drive(VolumeLetter).Partitions.Add(part)

            Next
            ' Disposes the per-partition searcher before objSearch is reassigned on the next pass
            ' of the loop.
            objCollection2.Dispose()
            objSearch.Dispose()

        Next objPartition

        ' GET WMI INFORMATION ABOUT HARDWARE

        objSearch = New ManagementObjectSearcher("root\cimv2", "SELECT * FROM Win32_DiskDrive")

        If UseWMITimeout Then
            objSearch.Options.Timeout = New TimeSpan(0, 0, 15)
            objSearch.Options.ReturnImmediately = True
        End If

        For Each objDiskDrive As ManagementObject In objSearch.Get

            ' DeviceID looks like \\.\PHYSICALDRIVE0; removing the prefix after upper-casing
            ' leaves the number text, here "0".
            Dim PhysicalDiskNumber = CStr(objDiskDrive.Item("DeviceID"))
            PhysicalDiskNumber = PhysicalDiskNumber.ToUpper.Replace("\\.\PHYSICALDRIVE", "")

            Dim hardwarename As String = ""
            Try
                hardwarename = "" & objDiskDrive("Model")
            Catch ex As Exception

            End Try

            Dim hardwareserialnumber As String = ""
            Try
                Dim sn = "" & objDiskDrive("SerialNumber")

                ' Treats the serial as hex text and swaps the two bytes inside each 4-character
                ' group, so "4142" yields "B" then "A", giving "BA". Serials of 3 or fewer
                ' characters are skipped and stay empty. If a Substring or Byte.Parse call throws,
                ' as with non-hex text or a length that is not a multiple of 4, the characters
                ' built so far are kept without the Trim and ToUpper.
                If sn.length > 3 Then
                    Try
                        For C As Long = 0 To sn.length - 1 Step 4
                            hardwareserialnumber &= ChrW(Byte.Parse(sn.Substring(C + 2, 2), System.Globalization.NumberStyles.HexNumber))
                            hardwareserialnumber &= ChrW(Byte.Parse(sn.Substring(C, 2), System.Globalization.NumberStyles.HexNumber))
                        Next
                        hardwareserialnumber = hardwareserialnumber.Trim.ToUpper

                    Catch ex As Exception

                    End Try
                End If
            Catch ex As Exception

            End Try

            ' Integer.Parse throws if the remainder is not a number, which ends the whole method
            ' through the outer handler.
            Dim PhysDiskNum As Long = Integer.Parse(PhysicalDiskNumber)

            hardwarekey = ""
            Try
                hardwarekey = CStr(objDiskDrive.Item("PNPDeviceID"))
            Catch ex As Exception

            End Try

            Dim thisDisk As PhysicalDisk

            ' A disk already present keeps its first model, serial and PNP ID.
            If Me.PhysicalDiskItems.Contains("" & PhysDiskNum) Then
                thisDisk = Me.PhysicalDiskItems.Item("" & PhysDiskNum)
            Else
                thisDisk = New PhysicalDisk
                thisDisk.DiskNumber = PhysDiskNum
                ' Stored upper-cased, so the ordinal StartsWith match against the upper-cased
                ' SMART InstanceName below compares like cases.
                thisDisk.PNPID = hardwarekey.ToUpper
                thisDisk.HardwareName = hardwarename
                thisDisk.HardwareSerialNumber = hardwareserialnumber
                Me.PhysicalDiskItems.Add(thisDisk, "" & PhysDiskNum)
            End If

            ' Scans partitions through the volumes rather than through PartitionItems. The
            ' Contains check on Name stops a partition listed under two volumes from being added
            ' twice, which the keyed Collection would otherwise reject.
            For Each dik As Volume In Me.VolumeItems

                For Each part As Partition In dik.Partitions
                    If part.PhysicalDiskNumber = PhysDiskNum Then
                        part.PhysicalDisk = thisDisk
                        If Not thisDisk.Partitions.Contains(part.Name) Then
                            thisDisk.Partitions.Add(part, part.Name)
                        End If
                    End If
                Next

            Next

        Next objDiskDrive

        ' This pass has its own handler, so a failure here still lets the SMART passes run.
        Try
            objSearch = New ManagementObjectSearcher("root\cimv2", "SELECT * FROM Win32_Volume")
            If UseWMITimeout Then
                objSearch.Options.Timeout = New TimeSpan(0, 0, 15)
                objSearch.Options.ReturnImmediately = True
            End If
            For Each objVolume As ManagementObject In objSearch.Get
                Dim VolumeLetter As String = CStr(objVolume.Item("Caption"))
                ' If the first character of Caption is outside A to Z, drive() hands back a
                ' detached Volume and the flags set below are lost.
                VolumeLetter = VolumeLetter.Trim.Substring(0, 1).ToUpper

                Dim thisItem As Volume = Me.drive(VolumeLetter)

                Dim tempstring As String = ""
                Try
                    tempstring = CStr(objVolume.Item("BootVolume"))
                    ' The properties are compared as text against "TRUE" in any case; a missing or
                    ' null value ends in an exception that the handler skips, leaving the flag
                    ' False.
                    If tempstring.ToUpper = "TRUE" Then
                        thisItem.SystemDrive = True
                    End If
                Catch ex As Exception

                End Try
                Try
                    tempstring = CStr(objVolume.Item("PageFilePresent"))
                    If tempstring.ToUpper = "TRUE" Then
                        thisItem.PageFileDrive = True
                    End If
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

        End Try

        ' Get Failure Predict Threashold SMART Data
        'Threashold is the value that a SMART Logic deamon checks to see the last recorded value against to know if a smart failure is pending.
        'we woudl get ALL the disk SMART Value and all their Threasholds right here
        'Each *could* have a value for the Threashold that is *different* not just 1 value or range of values for all vendor all drives

        objSearch = New ManagementObjectSearcher("root\WMI", "SELECT * FROM MSStorageDriver_ATAPISmartData")
        If UseWMITimeout Then
            objSearch.Options.Timeout = New TimeSpan(0, 0, 15)
            objSearch.Options.ReturnImmediately = True
        End If

        ' Each row's VendorSpecific array is kept by reference on the first disk it matches.
        Dim SMARTData As Byte()

        For Each objSMARTData As ManagementObject In objSearch.Get

            hardwarekey = ""
            SMARTData = Nothing
            SMARTData = objSMARTData.Item("VendorSpecific")
            hardwarekey = CStr(objSMARTData("InstanceName"))
            hardwarekey = hardwarekey.ToUpper

            For Each DI As PhysicalDisk In Me.PhysicalDiskItems
                ' The match is by prefix, so InstanceName must begin with the disk's PNP ID. The
                ' Length test stops an empty PNP ID, which every string starts with, from claiming
                ' the row. Only the first matching disk receives the array.
                If DI.PNPID.Length > 0 And hardwarekey.StartsWith(DI.PNPID, StringComparison.Ordinal) Then
                    DI.SMARTData = SMARTData
                    Exit For
                End If
            Next

        Next

        objSearch = New ManagementObjectSearcher("root\WMI", "SELECT * FROM MSStorageDriver_FailurePredictThresholds")
        If UseWMITimeout Then
            objSearch.Options.Timeout = New TimeSpan(0, 0, 15)
            objSearch.Options.ReturnImmediately = True
        End If

        For Each objThresholds As ManagementObject In objSearch.Get

            hardwarekey = ""
            SMARTData = Nothing
            SMARTData = objThresholds.Item("VendorSpecific")
            hardwarekey = CStr(objThresholds("InstanceName"))
            hardwarekey = hardwarekey.ToUpper

            For Each DI As PhysicalDisk In Me.PhysicalDiskItems
                ' Uses the same prefix rule as the data pass, so a disk's values and thresholds
                ' come from rows with the same PNP prefix.
                If DI.PNPID.Length > 0 And hardwarekey.StartsWith(DI.PNPID, StringComparison.Ordinal) Then
                    DI.SMARTThreasholds = SMARTData
                    Exit For
                End If
            Next
        Next

        For Each thisDisk As PhysicalDisk In Me.PhysicalDiskItems

            ' A disk missing either array gets no SMART entries and keeps all three SMART flags
            ' False.
            If Not thisDisk.SMARTData Is Nothing AndAlso Not thisDisk.SMARTThreasholds Is Nothing Then

                Dim count_attributes As Long = 0

                ' Reads 12-byte records starting at offset 2 of the array: the ID at +0, flag
                ' bytes at +1 and +2, the current value at +3, the worst value at +4 and raw bytes
                ' from +5. A record with ID 0 is an empty slot and is skipped.
                For byteLoc As Long = 2 To thisDisk.SMARTData.Length - 1 Step 12

                    If thisDisk.SMARTData(byteLoc) > 0 Then

                        Dim smart As New SMARTAttribute

                        smart.ID = thisDisk.SMARTData(byteLoc)
                        smart.FlagsRawLow = thisDisk.SMARTData(byteLoc + 1)
                        smart.FlagsRawHigh = thisDisk.SMARTData(byteLoc + 2)

                        ' Bits 2, 3 and 4 (values 4, 8 and 16) set the three flags, and bit 0 is
                        ' tested below through Mod 2. Flags 0x0B (11) give ErrorRate True,
                        ' Performance and Count False, and an odd value, so a failure counts as
                        ' Pre-Failure.
                        smart.FlagPerformance = ((smart.FlagsRawLow And 4) = 4)
                        smart.FlagErrorRate = ((smart.FlagsRawLow And 8) = 8)
                        smart.FlagCount = ((smart.FlagsRawLow And 16) = 16)

                        ' The threshold is used only when the thresholds array holds the same ID
                        ' at the same offset; otherwise Threshold stays 0.
                        If thisDisk.SMARTData(byteLoc) = thisDisk.SMARTThreasholds(byteLoc) Then
                            smart.Threshold = thisDisk.SMARTThreasholds(byteLoc + 1)
                        End If

                        smart.Value = thisDisk.SMARTData(byteLoc + 3)

                        ' A value at or below its threshold is a failure: with threshold 36, value
                        ' 30 fails and value 100 does not. With Threshold 0 this fires only when
                        ' Value is 0. A failure on any attribute sets the disk-level flags, which
                        ' nothing here clears.
                        If smart.Value <= smart.Threshold Then
                            smart.Failure = True
                            thisDisk.SMARTFailure = True
                            If smart.FlagsRawLow Mod 2 = 1 Then
                                smart.Status = "Pre-Failure"
                                smart.FailureTypePreFailure = True
                                thisDisk.SMARTPreFailure = True
                            Else
                                smart.Status = "Advisory"
                                smart.FailureTypeAdvisory = True
                                thisDisk.SMARTAdvisory = True
                            End If
                        Else
                            smart.Status = "OK"
                        End If

                        smart.Worst = thisDisk.SMARTData(byteLoc + 4)

                        ' Offset +11 is copied into bytes(6) and then cleared, and bytes(7) is
                        ' never set, so Raw is built from the six bytes at +5 to +10. On a
                        ' little-endian machine, 10 00 00 00 00 00 gives 16.
                        Dim bytes(7) As Byte
                        bytes(0) = thisDisk.SMARTData(byteLoc + 5)
                        bytes(1) = thisDisk.SMARTData(byteLoc + 6)
                        bytes(2) = thisDisk.SMARTData(byteLoc + 7)
                        bytes(3) = thisDisk.SMARTData(byteLoc + 8)
                        bytes(4) = thisDisk.SMARTData(byteLoc + 9)
                        bytes(5) = thisDisk.SMARTData(byteLoc + 10)
                        bytes(6) = thisDisk.SMARTData(byteLoc + 11)
                        bytes(6) = 0

                        smart.Raw = BitConverter.ToUInt64(bytes, 0)

                        ' The three words split those same six bytes into pairs; RawWord1 is the
                        ' bytes at +5 and +6.
                        smart.RawWord1 = BitConverter.ToUInt16(bytes, 0)
                        smart.RawWord2 = BitConverter.ToUInt16(bytes, 2)
                        smart.RawWord3 = BitConverter.ToUInt16(bytes, 4)

                        Dim tempKey As Long = 0
                        ' Any ID without its own label falls back to the 999 entry, so the Item
                        ' lookup below always finds a key.
                        If dictSMARTAttributeLabel.ContainsKey(smart.ID) Then
                            tempKey = smart.ID
                        Else
                            tempKey = 999
                        End If
                        Dim strings() As String = dictSMARTAttributeLabel.Item(tempKey).Split("|")
                        smart.CriticalAttribute = (strings(0) = "1")
                        smart.Better = strings(1)
                        smart.Description = strings(2)
                        smart.DescriptionLong = strings(3)

                        thisDisk.SMART.Add(smart)

                        count_attributes += 1

                        ' Stops after the 31st attribute added for this disk; empty ID-0 slots do
                        ' not count toward the limit.
                        If count_attributes > 30 Then
                            Exit For
                        End If

                    End If

                Next
            End If
        Next

    Catch ex As Exception

        'Something went wrong!

    End Try

End Sub
#End Region

''' <summary>
''' Marks each letter reported by DriveInfo as existing and records its type. For FIXED and
''' REMOVABLE volumes it also reads the format, serial, sector count, label and size, treating a
''' drive whose root directory is missing as RAW. It then runs WMIInfo and, using the flags and
''' partitions WMIInfo set, decides JBODParityUseable for all 26 volumes.
''' </summary>
Private Sub Fill()

    Dim textVolumeSerialNumber As String
    Dim textSize As ULong
    Dim textVolumeLabel As String

    Dim drives() As System.IO.DriveInfo

    drives = System.IO.DriveInfo.GetDrives

    For Each dik As System.IO.DriveInfo In drives

        ' Name is a root path such as "C:\", so its first character is the letter.
        Dim lt As String = dik.Name.Trim.Substring(0, 1).ToUpper
        Me.drive(lt).Exists = True

        ' Any DriveType not listed here leaves Type as the empty string.
        If dik.DriveType = IO.DriveType.Fixed Then
            Me.drive(lt).Type = "FIXED"
        ElseIf dik.DriveType = IO.DriveType.Removable Then
            Me.drive(lt).Type = "REMOVABLE"
        ElseIf dik.DriveType = IO.DriveType.Network Then
            Me.drive(lt).Type = "NETWORK"
        ElseIf dik.DriveType = IO.DriveType.Unknown Then
            Me.drive(lt).Type = "UNKNOWN"
        ElseIf dik.DriveType = IO.DriveType.Ram Then
            Me.drive(lt).Type = "RAM"
        ElseIf dik.DriveType = IO.DriveType.CDRom Then
            Me.drive(lt).Type = "CDROM"
        ElseIf dik.DriveType = IO.DriveType.NoRootDirectory Then
            Me.drive(lt).Type = "NOROOTDIRECTORY"
        End If

        If Me.drive(lt).Type = "FIXED" Or Me.drive(lt).Type = "REMOVABLE" Then

            Dim tempFormat As String = ""
            ' A volume whose root directory does not exist is recorded as RAW, and the serial,
            ' sector, label and size reads below are skipped for it.
            If dik.RootDirectory.Exists Then
                tempFormat = dik.DriveFormat
            Else
                tempFormat = "RAW"
            End If

            Me.drive(lt).Format = tempFormat

            ' NTFSDrive is built for every fixed or removable volume, but its BPD values are read
            ' only when the format is not RAW.
            Dim ndrive As NTFSDrive = New NTFSDrive(lt)

            textVolumeSerialNumber = "none"
            If tempFormat = "RAW" Then
            Else
                textVolumeSerialNumber = ndrive.BPD.VolumeSerialNumberHex
            End If

            Me.drive(lt).VolumeSerialNumber = "" & textVolumeSerialNumber

            textSize = 0
            If tempFormat = "RAW" Then
            Else
                textSize = ndrive.BPD.TotalSectors
            End If

            Me.drive(lt).Sectors = textSize

            textVolumeLabel = "none"
            If tempFormat <> "RAW" Then
                textVolumeLabel = dik.VolumeLabel
            End If

            Me.drive(lt).VolumeLabel = textVolumeLabel

            If tempFormat <> "RAW" Then

                ' Only non-RAW volumes get Size here; the constructor fills in the rest through
                ' the Sector helper.
                Me.drive(lt).Size = dik.TotalSize
                Me.drive(lt).SizeHumanReadable = ConvertBytesToString(Me.drive(lt).Size)

            End If

        End If

    Next

    ' WMIInfo must run before the checks below, which read SystemDrive, PageFileDrive and
    ' Partitions as WMIInfo sets them.
    Me.WMIInfo()
    ' A volume is usable only if it is not the boot volume, does not hold the page file, has at
    ' most one partition and is RAW or NTFS. Letters with no drive, and existing volumes of types
    ' other than FIXED or REMOVABLE, keep Format "" and so always end up False. An NTFS data
    ' volume on one partition ends up True.
    For Each dik As Volume In Me.VolumeItems
        dik.JBODParityUseable = True
        If dik.SystemDrive Then dik.JBODParityUseable = False
        If dik.Partitions.Count > 1 Then dik.JBODParityUseable = False
        If dik.PageFileDrive Then dik.JBODParityUseable = False
        If Not (dik.Format = "RAW" Or dik.Format = "NTFS") Then dik.JBODParityUseable = False
    Next

End Sub

''' <summary>
''' Represents one physical drive, keyed in PhysicalDiskItems by DiskNumber. WMIInfo creates it with
''' its identity fields and SMART arrays, and the DriveInformation constructor later fills in Size,
''' FreeSpace and PercentFree as sums over its partitions.
''' </summary>
<Serializable()> Public Class PhysicalDisk
Public DiskNumber As Long
Public HardwareName As String = ""
Public HardwareSerialNumber As String = ""
Public PNPID As String = ""
''' <summary>
''' Filled in record order by WMIInfo, with at most 31 entries.
''' </summary>
Public SMART As New Collection 'a collection of SMARTAttribute 
''' <summary>
''' Keyed by partition Name; holds the same Partition objects as the volumes' lists.
''' </summary>
Public Partitions As New Collection
''' <summary>
''' Raw VendorSpecific arrays from the two SMART WMI classes, kept by reference; both must be set
''' before any attributes are parsed.
''' </summary>
Public SMARTData As Byte()
Public SMARTThreasholds As Byte()
''' <summary>
''' Set when any attribute fails. SMARTAdvisory and SMARTPreFailure tell which kind of failure
''' occurred, and both can be True on one disk.
''' </summary>
Public SMARTFailure As Boolean
Public SMARTAdvisory As Boolean
Public SMARTPreFailure As Boolean

Public Size As ULong
Public SizeHumanReadable As String = ""
Public FreeSpace As ULong
Public FreeSpaceHumanReadable As String = ""
Public PercentFree As Long

''' <summary>
''' Prints the disk's own fields without its partitions, because it is reached from
''' Partition.ToStringVolumePerspective and listing partitions again would loop back. tabLevel is
''' passed ByRef and returns at its entry value.
''' </summary>
Public Function ToStringVolumePerspective(ByRef tabLevel As Long) As String
    Dim temp As String = ""

    temp &= AddToStringLine(tabLevel, "Physical Disk {")
    tabLevel += 1

    temp &= AddToStringKVLine(tabLevel, "DiskNumber", DiskNumber)
    temp &= AddToStringKVLine(tabLevel, "HardwareName", HardwareName)
    temp &= AddToStringKVLine(tabLevel, "HardwareSerialNumber", HardwareSerialNumber)
    temp &= AddToStringKVLine(tabLevel, "PNPID", PNPID)

    temp &= AddToStringKVLine(tabLevel, "Size", Size)
    temp &= AddToStringKVLine(tabLevel, "SizeHumanReadable", SizeHumanReadable)
    temp &= AddToStringKVLine(tabLevel, "FreeSpace", FreeSpace)
    temp &= AddToStringKVLine(tabLevel, "FreeSpaceHumanReadable", FreeSpaceHumanReadable)
    temp &= AddToStringKVLine(tabLevel, "PercentFree", PercentFree)


    temp &= AddToStringKVLine(tabLevel, "SMARTFailure", SMARTFailure)
    temp &= AddToStringKVLine(tabLevel, "SMARTAdvisory", SMARTAdvisory)
    temp &= AddToStringKVLine(tabLevel, "SMARTPreFailure", SMARTPreFailure)


    tabLevel -= 1

    temp &= AddToStringLine(tabLevel, "}") & vbCrLf

    Return temp
End Function
''' <summary>
''' Walks from the disk to its partitions to each volume; Volume.ToStringDiskPerspective omits
''' partitions, which ends the walk.
''' </summary>
Public Function ToStringDiskPerspective(ByRef tabLevel As Long) As String
    Dim temp As String = ""

    temp &= AddToStringLine(tabLevel, "Physical Disk {")
    tabLevel += 1

    temp &= AddToStringKVLine(tabLevel, "DiskNumber", DiskNumber)
    temp &= AddToStringKVLine(tabLevel, "HardwareName", HardwareName)
    temp &= AddToStringKVLine(tabLevel, "HardwareSerialNumber", HardwareSerialNumber)
    temp &= AddToStringKVLine(tabLevel, "PNPID", PNPID)

    temp &= AddToStringKVLine(tabLevel, "Size", Size)
    temp &= AddToStringKVLine(tabLevel, "SizeHumanReadable", SizeHumanReadable)
    temp &= AddToStringKVLine(tabLevel, "FreeSpace", FreeSpace)
    temp &= AddToStringKVLine(tabLevel, "FreeSpaceHumanReadable", FreeSpaceHumanReadable)
    temp &= AddToStringKVLine(tabLevel, "PercentFree", PercentFree)

    temp &= AddToStringKVLine(tabLevel, "SMARTFailure", SMARTFailure)
    temp &= AddToStringKVLine(tabLevel, "SMARTAdvisory", SMARTAdvisory)
    temp &= AddToStringKVLine(tabLevel, "SMARTPreFailure", SMARTPreFailure) & vbCrLf

    temp &= AddToStringKVLine(tabLevel, "NumberOfPartitions", Partitions.Count) & vbCrLf
    For Each part As Partition In Partitions
        temp &= part.ToStringDiskPerspective(tabLevel)
    Next

    tabLevel -= 1

    temp &= AddToStringLine(tabLevel, "}") & vbCrLf

    Return temp
End Function
End Class

''' <summary>
''' Represents a partition that has a drive letter, shared by PartitionItems, its volume's
''' Partitions and its disk's Partitions. Its numbers come from parsing the WMI device ID and stay 0
''' if that parse fails.
''' </summary>
<Serializable()> Public Class Partition
Public Name As String
Public PhysicalDiskNumber As Long
''' <summary>
''' Stays Nothing until WMIInfo finds a Win32_DiskDrive with the same disk number.
''' </summary>
Public PhysicalDisk As PhysicalDisk
Public PartitionNumber As Long


Public VolumeLetter As String
Public Volume As Volume

''' <summary>
''' Requires PhysicalDisk to be set; a partition whose disk was never matched throws when printed
''' this way.
''' </summary>
Public Function ToStringVolumePerspective(ByRef tabLevel As Long) As String
    Dim temp As String = ""

    temp &= AddToStringLine(tabLevel, "Partition {")
    tabLevel += 1

    temp &= AddToStringKVLine(tabLevel, "Name", Name)
    temp &= AddToStringKVLine(tabLevel, "PhysicalDiskNumber", PhysicalDiskNumber)
    temp &= AddToStringKVLine(tabLevel, "PartitionNumber", PartitionNumber)
    temp &= PhysicalDisk.ToStringVolumePerspective(tabLevel)
    temp &= AddToStringKVLine(tabLevel, "VolumeLetter", VolumeLetter)

    tabLevel -= 1

    temp &= AddToStringLine(tabLevel, "}") & vbCrLf

    Return temp
End Function
''' <summary>
''' Requires Volume, which WMIInfo sets whenever it creates a partition.
''' </summary>
Public Function ToStringDiskPerspective(ByRef tabLevel As Long) As String
    Dim temp As String = ""

    temp &= AddToStringLine(tabLevel, "Partition {")
    tabLevel += 1

    temp &= AddToStringKVLine(tabLevel, "Name", Name)
    temp &= AddToStringKVLine(tabLevel, "PhysicalDiskNumber", PhysicalDiskNumber)
    temp &= AddToStringKVLine(tabLevel, "PartitionNumber", PartitionNumber)
    temp &= Volume.ToStringDiskPerspective(tabLevel)
    temp &= AddToStringKVLine(tabLevel, "VolumeLetter", VolumeLetter)

    tabLevel -= 1

    temp &= AddToStringLine(tabLevel, "}") & vbCrLf

    Return temp
End Function
End Class

''' <summary>
''' Represents one drive-letter slot. All 26 slots exist from construction, and their fields are
''' filled by Fill, WMIInfo and the constructor, in that order.
''' </summary>
<Serializable()> Public Class Volume
Public VolumeLetter As String
Public VolumeSerialNumber As String = ""
Public VolumeLabel As String = ""
Public Size As ULong
Public SizeHumanReadable As String = ""
Public FreeSpace As ULong
Public FreeSpaceHumanReadable As String = ""
''' <summary>
''' Taken from NTFSDrive; it stays 0 for RAW volumes and for any type other than fixed or removable,
''' and those volumes then skip the sector-offset lookup.
''' </summary>
Public Sectors As ULong
Public PercentFree As Long

Public Format As String = ""

Public SystemDrive As Boolean
Public PageFileDrive As Boolean

Public Type As String = ""
Public Exists As Boolean

Public JBODParityUseable As Boolean

''' <summary>
''' Walks from the volume to its partitions to each disk; PhysicalDisk.ToStringVolumePerspective
''' omits partitions, which ends the walk. Each nested block raises tabLevel and lowers it again, so
''' the value comes back unchanged.
''' </summary>
Public Function ToStringVolumePerspective(ByRef tabLevel As Long) As String
    Dim temp As String = ""

    temp &= AddToStringLine(tabLevel, "Volume Record {")
    tabLevel += 1

    temp &= AddToStringKVLine(tabLevel, "VolumeLetter", VolumeLetter)
    temp &= AddToStringKVLine(tabLevel, "VolumeSerialNumber", VolumeSerialNumber)
    temp &= AddToStringKVLine(tabLevel, "VolumeLabel", VolumeLabel)
    temp &= AddToStringKVLine(tabLevel, "Size", Size)
    temp &= AddToStringKVLine(tabLevel, "SizeHumanReadable", SizeHumanReadable)
    temp &= AddToStringKVLine(tabLevel, "FreeSpace", FreeSpace)
    temp &= AddToStringKVLine(tabLevel, "FreeSpaceHumanReadable", FreeSpaceHumanReadable)
    temp &= AddToStringKVLine(tabLevel, "Sectors", Sectors)
    temp &= AddToStringKVLine(tabLevel, "PercentFree", PercentFree)
    temp &= AddToStringKVLine(tabLevel, "Format", Format)
    temp &= AddToStringKVLine(tabLevel, "SystemVolume", SystemDrive)
    temp &= AddToStringKVLine(tabLevel, "PageFileVolume", PageFileDrive)
    temp &= AddToStringKVLine(tabLevel, "Type", Type)
    temp &= AddToStringKVLine(tabLevel, "Exists", Exists) & vbCrLf
    temp &= AddToStringLine(tabLevel, "PhysicalFirstSectorOffsets {")
    tabLevel += 1
    For Each kvp As KeyValuePair(Of Integer, ULong) In dictPhysicalFirstSectorOffsets
        temp &= AddToStringKVLine(tabLevel, "PhysicalDisk", kvp.Key)
        temp &= AddToStringKVLine(tabLevel, "PhysicalSector", kvp.Value)
    Next
    tabLevel -= 1
    temp &= AddToStringLine(tabLevel, "}")
    temp &= AddToStringLine(tabLevel, "PhysicalLastSectorOffsets {")
    tabLevel += 1
    For Each kvp As KeyValuePair(Of Integer, ULong) In dictPhysicalLastSectorOffsets
        temp &= AddToStringKVLine(tabLevel, "PhysicalDisk", kvp.Key)
        temp &= AddToStringKVLine(tabLevel, "PhysicalSector", kvp.Value)
    Next
    tabLevel -= 1
    temp &= AddToStringLine(tabLevel, "}")
    temp &= AddToStringKVLine(tabLevel, "NumberOfPartitions", Partitions.Count) & vbCrLf
    For Each part As Partition In Partitions
        temp &= part.ToStringVolumePerspective(tabLevel)
    Next
    tabLevel -= 1
    temp &= AddToStringLine(tabLevel, "}") & vbCrLf

    Return temp
End Function
''' <summary>
''' Prints the same fields as the volume perspective but without partitions, since it is reached
''' from a partition.
''' </summary>
Public Function ToStringDiskPerspective(ByRef tabLevel As Long) As String
    Dim temp As String = ""

    temp &= AddToStringLine(tabLevel, "Volume Record {")
    tabLevel += 1

    temp &= AddToStringKVLine(tabLevel, "VolumeLetter", VolumeLetter)
    temp &= AddToStringKVLine(tabLevel, "VolumeSerialNumber", VolumeSerialNumber)
    temp &= AddToStringKVLine(tabLevel, "VolumeLabel", VolumeLabel)
    temp &= AddToStringKVLine(tabLevel, "Size", Size)
    temp &= AddToStringKVLine(tabLevel, "SizeHumanReadable", SizeHumanReadable)
    temp &= AddToStringKVLine(tabLevel, "FreeSpace", FreeSpace)
    temp &= AddToStringKVLine(tabLevel, "FreeSpaceHumanReadable", FreeSpaceHumanReadable)
    temp &= AddToStringKVLine(tabLevel, "Sectors", Sectors)
    temp &= AddToStringKVLine(tabLevel, "PercentFree", PercentFree)
    temp &= AddToStringKVLine(tabLevel, "Format", Format)
    temp &= AddToStringKVLine(tabLevel, "SystemVolume", SystemDrive)
    temp &= AddToStringKVLine(tabLevel, "PageFileVolume", PageFileDrive)
    temp &= AddToStringKVLine(tabLevel, "Type", Type)
    temp &= AddToStringKVLine(tabLevel, "Exists", Exists) & vbCrLf
    temp &= AddToStringLine(tabLevel, "PhysicalFirstSectorOffsets {")
    tabLevel += 1
    For Each kvp As KeyValuePair(Of Integer, ULong) In dictPhysicalFirstSectorOffsets
        temp &= AddToStringKVLine(tabLevel, "PhysicalDisk", kvp.Key)
        temp &= AddToStringKVLine(tabLevel, "PhysicalSector", kvp.Value)
    Next
    tabLevel -= 1
    temp &= AddToStringLine(tabLevel, "}")
    temp &= AddToStringLine(tabLevel, "PhysicalLastSectorOffsets {")
    tabLevel += 1
    For Each kvp As KeyValuePair(Of Integer, ULong) In dictPhysicalLastSectorOffsets
        temp &= AddToStringKVLine(tabLevel, "PhysicalDisk", kvp.Key)
        temp &= AddToStringKVLine(tabLevel, "PhysicalSector", kvp.Value)
    Next
    tabLevel -= 1
    temp &= AddToStringLine(tabLevel, "}")
    tabLevel -= 1
    temp &= AddToStringLine(tabLevel, "}") & vbCrLf

    Return temp
End Function

Public Partitions As New Collection

''' <summary>
''' Filled by the constructor from the Sector helper for logical sectors 0 and Sectors - 1, and
''' printed as PhysicalDisk and PhysicalSector pairs. They stay empty when the lookup was skipped or
''' threw.
''' </summary>
Public dictPhysicalFirstSectorOffsets As New Generic.Dictionary(Of Integer, ULong)
Public dictPhysicalLastSectorOffsets As New Generic.Dictionary(Of Integer, ULong)

End Class

''' <summary>
''' Holds one parsed 12-byte SMART record plus its threshold and label fields. Status is "OK",
''' "Advisory" or "Pre-Failure", and Better is the '+', '-' or '0' field from the label table.
''' </summary>
<Serializable()> Public Class SMARTAttribute
''See here- http://www.hddguru.com/software/2005.10.24-SMART-vendor-specific-attributes/
''http://www.hddguru.com/software/HDD-Apps-SMART/

Public ID As Long
Public Status As String
Public FlagsRawLow As Byte
Public FlagsRawHigh As Byte
Public FlagPerformance As Boolean
Public FlagErrorRate As Boolean
Public FlagCount As Boolean

''' <summary>
''' Taken from bytes +3 and +4 of the record.
''' </summary>
Public Value As Byte
Public Worst As Byte
Public Raw As ULong
Public RawWord1 As UShort
Public RawWord2 As UShort
Public RawWord3 As UShort
''' <summary>
''' Stays 0 unless the thresholds array held the same ID at the same offset.
''' </summary>
Public Threshold As Byte
Public Failure As Boolean
Public FailureTypeAdvisory As Boolean
Public FailureTypePreFailure As Boolean

Public Description As String
Public DescriptionLong As String
Public Better As String
Public CriticalAttribute As Boolean
End Class

End Class
End Namespace
