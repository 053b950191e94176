Imports System.Reflection

''' <summary>For the tests of commands that stop at their licence check (the stand-in refuses every check).</summary>
Friend Module LicenceCheck
    ''' <summary>What a command runs after its licence check: the command class's private method of that name.</summary>
    Friend Sub BehindTheCheck(ByVal Commands As Type, ByVal Name As String)
        Commands.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Activator.CreateInstance(Commands), Nothing)
    End Sub
End Module
