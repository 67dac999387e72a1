Imports System.Reflection

''' <summary>[Fact] のテストを UI スレッド（STA）で順に実行し、「N passed, N failed」を出す</summary>
Public Module TestRunner
    ''' <summary>
    ''' WinForms needs a single-threaded apartment, and every test's Application.Run happens on this
    ''' thread.
    ''' </summary>
    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        Dim intOK, intNG As Integer
        ' Exceptions escaping UI events are printed instead of opening the default error dialog.
        AddHandler Application.ThreadException, Sub(s, e) Console.WriteLine(e.Exception.ToString)
        For Each t As Type In GetType(TestRunner).Assembly.GetTypes().OrderBy(Function(x) x.Name)
            ' MetadataToken orders methods as declared, so the tests in a class run top to bottom.
            For Each m As MethodInfo In t.GetMethods().Where(Function(x) x.GetCustomAttributes(GetType(FactAttribute), False).Any).OrderBy(Function(x) x.MetadataToken)
                ' An argument keeps only the tests whose Class.Method contains it.
                If args.Length > 0 AndAlso Not (t.Name & "." & m.Name).Contains(args(0)) Then Continue For
                Try
                    ' A fresh instance per test reruns the constructor and its data reset.
                    m.Invoke(If(m.IsStatic, Nothing, Activator.CreateInstance(t)), Nothing)
                    intOK += 1
                    Console.WriteLine("PASS " & t.Name & "." & m.Name)
                Catch ex As TargetInvocationException
                    intNG += 1
                    Console.WriteLine("FAIL " & t.Name & "." & m.Name & ": " & ex.InnerException.ToString)
                End Try
            Next
        Next
        Console.WriteLine(intOK & " passed, " & intNG & " failed")
        Return If(intNG = 0, 0, 1)
    End Function
End Module
