'The example: calls the clsBoothStatus function named on the command line and prints what it returns
Module Program
    Function Main(args As String()) As Integer
        Dim jobs = GetType(clsBoothStatus).GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
        Dim job = jobs.FirstOrDefault(Function(m) args.Length > 0 AndAlso m.Name = args(0))
        If job Is Nothing OrElse job.GetParameters.Length <> args.Length - 1 Then
            Console.WriteLine("usage: dotnet run --project example -- <Function> <arguments...>")
            For Each m In jobs
                Console.WriteLine("  " & m.Name & " " & String.Join(" ", m.GetParameters.Select(Function(p) p.Name)))
            Next
            Return 1
        End If
        Console.WriteLine(job.Invoke(Nothing, args.Skip(1).ToArray()))
        Return 0
    End Function
End Module
