Namespace Cylaza.Mediware.CAS.Core

    ' Conditions for a BLL's WHERE clause: a field, an operator, a value and the word that joins it to the one before.
    Public Class Criteria
        Public ReadOnly Conditions As New List(Of Object())

        Public Sub Clear()
            Conditions.Clear()
        End Sub

        Public Sub Add(ByVal field As String, ByVal op As String, ByVal value As Object, ByVal joinWord As String)
            Conditions.Add(New Object() {field, op, value, If(joinWord = "", "AND", joinWord)})
        End Sub
    End Class

    Public Class HospitalDto
        Public Property HospitalCode As String
        Public Property CentralHospital As Boolean
    End Class

End Namespace
