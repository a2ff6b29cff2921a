' Stand-in for the Visual Basic run-time's My.Computer.FileSystem (FileSystemProxy) under Mono.
' Mono returns '/'-separated paths from GetFiles and GetDirectories, which the programs' own "\"
' parsing can't read. Each member forwards to the real FileSystemProxy; GetFiles and GetDirectories
' return each path as the folder that was passed in, then "\", then the rest with '/' turned into "\".
' MONO_IOMAP=all reads "\" in absolute paths only, so a relative path holding "\" is made absolute.
' Linked into both programs from stubs/; not part of either program's own code.
Imports System.Collections.ObjectModel
Imports Microsoft.VisualBasic.FileIO

Namespace My
    Partial Friend Class MyComputer
        Private m_FileSystem As MonoFileSystem

        ''' <summary>
        ''' Unlike the public FileSystemProxy, the type exposed here has only the members below, so
        ''' any other My.Computer.FileSystem member can't be called through this stub.
        ''' </summary>
        Public Shadows ReadOnly Property FileSystem As MonoFileSystem
            Get
                If m_FileSystem Is Nothing Then m_FileSystem = New MonoFileSystem(MyBase.FileSystem)
                Return m_FileSystem
            End Get
        End Property
    End Class

    Friend Class MonoFileSystem
        Private ReadOnly Real As Microsoft.VisualBasic.MyServices.FileSystemProxy

        Public Sub New(ByVal realFileSystem As Microsoft.VisualBasic.MyServices.FileSystemProxy)
            Real = realFileSystem
        End Sub

        Private Shared Function InPassedForm(ByVal sDirectory As String, ByVal colFound As ReadOnlyCollection(Of String)) As ReadOnlyCollection(Of String)
            Dim sBase As String = IO.Path.GetFullPath(sDirectory.Replace("\", "/")).TrimEnd("/"c)
            Dim lResult As New List(Of String)
            For Each sFound As String In colFound
                ' Unlike the public GetFiles and GetDirectories, which return full paths, the
                ' results here keep the form of sDirectory, so a relative folder gives relative
                ' paths.
                lResult.Add(sDirectory.TrimEnd("\"c, "/"c) & "\" & sFound.Substring(sBase.Length).TrimStart("/"c).Replace("/", "\"))
            Next
            Return lResult.AsReadOnly()
        End Function

        Private Shared Function Full(ByVal sPath As String) As String
            If sPath.Contains("\") AndAlso Not IO.Path.IsPathRooted(sPath) Then Return IO.Path.GetFullPath(sPath)
            Return sPath
        End Function

        Public Function GetFiles(ByVal sDirectory As String) As ReadOnlyCollection(Of String)
            Return InPassedForm(sDirectory, Real.GetFiles(Full(sDirectory)))
        End Function

        Public Function GetFiles(ByVal sDirectory As String, ByVal searchType As SearchOption, ByVal ParamArray wildcards As String()) As ReadOnlyCollection(Of String)
            Return InPassedForm(sDirectory, Real.GetFiles(Full(sDirectory), searchType, wildcards))
        End Function

        Public Function GetDirectories(ByVal sDirectory As String) As ReadOnlyCollection(Of String)
            Return InPassedForm(sDirectory, Real.GetDirectories(Full(sDirectory)))
        End Function

        Public Function GetDirectories(ByVal sDirectory As String, ByVal searchType As SearchOption, ByVal ParamArray wildcards As String()) As ReadOnlyCollection(Of String)
            Return InPassedForm(sDirectory, Real.GetDirectories(Full(sDirectory), searchType, wildcards))
        End Function

        Public Function FileExists(ByVal sFile As String) As Boolean
            Return Real.FileExists(Full(sFile))
        End Function

        Public Function DirectoryExists(ByVal sDirectory As String) As Boolean
            Return Real.DirectoryExists(Full(sDirectory))
        End Function

        Public Sub CreateDirectory(ByVal sDirectory As String)
            Real.CreateDirectory(Full(sDirectory))
        End Sub

        Public Sub CopyFile(ByVal sSource As String, ByVal sDestination As String, ByVal bOverwrite As Boolean)
            Real.CopyFile(Full(sSource), Full(sDestination), bOverwrite)
        End Sub

        Public Sub CopyDirectory(ByVal sSource As String, ByVal sDestination As String, ByVal bOverwrite As Boolean)
            Real.CopyDirectory(Full(sSource), Full(sDestination), bOverwrite)
        End Sub

        Public Sub MoveFile(ByVal sSource As String, ByVal sDestination As String, ByVal bOverwrite As Boolean)
            Real.MoveFile(Full(sSource), Full(sDestination), bOverwrite)
        End Sub

        Public Sub MoveDirectory(ByVal sSource As String, ByVal sDestination As String, ByVal bOverwrite As Boolean)
            Real.MoveDirectory(Full(sSource), Full(sDestination), bOverwrite)
        End Sub

        Public Sub DeleteFile(ByVal sFile As String)
            Real.DeleteFile(Full(sFile))
        End Sub

        Public Sub DeleteFile(ByVal sFile As String, ByVal showUI As UIOption, ByVal recycle As RecycleOption)
            Real.DeleteFile(Full(sFile), showUI, recycle)
        End Sub

        Public Sub DeleteDirectory(ByVal sDirectory As String, ByVal onDirectoryNotEmpty As DeleteDirectoryOption)
            Real.DeleteDirectory(Full(sDirectory), onDirectoryNotEmpty)
        End Sub

        Public Sub RenameFile(ByVal sFile As String, ByVal sNewName As String)
            Real.RenameFile(Full(sFile), sNewName)
        End Sub

        Public Function ReadAllText(ByVal sFile As String, ByVal encoding As Text.Encoding) As String
            Return Real.ReadAllText(Full(sFile), encoding)
        End Function

        Public Sub WriteAllText(ByVal sFile As String, ByVal sText As String, ByVal bAppend As Boolean, ByVal encoding As Text.Encoding)
            Real.WriteAllText(Full(sFile), sText, bAppend, encoding)
        End Sub

        Public Function OpenTextFileReader(ByVal sFile As String, ByVal encoding As Text.Encoding) As IO.StreamReader
            Return Real.OpenTextFileReader(Full(sFile), encoding)
        End Function

        Public Function OpenTextFileWriter(ByVal sFile As String, ByVal bAppend As Boolean, ByVal encoding As Text.Encoding) As IO.StreamWriter
            Return Real.OpenTextFileWriter(Full(sFile), bAppend, encoding)
        End Function

        Public Function GetFileInfo(ByVal sFile As String) As IO.FileInfo
            Return Real.GetFileInfo(Full(sFile))
        End Function
    End Class
End Namespace
