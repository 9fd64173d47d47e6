Imports System.Reflection

''' <summary>
''' Runs every public method marked Fact, class by class in order of name, and closes with the
''' line "N passed, N failed".
''' A name given as the first argument runs only the tests whose full name holds it.
''' </summary>
Public Module TestMain

    <STAThread>
    Public Sub Main(ByVal args As String())
        Dim passed As Integer = 0, failed As Integer = 0
        For Each t As Type In GetType(TestMain).Assembly.GetTypes().OrderBy(Function(x) x.FullName)
            If Not t.IsClass OrElse t.IsAbstract Then Continue For
            For Each m As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
                If Not m.GetCustomAttributes(GetType(FactAttribute), True).Any() Then Continue For
                Dim name As String = t.FullName & "." & m.Name
                If args.Length > 0 AndAlso Not name.Contains(args(0)) Then Continue For
                Try
                    Dim inst As Object = If(m.IsStatic, Nothing, Activator.CreateInstance(t))
                    Try
                        m.Invoke(inst, Nothing)
                    Finally
                        TryCast(inst, IDisposable)?.Dispose()
                    End Try
                    passed += 1
                    Console.WriteLine("PASS " & name)
                Catch ex As Exception
                    failed += 1
                    Dim e As Exception = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
                    Console.WriteLine("FAIL " & name & ": " & e.GetType().Name & ": " & e.Message)
                End Try
            Next
        Next
        Console.WriteLine(passed & " passed, " & failed & " failed")
        ' Exit, not Return: the widgets' threads would keep the process alive.
        Environment.Exit(If(failed = 0, 0, 1))
    End Sub

End Module
