Imports System.Security.Permissions
Module modHyperlinkbase
    ''' <summary>
    ''' True only when the path names a directory that exists on this machine.
    ''' </summary>
    Public Function CheckHyperlinkBase(hyperlinkbase As String) As Boolean
        Return My.Computer.FileSystem.DirectoryExists(hyperlinkbase)


    End Function

End Module
