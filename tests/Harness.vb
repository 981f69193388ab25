''' <summary>
''' Runs every public Sub of the modules whose names end in "Tests" and prints "N passed, N failed".
''' Work that ends the process (Environment.Exit) runs in a child run of this program,
''' "T2oTests.exe child NAME", which runs the Sub NAME of module Scenarios and prints what it saw.
''' </summary>
Module Harness

    Public ReadOnly Backup As Assembly = GetType(T2obackup.fMenu).Assembly
    Public ReadOnly Upload As Assembly = GetType(T2oupload.fUploading).Assembly
    Public Const User As String = "t2b12345"
    Public Const KeyPath As String = "Software\Norrador\T2obackup"
    ''' <summary>False in a child run through T2obackup's start, which keeps its forms from Mono's finalizers itself.</summary>
    Public KeepFormsFromFinalizers As Boolean = True

    <STAThread>
    Function Main(ByVal args As String()) As Integer
        If args.Length = 2 AndAlso args(0) = "child" Then
            Dim scenario As MethodInfo = GetType(Scenarios).GetMethod(args(1))
            ' Mono's finalizers would dispose the open forms after GDI+ has shut down, failing the exit
            ' (the answered ones are kept from it in Answering).
            AddHandler AppDomain.CurrentDomain.ProcessExit,
                Sub()
                    If KeepFormsFromFinalizers Then
                        For Each f As Form In Application.OpenForms
                            GC.SuppressFinalize(f)
                        Next
                    End If
                End Sub
            Answering(Sub() scenario.Invoke(Nothing, Nothing), "fInputKey")
            Console.WriteLine("END")
            Return 0
        End If

        Dim passed As Integer = 0
        Dim failed As Integer = 0
        For Each test As MethodInfo In GetType(Harness).Assembly.GetTypes() _
                .Where(Function(t) t.Name.EndsWith("Tests")) _
                .SelectMany(Function(t) t.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.DeclaredOnly))
            Try
                test.Invoke(Nothing, Nothing)
                passed += 1
                Console.WriteLine("PASS " & test.Name)
            Catch ex As TargetInvocationException
                failed += 1
                Console.WriteLine("FAIL " & test.Name & ": " & ex.InnerException.ToString())
            End Try
        Next
        Console.WriteLine(passed & " passed, " & failed & " failed")
        Return If(failed = 0, 0, 1)
    End Function

    Sub Check(ByVal condition As Boolean, ByVal what As String)
        If Not condition Then
            Throw New Exception(what)
        End If
    End Sub

    ''' <summary>
    ''' Runs work while a timer answers each message box "Yes" (recording the program's strMsg, also
    ''' as a "MSG" line) and closes the dialogs named in closeForms (a "FORM" line).
    ''' </summary>
    Function Answering(ByVal work As Action, ParamArray closeForms As String()) As List(Of String)
        Dim shown As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    If KeepFormsFromFinalizers Then GC.SuppressFinalize(f)
                    If f.GetType().Name = "MessageBoxForm" Then
                        Dim message As String = If(ModuleField(Backup, "mCommon", "strMsg"), ModuleField(Upload, "mCommon", "strMsg"))
                        SetModuleField(Backup, "mCommon", "strMsg", Nothing)
                        SetModuleField(Upload, "mCommon", "strMsg", Nothing)
                        shown.Add(message)
                        Report("MSG " & message)
                        f.DialogResult = DialogResult.Yes
                    ElseIf closeForms.Contains(f.Name) Then
                        Report("FORM " & f.Name)
                        f.Close()
                    End If
                Next
            End Sub
        timer.Start()
        Try
            work()
        Finally
            timer.Dispose()
        End Try
        Return shown
    End Function

    Sub Report(ByVal line As String)
        Console.WriteLine(line)
        Console.Out.Flush()
    End Sub

    ''' <summary>Runs Scenarios.NAME in a child run and returns the lines it printed.</summary>
    Function RunChild(ByVal name As String) As String()
        Dim start As New ProcessStartInfo("mono", """" & GetType(Harness).Assembly.Location & """ child " & name) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Using child As Process = Process.Start(start)
            Dim output As String = child.StandardOutput.ReadToEnd()
            child.WaitForExit()
            Check(child.ExitCode = 0, name & " exited with " & child.ExitCode & ": " & output)
            Return output.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    Function GetMember(ByVal target As Object, ByVal name As String) As Object
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim prop As PropertyInfo = target.GetType().GetProperty(name, flags)
        If prop IsNot Nothing Then
            Return prop.GetValue(target)
        End If
        Return target.GetType().GetField(name, flags).GetValue(target)
    End Function

    Sub SetMember(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).SetValue(target, value)
    End Sub

    Function CallMember(ByVal target As Object, ByVal name As String, ParamArray args As Object()) As Object
        Try
            Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Function ModuleField(ByVal program As Assembly, ByVal moduleName As String, ByVal name As String) As Object
        Return program.GetType(program.GetName().Name & "." & moduleName).GetField(name).GetValue(Nothing)
    End Function

    Sub SetModuleField(ByVal program As Assembly, ByVal moduleName As String, ByVal name As String, ByVal value As Object)
        program.GetType(program.GetName().Name & "." & moduleName).GetField(name).SetValue(Nothing, value)
    End Sub

    Function CallModule(ByVal program As Assembly, ByVal moduleName As String, ByVal name As String, ParamArray args As Object()) As Object
        Return program.GetType(program.GetName().Name & "." & moduleName).GetMethod(name).Invoke(Nothing, args)
    End Function

    ''' <summary>The programs' own derivation of a password from the user name.</summary>
    Function Password(ByVal salt As String) As String
        Return CallModule(Backup, "mStringEnc", "EncryptString", User, salt)
    End Function

    ''' <summary>A new, empty account on the server stand-in, and its folder as the forms name it.</summary>
    Function NewAccount() As String
        Using script As Process = Process.Start("bash", Path.Combine(Root, "stubs", "sftpd", "add-account") & " " & User & " '" & Password("t2b-UserPw") & "'")
            script.WaitForExit()
            Check(script.ExitCode = 0, "add-account failed")
        End Using
        Return "/home/" & User & "/t2obackup"
    End Function

    ''' <summary>A connection made as the forms' Load makes it, with the form's progress handler added.</summary>
    Function Connect(ByVal form As Form) As Rebex.Net.Sftp
        Dim con As New Rebex.Net.Sftp()
        con.Encoding = System.Text.Encoding.GetEncoding(932)
        con.Timeout = ModuleField(Backup, "mCommon", "Timeout")
        con.Connect(ModuleField(Backup, "mCommon", "ServerAddress"), ModuleField(Backup, "mCommon", "ServerPort"))
        con.Login(User, Password("t2b-UserPw"))
        If form IsNot Nothing Then
            Dim progress As EventInfo = GetType(Rebex.Net.Sftp).GetEvent("TransferProgress")
            progress.AddEventHandler(con, [Delegate].CreateDelegate(progress.EventHandlerType, form, "SftpCon_TransferProgress"))
        End If
        Return con
    End Function

    ''' <summary>The repository's root folder.</summary>
    Function Root() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(folder, "stubs"))
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Return folder
    End Function

End Module
