Imports System.Reflection
Imports System.Threading

''' <summary>
''' The main window as the program opens it: frmMain shown on the one thread of the windows,
''' which keeps a message loop as the program does. Tests act on it through Esegui (on that
''' thread) and reach private members by reflection.
''' </summary>
Public Class Finestra
    Implements IDisposable

    Public Form As frmMain
    ''' <summary>A control of the windows' thread, for the calls made before a window exists.</summary>
    Private Shared Ancora As Control

    Public Sub New()
        If Ancora Is Nothing Then
            Dim Pronta As New ManualResetEvent(False)
            Dim Filo As New Thread(Sub()
                                       Ancora = New Control()
                                       Ancora.CreateControl()
                                       Pronta.Set()
                                       Application.Run()
                                   End Sub)
            Filo.SetApartmentState(ApartmentState.STA)
            Filo.IsBackground = True
            Filo.Start()
            Pronta.WaitOne()
        End If
        ' As a program just started: no dictionary yet, English, no settings file.
        DictIT.Clear() : L = en
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PhotoKifu.ini"))
        Ancora.Invoke(New MethodInvoker(Sub()
                                            ' The pointer starts away from the window: the tests move it where they need it.
                                            Cursor.Position = New Point(0, 0)
                                            Form = New frmMain()
                                            Form.Show()
                                        End Sub))
    End Sub

    Public Function Esegui(Of T)(f As Func(Of T)) As T
        Return CType(Form.Invoke(f), T)
    End Function
    Public Sub Esegui(a As Action)
        Form.Invoke(a)
    End Sub
    ''' <summary>Starts a in the window's thread without waiting for it (a click that runs a loop).</summary>
    Public Sub Avvia(a As Action)
        Form.BeginInvoke(a)
    End Sub
    ''' <summary>Waits until the condition, read on the window's thread, holds.</summary>
    Public Sub Attendi(c As Func(Of Boolean), Optional secondi As Integer = 120)
        Dim Fine As DateTime = Now.AddSeconds(secondi)
        Do Until Esegui(c)
            If Now > Fine Then Throw New TimeoutException(Esegui(Function() CStr(Campo("Status")) & ": " & Form.lblStatus.Text & " / " & Form.Text))
            Thread.Sleep(50)
        Loop
    End Sub

    Private Shared Function Membro(nome As String) As MemberInfo
        Return GetType(frmMain).GetMember(nome, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)(0)
    End Function
    ''' <summary>A private field of frmMain.</summary>
    Public Property Campo(nome As String) As Object
        Get
            Return Esegui(Function() CType(Membro(nome), FieldInfo).GetValue(Form))
        End Get
        Set(value As Object)
            Esegui(Sub() CType(Membro(nome), FieldInfo).SetValue(Form, value))
        End Set
    End Property
    ''' <summary>Calls a private method of frmMain on the window's thread.</summary>
    Public Function Chiama(nome As String, ParamArray argomenti() As Object) As Object
        Return Esegui(Function() CType(Membro(nome), MethodInfo).Invoke(Form, argomenti))
    End Function

    ''' <summary>
    ''' The window goes without its close (which ends the program). Its timers live in components,
    ''' which frmMain never disposes: they go first, or a tick would reach the disposed window.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Esegui(Sub()
                   CType(CType(Membro("components"), FieldInfo).GetValue(Form), IDisposable).Dispose()
                   Form.Dispose()
               End Sub)
    End Sub
End Class

''' <summary>Each test begins in a window of its own, as the program opens it.</summary>
Public MustInherit Class ConFinestra
    Implements IDisposable
    Protected ReadOnly W As New Finestra()
    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
    End Sub
End Class
