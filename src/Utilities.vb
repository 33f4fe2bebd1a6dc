Option Explicit On 

Imports System.Text
Imports System.Windows.Forms
Imports Ionic.Zip
' -----------------------------------------------------------------------------------------------------
' utility functions that perform file functions 
'
' collection of general functions that can be used for files stored on the user's computer
'
Module Utilities
    Public Delegate Function CheckSaveFileName(ByVal sFile As String) As String

    Friend Const CONFIRM_MSG_DURATION As Integer = 2000

    '' SOME USEFUL CONSTANTS...

    ' eg. Available heading values of 0 to TWO_PI (0 degree to 359.xx degree)
    Friend Const TWO_PI As Double = Math.PI * 2.0

    ' eg. Difference between one degree and radians ...
    Friend Const DEG2RAD = Math.PI / 180
    Friend Const RAD2DEG = 1 / DEG2RAD

    ' eg. Difference between one foot and meter ...
    Friend Const FT2M = 0.304801
    Friend Const M2FT = 3.28083 'inverse of FT2M
    Friend Const NM2FT = 6076.10333
    Friend Const NM2M = 1852.00188
    Friend Const FT2NM = 0.00016457916294191792
    Friend Const M2NM = 0.0005399562553359827

    ''' <summary>
    ''' One degree of arc is DEG2RAD × RAD2M, about 111,120 m, which is 60 × NM2M. This is why
    ''' NM2LAT is 1/60.
    ''' </summary>
    Friend Const RAD2M = 6366713.482457637 'USA 
    Friend Const RAD2FT = RAD2M * M2FT

    Friend Const FT2RAD As Double = 1 / RAD2FT
    Friend Const M2RAD As Double = 1 / RAD2M
    ''' <summary>
    ''' M2DEG is about 9.0e-6 degrees of arc per meter.
    ''' </summary>
    Friend Const M2DEG = RAD2DEG / RAD2M
    Friend Const NM2LAT = 1 / 60

    ''' <summary>
    ''' Use the standard open file dialog to find a file to open.
    ''' </summary>
    ''' <param name="sInitialDirectory">Starting point for the search.</param>
    ''' <param name="bUpdate">When True, update the search starting point to the location of the selected file.</param>
    ''' <param name="sTemplate">Possible file name to be offered to initialize the search</param>
    ''' <param name="sType">When non blank, restricts the selection to files of this type (without dot).</param>
    ''' <returns>The name (including path) of the selected file (or blank if not found).</returns>
    ''' <remarks>On return, the path of the initial directory is updated to the path of the selected file.</remarks>
    Friend Function GetFileToOpen(ByRef sInitialDirectory As String, ByVal bUpdate As Boolean, ByVal sTemplate As String, ByVal sType As String, ByRef sTitle As String) As String
        Dim fd As New OpenFileDialog

        fd.InitialDirectory = sInitialDirectory
        If sTitle <> "" Then fd.Title = sTitle     ' when blank, let the Windows dialog provide the default

        If fd.ShowDialog = DialogResult.OK Then
            GetFileToOpen = fd.FileName
            ' sInitialDirectory is ByRef and only follows the chosen file when bUpdate is True.
            If bUpdate Then ParseFilePath(GetFileToOpen, sInitialDirectory, Nothing, Nothing)
        Else
            GetFileToOpen = ""
        End If
        fd.Dispose()
    End Function

    ''' <summary>
    ''' Use the standard save file dialog to find a file to write new information to.
    ''' </summary>
    ''' <param name="sInitialFile">Initial guess for a file name.</param>
    ''' <returns>The selected file name (with path, or blank if the operation was canceled).</returns>
    Friend Function GetFileForSave(ByRef sInitialDirectory As String, ByVal bUpdate As Boolean, ByVal sInitialFile As String, ByVal sTemplate As String, ByRef sType As String, ByVal bOverwrite As Boolean, ByRef callForCheck As CheckSaveFileName, ByRef sTitle As String) As String
        Dim fd As New SaveFileDialog

        fd.InitialDirectory = sInitialDirectory
        fd.OverwritePrompt = bOverwrite
        ' RestoreDirectory keeps the dialog from changing the process current directory.
        fd.RestoreDirectory = True
        If sTitle <> "" Then fd.Title = sTitle     ' when blank, let the Windows dialog provide the default
        If sInitialFile <> "" Then
            fd.FileName = sInitialFile
        Else
            ' Without an initial file name, the template followed by "_" is offered.
            fd.FileName = sTemplate + "_"
        End If
        GetFileForSave = ""
        If fd.ShowDialog = DialogResult.OK Then GetFileForSave = fd.FileName
        fd.Dispose()
    End Function

    ''' <summary>
    ''' Browse for folder.
    ''' </summary>
    ''' <param name="sInitialDirectory">Starting point for the search.</param>
    ''' <returns>The name (including path) of the selected folder (or blank if not found).</returns>
    Friend Function BrowseFolders(ByRef sInitialDirectory As String, ByRef sDescription As String) As String
        Dim fd As New FolderBrowserDialog

        BrowseFolders = ""
        If sDescription <> "" Then fd.Description = sDescription    ' when blank, let the Windows dialog provide the default
        fd.SelectedPath = sInitialDirectory
        If fd.ShowDialog = DialogResult.OK Then BrowseFolders = fd.SelectedPath

        fd.Dispose()
    End Function

    ''' <summary>
    ''' Separates path/filename.ext into its components.
    ''' </summary>
    ''' <param name="sPath">Complete path.</param>
    ''' <param name="sDirectory">Returns the director name.</param>
    ''' <param name="sFileName">Returns the filename without the extension.</param>
    ''' <param name="sFileType">Returns the extension (without the leading dot).</param>
    Friend Sub ParseFilePath(ByRef sPath As String, ByRef sDirectory As String, ByRef sFileName As String, ByRef sFileType As String)
        Dim index, stringStart As Integer
        Dim fn As String

        ' The split point is the last backslash (or slash, as Mono gives paths), or, when there is
        ' none, the first colon.
        ' "C:\a\b.mdl" gives "C:\a", "b" and "mdl". "C:b.txt" gives "C:", "b" and "txt". The
        ' directory never carries a trailing backslash.
        index = sPath.LastIndexOfAny("\/".ToCharArray())
        If index < 0 Then index = sPath.IndexOf(":")
        ' Passing Nothing for any output argument skips it. Any other string, even a blank one,
        ' receives the result.
        If Not (sDirectory Is Nothing) Then
            If index >= 0 Then
                sDirectory = sPath.Substring(0, index)
            Else
                sDirectory = ""
            End If
        End If

        stringStart = index + 1
        fn = (sPath + " ").Substring(stringStart).Trim

        ' When the name has no dot, sFileType keeps whatever value it came in with, and the whole
        ' name goes to sFileName.
        If Not (sFileType Is Nothing) Then
            index = fn.LastIndexOf(".")
            If index >= 0 Then
                sFileType = (fn + " ").Substring(index + 1).Trim
                fn = fn.Substring(0, index)       ' Strip off file type, leaving the file name.
            End If
        End If
        If Not (sFileName Is Nothing) Then sFileName = fn

    End Sub


    Friend Function GetFolder(ByVal sPath As String) As String
        Dim index As Integer
        ' Same split rule as ParseFilePath. The result carries no trailing backslash.
        index = sPath.LastIndexOfAny("\/".ToCharArray())
        If index < 0 Then index = sPath.IndexOf(":")
        If index >= 0 Then
            Return sPath.Substring(0, index)
        Else
            Return ""
        End If

    End Function
    Friend Function GetLastPathElement(ByRef sPath As String) As String
        Dim index As Integer
        If Not (sPath Is Nothing) Then
            index = sPath.LastIndexOfAny("\/".ToCharArray())
            If index < 0 Then index = sPath.IndexOf(":")
            ' With no separator, index is -1 and the whole string is returned.
            GetLastPathElement = sPath.Substring(index + 1)
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Choose a file to open in particular location and optionaly update text box with selection (and optionally verify if the choice exists)
    ''' </summary>
    ''' <param name="tbPath">Optional reference to TextBox who's value will provide the initial file and whoose text value will be updated to the selected file. If NOTHING, then not changes are made to the TextBox.</param>
    ''' <param name="sInitialDir">Optional initial directory (when Nothing or blank, the IniitalDirectory is not set).</param>
    ''' <param name="sFilter">Optional requirement for selected file (for format see https://msdn.microsoft.com/en-us/library/microsoft.win32.openfiledialog.filter%28v=vs.100%29.aspx ).</param>
    ''' <param name="bCheckExists">When true, the selected file must exist.</param>
    ''' <param name="sTitle">Optional title for the file selection dialog (if blank, the default title is used).</param>
    ''' <returns></returns>
    Friend Function GetFileToOpen(ByRef tbPath As TextBox, ByRef sInitialDir As String, ByVal sFilter As String, ByVal bCheckExists As Boolean, ByRef sTitle As String) As String
        Dim fd As New OpenFileDialog

        fd.InitialDirectory = sInitialDir
        fd.Filter = sFilter
        fd.CheckFileExists = bCheckExists
        If sTitle <> "" Then fd.Title = sTitle

        If fd.ShowDialog = DialogResult.OK Then
            GetFileToOpen = fd.FileName
            If GetFileToOpen <> "" Then
                ' On OK, sInitialDir always moves to the folder of the chosen file.
                ParseFilePath(GetFileToOpen, sInitialDir, Nothing, Nothing)
                If Not (tbPath Is Nothing) Then tbPath.Text = GetFileToOpen
            Else
                GetFileToOpen = ""
            End If
        ElseIf Not (tbPath Is Nothing) Then
            ' On cancel, the text box keeps its text and that text is returned, so an earlier
            ' choice survives.
            GetFileToOpen = tbPath.Text
        Else
            GetFileToOpen = ""
        End If
        fd.Dispose()
    End Function

    ''' <summary>
    ''' Read a text file as a complete string (ASCII only) . Diolog error message when failed.
    ''' </summary>
    ''' <param name="sPath">Directory path and filename (and file type extension)</param>
    ''' <param name="sFile">Returns as string. Ignored on any error.</param>
    ''' <returns>True when successful.</returns>
    '''
    Friend Function ReadTextFile(ByVal sPath As String, ByRef sFile As String) As Boolean
        Dim sError As String

        If My.Computer.FileSystem.FileExists(sPath) Then
            Try
                ' ASCII decoding turns any byte above 127 into "?".
                sFile = My.Computer.FileSystem.ReadAllText(sPath, System.Text.Encoding.ASCII)
                Return True
            Catch ex As Exception
                sError = ex.Message
                MsgBox("Unable to read " + sPath + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Read a text file as an array of lines (ASCII only). Dialog error message when failed.
    ''' </summary>
    ''' <param name="sPath">Directory path and filename (and file type extension)</param>
    ''' <param name="sFile">Returns a non-empty array when successful (ignored on any error).</param>
    ''' <returns>True when successful.</returns>
    '''
    Friend Function ReadTextFile_Line(ByVal sPath As String, ByRef sFile() As String) As Boolean
        Dim sError As String

        If My.Computer.FileSystem.FileExists(sPath) Then
            Try
                ' The text is split only on CR+LF. A file with bare LF endings comes back as a
                ' single element, and a trailing CR+LF gives a final empty element.
                sFile = Split(My.Computer.FileSystem.ReadAllText(sPath, System.Text.Encoding.ASCII), vbCrLf)
                Return True
            Catch ex As Exception
                sError = ex.Message
                MsgBox("Unable to read " + sPath + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Read a text file as a list of lines (ASCII trimmed strings). Dialog error message when failed.
    ''' </summary>
    ''' <param name="sPath">Directory path and filename (and file type extension)</param>
    ''' <param name="listFile">Returns as List (Of String). Unchanged on any error.</param>
    ''' <returns>True when successful.</returns>
    Friend Function ReadTextFile_List(ByVal sPath As String, ByRef listFile As List(Of String)) As Boolean
        Dim reader As System.IO.StreamReader = Nothing
        Dim sError, sLine As String

        ReadTextFile_List = False
        ' A missing file returns False without any message.
        If My.Computer.FileSystem.FileExists(sPath) Then
            Try
                reader = My.Computer.FileSystem.OpenTextFileReader(sPath, System.Text.Encoding.ASCII)
                While Not reader.EndOfStream
                    sLine = reader.ReadLine
                    ' Lines are trimmed and appended to whatever listFile already holds. The list
                    ' is not cleared first.
                    listFile.Add(sLine.Trim)
                End While
                Return True
            Catch ex As Exception
                sError = ex.Message
                MsgBox("Unable to read " + sPath + vbCrLf + sError, MsgBoxStyle.Critical)
            Finally
                If Not (reader Is Nothing) Then
                    reader.Close()
                    reader.Dispose()
                End If
            End Try
        End If

    End Function


    ''' <summary>
    ''' Write a text file as a complete string (ASCII only) . Diolog error message when failed.
    ''' </summary>
    ''' <param name="sPath">Directory path and filename (and file type extension)</param>
    ''' <param name="sFile">The string to be written to the file.</param>
    ''' <param name="bAppend">When true, the data is added to the file. When false, any existing file is overwritten.</param>
    ''' <param name="bBackup">When true, a backup file is created first.</param>
    ''' <returns>True when successful.</returns>
    Friend Function WriteTextFile(ByVal sPath As String, ByRef sFile As String, ByRef bAppend As Boolean, ByRef bBackup As Boolean) As Boolean
        Dim sError As String

        ' The backup is made before writing. When the backup fails, nothing is written and False
        ' is returned.
        If (bBackup = False) OrElse (BackupFile(sPath) = True) Then
            Try
                My.Computer.FileSystem.WriteAllText(sPath, sFile, bAppend, System.Text.Encoding.ASCII)
                Return True
            Catch ex As Exception
                sError = ex.Message
                MsgBox("Unable to write " + sPath + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
            End Try
        End If
        Return False
    End Function


    ''' <summary>
    ''' Write a text file as an array of lines (ASCII only). Dialog error message when failed.
    ''' </summary>
    ''' <param name="sPath">Directory path and filename (and file type extension)</param>
    ''' <param name="listFile">List of strings to be written (one line of text per list element).</param>
    ''' <returns>True when successful.</returns>
    Friend Function WriteTextFile_List(ByVal sPath As String, ByRef listFile As List(Of String)) As Boolean
        Dim writer As System.IO.StreamWriter = Nothing
        Dim sError As String

        WriteTextFile_List = False
        ' The backup is always attempted here. BackupFile shows its own message when it fails, and
        ' this function then returns False.
        If BackupFile(sPath) Then
            Try
                writer = My.Computer.FileSystem.OpenTextFileWriter(sPath, False, System.Text.Encoding.ASCII)
                For Each sLine As String In listFile
                    ' WriteLine adds a line break after every element, including the last.
                    writer.WriteLine(sLine)
                Next
                Return True
            Catch ex As Exception
                sError = ex.Message
                MsgBox("Unable to write " + sPath + vbCrLf + sError, MsgBoxStyle.Critical)
            Finally
                If Not (writer Is Nothing) Then
                    writer.Close()
                    writer.Dispose()
                End If
            End Try
        End If
    End Function

    ''' <summary>
    ''' Read the data file at sPath into a byte array.
    ''' </summary>
    ''' <param name="sPath">Path to the file to be read.</param>
    ''' <param name="data">Byte array where data is read to.</param>
    ''' <param name="bMsg">Show error message if file can't be found</param>
    ''' <returns>File size in bytes (0 when the file could not be read or is too small).</returns>
    Friend Function GetMdlFile(ByVal sPath As String, ByRef data As Byte(), ByVal bMsg As Boolean) As Integer
        Dim fileInfo As System.IO.FileInfo
        Dim reader As System.IO.FileStream = Nothing
        Dim iBytesToRead As Integer
        Dim bFailed As Boolean
        Dim sError As String

        bFailed = True
        If FileExists(sPath, bMsg) Then
            Try
                fileInfo = New System.IO.FileInfo(sPath)
                reader = fileInfo.OpenRead
                iBytesToRead = CInt(reader.Length)
                ' Files of 12 bytes or fewer count as a failure, and 0 is returned.
                If iBytesToRead > 12 Then
                    ' data is only reallocated when it is too small. A larger buffer is reused as
                    ' it is, so bytes past the returned size keep their old contents. data must
                    ' already be an array, because UBound is taken on it.
                    If iBytesToRead > UBound(data) Then ReDim data(iBytesToRead - 1)
                    reader.Read(data, 0, iBytesToRead)
                    bFailed = False
                End If
            Catch ex As Exception
                sError = ex.Message
                MsgBox("Unable to access file." + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
            Finally
                If Not (reader Is Nothing) Then
                    reader.Close()
                    reader.Dispose()
                End If
            End Try
        End If
        If bFailed = True Then iBytesToRead = 0
        Return iBytesToRead
    End Function

    ''' <summary>
    ''' save binary file 
    ''' </summary>
    ''' <param name="sPath">Path to the file to be written.</param>
    ''' <param name="data">Byte array where data is written from.</param>
    ''' <param name="nFileSize">File size.</param>
    ''' <param name="bBackup">indicater whether to backup old file.</param>
    ''' <returns>either file is save or failed to save file due to error</returns>
    Friend Function SaveMdlFile(ByVal sPath As String, ByRef data As Byte(), ByRef nFileSize As Integer, ByRef bBackup As Boolean) As Boolean
        Dim fileInfo As System.IO.FileInfo
        Dim writer As System.IO.FileStream = Nothing
        Dim sFolder As String
        Dim bError As Boolean
        Dim sError As String

        bError = False
        If (Not (sPath = "")) And ((bBackup = False) OrElse BackupFile(sPath)) Then
            Try
                sFolder = GetFolder(sPath)
                ' Missing folders are created first, including any intermediate ones. Only the
                ' first nFileSize bytes of data are written.
                If My.Computer.FileSystem.DirectoryExists(sFolder) = False Then
                    My.Computer.FileSystem.CreateDirectory(sFolder)
                End If
                fileInfo = New System.IO.FileInfo(sPath)
                writer = fileInfo.Create
                writer.Write(data, 0, nFileSize)
            Catch ex As Exception
                sError = ex.Message
                MsgBox("Unable to write file """ + sPath + """." + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
                bError = True
            Finally
                If Not (writer Is Nothing) Then
                    writer.Close()
                    writer.Dispose()
                End If
            End Try
        Else
            bError = True
        End If

        Return (bError = False)
    End Function
    ''' <summary>
    ''' Read a portion of a data file in binary.
    ''' </summary>
    ''' <param name="sPath">Path to the file to be read (must exist).</param>
    ''' <param name="buffer">byte array where data is read to (buffer must be pre-allocated.</param>
    ''' <param name="nOffset">Start reading from this position.</param>
    ''' <param name="nBytesToRead">Number of bytes to read from nOffset.</param>
    ''' <returns>True when properly read.</returns>
    ''' <remarks></remarks>
    Friend Function ReadDataFile(ByVal sPath As String, ByVal buffer As Byte(), ByVal nOffset As Long, ByVal nBytesToRead As Integer) As Boolean
        Dim reader As System.IO.FileStream = Nothing
        Dim sError As String

        ReadDataFile = False
        If sPath <> "" Then
            Try
                If System.IO.File.Exists(sPath) Then
                    reader = System.IO.File.OpenRead(sPath)
                    If reader Is Nothing Then
                        Exit Try
                    Else
                        ' Offset 0 skips the seek. Success needs at least one byte read, not all
                        ' of nBytesToRead. buffer is ByVal, but its elements are still filled in,
                        ' and it must hold at least nBytesToRead bytes.
                        ReadDataFile = ((nOffset = 0) OrElse (reader.Seek(nOffset, System.IO.SeekOrigin.Begin) = nOffset)) AndAlso (reader.Read(buffer, 0, nBytesToRead) > 0)
                    End If
                Else
                    MsgBox("File """ + sPath + """ does not exist.", MsgBoxStyle.Critical)
                End If
            Catch ex As Exception
                sError = ex.Message
                MsgBox("Unable to read """ + sPath + """." + vbCrLf + sError, MsgBoxStyle.Critical)
            Finally
                If Not (reader Is Nothing) Then
                    reader.Close()
                    reader.Dispose()
                End If
            End Try
        End If
    End Function

    ''' <summary>
    ''' Write a portion of a data file in binary (file is created if it does not exist).
    ''' </summary>
    ''' <param name="sPath">Path to the file to be written.</param>
    ''' <param name="buffer">Byte array where data is to be written from.</param>
    ''' <param name="nOffset">Start writing data at this position.</param>
    ''' <param name="nBytesToWrite">Number of bytes to write from nOffset.</param>
    ''' <returns>True when properly written on file.</returns>
    ''' <remarks>Also triggers file backup to avoid lost of data.</remarks>
    Friend Function WriteDataFile(ByVal sPath As String, ByVal buffer As Byte(), ByVal nOffset As Long, ByVal nBytesToWrite As Integer) As Boolean
        Dim writer As System.IO.FileStream = Nothing
        Dim sError As String

        WriteDataFile = False
        If sPath <> "" Then
            If BackupFile(sPath) = True Then
                Try
                    ' The file is opened, or created when missing, and only the bytes written
                    ' change; the .bak copy made just before holds the previous data. Success
                    ' means the position moved past nOffset.
                    writer = System.IO.File.Open(sPath, System.IO.FileMode.OpenOrCreate)
                    If Not writer Is Nothing Then
                        If nOffset = 0 OrElse writer.Seek(nOffset, System.IO.SeekOrigin.Begin) = nOffset Then
                            writer.Write(buffer, 0, nBytesToWrite)
                            WriteDataFile = (writer.Position > nOffset)
                        End If
                    End If
                Catch ex As Exception
                    sError = ex.Message
                    MsgBox("Unable to write """ + sPath + """." + vbCrLf + sError, MsgBoxStyle.Critical)
                Finally
                    If Not (writer Is Nothing) Then
                        writer.Close()
                        writer.Dispose()
                    End If
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Create a backup copy of the file at sPath (if it already exists).
    ''' </summary>
    ''' <param name="sPath">Complete path to file to be backed up.</param>
    ''' <returns>True when file is backed-up (either a backup was made or the file does not exist).</returns>
    Friend Function BackupFile(ByRef sPath As String) As Boolean
        Dim sBackup, sError As String

        Try
            If My.Computer.FileSystem.FileExists(sPath) Then
                ' A single "<name>.bak" file is kept next to the original, for example
                ' "scene.mdl.bak", and each backup overwrites it. A missing source file counts as
                ' success.
                sBackup = sPath + ".bak"
                My.Computer.FileSystem.CopyFile(sPath, sBackup, True)
            End If
            BackupFile = True
        Catch ex As Exception
            sError = ex.Message
            MsgBox("Unable to write " + sPath + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
            BackupFile = False
        End Try
    End Function

    ''' <summary>
    ''' Delete the file from its path when it exists.
    ''' </summary>
    ''' <param name="sPath">Path to the file to be deleted.</param>
    ''' <returns>True when file is no longer in the folder.</returns>
    Friend Function DeleteFile(ByRef sPath As String) As Boolean
        Dim sError As String

        Try
            If My.Computer.FileSystem.FileExists(sPath) Then My.Computer.FileSystem.DeleteFile(sPath)
            Return True
        Catch ex As Exception
            sError = ex.Message
            MsgBox("Unable to delete """ + sPath + """." + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Delete all files from a given folder.
    ''' </summary>
    ''' <param name="sFolder">Path to folder where files are to be deleted.</param>
    ''' <param name="so">Optionally specifies if sub-folders are to be searched in addition to top-level folder.</param>
    ''' <returns>True if all files are deleted (even if no file is found)</returns>
    Friend Function DeleteFilesInFolder(ByVal sFolder As String, ByVal so As Microsoft.VisualBasic.FileIO.SearchOption) As Boolean
        Dim sError, sFile As String
        Try
            If My.Computer.FileSystem.DirectoryExists(sFolder) Then
                For Each sFile In (My.Computer.FileSystem.GetFiles(sFolder, so))
                    ' Files are deleted permanently, not sent to the Recycle Bin, and the system
                    ' may show its own error dialog. Sub-folders themselves are left in place. A
                    ' missing folder counts as success.
                    My.Computer.FileSystem.DeleteFile(sFile, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                Next
            End If
            Return True
        Catch ex As Exception
            sError = ex.Message
            MsgBox("Unable to delete files from folder """ + sFolder + """." + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copy a single file from source to destination.
    ''' </summary>
    ''' <param name="sFile_Source">Path to the file to be copied.</param>
    ''' <param name="sFile_Dest">Path to the destination file.</param>
    ''' <param name="bMsg">When True, show a MsgBox when file is not found (when False, no message indicating the file is not copied).</param>
    ''' <returns>0 when file not copied (Source file not found), 1 when copy successful, -1 when copy failed (File could be in use)</returns>
    Friend Function CopyFile(ByVal sFile_Source As String, ByVal sFile_Dest As String, ByVal bMsg As Boolean) As Integer
        Dim sError As String

        Try
            If My.Computer.FileSystem.FileExists(sFile_Source) Then
                ' Any existing destination file is overwritten.
                My.Computer.FileSystem.CopyFile(sFile_Source, sFile_Dest, True)
                Return 1
            ElseIf bMsg Then
                MsgBox("File """ + sFile_Source + """ not found.", MsgBoxStyle.Critical)
                Return 0
            End If
        Catch ex As Exception
            sError = ex.Message
            MsgBox("Unable to copy files """ + sFile_Source + """." + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
            Return -1
        End Try
        ' A missing source with bMsg False also ends up here and returns 0.
        Return 0
    End Function

    ''' <summary>
    ''' Copy a temperary folder of files to a fixed folder.
    ''' </summary>
    ''' <param name="sFolder_Source">Path to the temperary folder.</param>
    ''' <param name="sFolder_Dest">Path to the fixed folder.</param>
    ''' <param name="sWildcards">A wildcard pattern (asterisk or question marks) to choose the file names.</param>
    ''' <returns>True when the copy was succesful.</returns>
    Friend Function CopyFiles_Wildcard(ByRef sFolder_Source As String, ByVal sFolder_Dest As String, ByVal sWildcards As String) As Boolean
        Dim sError, sFile As String

        Try
            For Each sFile In My.Computer.FileSystem.GetFiles(sFolder_Source, FileIO.SearchOption.SearchTopLevelOnly, {sWildcards})
                ' The destination name is sFolder_Dest followed by what remains of the found path
                ' after the sFolder_Source text. Both folders must therefore be written alike.
                ' "C:\tmp" with "C:\tmp\a.bgl" gives "\a.bgl", which is appended to "D:\out". Only
                ' the top level is searched. The first failure stops the loop, and files already
                ' copied stay where they are.
                My.Computer.FileSystem.CopyFile(sFile, sFolder_Dest + sFile.Substring(sFolder_Source.Length), True)
            Next
            Return True
        Catch ex As Exception
            sError = ex.Message
            MsgBox("Unable to copy files." + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Copy a list of files into a specific folder.
    ''' </summary>
    '''<param name="listFiles">list of files to be copied.</param>
    ''' <param name="sFolder_Dest">Path to destination folder.</param>
    ''' <returns>The complete path to any file not copied from the listFiles list or blank if all files copied.</returns>
    Friend Function CopyFiles_List(ByRef listFiles As List(Of String), ByVal sFolder_Dest As String) As String
        Dim sPath As String
        Dim i As Integer

        CopyFiles_List = ""
        For i = 0 To listFiles.Count - 1
            sPath = listFiles(i)
            ' Each file keeps its name inside sFolder_Dest. A missing source counts as a failure.
            ' Copying continues after failures, and when several fail, the path returned is the
            ' last one in the list.
            If CopyFile(sPath, sFolder_Dest + "\" + GetLastPathElement(listFiles(i)), False) <= 0 Then CopyFiles_List = listFiles(i)
        Next
    End Function


    ''' <summary>
    ''' When folder does not exist, create it
    ''' </summary>
    ''' <param name="sFolder">Complete path name to the new folder</param>
    ''' <returns>True when successful</returns>
    Friend Function CreateFolder(ByRef sFolder As String) As Boolean
        Dim sError As String

        Try
            ' CreateDirectory also creates any missing parent folders.
            If Not My.Computer.FileSystem.DirectoryExists(sFolder) Then My.Computer.FileSystem.CreateDirectory(sFolder)
            Return (True)
        Catch ex As Exception
            sError = ex.Message
            MsgBox("Unable to create folder." + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Copy the source folder (and its contents) to the provided destination path.
    ''' </summary>
    ''' <param name="sFolder_Source">Path to the folder to be copied.</param>
    ''' <param name="sFolder_Dest">Path to the duplicated folder.</param>
    ''' <param name="bMsg">When True, show a MsgBox when folder is not found (when False, no message indicating the folder is not found).</param>
    ''' <returns>False when the copy fails or when the source folder is not found and bMsg is True; True otherwise.</returns>
    Friend Function CopyFolder(ByRef sFolder_Source As String, ByVal sFolder_Dest As String, ByVal bMsg As Boolean) As Boolean
        Dim sError As String

        Try
            If Not My.Computer.FileSystem.DirectoryExists(sFolder_Source) Then
                If bMsg Then
                    MsgBox("Folder """ + sFolder_Source + """ not found.", MsgBoxStyle.Critical)
                    Return False
                End If
            Else
                ' Overwrite is on, so the contents are merged into an existing destination folder.
                ' A missing source with bMsg False still returns True.
                My.Computer.FileSystem.CopyDirectory(sFolder_Source, sFolder_Dest, True)
            End If
            Return True
        Catch ex As Exception
            sError = ex.Message
            MsgBox("Unable to copy files """ + sFolder_Source + """." + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Display error message when a file is not found.
    ''' </summary>
    ''' <param name="sPath">The complete name of the file to be found.</param>
    ''' <param name="bMsg">When true, display a message box.</param>
    ''' <returns>True when the file exists at the indicated path.</returns>
    Friend Function FileExists(ByRef sPath As String, ByVal bMsg As Boolean) As Boolean
        Dim sError As String

        Try
            If Not My.Computer.FileSystem.FileExists(sPath) Then
                If bMsg Then MsgBox("Can't find file """ + sPath + """", MsgBoxStyle.Critical)
                Return False
            End If
            Return True
        Catch ex As Exception
            sError = ex.Message
            If bMsg Then MsgBox("Unable to access file." + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    Friend Function FolderExists(ByRef sFolder As String, ByVal bMsg As Boolean) As Boolean
        Dim sError As String

        Try
            If Not My.Computer.FileSystem.DirectoryExists(sFolder) Then
                If bMsg Then MsgBox("Can't find folder """ + sFolder + """", MsgBoxStyle.Critical)
                Return False
            End If
            Return True
        Catch ex As Exception
            sError = ex.Message
            If bMsg Then MsgBox("Unable to access folder." + vbCrLf + vbCrLf + sError, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For a give zip file, indicates True if it holds a valid zip file or False otherwise (with possible error message).
    ''' </summary>
    ''' <param name="sFile">Windows path to the file to be tested.</param>
    ''' <param name="bCheckContents">when True, check file contents.</param>
    ''' <param name="bMsg">When true, operator error massages are displayed in case of problems.</param>
    ''' <returns>True when the file exists and can be used.</returns>
    Friend Function IsZip(ByVal sFile As String, ByVal bCheckContents As Boolean, ByVal bMsg As Boolean) As Boolean
        Dim sError As String
        IsZip = False
        Try
            ' When bCheckContents is True, DotNetZip also tries to extract each entry, which takes
            ' longer on large archives.
            If ZipFile.IsZipFile(sFile, bCheckContents) Then
                Return True
            ElseIf bMsg Then
                MsgBox("The file """ + sFile + """ does not appear to be a valid .zip file")
            End If

        Catch ex As Exception
            sError = ex.Message
            If bMsg Then MsgBox("Unable to test file """ + sFile + """." + vbCrLf + vbCrLf + sError)

        End Try
    End Function

    '------------------------------------------------------------------------------
    ' Utility function: Parse variables stoed in a string (one per line)
    '------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves the Value of the first given variable entry in a list of "key = value" pairs.
    ''' </summary>
    ''' <param name="sField">Key (to left of "=" sign).</param>
    ''' <param name="listVar">List of key value pairs "key = value".</param>
    ''' <returns>Value in string format (without leading or trailing spaces or quotes). Blank string on input error or key not in the list</returns>
    Friend Function GetVarFromList(ByVal sField As String, ByRef listVar As List(Of String)) As String
        Dim i As Integer
        Dim sLine As String

        For i = 0 To listVar.Count - 1
            sLine = listVar(i)
            ' Matching ignores case. Whatever follows the key must start with "=" once spaces are
            ' trimmed, so the key "size" does not match "sizeX = 1". Only the first matching line
            ' counts.
            If sLine.StartsWith(sField, StringComparison.InvariantCultureIgnoreCase) AndAlso sLine.Substring(sField.Length).Trim().StartsWith("=") Then
                ' Only a quoted value is returned. An unquoted value gives a blank string.
                Return GetStringValue(sLine, True)
            End If
        Next

        Return ""
    End Function

    Friend Function GetStringValue(ByVal sLine As String, ByVal bQuoted As Boolean) As String
        '' THIS FUNCTION RETURNS VALUE FROM KEY-VALUE (I.E. var = value) LINE
        '' WHEN bQuoted, ONLY A QUOTED VALUE IS RETURNED (WITHOUT THE QUOTES)
        Dim i As Integer
        Dim j As Integer

        i = sLine.IndexOf("=")
        If i >= 0 Then
            sLine = sLine.Substring(i + 1).Trim()
            i = 0
            If bQuoted Then
                If sLine.StartsWith("""") Then
                    i = 1
                    ' For `name = "abc" rest`, i is 1 and j is 4, and the result is "abc". Without
                    ' a closing quote, j becomes 0 and the result is blank.
                    j = sLine.Substring(1).IndexOf("""") + 1
                End If
            Else
                j = sLine.Length
            End If
        End If

        ' A line without "=", or one where bQuoted is set and the value does not start with a
        ' quote, leaves j not above i and returns a blank string.
        If (i >= 0) And (j > i) Then
            Return sLine.Substring(i, j - i).Trim()
        Else
            Return ""
        End If

    End Function


    ''' <summary>
    ''' Convert a string containing a hexadecimal number to an integer (for empty strings, return 0, on error, return -1).
    ''' </summary>
    ''' <param name="sOffset">String containing the hex-value (not including "0x") for integer conversion.</param>
    ''' <returns>Integer value of sOffset as hex or -1 on error.</returns>
    Friend Function HexStrToInt(ByVal sOffset As String) As Integer
        Dim sError As String

        Try
            If sOffset = "" Then Return 0
            ' Parsing is 32-bit hex. Values from 80000000 up come back negative, and "FFFFFFFF"
            ' gives -1.
            Return Integer.Parse(sOffset, Globalization.NumberStyles.HexNumber)
        Catch ex As Exception
            sError = ex.Message
            MsgBox(sError, MsgBoxStyle.Critical)
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' Returns a byte array corresponding to the given CHARACTER STRING.
    ''' </summary>
    ''' <param name="sString">CHARACTER string as array of bytes.</param>
    ''' <returns>Equivalent byte array.</returns>
    Friend Function GetBytesFromString_ASCII(ByRef sString As String) As Byte()
        Dim encoder As New ASCIIEncoding()

        Return encoder.GetBytes(sString)
    End Function

    ''' <summary>
    ''' Returns a CHARACTER STRING corresponding to the given aByte BYTE array.
    ''' </summary>
    ''' <param name="aByte">Byte array.</param>
    ''' <returns>Equivalent string.</returns>
    ''' <remarks>iChr = start position, nChr = number of character.</remarks>
    Friend Function GetStringFromBytes(ByRef aByte As Byte(), ByVal iChr As Integer, ByVal nChr As Integer) As String
        Dim i As Integer
        Dim s As String = ""

        i = UBound(aByte)
        ' Reading stops at the first zero byte, at the end of the array, or after nChr characters.
        ' A negative nChr never reaches zero, so only the first two limits apply. Chr maps each
        ' byte one to one.
        While (iChr <= i) AndAlso (aByte(iChr) <> 0) And (nChr <> 0)
            s &= Chr(aByte(iChr))
            nChr -= 1
            iChr += 1
        End While
        Return s
    End Function

    ''' <summary>
    ''' Convert a series of bytes to a string of bytes in hexadecimal format.
    ''' </summary>
    ''' <param name="aByte">Byte buffer.</param>
    ''' <param name="iChr">Offset to first byte to be converted.</param>
    ''' <param name="nChr">Number of bytes to be converted.</param>
    ''' <param name="bUpper">When true, use uppercase A-F, otherwise lowercase a-f.</param>
    ''' <param name="bPairs">When true, separate each byte by a space and keep byte sequence order. When false, concatenate bytes with the leftmost byte going at the right of the string.</param>
    ''' <returns></returns>
    ''' <remarks>Foe example, bytes 1A, 2B, and 3C is converted to "1A 2B 3C" when bPairs is true, or "3C2B1A" when bPairs is false.</remarks>
    Friend Function GetHexStringFromBytes(ByRef aByte As Byte(), ByVal iChr As Integer, ByVal nChr As Integer, ByVal bUpper As Boolean, ByVal bPairs As Boolean) As String
        Dim i As Integer
        Dim s, sFormat As String

        s = ""
        i = UBound(aByte)
        If bUpper Then
            sFormat = "X2"
        Else
            sFormat = "x2"
        End If
        ' Conversion stops early at the end of the array without any error.
        While (iChr <= i) And (nChr > 0)
            If bPairs Then
                ' With bPairs set, every byte is followed by a space, including the last, giving
                ' "1A 2B 3C ".
                s &= aByte(iChr).ToString(sFormat) & " "
            Else
                s = aByte(iChr).ToString(sFormat) & s
            End If
            nChr -= 1
            iChr += 1
        End While
        Return s
    End Function

    ''' <summary>
    ''' Convert an array of floating point numbers to a string of floating point numbers.
    ''' </summary>
    '''<param name="aByte">Byte buffer.</param>
    ''' <param name="iStart">Offset to first byte to be converted (must be a multiple of 4).</param>
    ''' <param name="nSingles">Number of singles to be converted.</param>
    ''' <param name="sFormat">Numeric formating code.</param>
    ''' <param name="sSep">Separator string between values.</param>
    ''' <param name="bMinus">When True, position numbers with a leading space to allow a leading minus sign.</param>
    ''' <returns></returns>
    Friend Function GetSinglesFromBytes(ByRef aByte As Byte(), ByVal iStart As Integer, ByVal nSingles As Integer, ByVal sFormat As String, ByVal sSep As String, ByVal bMinus As Boolean) As String
        Dim sValue As String
        Dim nValue As Single
        Dim i As Integer
        Dim s As String = ""

        i = UBound(aByte)
        While (iStart <= i) And (nSingles > 0)
            ' Each value takes four bytes from iStart in machine byte order. BitConverter throws
            ' when fewer than four bytes remain.
            nValue = BitConverter.ToSingle(aByte, iStart)
            sValue = nValue.ToString(sFormat)
            If bMinus And (Not sValue.StartsWith("-")) Then sValue = " " & sValue
            ' The pad width is sFormat without its "#" characters. "0.000" pads to 5 and "##0.00"
            ' pads to 4, so columns line up.
            s &= sValue.PadLeft(sFormat.Replace("#", "").Length) & sSep
            nSingles -= 1
            iStart += 4
        End While

        ' The separator after the last value is removed.
        Return s.Substring(0, s.Length - sSep.Length)

    End Function

    ''' <summary>
    ''' CopyBytes copies nBytes from bSource to bDest, starting from iOffset_Source bytes (of bSource) to iOffset_Dest bytes (of bDest).
    ''' Because the size of the byte array can change as a result of this procedure, it needs to be passed by reference and change accordingly.
    ''' </summary>
    ''' <param name="bSource">Source byte array (can be of any length).</param>
    ''' <param name="bDest">Destination byte array (can be too small to contain cumulative number of bytes).</param>
    ''' <param name="iOffset_Source">Position in bSource array (see below).</param>
    ''' <param name="iOffset_Dest">Position in bDest array (see below).</param>
    ''' <param name="nBytes">Number of bytes to copy from bSource to bDest (at positions specified by iOffset_Source and iOffset_Dest respectively).</param>
    ''' <remarks> When nBytes is negative, copy the entire bSource array. When iOffset_Dest + nBytes exceeds the bDest length, then bDest is enlarged.
    ''' Depending on bSource value/length, may add additional 0 byte values to array to pad the resulting array.</remarks>
    Friend Sub CopyBytes(ByVal bSource() As Byte, ByRef bDest() As Byte, ByRef iOffset_Source As Integer, ByRef iOffset_Dest As Integer, ByVal nBytes As Integer)
        Dim nStart_Dest As Integer

        ' A negative nBytes means bSource.Length bytes counted from iOffset_Source. The part
        ' beyond the end of the source is zero filled.
        If nBytes < 0 Then nBytes = bSource.Length
        ' Growth is larger than the copy needs, so a run of appends to the same array reallocates
        ' less often. For example, UBound 99, iOffset_Dest 100 and nBytes 20 give a new UBound of
        ' 99 + 100 + 20 + 49 = 268. Preserve keeps the existing bytes.
        If UBound(bDest) < iOffset_Dest + nBytes - 1 Then ReDim Preserve bDest(UBound(bDest) + iOffset_Dest + nBytes + UBound(bDest) \ 2)

        nStart_Dest = iOffset_Dest
        ' Both offsets are ByRef, and the caller's variables move past the copy. iOffset_Source
        ' stops at the end of bSource when the request runs past it.
        For iOffset_Source = iOffset_Source To Math.Min((iOffset_Source + nBytes), bSource.Length) - 1
            bDest(iOffset_Dest) = bSource(iOffset_Source)
            iOffset_Dest += 1
        Next

        ' Zero fill when bSource runs out. With a 10-byte source, iOffset_Source 6 and nBytes 8,
        ' four bytes are copied and four zeros follow. After this loop, iOffset_Dest always sits
        ' exactly nBytes past where it started.
        For iOffset_Dest = iOffset_Dest To nStart_Dest + nBytes - 1
            bDest(iOffset_Dest) = 0
        Next
    End Sub

    ''' <summary>
    ''' Return nBytes bytes taken from bSource starting at iOffset (iOffset is advanced past the bytes read).
    ''' </summary>
    ''' <param name="bSource">Source byte array (can be of any length).</param>
    ''' <param name="iOffset">Position in bSource array.</param>
    ''' <param name="nBytes">Number of bytes to take from bSource (when negative, the length of bSource).</param>
    Friend Function GetBytes(ByVal bSource() As Byte, ByRef iOffset As Integer, ByVal nBytes As Integer) As Byte()
        Dim aResult() As Byte
        Dim i As Integer

        If nBytes < 0 Then nBytes = bSource.Length

        aResult = New Byte(0 To nBytes - 1) {}
        For i = 0 To Math.Min(nBytes, bSource.Length - iOffset) - 1
            aResult(i) = bSource(iOffset)
            iOffset += 1
        Next

        For i = i To nBytes - 1
            aResult(i) = 0
        Next
        Return aResult
    End Function

    ''' <summary>
    ''' Make a guid from the string input.
    ''' </summary>
    ''' <param name="sGuid">Guid string: either in standard Guid or FS9 simplified format (see below).</param>
    ''' <returns></returns>
    Friend Function MakeGuidFromString(ByVal sGuid As String) As Guid
        Try
            If sGuid = "" Then Return New Guid
            ' A string without any "-" is taken as the FS9 form and converted first. Any string
            ' that can't be parsed gives Guid.Empty, as does a blank one.
            If sGuid.IndexOf("-") < 0 Then
                sGuid = GuidFromFS9Format(sGuid)
                If sGuid = "" Then Return Guid.Empty
            End If
            Return New Guid(sGuid)
        Catch ex As Exception
            Return Guid.Empty
        End Try
    End Function

    ''' <summary>
    ''' Make a guid from the data from binary input.
    ''' </summary>
    ''' <param name="data">Input byte array.</param>
    ''' <param name="iOffset">Start of guid.</param>
    ''' <returns></returns>
    Friend Function MakeGuidFromBytes(ByVal data() As Byte, ByVal iOffset As Integer) As Guid
        Dim aByte() As Byte

        ReDim aByte(15)
        ' The 16-byte array already fits, so CopyBytes does not grow it. When data ends early, the
        ' missing bytes become zeros. iOffset is ByVal here, so the caller's offset is not
        ' advanced.
        CopyBytes(data, aByte, iOffset, 0, 16)
        Try
            Return New Guid(aByte)
        Catch ex As Exception
            Return Guid.Empty
        End Try
    End Function


    ''' <summary>
    ''' Convert a Guid string from standard Windows to FS9 format.
    ''' </summary>
    ''' <param name="sGuid">Standard Windows Guid string.</param>
    ''' <returns>Equivalent Guid in FS9 standard format or blank if the input was NOT in Windows standard Guid string format.</returns>
    ''' <remarks>Input patern: xxxxxxxx-yyyy-zzzz-wwww-uuuuuuuuuuuu, output:  xxxxxxxxyyyyzzzzwwwwuuuuuuuuuuuu</remarks>
    Friend Function GuidToFS9Format(ByVal sGuid As String) As String
        Dim i As Integer

        If sGuid.Length = 36 Then
            For i = sGuid.Length - 1 To 0 Step -1
                If sGuid(i) = "-" Then
                    If Not (((i = 8) Or (i = 13) Or (i = 18) Or (i = 23))) Then Return ""
                ElseIf "1234567890ABCDEFabcdef".IndexOf(sGuid(i)) < 0 Then
                    Return ""
                End If
            Next

            ' Example: "01234567-89ab-cdef-0123-456789abcdef" becomes
            ' "01234567cdef89ab67452301efcdab89". The second and third groups swap places, and the
            ' last eight bytes are reversed two hex digits at a time, in two halves of four: 01 23
            ' 45 67 becomes 67 45 23 01, and 89 ab cd ef becomes ef cd ab 89.
            Return (sGuid.Substring(0, 8) & sGuid.Substring(14, 4) & sGuid.Substring(9, 4) & sGuid.Substring(26, 2) & sGuid.Substring(24, 2) & sGuid.Substring(21, 2) & sGuid.Substring(19, 2) & sGuid.Substring(34, 2) & sGuid.Substring(32, 2) & sGuid.Substring(30, 2) & sGuid.Substring(28, 2))
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Convert a Guid string from FS9 to standard Windows format.
    ''' </summary>
    ''' <param name="sGuid">Standard FS9 Guid string.</param>
    ''' <returns>Equivalent Guid in Windows standard format or blank if the input was NOT in FS9 legacy Guid string format.</returns>
    ''' <remarks>Input pattern: xxxxxxxxyyyyzzzzwwwwuuuuuuuuuuuu, output:  xxxxxxxx-yyyy-zzzz-wwww-uuuuuuuuuuuu</remarks>
    Friend Function GuidFromFS9Format(ByVal sGuid As String) As String
        Dim i As Integer

        If sGuid.Length = 32 Then
            For i = 0 To sGuid.Length - 1
                If "1234567890ABCDEFabcdef".IndexOf(sGuid(i)) < 0 Then Return ""
            Next
            ' This is the exact inverse of GuidToFS9Format. "01234567cdef89ab67452301efcdab89"
            ' becomes "01234567-89ab-cdef-0123-456789abcdef", so a round trip gives back the same
            ' string. The case of the hex letters is kept as it was.
            Return sGuid.Substring(0, 8) + "-" + sGuid.Substring(12, 4) + "-" + sGuid.Substring(8, 4) + "-" + sGuid.Substring(22, 2) + sGuid.Substring(20, 2) + "-" + sGuid.Substring(18, 2) + sGuid.Substring(16, 2) + sGuid.Substring(30, 2) + sGuid.Substring(28, 2) + sGuid.Substring(26, 2) + sGuid.Substring(24, 2)
        Else
            Return ""
        End If
    End Function

    Friend Function GetRegItem(ByVal sKey As String, ByVal sItem As String, ByVal fStrip As Boolean) As String
        '' RETURNS PARAMETER FROM REGISTRY KEY, LOOKING IN LOCAL MACHINE, THEN CURRENT USER, THEN USERS
        '' WHEN NOT FOUND, THE Wow6432Node BRANCH IS TRIED
        Dim regLocalMachineKey As Microsoft.Win32.RegistryKey
        Dim regCurrentUserKey As Microsoft.Win32.RegistryKey
        Dim regDefaultUserKey As Microsoft.Win32.RegistryKey
        Dim sResult As String = Nothing
        Dim sWow64 As String = ""

        Try
            While sResult Is Nothing
                Dim regFullKey As String = "Software\" + sWow64 + "Microsoft\Microsoft Games\flight simulator\" + sKey

                regLocalMachineKey = My.Computer.Registry.LocalMachine.OpenSubKey(regFullKey)
                ' The hives are tried in a fixed order: local machine, then current user, then
                ' users. Only the first key that opens is read. A missing value there does not
                ' fall back to the next hive.
                If regLocalMachineKey Is Nothing Then
                    regCurrentUserKey = My.Computer.Registry.CurrentUser.OpenSubKey(regFullKey)
                    If regCurrentUserKey Is Nothing Then
                        regDefaultUserKey = My.Computer.Registry.Users.OpenSubKey(regFullKey)
                        If Not regDefaultUserKey Is Nothing Then
                            If Not sItem = "" Then
                                sResult = regDefaultUserKey.GetValue(sItem)
                                ' fStrip removes a single trailing backslash from a path value.
                                If Not (sResult Is Nothing) AndAlso fStrip AndAlso sResult.EndsWith("\") Then
                                    sResult = sResult.Substring(0, Len(sResult) - 1)
                                End If
                            Else
                                ' With a blank sItem, only the presence of the key is tested, and
                                ' "FOUND" is returned when it exists.
                                sResult = "FOUND"
                            End If
                            regDefaultUserKey.Close()
                        End If
                    Else
                        If Not sItem = "" Then
                            sResult = regCurrentUserKey.GetValue(sItem)
                            If Not (sResult Is Nothing) AndAlso fStrip AndAlso sResult.EndsWith("\") Then
                                sResult = sResult.Substring(0, Len(sResult) - 1)
                            End If
                        Else
                            sResult = "FOUND"
                        End If
                        regCurrentUserKey.Close()
                    End If
                Else
                    If Not sItem = "" Then
                        sResult = regLocalMachineKey.GetValue(sItem)
                        If Not (sResult Is Nothing) AndAlso fStrip AndAlso sResult.EndsWith("\") Then
                            sResult = sResult.Substring(0, Len(sResult) - 1)
                        End If
                    Else
                        sResult = "FOUND"
                    End If
                    regLocalMachineKey.Close()
                End If
                ' The loop runs at most twice. The second pass repeats the lookup under the
                ' Wow6432Node branch, and only when the first pass produced nothing.
                If (Not (sResult Is Nothing)) Or (sWow64 <> "") Then
                    Exit While
                Else
                    sWow64 = "Wow6432Node\"
                End If
            End While
            If (sResult Is Nothing) Then
                sResult = ""
            End If
            Return sResult.Trim
        Catch ex As Security.SecurityException
            MsgBox("You do not have sufficient privileges to run this installer.  Please log on as administrator.", MsgBoxStyle.Critical)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Common validation for numeric input value
    ''' </summary>
    ''' <param name="tb">text box containing numeric value</param>
    ''' <param name="bBlankOnZero">Set to true if the absence of value means Zero (blank otherwise)</param>
    ''' <param name="k">output converstion factor (use 1.0 if no unit output conversion)</param>
    ''' <param name="nField">Target variable</param>
    ''' <param name="sField">User alias for the variable entry (used for error message)</param>
    ''' <param name="nLT">Upper bound of the allowed range.</param>
    ''' <param name="bLTEqualOK">Set to true if Less than or Equal is an acceptable rannge</param>
    ''' <param name="nGT">Lower bound of the allowed range.</param>
    ''' <param name="bGTEqualOK">Set to true if Greater than or Equal is an acceptable rannge</param>
    ''' <param name="sField_LT">User alias for the variable entry as less than upper bound (used in error message) [optional]</param>
    ''' <param name="sField_GT">User alias for the variable entry as greater than lower bound (used in error message) [optional]</param>
    ''' <returns>True when the text box's form holds the focus and the input value is out of range.</returns>
    ''' <remarks>Note when tb.Text is empty and bBlankOnZero is True, use 0 instead.</remarks>
    ''' <param name="sFormat">Output format.</param>
    ''' <param name="bZeroOK">Set to true if Equal Zero is an acceptible value.</param>
    Friend Function ValidateNumericInput(ByVal tb As TextBox, ByVal bBlankOnZero As Boolean, ByVal k As Double, ByRef nField As Double, ByVal sField As String, ByVal nLT As Double, ByVal nGT As Double, ByVal bLTEqualOK As Boolean, ByVal bGTEqualOK As Boolean, ByVal bZeroOK As Boolean, ByVal sField_LT As String, ByVal sField_GT As String, ByVal sFormat As String) As Boolean
        Dim sMsg As String = ""
        Dim bTxtBx As Boolean
        Dim nValue As Double

        ' Validation only runs while the form holding tb has the focus. If focus has left that
        ' form, nothing is checked, nField is untouched and False is returned.
        bTxtBx = tb.TopLevelControl.ContainsFocus
        If bTxtBx Then
            If (IsNumeric(tb.Text)) Or ((tb.Text = "") And bBlankOnZero) Then
                ' k converts the typed units into the stored units. Bounds nLT and nGT are
                ' compared in stored units. Val reads only a period as the decimal separator and
                ' stops at the first character it can't use, so "1,5" gives 1.
                nValue = Val(tb.Text) * k
                If bBlankOnZero And nValue = 0.0 Then tb.Text = ""
            Else
                ' Text that is not numeric is treated as 0 and is then range checked like any
                ' other value.
                nValue = 0.0
            End If
            ' When bZeroOK is True, a zero value skips both bound checks entirely.
            If (nValue <> 0.0) Or (bZeroOK = False) Then
                If nValue > nLT Or (nValue = nLT And bLTEqualOK = False) Then
                    If (sField_LT <> "") Or (nLT <> 0.0) Then
                        If bLTEqualOK = True Then sMsg = "equal to or " + sMsg
                        sMsg &= "less than "
                        ' The bound is divided by k so the message shows it in the units the user
                        ' typed. With k = FT2M and nLT = 300, a typed 1000 (304.8 stored) is
                        ' reported as "less than" about 984.25.
                        sMsg &= CStr(IIf(sField_LT <> "", sField_LT, nLT / k))
                    ElseIf nLT = 0.0 Then
                        If bLTEqualOK = True Then sMsg = "0 or " + sMsg
                        sMsg &= "a negative number"
                    End If
                ElseIf nValue < nGT Or (nValue = nGT And bGTEqualOK = False) Then
                    If (sField_GT <> "") Or (nGT <> 0.0) Then
                        If bGTEqualOK = True Then sMsg = "equal to or " + sMsg
                        sMsg &= "greater than "
                        sMsg &= CStr(IIf(sField_GT <> "", sField_GT, nGT / k))
                    ElseIf nGT = 0.0 Then
                        If bGTEqualOK = True Then sMsg = "0 or " + sMsg
                        sMsg &= "a positive number"
                    End If
                End If
            End If
            If sMsg = "" Then
                nField = nValue
                ' The text is rewritten in the typed units using sFormat. A blank box stays blank,
                ' including the zero case cleared just above.
                If tb.Text <> "" Then tb.Text = Format((nValue / k), sFormat)
            Else
                MsgBox(sField + " must be " + sMsg, MsgBoxStyle.Critical)
                tb.Focus()
            End If
        End If
        ' True only when a message was shown and the focus was put back on tb.
        Return (sMsg <> "") And bTxtBx
    End Function


    ''' <summary>
    ''' Show an error message when the latitude or longitude value syntax is invalid
    ''' </summary>
    ''' <param name="sInput">Text input.</param>
    ''' <param name="bPos">When true, a cardinal point letter (N, S, E or W) is also allowed as the first character.</param>
    ''' <returns>True when the input is empty or starts with a valid character. False otherwise.</returns>
    Friend Function IsValidPositionInput(ByVal sInput As String, ByVal bPos As Boolean) As Boolean
        ' Only the first character is checked. An empty string counts as valid.
        If sInput = "" OrElse ("+-0123456789".IndexOf(sInput(0)) >= 0 Or (bPos And "NSEW".IndexOf(UCase(sInput(0))) >= 0)) Then
            Return True
        Else
            MsgBox("Invalid input", MsgBoxStyle.Critical)
            Return False
        End If
    End Function

    ''' <summary>
    ''' When the string contains a comma, the comma becomes the decimal period and any period is removed.
    ''' </summary>
    '''<remarks>Used to allow decimal values to be entered on input.</remarks>
    Friend Sub PeriodAsDecimalSeparator(ByRef s As String)
        ' Once any comma is present, every period is treated as a thousands separator and removed.
        ' "1.234,5" becomes "1234.5", and "12,5" becomes "12.5". A string without a comma is left
        ' untouched.
        If s.IndexOf(",") >= 0 Then
            s = s.Replace(".", "")
            s = s.Replace(",", ".")
        End If
    End Sub

    ''' <summary>
    ''' Extract two paramters from a dual-valued ("key = par1, par2;") setting.
    ''' </summary>
    ''' <param name="sParameters">In the form "key = par1, par2;" (delimiter is comma, terminator is semicolon).</param>
    ''' <param name="sKey">Key.</param>
    ''' <param name="sParam1">Value of first parameter (or blank if key-value pair can't be found).</param>
    ''' <param name="sParam2">Value of second parameter (or blank if key-value pair can't be found).</param>
    ''' <returns>True when the key-values pair was found.</returns>
    Friend Function StringParameters_Dual(ByVal sParameters As String, ByVal sKey As String, ByRef sParam1 As String, ByRef sParam2 As String) As Boolean
        Dim i, j As Integer

        sParam1 = ""
        sParam2 = ""
        Do
            ' The key search ignores case and can match anywhere in the string. When the match is
            ' not followed by "=", the search resumes in the text after it.
            i = sParameters.IndexOf(sKey, StringComparison.InvariantCultureIgnoreCase)
            If i >= 0 Then
                sParameters = sParameters.Substring(i + sKey.Length).Trim()
                If sParameters.StartsWith("=") Then
                    i = sParameters.IndexOf(",")
                    j = sParameters.IndexOf(";")
                    ' The comma must come before the semicolon. "size = 10, 20;" gives "10" and
                    ' "20". Substring starts at 1 to skip the "=".
                    If (j > i) And (i >= 0) Then
                        sParam1 = sParameters.Substring(1, i - 1).Trim()
                        sParam2 = sParameters.Substring(i + 1, j - i - 1).Trim()
                        Exit Do
                    End If
                End If
            End If
        Loop While i >= 0
        Return (i >= 0)
    End Function

    ''' <summary>
    ''' Extract one paramter from a single-valued ("key = par1;") setting.
    ''' </summary>
    ''' <param name="sParameters">In the form "key = par1;" (terminator is semicolon).</param>
    ''' <param name="sKey">Key.</param>
    ''' <param name="sParam1">Value of the parameter (or blank if key-value pair can't be found).</param>
    ''' <returns>True when the key-values pair was found.</returns>
    Friend Function StringParameters_Single(ByVal sParameters As String, ByVal sKey As String, ByRef sParam1 As String) As Boolean
        Dim i As Integer

        sParam1 = ""
        Do
            i = sParameters.IndexOf(sKey, StringComparison.InvariantCultureIgnoreCase)
            If i >= 0 Then
                sParameters = sParameters.Substring(i + sKey.Length).Trim()
                If sParameters.StartsWith("=") Then
                    ' "key = abc;" gives "abc". A found "=" with no semicolon after it ends the
                    ' search and returns False.
                    i = sParameters.IndexOf(";")
                    If i >= 0 Then
                        sParam1 = sParameters.Substring(1, i - 1).Trim()
                        Exit Do
                    End If
                End If
            End If
        Loop While i >= 0
        Return (i >= 0)
    End Function

    Friend Sub MakeTimer(ByRef tmr As Timer, ByVal nInterval As Integer, p As EventHandler)
        ' An existing timer is stopped and disposed before the new one replaces it, so its handler
        ' stops firing.
        If Not (tmr Is Nothing) Then ClearTimer(tmr)

        tmr = New Timer
        ' The handler is attached before Start, so no tick can be missed. This is the Windows
        ' Forms timer, and its ticks run on the UI thread.
        AddHandler tmr.Tick, p
        tmr.Interval = nInterval
        tmr.Start()
    End Sub

    Friend Sub ClearTimer(ByRef tmr As Timer)
        If Not (tmr Is Nothing) Then
            tmr.Stop()
            tmr.Dispose()
            ' tmr is ByRef and is set to Nothing, so callers can test for a running timer.
            tmr = Nothing
        End If
    End Sub

    Friend Function GetListofSubFolders(sPath As String, ByRef frm As Form, ByRef listFolders As List(Of String)) As Integer
        Dim g As Graphics = Nothing
        Dim nStringWidth As Integer
        Dim nMax As Integer = -1

        listFolders.Clear()
        Try
            If FolderExists(sPath, False) Then
                g = frm.CreateGraphics
                For Each s As String In My.Computer.FileSystem.GetDirectories(sPath)
                    nStringWidth = g.MeasureString(GetLastPathElement(s), frm.Font).Width
                    If nStringWidth > nMax Then nMax = nStringWidth
                    ' Only the folder names are stored, not their full paths. The list is cleared
                    ' first, so earlier contents never survive.
                    listFolders.Add(GetLastPathElement(s))
                Next
                ' The result is the widest measured folder name plus 25. A folder with no
                ' sub-folders returns 24. A missing folder, or an error, returns -1.
                nMax += 25
            End If
            Return nMax
        Catch ex As Exception
            listFolders.Clear()
            MsgBox("Unable to access project folders" + vbCrLf + ex.Message, MsgBoxStyle.Critical)
            Return -1
        Finally
            If Not (g Is Nothing) Then
                g.Dispose()
            End If
        End Try

    End Function

    Public Class AsciiCompare : Implements IComparer(Of String)
        Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
            For i As Integer = 0 To x.Length - 1
                ' When y is a prefix of x, x sorts after it. Every other case is decided by an
                ' invariant-culture comparison of the whole strings that ignores case.
                If i = y.Length Then Return 1
                If x(i) <> y(i) Then Return String.Compare(x, y, StringComparison.InvariantCultureIgnoreCase)
            Next
            Return String.Compare(x, y, StringComparison.InvariantCultureIgnoreCase)
        End Function
    End Class

End Module
