' Stands in for Sellemex.WPF.Classes, the maker's helper library: the database value conversions
' the business classes call, and the wait cursor, which has no mouse cursor to change here.
Namespace Sellemex.WPF.Classes

    Public NotInheritable Class clsDataTools

        ' DBNull gives 0; otherwise what SQLite returns (Int64, Double, String) is converted.
        Public Shared Function GetDBValueLong(value As Object) As Long
            Return If(IsDBNull(value), 0L, Convert.ToInt64(value))
        End Function

        Public Shared Function GetDBValueInteger(value As Object) As Integer
            Return If(IsDBNull(value), 0, Convert.ToInt32(value))
        End Function

        Public Shared Function GetDBValueByte(value As Object) As Byte
            Return If(IsDBNull(value), CByte(0), Convert.ToByte(value))
        End Function

        ' Yes/No columns hold -1 or 0: any value but 0 is True.
        Public Shared Function GetDBValueBoolean(value As Object) As Boolean
            Return If(IsDBNull(value), False, Convert.ToInt64(value) <> 0)
        End Function

        Public Shared Function GetDBValueDateTimeNullable(value As Object) As Date?
            If IsDBNull(value) Then Return Nothing
            Return Convert.ToDateTime(value, Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

    Public NotInheritable Class clsWindowsTools

        Public Shared Sub SetWaitCursor()
        End Sub

        Public Shared Sub SetNormalCursor()
        End Sub

    End Class

End Namespace
