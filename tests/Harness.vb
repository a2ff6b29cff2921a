Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers each modal box (MsgBox, or the unhandled-exception dialog) from a WinForms timer, records
''' its text, and gives Answer's result for it (Yes unless told otherwise).
''' </summary>
Public Class Answerer
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public Answer As Func(Of String, DialogResult) = Function(s) DialogResult.Yes
    ''' <summary>
    ''' When set, a modal window that is not a message box is handed to it instead.
    ''' </summary>
    Public Dialog As Action(Of Form)
    Private WithEvents tmr As New Timer With {.Interval = 50}

    Public Sub New()
        tmr.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal AndAlso Not f.IsDisposed AndAlso f.DialogResult = DialogResult.None Then
                Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If fi Is Nothing AndAlso Dialog IsNot Nothing Then
                    Dialog(f)
                    Continue For
                End If
                Dim sText As String = If(fi IsNot Nothing, CStr(fi.GetValue(f)), AllText(f))
                Messages.Add(sText)
                f.DialogResult = Answer(sText)
            End If
        Next
    End Sub

    Private Shared Function AllText(ByVal c As Control) As String
        Return c.Text & " " & String.Join(" ", c.Controls.Cast(Of Control).Select(Function(x) AllText(x)))
    End Function

    Public Function Saw(ByVal sPart As String) As Boolean
        Return Messages.Any(Function(s) s.Contains(sPart))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Stop()
        tmr.Dispose()
    End Sub
End Class

Public Module UI
    ''' <summary>
    ''' Clicks a control as the mouse does: a check box toggles, a radio button with AutoCheck is
    ''' checked, then the Click handlers run. (Mono's RadioButton.OnClick would also check a button
    ''' whose AutoCheck is off, which a real click doesn't.)
    ''' </summary>
    Public Sub Click(ByVal c As Control)
        If TypeOf c Is CheckBox Then DirectCast(c, CheckBox).Checked = Not DirectCast(c, CheckBox).Checked
        If TypeOf c Is RadioButton AndAlso DirectCast(c, RadioButton).AutoCheck Then DirectCast(c, RadioButton).Checked = True
        Dim events As ComponentModel.EventHandlerList = GetType(ComponentModel.Component).GetProperty("Events", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c)
        Dim handlers As [Delegate] = events(GetType(Control).GetField("ClickEvent", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
        If handlers IsNot Nothing Then handlers.DynamicInvoke(c, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Types text into a box, then leaves it.
    ''' </summary>
    Public Sub TypeAndLeave(ByVal tb As TextBox, ByVal sText As String)
        tb.Text = sText
        Invoke(tb, "OnLostFocus", EventArgs.Empty)
    End Sub

    Public Function Invoke(ByVal target As Object, ByVal sMethod As String, ParamArray args As Object()) As Object
        Dim t As Type = target.GetType()
        Do
            Dim m As MethodInfo = t.GetMethod(sMethod, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            If m IsNot Nothing Then Return m.Invoke(target, args)
            t = t.BaseType
        Loop
    End Function

    Public Function GetField(ByVal target As Object, ByVal sField As String) As Object
        Return target.GetType().GetField(sField, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Public Sub SetField(ByVal target As Object, ByVal sField As String, ByVal value As Object)
        target.GetType().GetField(sField, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' Lets the message loop run until bDone is true or the seconds run out.
    ''' </summary>
    Public Function WaitFor(ByVal bDone As Func(Of Boolean), Optional ByVal nSeconds As Double = 10) As Boolean
        Dim tEnd As Date = Now.AddSeconds(nSeconds)
        Do Until bDone()
            If Now > tEnd Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Public Function NewFolder() As String
        Dim s As String = Path.Combine(Path.GetTempPath(), "mwtest_" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(s)
        Return s
    End Function

    Public Sub CopyTree(ByVal sFrom As String, ByVal sTo As String)
        My.Computer.FileSystem.CopyDirectory(sFrom, sTo, True)
    End Sub

    ''' <summary>
    ''' Runs a program of the test's folder in a child process through Host (this assembly's Main)
    ''' and returns what it printed.
    ''' </summary>
    Public Function RunChild(ByVal sFolder As String, ByVal sExe As String, ParamArray steps As String()) As String
        For Each sFile As String In {"Tests.exe", sExe, "DotNetZip.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sFile), Path.Combine(sFolder, sFile), True)
        Next
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(sFolder, "Tests.exe") & """ " & sExe & " " & String.Join(" ", steps)) With {
            .WorkingDirectory = sFolder, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p As Process = Process.Start(psi)
            p.BeginErrorReadLine()          ' Mono may print a finalizer error as the program ends; only stdout is read
            Dim sOut As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit(60000)
            Return sOut
        End Using
    End Function
End Module

''' <summary>
''' The child process: runs args(0) in this process, prints each message box it shows, and once its
''' main window is up, applies the steps: "check:&lt;box&gt;" ticks a check box, "close" closes the window.
''' </summary>
Public Module Host
    Public Sub Main(ByVal args As String())
        Dim steps As New Queue(Of String)(args.Skip(1))
        Dim answerer As New Answerer With {.Answer = Function(s)
                                                         Console.WriteLine("MSG: " & s)
                                                         Return DialogResult.OK
                                                     End Function}
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 Dim main As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible And Not f.Modal)
                                 If main Is Nothing OrElse steps.Count = 0 Then Return
                                 Dim sStep As String = steps.Dequeue()
                                 If sStep.StartsWith("check:") Then
                                     DirectCast(main.Controls.Find(sStep.Substring(6), True)(0), CheckBox).Checked = True
                                 ElseIf sStep = "close" Then
                                     main.Close()
                                 End If
                             End Sub
        tmr.Start()
        AppDomain.CurrentDomain.ExecuteAssembly(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, args(0)))
    End Sub
End Module
