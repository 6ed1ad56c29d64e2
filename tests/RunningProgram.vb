Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts ImagePrint through its own start (My.Application's Main, with frmMain as the main form) on a
''' thread of its own, with the data folder (sDir1) and output folder (sDir3) in a new temporary
''' folder, runs test steps on that thread, and answers its modal dialogs: each takes the next queued
''' answer, else No, and its text is kept in Messages.
''' </summary>
Public Class RunningProgram
    Implements IDisposable

    Public ReadOnly DataDir As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Public ReadOnly OutputDir As String = IO.Path.Combine(DataDir, "out")
    Public Main As frmMain
    Public Reg As frmSwReg
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly started As New ManualResetEvent(False)
    Private ReadOnly thread As Thread

    Public Sub New(Optional ByVal licenseData As String = Nothing)
        IO.Directory.CreateDirectory(DataDir)
        If licenseData IsNot Nothing Then
            IO.File.WriteAllText(IO.Path.Combine(DataDir, "license.dat"), licenseData, Text.Encoding.GetEncoding("shift_jis"))
        End If
        thread = New Thread(AddressOf RunProgram)
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        If Not started.WaitOne(30000) Then Throw New TimeoutException("frmMain was not shown")
    End Sub

    Private Sub RunProgram()
        Main = Global.ImagePrint.My.MyProject.Forms.frmMain
        Main.sDir1 = DataDir
        Main.sDir3 = OutputDir
        AddHandler Main.Shown, Sub()
                                   Reg = Global.ImagePrint.My.MyProject.Forms.frmSwReg
                                   Dim answering As New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                                   AddHandler answering.Tick, AddressOf AnswerDialogs
                                   started.Set()
                               End Sub
        Global.ImagePrint.My.MyApplication.Main(New String() {})
        ' Closes what the program left open, such as the registration window, when it ended by itself.
        Application.Exit()
    End Sub

    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.Modal AndAlso f.GetType().Assembly Is GetType(Form).Assembly Then
                Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Messages.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.No)
            End If
        Next
    End Sub

    ''' <summary>Runs a step on the program's thread.</summary>
    Public Function Run(Of T)(ByVal fn As Func(Of T)) As T
        Return CType(Main.Invoke(fn), T)
    End Function

    Public Sub Run(ByVal action As Action)
        Main.Invoke(action)
    End Sub

    ''' <summary>Whether the program has ended, waiting up to the given time for it.</summary>
    Public Function Ended(Optional ByVal milliseconds As Integer = 10000) As Boolean
        Return thread.Join(milliseconds)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If thread.IsAlive Then
            Main.BeginInvoke(New Action(AddressOf Application.Exit))
            Ended()
        End If
        IO.Directory.Delete(DataDir, True)
    End Sub
End Class
