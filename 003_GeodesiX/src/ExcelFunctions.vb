''' <summary>
''' Helpers for worksheet function arguments.
''' </summary>
Public Module ExcelFunctions

    ''' <summary>
    ''' A cell reference gives the cell's value, an omitted or empty argument gives "", anything
    ''' else is returned as it is. Never Nothing, so callers can call ToString on the result.
    ''' </summary>
    Public Function GetValue(argument As Object) As Object
        If argument Is Nothing OrElse TypeOf argument Is System.Reflection.Missing Then Return ""
        ' Ranges are late-bound COM objects, so they are recognised by their type name.
        If TypeName(argument) = "Range" Then Return If(argument.Value, "")
        Return argument
    End Function

End Module
