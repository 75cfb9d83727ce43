' Stands in for SQL Server calling the routines of SQLServerIO: SqlHost <routine name> [argument ...] prints
' a table-valued function's rows, a scalar function's value or a procedure's messages, and an error on standard error.
Module Program

    Function Main(args As String()) As Integer
        Try
            Dim method = If(GetType(Functions).GetMethod(args(0)), GetType(StoredProcedures).GetMethod(args(0)))
            If method Is Nothing Then Throw New MissingMethodException("Unknown routine: " & args(0))
            Dim result = method.Invoke(Nothing, method.GetParameters().Select(Function(p, i) ToParameter(args(i + 1), p.ParameterType)).ToArray())
            Dim definition = method.GetCustomAttribute(Of SqlFunctionAttribute)()
            If definition?.FillRowMethodName IsNot Nothing Then
                Console.WriteLine(String.Join(vbTab, definition.TableDefinition.Split(","c).Select(Function(column) column.Split(" "c)(0))))
                Dim fillRow = method.DeclaringType.GetMethod(definition.FillRowMethodName)
                For Each item In CType(result, IEnumerable)
                    Dim row(fillRow.GetParameters().Length - 1) As Object
                    row(0) = item
                    fillRow.Invoke(Nothing, row)
                    Console.WriteLine(String.Join(vbTab, row.Skip(1).Select(AddressOf ToText)))
                Next
            ElseIf method.ReturnType IsNot GetType(Void) Then
                Console.WriteLine(ToText(result))
            End If
            Return 0
        Catch e As Exception
            ' Only the inner exception's message is printed; SQL Server itself reports an
            ' exception from a CLR routine as error 6522, with the exception's message and stack
            ' trace.
            Console.Error.WriteLine(If(TryCast(e, TargetInvocationException)?.InnerException, e).Message)
            Return 1
        End Try
    End Function

    Function ToParameter(value As String, type As Type) As Object
        Select Case type
            Case GetType(Boolean) : Return value = "1" OrElse value.ToLower() = "true"
            Case GetType(Date) : Return Date.Parse(value, CultureInfo.InvariantCulture)
            Case GetType(Byte()) : Return Convert.FromHexString(value.Substring(2))
        End Select
        Return value
    End Function

    Function ToText(value As Object) As String
        If value Is Nothing Then Return "NULL"
        If TypeOf value Is Byte() Then Return "0x" & Convert.ToHexString(value)
        Return value.ToString()
    End Function

End Module
