Imports System.IO
Imports EldeLin.modOTError

Public Module modFileUtils

    Public Enum enuOverwriteMode
        enuDontOverwrite = 1
        enuAlwaysOverwrite = 2
        enuOverwriteWhenReadOnly = 3
        enuOverwriteIfOlder = 4
    End Enum

    Public Sub CopyDirectory(sSrc As String, bErrorIfSrcNotFound As Boolean, sDst As String, bErrorIfDstFound As Boolean, bRecursive As Boolean, nOverwriteMode As enuOverwriteMode)

        ' copies all files from the sSrc directory to the sDst directory,
        ' overwriting previously existing files according to nOverwriteMode.
        Dim sNativeStack As String = String.Empty

        Try

            CopyDirectory(sSrc, bErrorIfSrcNotFound, sDst, bErrorIfDstFound, bRecursive, nOverwriteMode, "")

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Sub

    Public Sub CopyDirectory(sSrc As String, bErrorIfSrcNotFound As Boolean, sDst As String, bErrorIfDstFound As Boolean, bRecursive As Boolean, nOverwriteMode As enuOverwriteMode, sExtension As String)

        ' copies all files ending with sExtension from the sSrc directory to the sDst directory,
        ' overwriting previously existing files according to nOverwriteMode.
        Dim sFile As String, sDstFile As String
        Dim sNativeStack As String = String.Empty

        Try

            ' first, check that the source dir exists
            If Directory.Exists(sSrc) = False Then
                If bErrorIfSrcNotFound = True Then
                    Throw New DirectoryNotFoundException("The directory " & sSrc & " does not exists")
                Else
                    Exit Sub
                End If
            End If

            ' check whether the destination already exists
            If bErrorIfDstFound = True Then
                If Directory.Exists(sDst) = True Then
                    Throw New ApplicationException("The directory " & sDst & " already exists")
                End If
            End If

            ' then check that the destination dir. has a trailing backslash.
            If sDst.Substring(sDst.Length - 1, 1) <> Path.DirectorySeparatorChar Then sDst = sDst + Path.DirectorySeparatorChar

            If Directory.Exists(sDst) = False Then
                Directory.CreateDirectory(sDst)
            End If

            ' copy all files from the source dir. to the destination one,
            ' including directories if bRecursive = true
            For Each sFile In Directory.GetFileSystemEntries(sSrc)
                If Directory.Exists(sFile) OrElse sFile.EndsWith(sExtension) Then
                    If Directory.Exists(sFile) = True Then
                        ' this is a directory
                        If bRecursive = True Then
                            CopyDirectory(sFile, bErrorIfSrcNotFound, sDst & Path.GetFileName(sFile), bErrorIfDstFound, bRecursive, nOverwriteMode, sExtension)
                        End If
                    Else
                        ' this is a file
                        sDstFile = sDst & Path.GetFileName(sFile)

                        ' now check the owerwrite settings
                        Select Case nOverwriteMode
                            Case enuOverwriteMode.enuAlwaysOverwrite
                                ' overwrites anyway
                                File.Copy(sFile, sDstFile, True)
                            Case enuOverwriteMode.enuOverwriteWhenReadOnly
                                ' make copy writable, somewhat dangerous... 
                                If File.Exists(sDstFile) Then
                                    If (File.GetAttributes(sDstFile) And FileAttributes.ReadOnly) Then
                                        File.SetAttributes(sDstFile, FileAttributes.Normal)
                                    End If
                                End If
                                File.Copy(sFile, sDstFile, True)
                            Case enuOverwriteMode.enuDontOverwrite
                                If File.Exists(sDstFile) = False Then
                                    ' copies only if the file doesn't already exist
                                    File.Copy(sFile, sDstFile, False)
                                End If
                            Case enuOverwriteMode.enuOverwriteIfOlder
                                ' only overwrite if source file is newer
                                If File.Exists(sDstFile) = False Then
                                    ' create it
                                    File.Copy(sFile, sDstFile, True)
                                Else
                                    If File.GetLastWriteTimeUtc(sDstFile) < File.GetLastWriteTimeUtc(sFile) Then
                                        File.Copy(sFile, sDstFile, True)
                                    End If
                                End If
                            Case Else
                                Throw New ArgumentOutOfRangeException("Overwrite mode not supported: " & nOverwriteMode)
                        End Select
                    End If
                End If
            Next sFile

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Sub

    Public Sub DeleteDirectory(sDirectory As String)

        ' permanently deletes the specified directory and its contents.
        ' The attributes of the files are reset to NORMAL so that
        ' there shouldn't be any error.
        Dim sFile As String, sSubDir As String
        Dim anFiles() As String, anSubDirs() As String
        Dim sNativeStack As String = String.Empty

        Try

            anFiles = Directory.GetFiles(sDirectory)
            anSubDirs = Directory.GetDirectories(sDirectory)
            For Each sFile In anFiles
                ' modify attributes
                File.SetAttributes(sFile, FileAttributes.Normal)
                ' delete this file
                File.Delete(sFile)
            Next
            For Each sSubDir In anSubDirs
                ' recursively delete subdirectories
                DeleteDirectory(sSubDir)
            Next

            ' delete this directory after emptying its contents
            Directory.Delete(sDirectory, False)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Sub

End Module
