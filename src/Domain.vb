Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class DoctorDto
        Public Property DocName As String
    End Class

    Public Class SurgeryFavourite
        Public Property Favourite As String
        Public Property DoCode As String
        Public Property srCode As String
    End Class

    Public Class DoctorBLL
        Public Function Retrieve(criteria As Criteria) As List(Of DoctorDto)
            Dim doctors As New List(Of DoctorDto)
            For Each row As DataRow In Query("SELECT docname FROM doctor WHERE" & criteria.Where, criteria.Values.ToArray()).Rows
                doctors.Add(New DoctorDto With {.DocName = row("docname")})
            Next
            Return doctors
        End Function
    End Class

    Public Class IPSurgeryRequestBLL
        ' The hospital's surgeries whose name holds surgeryName, with whether each is the doctor's favourite.
        Public Function GetSurgeryNameByType(surgeryType As String, surgeryName As String, hoCode As String, favouriteOnly As Boolean, doCode As String) As DataTable
            ' The LEFT JOIN keeps every surgery, and favourite is true only where this doctor has
            ' a row. An empty surgeryType skips the type test, and an empty surgeryName gives
            ' '%%', which matches every name. favouriteOnly drops unmatched rows. ILIKE ignores
            ' case.
            Return Query("SELECT s.srcode, s.srname, f.docode IS NOT NULL AS favourite FROM surgery s " &
                "LEFT JOIN surgeryfavourite f ON f.srcode = s.srcode AND f.docode = @p0 " &
                "WHERE s.hocode = @p1 AND s.srname ILIKE '%' || @p2 || '%' AND (@p3 = '' OR s.srtype = @p3) " &
                "AND (NOT @p4 OR f.docode IS NOT NULL) ORDER BY s.srname", doCode, hoCode, surgeryName, surgeryType, favouriteOnly)
        End Function

        Public Sub SaveFavourite(favourites As List(Of SurgeryFavourite))
            For Each fav In favourites
                ' CBool turns "True"/"False" text into the choice and throws on other text. A
                ' conflicting insert is skipped rather than failing. Each favourite is a separate
                ' Query call, so rows saved before a failing one stay saved.
                Query(If(CBool(fav.Favourite), "INSERT INTO surgeryfavourite VALUES (@p0, @p1) ON CONFLICT DO NOTHING",
                    "DELETE FROM surgeryfavourite WHERE docode = @p0 AND srcode = @p1"), fav.DoCode, fav.srCode)
            Next
        End Sub
    End Class

End Namespace
