''' <summary>
''' The sub-system palette's data connection; ManageSubSystem keeps a field of this type and
''' every read goes through TalvaBex, so it has no members of its own.
''' </summary>
Friend Class clsDataConnection
End Class
