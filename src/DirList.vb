''' <summary>
''' One queued folder: where it lies on the drive, its entries in the order to write, its deleted
''' entries and the options chosen for it.
''' </summary>
Public Class DirList
    Implements IComparable(Of DirList)

    Public DirPath As String = ""
    Public DirCluster As UInt32
    Public DirData As New List(Of DirEntry)
    Public DelData As New List(Of Byte())
    Public DelRemove As Boolean
    Public LFNShortRemove As Boolean
    Public LFNLongRemove As Boolean

    ''' <summary>
    ''' DirPath without its trailing "\": "E:\" gives "E:" and "E:\A" stays "E:\A".
    ''' </summary>
    Public ReadOnly Property DirPathNoVolume As String
        Get
            Return DirPath.TrimEnd("\"c)
        End Get
    End Property

    ''' <summary>
    ''' Orders by path with "\" sorting before any other character, so a folder is directly
    ''' followed by its subfolders ("E:\A", "E:\A\B", "E:\A B").
    ''' </summary>
    Public Function CompareTo(other As DirList) As Integer Implements IComparable(Of DirList).CompareTo
        Return String.Compare(DirPath.Replace("\", ChrW(1)), other.DirPath.Replace("\", ChrW(1)), StringComparison.OrdinalIgnoreCase)
    End Function

End Class
