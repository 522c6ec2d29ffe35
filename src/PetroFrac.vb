''' <summary>Petroleum fraction of a material; no member is used yet.</summary>
Friend Class PetroFrac
End Class
