Imports System.ComponentModel

''' <summary>
''' One directory entry as read from the drive: its long-name parts first, then the 32-byte short
''' entry last. The grid binds a list of these and shows only the two browsable properties, the
''' name and the type.
''' </summary>
Public Class DirEntry
    Implements IComparable(Of DirEntry)

    Public EntryData As New List(Of Byte())
    Public ShortName As String = ""
    Public LongName As String = ""
    ''' <summary>
    ''' Position among the live entries in read order.
    ''' </summary>
    Public EntryIndex As Integer

    ''' <summary>
    ''' Original read order, used to undo a sort.
    ''' </summary>
    Public Shared ReadOnly IndexComparison As Comparison(Of DirEntry) = _
        Function(a As DirEntry, b As DirEntry) a.EntryIndex.CompareTo(b.EntryIndex)

    <DisplayName("Name")>
    Public ReadOnly Property EntryName As String
        Get
            If LongName <> "" Then Return LongName Else Return ShortName
        End Get
    End Property

    <DisplayName("Type")>
    Public ReadOnly Property EntryType As String
        Get
            If IsVolume Then Return "<Volume>"
            If (Attributes And &H10) <> 0 Then Return "<Directory>"
            Return "<File>"
        End Get
    End Property

    Private ReadOnly Property ShortEntry As Byte()
        Get
            Return EntryData(EntryData.Count - 1)
        End Get
    End Property

    Private ReadOnly Property Attributes As Byte
        Get
            Return ShortEntry(11)
        End Get
    End Property

    ''' <summary>
    ''' Low word at bytes 26-27, high word at 20-21 (always 0 below FAT32). Entries that are not
    ''' directories give INVALID_SET_FILE_POINTER, so they can't be entered.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property FirstCluster As UInteger
        Get
            If (Attributes And &H10) = 0 Or IsVolume Then Return form_main.INVALID_SET_FILE_POINTER
            Return BitConverter.ToUInt16(ShortEntry, 26) Or (CUInt(BitConverter.ToUInt16(ShortEntry, 20)) << 16)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property IsHidden As Boolean
        Get
            Return (Attributes And &H2) <> 0
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property IsVolume As Boolean
        Get
            Return (Attributes And &H8) <> 0
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property IsDotDirectory As Boolean
        Get
            Return ShortName = "." Or ShortName = ".."
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property IsNormalDirectory As Boolean
        Get
            Return (Attributes And &H10) <> 0 And Not IsDotDirectory And Not IsVolume
        End Get
    End Property

    ''' <summary>
    ''' 0 = no long name, 1 = long name equal to the short name ignoring case (8.3 LFN), 2 = real
    ''' long name.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property LFNType As Integer
        Get
            If LongName = "" Then Return 0
            If String.Compare(ShortName, LongName, True) = 0 Then Return 1
            Return 2
        End Get
    End Property

    ''' <summary>
    ''' List.Sort() order: by name, ignoring case.
    ''' </summary>
    Public Function CompareTo(other As DirEntry) As Integer Implements IComparable(Of DirEntry).CompareTo
        Return String.Compare(EntryName, other.EntryName, True)
    End Function

End Class
