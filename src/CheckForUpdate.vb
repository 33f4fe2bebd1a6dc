Imports System
Imports System.Net
Imports System.Net.Cache
Imports System.IO
Imports Ionic.Zip.ZipFile ' NuGet DotNetZip class library (Ionic.Zip.Reduced)

Public Class CheckForUpdate

    ''' <summary>
    ''' Allows two retries, so a download is tried at most three times: nReTrys runs 2, 1, 0, and
    ''' after the third failed attempt it reaches -1, which matches the MAX_RETRYS + 1 in the
    ''' failure message.
    ''' </summary>
    Private Const MAX_RETRYS As Int32 = 2

    ''' <summary>
    ''' Start assigns this field a fresh instance of this same form and shows it; Form_Closing
    ''' disposes it and sets it back to Nothing.
    ''' </summary>
    Private frmAutoUpdate As CheckForUpdate = Nothing
    Private sInstructions As String = "To install the update, unzip the archive (.zip) file into your Static Aircraft .mdl Maker folder.  "
    Private sProblem As String = "There was a problem running the Auto Update. Please try again later.  If the problem persists, " _
        & "please report it in the Static Aircraft .mdl Maker support forum." & vbCrLf & vbCrLf _
        & "Description of problem: "
    Private sCorrupt As String = "The update control file appears to be corrupt."

    ''' <summary>
    ''' Holds the control file split on "|": index 0 is the version, index 1 is the zip URL, and any
    ''' further fields are release text.
    ''' </summary>
    Private data() As String = {"", "", ""}
    Private sZipName As String
    Private sZipSave As String

    Private urlUpdate As Uri
    Private sRemotePath As String = "http://updates.example/SAMM"
    Private sURL As String

    Private sMsg_NoConnection As String = "Unable to establish a connection to the Static Aircraft .mdl Maker server."
    Private bNoConnect As Boolean = False
    Private nReTrys As Integer = -1

    ''' <summary>
    ''' These are Shared, so the confirm flag, the timer and the WebClient are common to every
    ''' instance of this form.
    ''' </summary>
    Private Shared bConfirmNoUpdate As Boolean = False
    Private Shared tmrUpdate As System.Windows.Forms.Timer = Nothing
    Private Shared wc As WebClient = Nothing

    ''' <summary>
    ''' When bConfirm is False, the "already up to date" message and the messages for some
    ''' connection errors are suppressed, so a background check stays quiet.
    ''' </summary>
    Friend Sub Start(ByVal bConfirm As Boolean)
        bConfirmNoUpdate = bConfirm
        ' Any form opened by an earlier call is closed first, so only one check runs at a time.
        If Not frmAutoUpdate Is Nothing Then frmAutoUpdate.Close()
        frmAutoUpdate = New CheckForUpdate
        frmAutoUpdate.Show()
    End Sub

    Private Sub CheckUpdates_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = APP_NAME
        ' Starts the check from a timer instead of inside Load, so the form can finish loading
        ' before any network work or message box starts.
        MakeTimer(tmrUpdate, 10, AddressOf GoCheck)
    End Sub

    Private Sub GoCheck(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The timer is cleared before the check begins, so GoCheck runs only once.
        ClearTimer(tmrUpdate)
        GetControlFile()
    End Sub

    Private Sub GetControlFile()
        Dim sRemoteFile As String
        Try
            bNoConnect = False
            ' Resets the retry budget for the zip download that may follow this control-file
            ' fetch.
            nReTrys = MAX_RETRYS
            wc = New WebClient
            ' NoCacheNoStore forces a fresh copy of the control file instead of a cached one that
            ' could hide a new release.
            wc.CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.NoCacheNoStore)
            sRemoteFile = "Update.dat"
            AddHandler wc.DownloadStringCompleted, AddressOf CheckUpdateControlFile
            ' The call returns at once, and the result arrives in CheckUpdateControlFile. The
            ' Catch below only sees exceptions raised while starting the request, because errors
            ' during the transfer arrive later in e.Error.
            wc.DownloadStringAsync(New System.Uri(sRemotePath & "/" & sRemoteFile))
        Catch ex As System.Net.WebException
            If ex.Status = WebExceptionStatus.ConnectFailure Then
                NoConnection(Nothing, Nothing)
                bNoConnect = True
            Else
                If bConfirmNoUpdate Then
                    MsgBox(sMsg_NoConnection & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
                    Me.Close()
                End If
            End If
        End Try
    End Sub

    Private Sub NoConnection(sender As System.Object, e As System.Net.DownloadStringCompletedEventArgs)
        ' If automatic checks are already turned off, a plain message is enough. Otherwise the
        ' user may answer Yes to set bNoUpdateOnStartup to True.
        If bNoUpdateOnStartup Then
            MsgBox(sMsg_NoConnection)
        Else
            If bNoConnect Then
                bNoUpdateOnStartup = (MsgBox("Your computer system does not currently have Internet access or otherwise is unable to access the Static Aircraft .mdl Maker server.  Do you wish automatic update checking to be turned off?  (It can be reinstated at any time by setting the ""No Automatic Updates"" item in the SAMM.ini file to ""False"".", vbYesNo) = MsgBoxResult.Yes)
            Else
                MsgBox(sMsg_NoConnection & vbCrLf & vbCrLf & e.Error.ToString & vbCrLf & vbCrLf & "  Please try again later.")
            End If
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles the control-file result. For example, "1.2|SAMM_12.zip|Bug fixes." parses 1.2 and
    ''' compares it with APP_THIS_VERSION. If 1.2 is newer, the relative name SAMM_12.zip becomes
    ''' sRemotePath &amp; "/SAMM_12.zip" and is saved under the startup folder.
    ''' </summary>
    Private Sub CheckUpdateControlFile(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs)
        Dim sMsg As String
        Dim sProblemInfo As String = ""
        Dim nCount As Int32
        Dim result As MsgBoxResult
        Dim vServer As Version = Nothing
        ClearTimer(tmrUpdate)
        ' The form is only a host for the message boxes, so it is minimized.
        Me.WindowState = FormWindowState.Minimized
        Try
            If (e.Cancelled = False) And (e.Error Is Nothing) Then
                data = Split(e.Result, "|")
                ' A file with fewer than two fields, or with a blank version or URL, is treated as
                ' corrupt.
                If (data.GetUpperBound(0) >= 1) AndAlso data(0).Trim <> "" AndAlso data(1).Trim <> "" Then
                    ' A version the user chose not to be reminded about is skipped. A version that
                    ' does not parse, or is not newer, falls through to the "most recent release"
                    ' branch.
                    If Not data(0).Equals(sLastChecked_Version) AndAlso Version.TryParse(data(0).Trim, vServer) AndAlso vServer > New Version(APP_THIS_VERSION) Then
                        ' Setting result to 0, which is not a MsgBoxResult, keeps the reminder
                        ' prompt below from appearing unless the user actually answered No.
                        result = 0
                        sURL = data(1).Trim
                        ' The check is case-sensitive, so any URL not ending in lowercase ".zip"
                        ' is reported as corrupt.
                        If sURL.EndsWith(".zip") Then
                            ' If the URL has no "/", LastIndexOf returns -1 and Substring(0) keeps
                            ' the whole string as the file name.
                            nCount = sURL.LastIndexOf("/")
                            sZipName = sURL.Substring(nCount + 1)
                            sZipSave = System.Windows.Forms.Application.StartupPath & "\" & sZipName
                            If Not (sURL.StartsWith("http://", System.StringComparison.OrdinalIgnoreCase) Or sURL.StartsWith("https://", System.StringComparison.OrdinalIgnoreCase)) Then
                                sURL = sRemotePath & "/" & sURL
                            End If
                            urlUpdate = New Uri(sURL)
                            Beep()
                            ' A zip already saved under that name is taken to be a download that
                            ' was never installed, so it is offered for installation instead of
                            ' being downloaded again.
                            If Not FileExists(sZipSave, False) Then
                                sMsg = "Static Aircraft .mdl Maker Version " & data(0) _
                                & " is available. "
                                ' The release text is joined with no separator, so any "|" inside
                                ' the description is dropped.
                                For nCount = 2 To data.GetUpperBound(0)
                                    sMsg &= data(nCount)
                                Next nCount
                                result = MsgBox(sMsg & vbCrLf & vbCrLf & "Do you wish to download it?", MsgBoxStyle.YesNo)
                                If result = MsgBoxResult.Yes Then
                                    MsgBox_NonModal("Downloading " & sZipName, 0, -1, False)
                                    ' Reuses the WebClient from the control-file download.
                                    ' DownloadComplete then takes over, including any retries.
                                    AddHandler wc.DownloadFileCompleted, AddressOf DownloadComplete
                                    wc.CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.NoCacheNoStore)
                                    wc.DownloadFileAsync(urlUpdate, sZipSave)
                                End If
                            Else
                                result = MsgBox("You have previously downloaded an updated version of Static Aircraft .mdl Maker, but have not yet installed it.  Would you like to install it now?", MsgBoxStyle.YesNo)
                                If result = MsgBoxResult.Yes Then
                                    MsgBox(sInstructions & "Static Aircraft .mdl Maker will now close.")
                                    End
                                End If
                            End If
                        Else
                            sProblemInfo = sCorrupt
                        End If
                        If (sProblemInfo = "") And (result = MsgBoxResult.No) Then
                            If MsgBox("Do you wish to be reminded in future?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                ' Stores the raw, untrimmed field, matching the untrimmed
                                ' comparison on the version check above.
                                sLastChecked_Version = data(0)
                            End If
                        End If
                    Else
                        If bConfirmNoUpdate Then
                            MsgBox("The most recent release of Static Aircraft .mdl Maker is installed")
                        End If
                    End If
                Else
                    sProblemInfo = sCorrupt
                End If
            ElseIf e.Error IsNot Nothing AndAlso bConfirmNoUpdate Then
                MsgBox(sMsg_NoConnection & vbCrLf & vbCrLf & e.Error.Message, MsgBoxStyle.Critical)
            End If
        Catch Excp As System.Net.WebException
            sProblemInfo = Excp.Message
        Finally
            ' Any problem text set above is shown, and the partial zip at sZipSave is deleted.
            If sProblemInfo <> "" Then
                MsgBox(sProblem & vbCrLf & vbCrLf & sProblemInfo, MsgBoxStyle.Critical)
                DeleteFile(sZipSave)
            End If
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Each non-cancelled completion uses up one retry. A network error or a file that IsZip
    ''' rejects both lead to deleting the file and trying again while nReTrys is still 0 or more.
    ''' Success or cancel sets nReTrys to -1, which stops the loop.
    ''' </summary>
    Private Sub DownloadComplete(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        CloseMsgBox()
        If e.Cancelled Then
            MsgBox("Download cancelled")
            nReTrys = -1
        Else
            nReTrys -= 1
            If Not e.Error Is Nothing Then
                MsgBox(sProblem & vbCrLf & vbCrLf & e.Error.ToString, MsgBoxStyle.Critical)
                DeleteFile(sZipSave)
            Else
                If Not IsZip(sZipSave, True, False) Then
                    ' The failure message appears only after the last allowed attempt. Earlier
                    ' failed attempts retry without telling the user.
                    If nReTrys < 0 Then
                        MsgBox("SAMM is having difficulty downloading the update.  " _
                            & "It has made " & (MAX_RETRYS + 1).ToString _
                            & " unsuccessful attempts.  Please try again later or download manually from """ _
                            & urlUpdate.ToString & """.")
                    End If
                    DeleteFile(sZipSave)
                Else
                    ' Setting -1 prevents another download attempt after a valid archive has
                    ' arrived.
                    nReTrys = -1
                    If MsgBox("The archive file """ & sZipName & """ has been placed in your Static Aircraft .mdl Maker folder.  " _
                              & sInstructions _
                              & "Do you wish to close Static Aircraft .mdl Maker and install the new version now?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        MsgBox(sInstructions & "Static Aircraft .mdl Maker will now close.")
                        End
                    End If
                End If
            End If
        End If
        ' Each retry disposes the old WebClient and builds a new one, so its completion handler
        ' and cache policy must be attached again.
        wc.Dispose()
        If nReTrys >= 0 Then
            wc = New WebClient
            AddHandler wc.DownloadFileCompleted, AddressOf DownloadComplete
            wc.CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.NoCacheNoStore)
            wc.DownloadFileAsync(urlUpdate, sZipSave)
        Else
            Me.Close()
        End If
    End Sub

    Private Sub Form_Closing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The WebClient is disposed only when this instance holds a form created by Start.
        If Not frmAutoUpdate Is Nothing Then
            If Not wc Is Nothing Then
                wc.Dispose()
            End If
            frmAutoUpdate.Dispose()
            frmAutoUpdate = Nothing
        End If
    End Sub

End Class
