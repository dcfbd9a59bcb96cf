' Walks a file system's directories from the root and collects deleted files of non-zero length
' into files, counting files, folders and bytes along the way. The constructor runs the walk
' synchronously, so New returns only after the scan has finished. The scan type chooses between
' PopulateDeletedData and PopulateFormattedScanTree. Both list directories through
' FilesFoldersGetter, and both push the directory onto id_stack on entry and pop it on exit so
' they never re-enter a directory already on the current path. A WinForms timer turns the
' processed count into the public progress percentage.
Imports NTFSFATReader.FileSystem

Namespace FileUndelete
Public Class FilesPopulator
    Dim parent_node As TreeNode
    Dim bln_root As Boolean
    Dim objDM As FilesFoldersGetter
    Dim browser As frmMain
    ''' <summary>
    ''' Deleted entries with non-zero length, each with its directory path set.
    ''' </summary>
    Public files As ArrayList
    Dim id_stack As Stack 'This stack variable is used to check whether a directory is already populated in path
    Dim obj_fs As NTFSFATReader.FileSystem
    Dim total_fs_entries As Integer
    Dim total_fs_entries_processed As Integer
    Dim tmr_progress As Windows.Forms.Timer
    ''' <summary>
    ''' Percentage of entries processed, refreshed on each timer tick.
    ''' </summary>
    Public progress As Integer

    Dim file_count As Integer
    Dim folder_count As Integer
    Dim data_size As Long

    Public Sub New(ByVal fs As NTFSFATReader.FileSystem, ByVal pnode As TreeNode, ByVal root As Boolean, obj_browser As frmMain)
        obj_fs = fs
        parent_node = pnode
        bln_root = root
        browser = obj_browser
        objDM = New FilesFoldersGetter(fs)
        total_fs_entries = obj_fs.GetMaxEntriesCount
        tmr_progress = New Windows.Forms.Timer
        AddHandler tmr_progress.Tick, AddressOf tmr_progress_Tick
        ' Progress is recomputed every 2 seconds while the timer runs.
        tmr_progress.Interval = 2000

        files = New ArrayList
        id_stack = New Stack

        StartPopulatTreeThread()
    End Sub

    ''' <summary>
    ''' Zero-length entries get their path but are not stored, yet still return True, so the caller
    ''' still counts them. Once file_count exceeds DirEntries.Count this returns False. Because
    ''' file_count never falls, every later call fails too.
    ''' </summary>
    Private Function AddEntry(ByVal entry As FileEntry, ByVal path As String) As Boolean
        entry.path = path
        If entry.Length > 0 Then
            If file_count > obj_fs.DirEntries.Count Then
                Return False
            End If
            files.Add(entry)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True when this directory holds anything deleted, and in that case marks
    ''' ParentDirectoryEntry deleted, so deletion propagates up the recursion. Example: one deleted
    ''' 4096-byte file is added to files and raises file_count by 1, data_size by 4096 and
    ''' folder_count by 1, and the call returns True.
    ''' </summary>
    Public Function PopulateDeletedData(ByVal ParentNode As TreeNode, ByVal DirClusterNumber As UInteger, ByRef ParentDirectoryEntry As FileEntry, ByVal blnDeleted As Boolean, ByVal count As Integer, ByVal path As String) As Boolean
        Dim bln_return As Boolean = False

        Try
            id_stack.Push(DirClusterNumber)

            Dim aryProjFiles As ArrayList
            aryProjFiles = objDM.GetFilesnFolders(DirClusterNumber, True)
            If aryProjFiles.Count > 0 Then
                Dim ary_count As Integer = aryProjFiles.Count
                total_fs_entries_processed += ary_count
                For i As Integer = 0 To ary_count - 1
                    Dim objFileEntry As FileEntry
                    objFileEntry = CType(aryProjFiles(i), FileEntry)

                    objFileEntry.Name = objFileEntry.Name.Replace(Convert.ToChar(13), Convert.ToChar(32))
                    Dim chldNode_File As New TreeNode(objFileEntry.Name)
                    chldNode_File.Checked = ParentNode.Checked

                    ' Everything inside a deleted directory is treated as deleted.
                    If blnDeleted Then
                        objFileEntry.Deleted = True
                    End If

                    If objFileEntry.Extension = "Folder" Then
                        chldNode_File.Name = objFileEntry.Name
                        ' Skips self-references and directories already on the current path, which
                        ' would otherwise recurse without end.
                        If objFileEntry.FileId <> DirClusterNumber AndAlso Not id_stack.Contains(objFileEntry.FileId) Then
                            bln_return = PopulateDeletedData(chldNode_File, objFileEntry.FileId, objFileEntry, objFileEntry.Deleted, count, path + "\" + chldNode_File.Name)
                        End If
                    Else
                        If objFileEntry.Deleted Then
                            If AddEntry(objFileEntry, path) = False Then
                                Return False
                            End If

                            file_count += 1
                            data_size += CLng(objFileEntry.Length)
                        End If
                    End If

                    ' bln_return is not reset for each entry, so once any earlier entry has set
                    ' it, every later folder here passes the middle test. folder_count rises for
                    ' every matching entry, files included.
                    If objFileEntry.Deleted OrElse (bln_return And objFileEntry.Extension = "Folder") OrElse blnDeleted Then
                        folder_count += 1
                        bln_return = True
                        ParentDirectoryEntry.Deleted = True
                    End If
                Next
            End If
            id_stack.Pop()
        Catch ex As Exception
            NTFSFATReader.Constants.ShowException(ex)
        End Try

        Return bln_return
    End Function

    ''' <summary>
    ''' The same walk without deletion propagation or a result. Each subdirectory's validity flag
    ''' comes from IsValidDirectory, and progress adds the manager's ProcessedEntries rather than
    ''' the size of the list.
    ''' </summary>
    Sub PopulateFormattedScanTree(ByVal ParentNode As TreeNode, ByVal DirClusterNumber As UInteger, ByVal bln_valid_dir As Boolean, ByVal count As Integer, path As String)
        Try
            id_stack.Push(DirClusterNumber)

            Dim aryProjFiles As ArrayList
            aryProjFiles = objDM.GetFilesnFolders(DirClusterNumber, bln_valid_dir)
            If aryProjFiles.Count > 0 Then
                Dim ary_count As Integer = aryProjFiles.Count
                total_fs_entries_processed += obj_fs.objFEM.ProcessedEntries
                For i As Integer = 0 To ary_count - 1
                    Dim objFileEntry As FileEntry
                    objFileEntry = CType(aryProjFiles(i), FileEntry)

                    objFileEntry.Name = objFileEntry.Name.Replace(Convert.ToChar(13), Convert.ToChar(32))

                    If objFileEntry.Extension = "Folder" Then
                        Dim chldNode_File As New TreeNode(objFileEntry.Name)
                        chldNode_File.Checked = ParentNode.Checked
                        Dim isValidDir = obj_fs.IsValidDirectory(objFileEntry)

                        chldNode_File.Name = objFileEntry.Name

                        If objFileEntry.FileId <> DirClusterNumber Then
                            If Not id_stack.Contains(objFileEntry.FileId) Then
                                PopulateFormattedScanTree(chldNode_File, objFileEntry.FileId, isValidDir, count, path + "\" + chldNode_File.Name)
                            End If
                            ' Counted even when the folder is on id_stack and is not descended
                            ' into.
                            folder_count += 1
                        End If
                    Else
                        If objFileEntry.Deleted Then
                            If AddEntry(objFileEntry, path) = False Then
                                ' Leaves only this directory, and the caller carries on with its
                                ' own entries.
                                Return
                            End If
                            file_count += 1
                            data_size += CLng(objFileEntry.Length)
                        End If
                    End If

                Next
            End If
            id_stack.Pop()
        Catch ex As Exception
            NTFSFATReader.Constants.ShowException(ex)
        End Try
    End Sub

    Private Sub PopulateTree()
        Dim pentry As New FileEntry
        ' For a non-root node only the attribute lookup runs, because the walks below happen only
        ' for the root.
        If Not bln_root Then
            pentry = obj_fs.GetFileAttributes(parent_node)
        End If
        Dim count As Integer = 0
        If bln_root Then
            ' Full and deleted-only scans use the deletion walk. Any other scan type uses the
            ' formatted walk, with the root treated as a valid directory. Paths start from the
            ' node's Name.
            If obj_fs.FileSystemScanAlgo = ScanTypes.FullDriveScan OrElse obj_fs.FileSystemScanAlgo = ScanTypes.DeletedEntriesScanOnly Then
                PopulateDeletedData(parent_node, obj_fs.RootEntry, pentry, False, count, parent_node.Name)
            Else
                PopulateFormattedScanTree(parent_node, obj_fs.RootEntry, True, count, parent_node.Name)
            End If
        End If
        ' Counters are copied to the file system only for a full drive scan.
        If obj_fs.FileSystemScanAlgo = ScanTypes.FullDriveScan Then
            obj_fs.FilesCountIdentified = file_count
            obj_fs.FoldersCountIdentified = folder_count
            obj_fs.DataSizeIdentified = data_size
        End If

        ' The timer is stopped and disposed only for a detailed scan; otherwise it keeps ticking.
        If obj_fs.IsDetailedScan Then
            tmr_progress.Stop()
            tmr_progress.Dispose()
        End If
    End Sub

    Private Sub StartPopulatTreeThread()
        tmr_progress.Start()
        PopulateTree()
    End Sub

    Private Sub tmr_progress_Tick(sender As Object, e As EventArgs)
        ' Example: 250 of 1000 entries gives 250/1000*100 = 25, computed in floating point and
        ' then rounded by CInt.
        progress = CInt(CSng(total_fs_entries_processed) / total_fs_entries * 100)
    End Sub
End Class
End Namespace
