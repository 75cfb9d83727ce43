' Stands in for SQL Server's in-process context, which SQL Server hands to a routine it calls:
' the SqlProcedure attribute and SqlContext.Pipe, whose messages reach the client as lines on standard output.
Namespace Microsoft.SqlServer.Server

    <AttributeUsage(AttributeTargets.Method)> _
    Public Class SqlProcedureAttribute
        Inherits Attribute
    End Class

    Public Class SqlContext
        Public Shared ReadOnly Property Pipe As New SqlPipe
    End Class

    Public Class SqlPipe
        Public Sub Send(message As String)
            Console.WriteLine(message)
        End Sub
    End Class

End Namespace
