Imports System.Reflection
Imports System.Threading
Imports HarmonyLib

''' <summary>
''' Test helper shared by the VB test projects: runs a test on its own UI thread and answers every
''' modal dialog (message boxes, Frm_Register, the folder browser) as a user would, keeping what
''' each one said.
''' </summary>
Public Class Ui
    Implements IDisposable

    ''' <summary>Text (or form name) of each dialog that was answered, in order.</summary>
    Public ReadOnly Dialogs As New List(Of String)
    ''' <summary>The answer given to a message box.</summary>
    Public Answer As DialogResult = DialogResult.OK
    ''' <summary>The folder a folder browser dialog is given, as a user would choose it.</summary>
    Public FolderToChoose As String = ""
    ''' <summary>Each link (URL or mailto:) the code asked the desktop to open.</summary>
    Public Shared ReadOnly Opened As New List(Of String)
    Private WithEvents poTimer As New System.Windows.Forms.Timer With {.Interval = 100}

    ''' <summary>The library's registered state, which a test behind the licence check sets itself.</summary>
    Public Shared Property LibraryRegistered As Boolean
        Get
            Return CBool(InitState.GetValue(Nothing))
        End Get
        Set(value As Boolean)
            InitState.SetValue(Nothing, value)
        End Set
    End Property

    Private Shared ReadOnly Property InitState As FieldInfo
        Get
            Return GetType(DalroVel.GF).Assembly.GetType("DalroVel.Mod_Gen").GetField("pbInitState", BindingFlags.NonPublic Or BindingFlags.Static)
        End Get
    End Property

    Shared Sub New()
        Dim oHarmony As New Harmony("backend.tests.ui")
        oHarmony.Patch(GetType(Process).GetMethod("StartWithShellExecuteEx", BindingFlags.NonPublic Or BindingFlags.Instance),
                       New HarmonyMethod(GetType(Ui).GetMethod("OpenLink", BindingFlags.NonPublic Or BindingFlags.Static)))
    End Sub

    ''' <summary>
    ''' Debian's Mono 6.8 can't hand a link to xdg-open (see README), so a link that the code opens
    ''' through the shell is recorded here instead; programs and files start as usual.
    ''' </summary>
    Private Shared Function OpenLink(ByVal startInfo As ProcessStartInfo, ByRef __result As Boolean) As Boolean
        If Not startInfo.FileName.Contains(":") OrElse File.Exists(startInfo.FileName) Then Return True
        SyncLock Opened
            Opened.Add(startInfo.FileName)
        End SyncLock
        __result = True
        Return False
    End Function

    Public Sub New()
        poTimer.Start()
    End Sub

    Private Sub poTimer_Tick(sender As Object, e As EventArgs) Handles poTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Modal OrElse Not f.Visible Then Continue For
            Dim fiText As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim fiOwner As FieldInfo = f.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim oClose As Control = f.Controls.Find("btnClose", True).FirstOrDefault()
            If fiText IsNot Nothing Then
                Dialogs.Add(CStr(fiText.GetValue(f)))
                f.DialogResult = Answer
            ElseIf fiOwner IsNot Nothing AndAlso TypeOf fiOwner.GetValue(f) Is FolderBrowserDialog Then
                Dialogs.Add(f.Text)
                CType(fiOwner.GetValue(f), FolderBrowserDialog).SelectedPath = FolderToChoose
                f.DialogResult = DialogResult.OK
            ElseIf oClose IsNot Nothing Then
                Dialogs.Add(f.Name)
                CType(oClose, Button).PerformClick()
            Else
                Dialogs.Add(f.Name)
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>The repository's root, five folders above a test project's bin/Debug/net48.</summary>
    Public Shared ReadOnly Repo As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", ".."))

    ''' <summary>A new empty folder in the temporary folder.</summary>
    Public Shared Function NewFolder() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ''' <summary>A control of the form, by name.</summary>
    Public Shared Function Find(Of T As Control)(ByVal f As Form, ByVal sName As String) As T
        Return CType(f.Controls.Find(sName, True)(0), T)
    End Function

    ''' <summary>Processes window messages until the condition holds or the wait runs out.</summary>
    Public Shared Function WaitFor(ByVal fnDone As Func(Of Boolean), Optional ByVal iSeconds As Integer = 30) As Boolean
        Dim dtEnd As DateTime = Now.AddSeconds(iSeconds)
        Do Until fnDone()
            If Now > dtEnd Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    Private Shared ReadOnly poWork As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private Shared poThread As Thread

    ''' <summary>
    ''' Runs the body on the one UI thread of the tests and rethrows what it threw. One thread for
    ''' all: Mono's WinForms synchronization context posts to the thread that first used it.
    ''' </summary>
    Public Shared Sub Run(ByVal body As Action(Of Ui))
        Dim oError As Exception = Nothing
        Dim oDone As New ManualResetEventSlim()
        SyncLock poWork
            If poThread Is Nothing Then
                poThread = New Thread(Sub()
                                          For Each a As Action In poWork.GetConsumingEnumerable()
                                              a()
                                          Next
                                      End Sub) With {.IsBackground = True}
                poThread.SetApartmentState(ApartmentState.STA)
                poThread.Start()
            End If
        End SyncLock
        poWork.Add(Sub()
                       Try
                           Using u As New Ui()
                               body(u)
                           End Using
                       Catch ex As Exception
                           oError = ex
                       End Try
                       oDone.Set()
                   End Sub)
        oDone.Wait()
        If oError IsNot Nothing Then Throw New Exception(oError.Message, oError)
    End Sub

    ''' <summary>Runs the body as Run does, with the library's registered state set for it.</summary>
    Public Shared Sub RunRegistered(ByVal body As Action(Of Ui))
        Run(Sub(u)
                LibraryRegistered = True
                Try
                    body(u)
                Finally
                    LibraryRegistered = False
                End Try
            End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        poTimer.Dispose()
    End Sub
End Class
