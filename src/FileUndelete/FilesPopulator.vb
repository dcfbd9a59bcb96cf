' Walks the directory tree of a scanned volume from its root entry and collects recoverable files
' into Files, keeping running counts of files, folders and bytes. All the work happens
' synchronously from the constructor: a two-second timer is started, then PopulateFilesFolders
' picks the deleted-files walk or the formatted-scan walk according to the file system's scan
' type. Both walks recurse through folders by FileId and share folder_stack, so a folder already
' on the current path is not entered again. The timer turns ProcessedEntries against
' GetMaxEntriesCount into the public progress percentage.
Imports System
Imports System.IO
Imports NTFSFATReader
Imports W7MPCL.IconManager

Namespace FileUndelete
Public Class FilesPopulator
    Dim blnPopulateForRoot As Boolean
    Dim objBrowser As frmMain
    Dim UndeletedFilesSize As Long
    Dim UndeletedFilesCount As Integer
    Public Files As ArrayList
    Dim UndeletedFoldersCount As Integer
    ''' <summary>
    ''' Holds the directory ids of the folders currently being walked. An id is pushed when a walk
    ''' call starts and popped when it finishes.
    ''' </summary>
    Dim folder_stack As Stack
    Dim fileSystem As NTFSFATReader.FileSystem
    Dim filesFoldersGetter As FilesFoldersGetter
    Dim RootNode As TreeNode
    Public progress As Integer
    Dim tmr As Timer
    Dim TotalEntriesCount As Integer
    Dim ProcessedEntries As Integer

    ''' <summary>
    ''' Passing root as False skips the tree walk; only GetFileAttributes is called for the node.
    ''' </summary>
    Sub New(ByVal fs As NTFSFATReader.FileSystem, ByVal pnode As TreeNode, ByVal root As Boolean, ByVal obj_browser As frmMain)

        fileSystem = fs
        RootNode = pnode
        blnPopulateForRoot = root
        objBrowser = obj_browser
        filesFoldersGetter = New FilesFoldersGetter(fs)
        TotalEntriesCount = fileSystem.GetMaxEntriesCount
        tmr = New Timer
        AddHandler tmr.Tick, AddressOf timer_Tick
        tmr.Interval = 2000

        Files = New ArrayList
        folder_stack = New Stack
        BegginFilesFolders()

    End Sub

    ''' <summary>
    ''' Returns False once more files have been counted than fileSystem.DirEntries holds, which
    ''' makes the callers stop. For example, with 100 DirEntries, the call made after 101 files have
    ''' been counted fails. Zero-length entries are not added to Files but still return True.
    ''' </summary>
    Private Function ProcessFiles(ByVal fileEntry As NTFSFATReader.FileSystem.FileEntry, path As String) As Boolean

        fileEntry.path = path

        If fileEntry.Length > 0 Then

            If (UndeletedFilesCount > fileSystem.DirEntries.Count) Then
                Return False
            End If
            Files.Add(fileEntry)

        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns True when this directory produced deleted content, and in that case
    ''' ParentDirectoryEntry, passed ByRef, is flagged Deleted too. blnDeleted carries a deleted
    ''' folder's state down to everything under it.
    ''' </summary>
    Public Function PopulateDeletedData(ByVal ParentNode As TreeNode, ByVal DirClusterNumber As UInteger, ByRef ParentDirectoryEntry As NTFSFATReader.FileSystem.FileEntry, ByVal blnDeleted As Boolean, ByVal count As Integer, path As String) As Boolean

        Dim hasFiles As Boolean = False

        Try

            folder_stack.Push(DirClusterNumber)

            Dim Entries As ArrayList = filesFoldersGetter.GetFilesnFolders(DirClusterNumber, True)


            If Entries.Count > 0 Then
                Dim EntriesCount As Integer = Entries.Count
                ' Progress here advances by the number of entries listed.
                Me.ProcessedEntries += EntriesCount


                For i As Integer = 0 To EntriesCount - 1

                    Dim fileEntry As NTFSFATReader.FileSystem.FileEntry = CType(Entries.Item(i), NTFSFATReader.FileSystem.FileEntry)

                    fileEntry.Name = fileEntry.Name.Replace(ControlChars.Cr, " "c)

                    Dim fileNode As New TreeNode(fileEntry.Name)

                    fileNode.Checked = ParentNode.Checked

                    If blnDeleted Then fileEntry.Deleted = True

                    If fileEntry.Extension = "Folder" Then

                        fileNode.Name = fileEntry.Name

                        ' A folder whose id equals the current directory, or that is already on
                        ' folder_stack, is skipped. This stops self-references and cycles from
                        ' recursing forever.
                        If fileEntry.FileId <> DirClusterNumber Then

                            If Not folder_stack.Contains(fileEntry.FileId) Then

                                hasFiles = PopulateDeletedData(fileNode, fileEntry.FileId, fileEntry, fileEntry.Deleted, count, path & "\" & fileNode.Name)

                            End If

                        End If

                    ElseIf fileEntry.Deleted Then

                        ' A False result ends this call with False right away.
                        If Not ProcessFiles(fileEntry, path) Then
                            Return False
                        End If
                        UndeletedFilesCount = UndeletedFilesCount + 1
                        UndeletedFilesSize += CLng(fileEntry.Length)

                    End If


                    ' A folder counts as recovered when it is deleted itself, when its subtree
                    ' returned deleted content, or when it sits inside a deleted folder.
                    If fileEntry.Deleted = True OrElse (hasFiles = True And fileEntry.Extension = "Folder") OrElse blnDeleted = True Then

                        UndeletedFoldersCount = UndeletedFoldersCount + 1

                        hasFiles = True

                        ParentDirectoryEntry.Deleted = True

                    End If


                Next

            End If

            folder_stack.Pop()

        Catch ex As Exception
            NTFSFATReader.Constants.ShowException(ex)
        End Try
        Return hasFiles
    End Function

    ''' <summary>
    ''' Unlike PopulateDeletedData, each subdirectory's validity comes from IsValidDirectory and is
    ''' passed on to the listing. Every folder other than the current one is counted, whether or not
    ''' it is entered.
    ''' </summary>
    Public Sub PopulateFormattedScanTree(ByVal ParentNode As TreeNode, ByVal DirClusterNumber As UInteger, bln_valid_dir As Boolean, ByVal count As Integer, path As String)

        Try

            folder_stack.Push(DirClusterNumber)

            Dim Entries As ArrayList = filesFoldersGetter.GetFilesnFolders(DirClusterNumber, bln_valid_dir)

            If Entries.Count > 0 Then

                Dim EntriesCount As Integer = Entries.Count
                ' Progress here adds objFEM.ProcessedEntries after the listing, rather than the
                ' number of entries listed.
                Me.ProcessedEntries += fileSystem.objFEM.ProcessedEntries

                For i As Integer = 0 To EntriesCount - 1

                    Dim fileEntry As NTFSFATReader.FileSystem.FileEntry = CType(Entries.Item(i), NTFSFATReader.FileSystem.FileEntry)

                    fileEntry.Name = fileEntry.Name.Replace(ControlChars.Cr, " "c)

                    If fileEntry.Extension = "Folder" Then

                        Dim fileNode As New TreeNode(fileEntry.Name)

                        fileNode.Checked = ParentNode.Checked

                        Dim isValidDir As Boolean = fileSystem.IsValidDirectory(fileEntry)

                        fileNode.Name = fileEntry.Name

                        If fileEntry.FileId <> DirClusterNumber Then

                            If Not folder_stack.Contains(fileEntry.FileId) Then

                                PopulateFormattedScanTree(fileNode, fileEntry.FileId, isValidDir, count, path & "\" & fileNode.Name)

                            End If

                            UndeletedFoldersCount = UndeletedFoldersCount + 1

                        End If

                    ElseIf fileEntry.Deleted Then

                        If Not ProcessFiles(fileEntry, path) Then
                            Return
                        End If
                        UndeletedFilesCount = UndeletedFilesCount + 1
                        UndeletedFilesSize += CLng(fileEntry.Length)

                    End If

                Next

            End If

            folder_stack.Pop()

        Catch ex As Exception
            NTFSFATReader.Constants.ShowException(ex)
        End Try

    End Sub

    Private Sub PopulateFilesFolders()

        Dim fileEntry As NTFSFATReader.FileSystem.FileEntry = Nothing

        If blnPopulateForRoot = False Then

            fileEntry = fileSystem.GetFileAttributes(RootNode)

        End If

        Dim count As Integer = 0

        If blnPopulateForRoot = True Then

            If fileSystem.FileSystemScanAlgo = NTFSFATReader.FileSystem.ScanTypes.DeletedFiles_RegularScanForCorruptedFileSystem OrElse _
            fileSystem.FileSystemScanAlgo = NTFSFATReader.FileSystem.ScanTypes.DeletedFilesThread Then

                PopulateDeletedData(RootNode, fileSystem.RootEntry, fileEntry, False, count, RootNode.Name)


            Else

                PopulateFormattedScanTree(RootNode, fileSystem.RootEntry, True, count, RootNode.Name)


            End If

        End If

        ' The totals are copied back to the file system only for the corrupted-file-system scan
        ' type.
        If fileSystem.FileSystemScanAlgo = NTFSFATReader.FileSystem.ScanTypes.DeletedFiles_RegularScanForCorruptedFileSystem Then


            fileSystem.FilesCountIdentified = UndeletedFilesCount

            fileSystem.FoldersCountIdentified = UndeletedFoldersCount

            fileSystem.DataSizeIdentified = UndeletedFilesSize

        End If

        ' The timer is stopped and disposed only for a detailed scan.
        If fileSystem.IsDetailedScan() Then tmr.Stop() : tmr.Dispose()
    End Sub

    Private Sub BegginFilesFolders()
        tmr.Start()
        PopulateFilesFolders()
    End Sub

    Private Sub timer_Tick(sender As Object, e As EventArgs)

        ' For example, 250 of 1000 entries gives 25. With TotalEntriesCount at zero, the quotient
        ' is not finite and CInt cannot convert it.
        progress = CInt((CSng(ProcessedEntries) / CSng(TotalEntriesCount)) * 100)

    End Sub

End Class
End Namespace
