''' <summary>
''' A folder in the tree that the queue-file and recurse walks build, with its subfolders once
''' they have been read.
''' </summary>
Public Class DirNode

    Public ShortName As String = ""
    Public LongName As String = ""
    Public FirstCluster As UInt32
    Public SubNodesAdded As Boolean
    Public NodeData As New List(Of DirNode)

    Public ReadOnly Property NodeName As String
        Get
            If LongName <> "" Then Return LongName Else Return ShortName
        End Get
    End Property

End Class
