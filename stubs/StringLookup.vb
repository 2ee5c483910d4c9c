' Stand-in for the part that decoded the program's hidden strings. They are not decoded here:
' each hidden string reads as its own key number, so equal keys stay equal.
Friend NotInheritable Class StringLookup

    Public Shared Function GetString(ByVal n As Integer) As String
        Return CStr(n)
    End Function

End Class
