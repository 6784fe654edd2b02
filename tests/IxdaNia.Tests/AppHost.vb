''' <summary>
''' Starts the program through its own entry point on a thread of its own, as a user starts it,
''' and runs test code on that thread, where the program's default form instances live. Message
''' boxes and error dialogs that the program opens are answered with Answer and their texts
''' kept in Messages.
''' </summary>
Public Module AppHost
    Public Main As IxdaNia.Main
    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.Cancel
    Private uiThread As Thread
    Private watcher As Threading.Timer

    Public ReadOnly Property Dir As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    ''' <summary>The program's default form instances (My.Forms); read it inside Ui only.</summary>
    Friend ReadOnly Property Forms As IxdaNia.My.MyProject.MyForms
        Get
            Return IxdaNia.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>
    ''' Starts the program with the given IxdaNia.ini (Nothing: none), once per process: later
    ''' calls find it running.
    ''' </summary>
    Public Sub Start(Optional ini As String = Nothing)
        If uiThread IsNot Nothing Then Exit Sub
        For Each f In Directory.GetFiles(Dir, "IxdaNia*.ini")
            File.Delete(f)
        Next
        If ini IsNot Nothing Then File.WriteAllText(Path.Combine(Dir, "IxdaNia.ini"), ini)
        Messages.Clear()
        Answer = DialogResult.Cancel
        uiThread = New Thread(Sub() GetType(IxdaNia.Main).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}}))
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        If watcher Is Nothing Then watcher = New Threading.Timer(AddressOf AnswerDialogs, Nothing, 100, 100)
        Dim until As Date = Now.AddSeconds(60)
        Do
            Thread.Sleep(100)
            Main = Application.OpenForms.OfType(Of IxdaNia.Main)().FirstOrDefault(Function(f) Not f.IsDisposed)
        Loop Until (Main IsNot Nothing AndAlso Main.IsHandleCreated) OrElse Now > until
        If Main Is Nothing Then Throw New TimeoutException("the main window did not open")
        ' Shown follows the end of Main_Load (the toolkit keeps that in a private field).
        Dim shown = GetType(Form).GetField("shown_raised", BindingFlags.Instance Or BindingFlags.NonPublic)
        Do Until Ui(Function() CBool(shown.GetValue(Main))) OrElse Now > until
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>Closes the main window as a user does and waits for the program to end.</summary>
    Public Sub [Stop]()
        If Main Is Nothing Then Exit Sub
        Try
            Main.BeginInvoke(New Action(Sub() Main.Close()))
        Catch ex As Exception
        End Try
        uiThread.Join(30000)
    End Sub

    Public Sub Ui(a As Action)
        Main.Invoke(a)
    End Sub

    Public Function Ui(Of T)(f As Func(Of T)) As T
        Return CType(Main.Invoke(f), T)
    End Function

    ''' <summary>Calls a member of a program object that is private to it.</summary>
    Public Function Call_(target As Object, name As String, ParamArray args As Object()) As Object
        Dim t As Type = target.GetType
        Const flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Do
            Dim m = t.GetMethod(name, flags)
            If m IsNot Nothing Then Return m.Invoke(target, args)
            Dim f = t.GetField(name, flags)
            If f IsNot Nothing Then Return f.GetValue(target)
            t = t.BaseType
        Loop While t IsNot Nothing
        Throw New MissingMemberException(target.GetType.Name, name)
    End Function

    Private Sub AnswerDialogs(state As Object)
        Dim m As IxdaNia.Main = Main
        If m Is Nothing OrElse Not m.IsHandleCreated Then Exit Sub
        Try
            m.BeginInvoke(New Action(Sub()
                                         For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                             Dim n As String = f.GetType.Name
                                             If n = "MessageBoxForm" Then
                                                 SyncLock Messages
                                                     Messages.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                                                 End SyncLock
                                                 f.DialogResult = Answer
                                             ElseIf TypeOf f Is ThreadExceptionDialog Then
                                                 SyncLock Messages
                                                     Messages.Add("EXCEPTION: " & String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                                 End SyncLock
                                                 f.DialogResult = DialogResult.Ignore
                                             End If
                                         Next
                                     End Sub))
        Catch ex As Exception
        End Try
    End Sub
End Module
