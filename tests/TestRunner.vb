' Runs every public Sub named Test... in the classes named ...Tests, each test on a branch and a
' head office database of its own, and exits non-zero when any fails. Arguments filter by name.
Imports System.Reflection

Module TestRunner
    <STAThread()> _
    Function Main(ByVal args() As String) As Integer
        GetDetails()
        Dim count As Integer, failed As Integer
        For Each type As Type In GetType(TestRunner).Assembly.GetTypes()
            If Not type.Name.EndsWith("Tests") Then Continue For
            For Each m As MethodInfo In type.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                Dim name As String = type.Name & "." & m.Name
                If Not m.Name.StartsWith("Test") OrElse (args.Length > 0 AndAlso Array.IndexOf(args, m.Name) < 0 AndAlso Array.IndexOf(args, type.Name) < 0) Then Continue For
                count += 1
                Try
                    m.Invoke(Activator.CreateInstance(type), Nothing)
                    Console.WriteLine("PASS " & name)
                Catch ex As TargetInvocationException
                    failed += 1
                    Console.WriteLine("FAIL " & name & ": " & ex.InnerException.Message)
                    Try
                        Console.WriteLine("    log: " & Fixture.ErrorLog())
                    Catch
                    End Try
                    For Each line As String In ex.InnerException.StackTrace.Split(ControlChars.Lf)
                        If line.Contains("Tests.") Then Console.WriteLine("    " & line.Trim())
                    Next
                End Try
            Next
        Next
        Console.WriteLine(count & " tests, " & failed & " failed")
        Return If(failed = 0 AndAlso count > 0, 0, 1)
    End Function
End Module
