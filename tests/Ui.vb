Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Make_Static_Model

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's forms on one UI thread, as the program does, and answers its message boxes
''' (each box's text goes into Messages and it is closed with Reply) and other dialogs (Handlers).
''' </summary>
Public Module Ui
    Public Messages As New List(Of String)
    Public Reply As DialogResult = DialogResult.OK
    ' What a user does in a dialog, by the dialog's form type name; each runs once.
    Public Handlers As New Dictionary(Of String, Action(Of Form))
    Private host As Form
    Private handlerFailure As Exception

    Public ReadOnly Property Main As SAMM
        Get
            Return Make_Static_Model.My.MyProject.Forms.SAMM
        End Get
    End Property

    Public Sub Run(ByVal action As Action)
        If host Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim thread As New Thread(Sub()
                                         host = New Form With {.ShowInTaskbar = False}
                                         Dim handle As IntPtr = host.Handle
                                         ready.Set()
                                         Application.Run()
                                     End Sub)
            thread.IsBackground = True
            thread.SetApartmentState(ApartmentState.STA)
            thread.Start()
            ready.WaitOne()
        End If
        Dim failure As Exception = Nothing
        host.Invoke(Sub()
                        Dim tmr As New System.Windows.Forms.Timer With {.Interval = 100}
                        AddHandler tmr.Tick, AddressOf Answer
                        tmr.Start()
                        handlerFailure = Nothing
                        Try
                            action()
                        Catch ex As Exception
                            failure = ex
                        Finally
                            tmr.Dispose()
                        End Try
                        If failure Is Nothing Then failure = handlerFailure
                    End Sub)
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Handlers.ContainsKey(frm.GetType().Name) And frm.Visible Then
                Dim handler As Action(Of Form) = Handlers(frm.GetType().Name)
                Handlers.Remove(frm.GetType().Name)
                ' Posted, so that this tick ends and the dialogs the handler opens are answered too. A
                ' failure in it closes the dialog and fails the test.
                frm.BeginInvoke(New Action(Sub()
                                               Try
                                                   handler(frm)
                                               Catch ex As Exception
                                                   handlerFailure = ex
                                                   frm.Close()
                                               End Try
                                           End Sub))
            ElseIf frm.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                frm.DialogResult = Reply
            End If
        Next
    End Sub

    ''' <summary>Raises a control's event as a user's action would.</summary>
    Public Sub Raise(ByVal ctl As Control, ByVal sEvent As String)
        GetType(Control).GetMethod("On" & sEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, New Object() {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ''' <summary>Lets the program's timers run for about nMs milliseconds.</summary>
    Public Sub Wait(ByVal nMs As Integer)
        For i As Integer = 1 To nMs \ 10
            Thread.Sleep(10)
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>Shows the main form on the sample aircraft folder and picks a title.</summary>
    Public Sub PickTitle(ByVal sFolder As String, ByVal nTitle As Integer)
        Main.Show()
        Main.tbACFolder.Text = sFolder
        Raise(Main.tbACFolder, "LostFocus")
        ' Focus leaving the folder box for real reads the folder again: let that happen first.
        Main.cbAircraft.Focus()
        Application.DoEvents()
        Main.cbAircraft.SelectedIndex = nTitle
        Application.DoEvents()
    End Sub

    Public Function SampleFolder(Optional ByVal bPoseSlots As Boolean = True, Optional ByVal bGearEngineDecal As Boolean = True) As String
        Dim sFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "samm-sample-" & Guid.NewGuid().ToString("N").Substring(0, 8), "Sample_Jet")
        SampleAircraft.WriteFolder(sFolder, bPoseSlots, bGearEngineDecal)
        Return sFolder
    End Function
End Module
